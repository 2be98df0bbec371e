using System;
using com.prideren.omne.om;
using com.prideren.omne.pages;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Callback of the verse's log timer: on each tick writes to the log
/// the text of the pages that show the logger's and the devices' meters.<br>
/// </summary>
public class log_timer_callback : OMStdTimerCB
{
    /// <summary>
    /// Pages whose english text is logged on each tick.<br>
    /// </summary>
    protected internal OMPage[] PRO_aoPages;

    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public log_timer_callback()
    {
        PRO_aoPages = new OMPage[] { new display_log_info(), new display_device_meters() };
    }

    /// <summary>
    /// Runs each page with no parameters and logs its text
    /// (OMMisc.OMlog).<br>
    /// </summary>
    public override void OMcall(String sDeviceName, Object oContext)
    {
        foreach (OMPage oPage in PRO_aoPages)
        {
            OMMessage oMsg = new OMMessage();

            oPage.OMrunPage(PRO_oVerse, sDeviceName, new OMNM(), oMsg, OMConsts.ENGLISH);
            OMMisc.OMlog(sDeviceName + "\n" + new OMNM(oMsg).OMgetDataString(OMFieldIds.MNM_TEXT, 0));
        }
    }
}
}
