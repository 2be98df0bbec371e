using System;

namespace com.prideren.omne.om
{
/// <summary>
/// Called on each tick of a timer device.<br>
/// </summary>
public interface OMTimerCallback : OMCallback
{
    void OMcall(String sDeviceName, Object oContext);
}
}
