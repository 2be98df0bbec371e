using System;

namespace com.prideren.omne.om
{
/// <summary>
/// Told by an Observable of its changes.<br>
/// </summary>
public interface Observer
{
    void update(Observable o, Object arg);
}
}
