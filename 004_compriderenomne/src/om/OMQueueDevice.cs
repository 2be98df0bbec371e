using System;

namespace com.prideren.omne.om
{
public class OMQueueDevice : OMDevice
{
    public override void OMrun() { }
}
}
