using System;

namespace com.prideren.omne.om
{
  public class OMErrors
  {

    //
    // public API errors.
    //

    // 
    // NO_ERROR
    // Daemons use this value because it is nice and small and matches its definition
    // up there with the rest of its buddies.
    //     
    
	  public  const int NO_ERROR			  =	0;

    
    // 
    // OS_ERROR & TBL_ERROR & MNM_ERROR & MISC_ERROR
    // These are from the C API.
    //
    
	public const int OS_ERROR			  =	1;
	public const int TBL_ERROR			  =	2;
	public const int MNM_ERROR			  =	3;
	public const int MISC_ERROR			  =	4;
    
    
    // 
    // BAD_INPUT_ERROR
    // Error once all of the suspected candidates for a parsing/conversion/etc. error are
    // exhausted.  Thing to check for:
    //   - junk or missing characters
    //   - number too big/small
    //   - bad mnemonic definition
    //   - data too long
    //   - incorrect number of parameters
    //   - NULL or negative length for (char *) parameter
    //   - NULL or 0 handle, buffer_ptr, pointer to buffer, *buffer_ptr,
    //     etc. for ptr_to_type parameter
    //   - invalid signal number
    //   - queue not marshallable
    //   - non-positive count or invalid id for destroy_thread_data
    //
	public const int BAD_INPUT_ERROR		  =	6;
    
    
    // 
    // NO_DATA_ERROR
    // 1) A kind of synch error where a routine may be called only when the
    //    structure pointed to by ptr_to_type contains valid data.
    // 2) A non-fatal error that routines like omnmx_select and mnmq_select
    //    will return in "timed_out" mode when there is no other data
    //    available to return. 
    //
    public const int NO_DATA_ERROR		  =	7;
    
    
    // 
    // ALREADY_EXISTS_ERROR
    // Error if trying to redefine an existing object.
    //
	public const int ALREADY_EXISTS_ERROR		  =	8;
    
    
    // 
    // IN_USE_ERROR
    // Error on omnmx_detach_from_queue if there are still pending operations
    // of any type remaining in the queue.
    //
	public const int IN_USE_ERROR			  =	9;
    
    
    // 
    // IN_PROGRESS_ERROR
    // Error on omnmx_select if IO is already in process, or returned when the
    // structure pointed to by *pptr_to_type does not contain data.
    //
	public const int IN_PROGRESS_ERROR		  = 10;
    
    
    // 
    // NO_HANDLE_ERROR
    // Common for this to be returned when a handle is passed to a routine,
    // but the object has been deleted before the routine could get to it.
    //
	public const int NO_HANDLE_ERROR		  = 11;
    
    
    // 
    // OUTPUT_INHIBITED
    // Error from submit.  Input inhibited should never occur for queues since
    // the common code does not look at it.
    //
	public  const int OUTPUT_INHIBITED		  = 12;
    
    
	public const int PERMISSION_ERROR		  = 13;
    
    
    // 
    // UNKNOWN_REQUEST
    // Error if a request is made that is not defined in the system or lexicon.
    //
	public const int UNKNOWN_REQUEST		  = 14;
    
    
	public const int IGNORED			  = 17;



    // 
    // MINOR_ERROR
    // Similar to UNSPECIFIED_ERROR, only here you know the error was not fatal.
    //
	public const int MINOR_ERROR			  = 23;
    
    
    // 
    // ENVIRONMENT_ERROR
    // Specifically, OM_DEBUG is enabled, but neither OM_DEBUG_FILE or
    // OM_DEBUG_LOCAL are defined in the environment.  Suggest turning OM_DEBUG
    // off and calling mnm_log to log relevant information.
    // 
    // UNUSED: omserver requires that certain daemons be running, eg. 
    // omnqserv, omiprod, omnsdupserv
    //
    public const int ENVIRONMENT_ERROR		  = 24;
    
    
    // 
    // STATE_ERROR
    // Returned by one of the omnmx_request routines after a get_request is called, but
    // before answer_request.
    //
    public const int STATE_ERROR			  = 31;
    

    //
    // OTHER ERRORS
    //


    public const int IO_ERROR				  = 1001;
    public const int AUTHENTICATION_ERROR		  = 1002;
    public const int SECURITY_ERROR			  = 1003;
    public const int CREATE_ERROR			  = 1004;
    public const int MSG_TOO_BIG_ERROR                    = 1005;
    public const int ADDR_PARSE_ERROR                    = 1006;
    public const int BAD_RESPONSE_ERROR                  = 1007; 
    public const int SYNCH_ERROR                         = 1008; 
    public const int RUNTIME_ERROR                       = 1009; 
    public const int INTERNAL_ERROR                      = 1010; 
    public const int UNSPECIFIED_ERROR                   = 1011; 


    //
    // NAMED ERRORS
    // Other names of the codes above, so that OMgetErrorDesc describes them.
    //

    // null argument or object
    public const int NULL_POINTER			  = NO_HANDLE_ERROR;
    public const int NULL_INPUT				  = NO_HANDLE_ERROR;

    // wrong argument, type or object
    public const int INVALID_ARGUMENT			  = BAD_INPUT_ERROR;
    public const int OM_ERR_INVALID_ARGUMENT		  = BAD_INPUT_ERROR;
    public const int WRONG_DEVICE_TYPE			  = BAD_INPUT_ERROR;
    public const int WRONG_ENC_TYPE			  = BAD_INPUT_ERROR;
    public const int WRONG_OBJECT			  = BAD_INPUT_ERROR;
    public const int page_param_type			  = BAD_INPUT_ERROR;

