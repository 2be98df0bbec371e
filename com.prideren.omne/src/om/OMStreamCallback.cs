using System;

namespace com.prideren.omne.om
{
/// <summary>
/// Called with each message read on a stream device.<br>
/// </summary>
public interface OMStreamCallback : OMCallback
{
    void OMcall(String sDeviceName, OMMessage oMsg, Object oContext);
}
}
