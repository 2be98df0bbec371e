using System;
using System.Diagnostics;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Schedule a task to call the garbage collector.<br>
/// </summary>
public class call_collector_callback : OMStdTimerCB
{
    /// <summary>
    /// Default constructor.<br>
    /// </summary>
    public call_collector_callback()
    {
    }


    /// <summary>
    /// Change the OMTimerCallback method to call the garbage
    /// collector.<br>
    /// </summary>
    public override void OMcall(String sDeviceName, Object oContext)
    {
        Process oProcess;

        oProcess = Process.GetCurrentProcess();
        System.GC.Collect();
    }
}

}
