/*
 * Builds an OMStream over either a ready reader or writer, or a file opened by name. The first two
 * constructors wrap the given stream. The third opens the file in mode 1 (read) or 2 (write) and
 * turns .NET file errors into OM error codes. The finalizer closes any input or output stream
 * still held.
 */
using System;
using System.IO;

namespace com.prideren.omne.om
{
  public class OMFileStream : OMStream
  {
    /// <summary>Modes of OMFileStream(int, String, String).</summary>
    public const int INPUT = 1;
    public const int OUTPUT = 2;

    protected internal String PRO_sFileName = null;

    public OMFileStream(String sName, StreamReader oInput)		        
    {
      if (oInput == null || sName == null)
	{
	  throw OMErrors.OMcreate (OMErrors.NO_HANDLE_ERROR, this, "OMFileStream");
	} 

      OMsetName (sName);	  
      initOMRawStream (oInput);
    }


    public OMFileStream(String sName, StreamWriter oOutput)		        
    {

      if (oOutput == null || sName == null)
	{
	  throw OMErrors.OMcreate (OMErrors.NO_HANDLE_ERROR, this, "OMFileStream");
	} 
      OMsetName (sName);	  
      initOMRawStream (oOutput);
    }


    public OMFileStream(int iType, String sFileName, String sName)
    {
      if (sFileName == null || sName == null)
	{
	  throw OMErrors.OMcreate (OMErrors.NO_HANDLE_ERROR, this, "OMFileStream");
	} 

	try
	  {
	    switch (iType)
	      {
	      case 1:
		{
		  // Read mode lets other readers share the file but not writers.
		  initOMRawStream (new StreamReader (new FileStream (sFileName, 
								     FileMode.Open, 
								     FileAccess.Read, 
								     FileShare.Read)));
		  break;
		}

	      case 2:
		{
		  // Write mode creates the file or truncates an existing one.
		  initOMRawStream (new StreamWriter (new FileStream (sFileName, 
								     FileMode.Create, 
								     FileAccess.Write, 
								     FileShare.Write)));
      		  break;
		}

	      default:
		// This OMException is not one of the types caught below, so it leaves as BAD_INPUT_ERROR.
		throw OMErrors.OMcreate (OMErrors.BAD_INPUT_ERROR, this, "OMFileStream");
	      } // switch
	    // Set only after a stream opened, so it stays null when opening fails.
	    PRO_sFileName = sFileName;
	  }
	catch (ArgumentException)
	  {
	    throw OMErrors.OMcreate (OMErrors.NO_DATA_ERROR, this, "OMFileStream");
	  } 
	catch (FileNotFoundException)
	  {
	    // FileNotFoundException is caught before IOException, its base type, so a missing file
	    // gives OS_ERROR rather than IO_ERROR.
	    throw OMErrors.OMcreate (OMErrors.OS_ERROR, this, "OMFileStream");
	  } 
	catch (IOException)
	  {
	    throw OMErrors.OMcreate (OMErrors.IO_ERROR, this, "OMFileStream");
	  } 
	catch (System.Security.SecurityException)
	  {
	    throw OMErrors.OMcreate (OMErrors.SECURITY_ERROR, this, "OMFileStream");
	  } 
	catch (UnauthorizedAccessException)
	  {
	    throw OMErrors.OMcreate (OMErrors.AUTHENTICATION_ERROR, this, "OMFileStream");
	  } 
 
	OMsetName (sName);	  
    }

    public virtual String OMgetFileName()
    {
      return PRO_sFileName;
    }

    ~OMFileStream ()
    {
      // Close errors are swallowed so the finalizer never throws.
      if (PRO_oIn != null)
	{
	  try 
	    {
	      OMcloseInputStream ();
	    }
	  catch (Exception)  {};
	}

      if (PRO_oOut != null)
	{			    
	  try 
	    {
	      OMcloseOutputStream ();
	    }
	  catch (Exception) {};
	}
    }

  }
}
