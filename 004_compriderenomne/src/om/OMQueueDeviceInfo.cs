using System;

namespace com.prideren.omne.om
{
public class OMQueueDeviceInfo : OMDeviceInfo
{
}
}
