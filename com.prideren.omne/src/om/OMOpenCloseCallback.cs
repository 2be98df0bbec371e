using System;

namespace com.prideren.omne.om
{
/// <summary>
/// Called when a device finishes opening or starts closing.<br>
/// </summary>
public interface OMOpenCloseCallback : OMCallback
{
    void OMcall(String sDeviceName, Object oContext);
}
}
