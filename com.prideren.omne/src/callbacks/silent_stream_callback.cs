using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Stream callback of the broadcast output connector's devices:
/// takes each message read and does nothing with it.<br>
/// </summary>
public class silent_stream_callback : OMStdStreamCB
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public silent_stream_callback()
    {
    }

    /// <summary>
    /// Consumes the message read; nothing is done with it.<br>
    /// </summary>
    public override void OMcall(string sDeviceName, OMMessage oReadMsg,
                               Object oContext)
    {
    }
}
}
