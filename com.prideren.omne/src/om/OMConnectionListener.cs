using System;

namespace com.prideren.omne.om
{
/// <summary>
/// Told of each change of a connection's status.<br>
/// </summary>
public interface OMConnectionListener
{
    void statusChange(OMConnectionEvent oEvent);
}
}
