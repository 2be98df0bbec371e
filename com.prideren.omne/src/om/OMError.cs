using System;

namespace com.prideren.omne.om
{
  /// <summary>
  /// Error names of the message, list, stream and logger classes.<br>
  /// Each is the OMErrors code of the same meaning.
  /// </summary>
  public class OMError
  {
    // null argument
    public const int ErrBAD_ARG			  = OMErrors.NO_HANDLE_ERROR;
    public const int NULL_PARAMETERS		  = OMErrors.NO_HANDLE_ERROR;
    public const int OM_NULL_POINTER		  = OMErrors.NO_HANDLE_ERROR;

    // bad parameter
    public const int ErrBAD_PARAM		  = OMErrors.BAD_INPUT_ERROR;
    public const int ErrBAD_FIELD		  = OMErrors.BAD_INPUT_ERROR;
    public const int INVALID_INDEX		  = OMErrors.BAD_INPUT_ERROR;
    public const int OM_INVALID_OP		  = OMErrors.BAD_INPUT_ERROR;

    // nothing there
    public const int ErrBAD_BUFFER		  = OMErrors.NO_DATA_ERROR;
    public const int INVALID_KEY		  = OMErrors.NO_DATA_ERROR;

    public const int ErrBUF_APPEND		  = OMErrors.MNM_ERROR;
    public const int ErrMSG_TOO_BIG		  = OMErrors.MSG_TOO_BIG_ERROR;
    public const int OM_INVALID_BUFSIZE		  = OMErrors.MSG_TOO_BIG_ERROR;

    // connect failed (OMResolver tries the next broker on 1)
    public const int OM_GIVEUP_CONNECT		  = OMErrors.OS_ERROR;
    public const int OM_INSTR_FAILED		  = OMErrors.IO_ERROR;
    public const int OM_INSTR_EXHAUST		  = OMErrors.IO_ERROR;
    public const int OM_AUTH_FAILED		  = OMErrors.AUTHENTICATION_ERROR;
    public const int OM_NETWORK_SECURITY	  = OMErrors.SECURITY_ERROR;

    // logger
    public const int BAD_LOG			  = OMErrors.ENVIRONMENT_ERROR;
    public const int CANT_START_LOGGER		  = OMErrors.CREATE_ERROR;
    public const int OS_WRITE_FAILED		  = OMErrors.OS_ERROR;
    public const int DENY_WRITE_ACCESS		  = OMErrors.PERMISSION_ERROR;
    public const int LOG_CLOSED			  = OMErrors.ALREADY_EXISTS_ERROR;
  }
}
