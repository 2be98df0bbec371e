using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Schedule a task to broadcast a message read from a device.<br>
/// </summary>
public class broadcast_stream_callback : OMStdStreamCB
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public broadcast_stream_callback()
    {

    }


    /// <summary>
    /// Change the OMStreamCallback method to broadcast
    /// every message that is received.<br>
    /// </summary>
        public override void OMcall(string sDeviceName, OMMessage oReadMsg,
                                   Object oContext)
        {
                    PRO_oVerse.OMsendBroadcastMessage (oReadMsg);
        }
}
}
