using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{



/// <summary>
/// Schedule a task to dump a message read from a device.<br>
/// </summary>
public class dump_stream_callback : OMStdStreamCB
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public dump_stream_callback()
    {
    }

    /// <summary>
    /// Change the OMStreamCallback method to dump every
    /// entry of each message received.<br>
    /// </summary>
    public override void OMcall(string sDeviceName, OMMessage oReadMsg,
                               Object oContext)
    {
        OMNM oNm = new OMNM (oReadMsg);

        bool bNextMsg = oNm.OMfirst();
        while (bNextMsg)
        {
            oNm.OMdump();
            bNextMsg = oNm.OMnext();
        }
    }
}

}
