using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Schedule a task to simulate a long delay during open.<br>
/// </summary>
public class delay_callback : OMStdOpenCloseCB
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public delay_callback()
    {

    }

    /// <summary>
    /// Change the OMOpenCloseCallback method to call a sleep
    /// for 30 seconds to simulate a long delay.<br>
    /// </summary>
    public override void OMcall (String sDeviceName,
                                Object oContext)
    {
        String sMsg;
        string sDelay = OMMisc.OMgetEnv ("OMNE_DELAY");
        double dDelay;

        // get delay time, if not specified, set to 30 by default
        if (sDelay == null || sDelay.Length == 0)
            dDelay = 30; // seconds
        else
            dDelay = Double.Parse (sDelay);

        sMsg = " open/close callback for device " + sDeviceName
            + " delaying for  " + dDelay + " seconds...";
        Console.Out.WriteLine (sMsg);
        OMMisc.OMlog(sMsg);
        OMMisc.OMpause ((long)(dDelay * 1000));
        sMsg = " open/close callback for device " + sDeviceName
            + " finished.";
        Console.Out.WriteLine (sMsg);
        OMMisc.OMlog(sMsg);
    }
}

}