    // not found
    public const int NO_SUCH_DEVICE			  = NO_DATA_ERROR;
    public const int COULD_NOT_FIND_DEVICE		  = NO_DATA_ERROR;
    public const int OM_ERR_NO_DEVICE			  = NO_DATA_ERROR;
    public const int NOT_BROADCASTER			  = NO_DATA_ERROR;
    public const int NO_SUCH_ENC			  = NO_DATA_ERROR;
    public const int UNLOADABLE				  = NO_DATA_ERROR;
    public const int ERR_FOUND				  = NO_DATA_ERROR;
    public const int page_param_bad			  = NO_DATA_ERROR;

    // empty message given to OMNM
    public const int last				  = OMError.ErrBAD_BUFFER;

    // already in the asked state
    public const int ALREADY_EXIST			  = ALREADY_EXISTS_ERROR;
    public const int ALREADY_BROADCASTER		  = ALREADY_EXISTS_ERROR;
    public const int ALREADY_OPEN			  = ALREADY_EXISTS_ERROR;
    public const int ALREADY_ENABLED			  = ALREADY_EXISTS_ERROR;
    public const int ALREADY_DISABLED			  = ALREADY_EXISTS_ERROR;
    public const int ALREADY_CLOSED			  = ALREADY_EXISTS_ERROR;

    // open or close under way
    public const int ALREADY_OPENING			  = IN_PROGRESS_ERROR;
    public const int ALREADY_CLOSING			  = IN_PROGRESS_ERROR;

    // device still enabled or open
    public const int MUST_DISABLE			  = IN_USE_ERROR;
    public const int MUST_CLOSE				  = IN_USE_ERROR;

    // device not open, so no output
    public const int DEVICE_NOT_OPEN			  = NO_HANDLE_ERROR;
    public const int CANNOT_SEND			  = NO_HANDLE_ERROR;
    public const int CANT_SEND				  = NO_HANDLE_ERROR;

    // licence missing
    public const int CLASS_INVALID			  = PERMISSION_ERROR;
    public const int UNLICENSED_APPLICATION		  = PERMISSION_ERROR;

    // failure the caller may retry
    public const int RECOVERABLE_ERROR			  = MINOR_ERROR;

    // broker and server exchanges
    public const int ERR_AUTH_FAILED			  = AUTHENTICATION_ERROR;
    public const int ERR_NACK				  = BAD_RESPONSE_ERROR;
    public const int ERR_SRVR_ERR			  = IO_ERROR;

    public const int EXTERNAL_OBJECT_FAILED		  = CREATE_ERROR;
    public const int OM_JAVA_ERROR			  = RUNTIME_ERROR;
    public const int MHA_BE_MEM				  = RUNTIME_ERROR;
    public const int REF_UNDERFLOW			  = INTERNAL_ERROR;

    public const	  int INT_ERROR_OFFSET			  = 1000;

    public const	  int NUM_API_ERRORS			  =   32;
    public const	  int	      NUM_INT_ERRORS			  =   11;




    public static OMException OMcreate (int iError, object oObject, string sMethod)
    {
      OMException oEx = new OMException ();
      oEx.OMsetFirstError (iError);
      return OMappend (oEx, iError, oObject, sMethod);
    }

    public static OMException OMappend (OMException oEx, int iError, object oObject, string sMethod)
    {
      oEx.OMsetLastError (iError);
      oEx.OMaddErrorText ("\nRaised in : " + oObject);
      oEx.OMaddErrorText ("\nMethod    : " + sMethod);
      oEx.OMaddErrorText ("\nError     : " + OMgetErrorDesc (iError));
      oEx.OMupdateError ();

      return oEx;
    }    

    public static String OMgetErrorDesc (int iError)
    {

      if (iError < 0)
	{
	  return PRI_asIntErrors[IN_PROGRESS_ERROR];
	} 

      if (iError < NUM_API_ERRORS)
	{
	  return PRI_asApiErrors[iError];
	} 


      if ((iError > INT_ERROR_OFFSET) && 
	  (iError <= UNSPECIFIED_ERROR))
	{
	  return PRI_asIntErrors[iError-INT_ERROR_OFFSET-1];		    
	}

      return PRI_asIntErrors[IN_PROGRESS_ERROR];

    }

    static String[] PRI_asApiErrors = new String[NUM_API_ERRORS]
	  {
	    "no error",
	    "os error",
	    "tbl error",
	    "mnm error",
	    "misc error",
	    "<>",
	    "bad input",
	    "no data",
	    "already exists",
	    "in use",
	    "in progress",
	    "no handle",
	    "output inhibited",
	    "permission error",
	    "unknown request",
	    "<>",
	    "<>",
	    "ignored",
	    "<>",
	    "<>",
	    "<>",
	    "<>",
	    "<>",
	    "minor error",
	    "environment error",
	    "<>",
	    "<>",
	    "<>",
	    "<>",
	    "<>",
	    "<>",
	    "state error"
	      };

    static String[] PRI_asIntErrors = new String[NUM_INT_ERRORS]
	  {
	    "io error",
	    "authentication error",
	    "security error",
	    "create error",
	    "message too big",
	    "address parse error",
	    "bad response error",
	    "synchronization error",
	    "runtime error",
	    "internal error",
	    "unspecified error"
	      };

  }
}
