using System;

namespace com.prideren.omne.om
{
/// <summary>
/// Told before and after a device's state change is handled.<br>
/// </summary>
public interface OMNotifier
{
    void OMpreNotify(String sDeviceName);
    void OMpostNotify(String sDeviceName);
}
}
