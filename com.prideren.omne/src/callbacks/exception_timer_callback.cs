using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Schedule a task that will throw a null pointer exception.<br>
/// </summary>
public class exception_timer_callback : OMStdTimerCB
{
    /// <summary>
    /// Number of ticks since the last exception.<br>
    /// </summary>
    private int PRI_iCount;


    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public exception_timer_callback()
    {
        PRI_iCount = 0;
    }


    /// <summary>
    /// Change the OMTimerCallback method so that it throws a null
    /// pointer exception on every fourth call.<br>
    /// </summary>
    public override void OMcall(String sDeviceName, Object oContext)
    {
        if (PRI_iCount < 3) {
          Console.Out.WriteLine ("Device " + sDeviceName + " ticking...");
          PRI_iCount++;
        } else {
          PRI_iCount = 0;
          Console.Out.WriteLine ("Device " + sDeviceName +
                                 " throwing null pointer exception...");
          throw new System.NullReferenceException();
        }
    }

}
}
