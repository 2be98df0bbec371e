/*
 * Carries two OM error codes and a growing block of error text. The first code marks where a
 * failure began; the last code is overwritten on each later append, which is how OMErrors.OMcreate
 * and OMErrors.OMappend use them. OMaddErrorText only gathers text. The text reaches Message and
 * the public StackTrace field only after OMupdateError runs, so callers append first and update
 * last.
 */
using System;
using System.Text;

namespace com.prideren.omne.om
{
  public class OMException : Exception
  {
    private StringBuilder PRI_sErrorText;
    private int PRI_iLastError;
    private int PRI_iFirstError;
    private string PRI_sMessage;
    /// <summary>
    /// Public field that hides the inherited StackTrace property; a reference typed as Exception
    /// still reads the runtime trace.
    /// </summary>
    public string StackTrace;


    public OMException ()
    {
      PRI_iLastError = OMErrors.NO_ERROR;
      PRI_iFirstError = OMErrors.NO_ERROR;
      PRI_sErrorText = new StringBuilder ();
    }

    public OMException (String sStr)
    {
      PRI_iLastError = OMErrors.NO_ERROR;
      PRI_iFirstError = OMErrors.NO_ERROR;
      PRI_sErrorText = new StringBuilder (sStr);
    }
			
    public OMException (int iError, String sStr) 
    {
      PRI_iLastError = iError;
      PRI_iFirstError = iError;
      PRI_sErrorText = new StringBuilder (sStr);
    }
			
    public virtual void OMsetFirstError(int iError)
    {
      PRI_iFirstError = iError;
    }
			
			
    public virtual int OMgetFirstError()
    {
      return PRI_iFirstError;
    }
			
			
    public virtual void OMsetLastError(int iError)
    {
      PRI_iLastError = iError;
    }
			
			
    public virtual int OMgetLastError()
    {
      return PRI_iLastError;
    }
			
			
    public virtual String OMgetErrorText()
    {
      return PRI_sErrorText.ToString();
    }
			
			
    public virtual void OMaddErrorText(String sStr)
    {
      PRI_sErrorText.Append(sStr);
    }
			
			
    public virtual void OMupdateError()
    {
      StackTrace = PRI_sMessage = Source + "\n" + OMgetErrorText();
    }

    public override String Message
    {
      // Falls back to the base message until OMupdateError has run.
      get { return PRI_sMessage ?? base.Message; }
    }					

    public override String ToString()
    {
      return Message;
    }
  }
}
