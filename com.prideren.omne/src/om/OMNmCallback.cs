using System;

namespace com.prideren.omne.om
{
/// <summary>
/// Called with each named message read.<br>
/// </summary>
public interface OMNmCallback
{
    void OMcall(String sDeviceName, OMNM oReadNm, Object oContext);
}
}
