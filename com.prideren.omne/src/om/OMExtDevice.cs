/*
 * Runs a device whose open, close and run work goes to three overridable hooks that take the
 * external parameter string; the hooks do nothing here. initExtDevice stores the lock and
 * parameter, then starts a named thread on Run. That thread's OMrun calls OMrunExternal while the
 * device may run and is enabled. doOpen and doClose move the shared OMExtDeviceInfo through
 * numeric states, call its finish-open or start-close callback around the hooks, and publish or
 * clear this device on it.
 */
using System;
using System.Threading;

namespace com.prideren.omne.om
{
  public class OMExtDevice : OMDevice
  {
    protected internal String PRO_sExtParam;

    public OMExtDevice () : base ()
    {

    }



    public virtual void OMopenExternal (String sExtParam)
    {
    }

    public virtual void OMrunExternal (String sExtParam)
    {
    }

    public virtual void OMcloseExternal (String sExtParam)
    {
    }

    protected override void doOpen ()
    {
      OMExtDeviceInfo oInfo = (OMExtDeviceInfo)OMgetDeviceInfo ();

      if (oInfo != null)
	{
	  // State 3 is set before any hook runs; both failure paths below reset it to 2 and signal the
	  // lock before throwing.
	  oInfo.OMsetState (3);

	  PRO_oEx = null;
	  try
	    {
	      OMopenExternal (oInfo.OMgetExtParam ());
	    }
	  catch (OMException oEx)
	    {
	      PRO_oEx = oEx;
	    }
	  catch (Exception oEx)
	    {
	      PRO_oEx = OMErrors.OMcreate (OMErrors.RUNTIME_ERROR, this,
					"Exception : " + oEx);
	    }
	  finally
	    {

	      if (PRO_oEx != null)
		{
		  oInfo.OMsetState (2);          
		  doSignal ();
		  // The thrown exception is a fresh CREATE_ERROR; the original failure stays in PRO_oEx.
		  throw OMErrors.OMcreate (OMErrors.CREATE_ERROR, this, "doOpen");
		}
	    }

	  String sName = oInfo.OMgetDeviceName ();

	  OMOpenCloseCallback oCall = oInfo.OMgetFinishOpen ();
	  PRO_oEx = null;


	  if (oCall != null)
	    {
	      try
		{
      
		  oCall.OMcall (sName, oInfo.OMgetContext ());
		}
	      catch (OMException oEx)
		{
		  PRO_oEx = oEx;
		}
	      catch (Exception oEx)
		{
		  PRO_oEx = OMErrors.OMcreate (OMErrors.RUNTIME_ERROR, this, 
					    "Exception : " + oEx);
		}
	      finally
		{

		  if (PRO_oEx != null)
		    {
		      oInfo.OMsetState (2);          
		      doSignal ();		    
		      throw OMErrors.OMcreate (OMErrors.CREATE_ERROR, this, "doOpen");
		    }
		}
	    }
      
	  // Reached only when both the hook and any finish-open callback succeeded; the open count
	  // rises and the state becomes 5.
	  oInfo.OMsetDevice (this);
	  oInfo.OMsetDeviceMeters (OMgetDeviceMeters ());
	  oInfo.OMsetStatus (OMgetStatus ());
	  oInfo.OMincOpenCount ();	  
	  oInfo.OMsetState (5);
	}          
    }

    protected override void doClose ()
    {
      OMExtDeviceInfo oInfo;
      OMOpenCloseCallback oCall;
      String sName;
      bool bErr = false; 
      OMException oExEx = null;
      
      if ((oInfo = (OMExtDeviceInfo)OMgetDeviceInfo ()) != null)
	{
	  oInfo.OMsetState (7);
	  sName = oInfo.OMgetDeviceName ();
    
	  if ((oCall = oInfo.OMgetStartClose ())!=null) 
	    {
	      try
		{
		  oCall.OMcall (sName, oInfo.OMgetContext ());
		}
	      catch(OMException oEx)
		{
		  bErr = true;
		  oExEx = oEx;
		}
	      catch (Exception oEx)
		{
		  bErr = true;
		  oExEx = OMErrors.OMcreate (OMErrors.RUNTIME_ERROR, this, 
					  "Exception : " + oEx);
		}	      
	    }
	  
	  // Close runs even when the start-close callback failed; if both fail, the later error
	  // replaces the earlier one in oExEx.
	  try
	    {
	      OMcloseExternal (oInfo.OMgetExtParam ());
	    }
	  catch (OMException oEx)
	    {
	      bErr = true;
	      oExEx = oEx;
	    }
	  catch (Exception oEx)
	    {
	      bErr = true;
	      oExEx = OMErrors.OMcreate (OMErrors.RUNTIME_ERROR, this, 
					 "Exception : " + oEx);
	    }


	  oInfo.OMincCloseCount ();
	  oInfo.OMsetDevice (null);
	  oInfo.OMsetDeviceMeters (null);

	  oInfo.OMsetState (2);
	}
 
      // Runs even when no device info exists. A recorded close error takes priority over an enable
      // error, and the finally block rethrows it even when enable succeeds.
      try
	{
	  if (!PRO_oStatus.OMisEnabled ())
	    {
	      enable ();
	    }
	}
      catch (OMException oEx)
	{
	  if (bErr) 
	    {
	      throw oExEx;
	    }
	  else 
	    {
	      throw oEx;
	    }
	}
      finally
	{
	  if (bErr) 
	    {	
	      throw oExEx;
	    }
	}
    }

    protected override void doSignal ()
    {
      if (PRO_oLock != null)
	{
	  PRO_oLock.OMsignal (0, 
			      1, 
			      true);
	}
    }   
  
    public override void OMrun ()
    {

      try
	{
	  if (!PRO_bOkToRun)
	    {
	      PRO_oStatus.OMsetDisable ();
	      return;
	    }

	  if (!PRO_bEnabled)
	    {	  
	      return;
	    }   

	  OMrunExternal (PRO_sExtParam);
	}
      catch (Exception oEx)
	{
	  // Exceptions are logged only while the device may still run; otherwise they are dropped.
	  if (PRO_bOkToRun)
	    {
	      OMMisc.OMlog (this + "(" + OMgetDeviceName() + ") : " + oEx);
	    }
	}
    }

    protected internal virtual void initExtDevice (String sName, OMRendezvous oLock, ThreadPriority iPriority)
    {
      PRO_oLock = oLock;
      // Read once here, so later changes to the info's parameter do not reach OMrun. The device
      // info must be an OMExtDeviceInfo or the cast throws.
      PRO_sExtParam = ((OMExtDeviceInfo)OMgetDeviceInfo ()).OMgetExtParam ();


			PRO_oThread = new System.Threading.Thread (new ThreadStart (this.Run));
			PRO_oThread.Name = sName;
			OMMisc.OMgetProcGroup ().Add (PRO_oThread);
			PRO_oThread.Priority = iPriority;
			PRO_oThread.Start ();
    }
  }  
}
