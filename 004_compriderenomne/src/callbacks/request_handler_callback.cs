using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{
public class request_handler_callback : OMStdStreamCB
{
}
}
