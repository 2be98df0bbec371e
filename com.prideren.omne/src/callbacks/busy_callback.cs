using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Schedule a task to simulate building a busy device.<br>
/// </summary>
public class busy_callback : OMStdTimerCB
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
     public busy_callback()
    {
    }


    /// <summary>
    /// Change the OMTimerCallback method to wait for 30 seconds
    /// when the device is busy.<br>
    /// </summary>
    public  override void OMcall (String sDeviceName, Object oContext)
    {
        string msg;
        String sDelay = OMMisc.OMgetEnv ("OMNE_DELAY");
        double dDelay;

        // get delay time, if not specified, set to 30 by default
        if (sDelay == null || sDelay.Length == 0)
            dDelay = 30; // seconds
        else
            dDelay = Double.Parse (sDelay);

        msg = " busy callback for device " + sDeviceName
            + " pausing for  " + dDelay + " seconds...";
        Console.Out.WriteLine (msg);
        OMMisc.OMpause ((long)(dDelay * 1000));
        msg = " busy callback for device " + sDeviceName
            + " finished service iteration.";
        Console.Out.WriteLine (msg);
    }
}
}
