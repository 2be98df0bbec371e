using System;

namespace com.prideren.omne.om
{
public class OMInputDevice : OMDevice
{
    public override void OMrun() { }
}
}
