using System;

namespace com.prideren.omne.om
{
/// <summary>
/// Marker interface of all OMNE callbacks.<br>
/// </summary>
public interface OMCallback
{
}
}
