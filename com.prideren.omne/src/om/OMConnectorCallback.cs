using System;

namespace com.prideren.omne.om
{
/// <summary>
/// Called with each connection a connector accepts.<br>
/// </summary>
public interface OMConnectorCallback : OMCallback
{
    void OMcall(String sDeviceName, OMServerStream oServer, Object oContext);
}
}
