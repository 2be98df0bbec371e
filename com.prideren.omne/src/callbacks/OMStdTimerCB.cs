using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Base class for timer callbacks.<br>
/// </summary>
public class OMStdTimerCB : OMStdCB,OMTimerCallback
{
    /// <summary>
    /// Default constructor.<br>
    /// -Set the callback type accordingly.<br>
    /// </summary>
    public OMStdTimerCB()
    {
        OMsetType (OMTags.TIMER_CALLBACK);
    }


    /// <summary>
    /// Called on each timer tick; does nothing by default.<br>
    /// </summary>
    public virtual void OMcall (String sDeviceName, Object oContext)
    {

    }
}
}
