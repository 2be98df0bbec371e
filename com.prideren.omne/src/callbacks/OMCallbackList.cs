using System;
using com.prideren.omne.om;
using com.prideren.omne.pages;

// The callbacks OMNEVerse.setCallBackList registers that have no file
// of their own, one class per callback name.
namespace com.prideren.omne.callbacks
{

/// <summary>
/// NM twin of standard_admin_callback: answers each page request NM
/// read on a device.<br>
/// </summary>
public class standard_admin_nm_callback : OMStdNmCB
{
    public override void OMcall(String sDeviceName, OMNM oReadNM, Object oContext)
    {
        standard_admin_callback oAdmin = new standard_admin_callback();
        String sPage = oReadNM.OMgetDataString(OMFieldIds.MNM_REQUEST, 0);

        oAdmin.OMsetController(PRO_oVerse);
        oAdmin.OMsetPageEnc(PRO_oPageEnc);
        if (sPage != null && sPage.Length != 0)
            oAdmin.OManswer(sDeviceName, sPage, oReadNM);
    }
}

/// <summary>
/// NM twin of silent_stream_callback: takes each NM read and does
/// nothing with it.<br>
/// </summary>
public class silent_nm_callback : OMStdNmCB
{
}

/// <summary>
/// Stream callback that takes each message read and drops it.<br>
/// </summary>
public class null_stream_callback : OMStdStreamCB
{
}

/// <summary>
/// Timer callback of the "device:recover" timers the reaper adds for a
/// broken client (OMReaper.recoverDevices): each tick tries to reopen
/// the client, the timer's related device; once it is open, enables it
/// and removes the timer.<br>
/// </summary>
public class salvager_callback : OMStdTimerCB
{
    public override void OMcall(String sDeviceName, Object oContext)
    {
        String sClient = PRO_oVerse.OMgetDeviceInState(sDeviceName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TIMER, false).OMgetRelatedDevice();

        try
        {
            PRO_oVerse.OMopenClient(sClient);
        }
        catch (OMException)
        {
            return;
        }
        PRO_oVerse.OMenableInput(sClient);
        PRO_oVerse.OMenableOutput(sClient);
        OMMisc.OMlog("The recovery of " + sClient + " has been satisfied.");

        PRO_oVerse.OMdisableTimer(sDeviceName);
        PRO_oVerse.OMcloseTimer(sDeviceName);
        PRO_oVerse.OMremoveTimer(sDeviceName);
    }
}

/// <summary>
/// Timer callback that prints a line on each tick.<br>
/// </summary>
public class print_timer_callback : OMStdTimerCB
{
    public override void OMcall(String sDeviceName, Object oContext)
    {
        Console.Out.WriteLine("Device " + sDeviceName + " ticking...");
    }
}

/// <summary>
/// Timer callback that logs, on each tick, the device counts by state
/// (page display_device_counts).<br>
/// </summary>
public class status_callback : log_timer_callback
{
    public status_callback()
    {
        PRO_aoPages = new OMPage[] { new display_device_counts() };
    }
}

/// <summary>
/// Open/close twin of finish_open_client_callback: when a client
/// starts to close, queues the request that destroys the peer's
/// admin device (OMMisc.OMcreateDestroyRequest).<br>
/// </summary>
public class start_close_client_callback : OMStdOpenCloseCB
{
    public override void OMcall(String sDeviceName, Object oContext)
    {
        PRO_oVerse.OMqueueMessage(sDeviceName, OMMisc.OMcreateDestroyRequest());
    }
}

/// <summary>
/// Open/close callback that fails the open or close with an error.<br>
/// </summary>
public class open_close_error_callback : OMStdOpenCloseCB
{
    public override void OMcall(String sDeviceName, Object oContext)
    {
        throw OMErrors.OMcreate(OMErrors.RUNTIME_ERROR, this, "OMcall");
    }
}

/// <summary>
/// Open/close member of the exception_ callbacks: throws a null
/// pointer exception.<br>
/// </summary>
public class null_pointer_callback : OMStdOpenCloseCB
{
    public override void OMcall(String sDeviceName, Object oContext)
    {
        Console.Out.WriteLine("Device " + sDeviceName + " throwing null pointer exception...");
        throw new System.NullReferenceException();
    }
}

/// <summary>
/// Open/close callback that tells, in the log, that a device
/// opens or closes.<br>
/// </summary>
public class tell_tale_callback : OMStdOpenCloseCB
{
    public override void OMcall(String sDeviceName, Object oContext)
    {
        OMMisc.OMlog("open/close callback for device " + sDeviceName + ".");
    }
}

/// <summary>
/// Stream callback that sends each message read on to the device's
/// related device.<br>
/// </summary>
public class redirect_stream_callback : OMStdStreamCB
{
    public override void OMcall(string sDeviceName, OMMessage oReadMsg, Object oContext)
    {
        PRO_oVerse.OMsendMessage(related(sDeviceName), oReadMsg);
    }

    /// <summary>
    /// The related device of a device.<br>
    /// </summary>
    protected internal virtual String related(String sDeviceName)
    {
        return PRO_oVerse.OMgetDeviceInState(sDeviceName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false).OMgetRelatedDevice();
    }
}

/// <summary>
/// Stream callback that adds each message read to the queue of the
/// device's related queue device.<br>
/// </summary>
public class redirect_queue_callback : redirect_stream_callback
{
    public override void OMcall(string sDeviceName, OMMessage oReadMsg, Object oContext)
    {
        PRO_oVerse.OMaddToQueue(related(sDeviceName), oReadMsg);
    }
}

/// <summary>
/// Stream callback that parses each message read into its NMs and
/// sends each NM on to the device's related device.<br>
/// </summary>
public class parse_and_redirect_callback : redirect_stream_callback
{
    public override void OMcall(string sDeviceName, OMMessage oReadMsg, Object oContext)
    {
        OMNM oNM = new OMNM(oReadMsg);
        String sRelated = related(sDeviceName);

        for (bool bNext = oNM.OMfirst(); bNext; bNext = oNM.OMnext())
            PRO_oVerse.OMsendMessage(sRelated, oNM.OMwriteMsg());
    }
}
}
