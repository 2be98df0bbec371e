using System;
using com.prideren.omne.om;
namespace com.prideren.omne.callbacks
{

/// <summary>
/// Schedule a task similiar to a plugin that will
/// fail the device open.<br>
/// </summary>
public class finish_open_fail_callback : OMStdOpenCloseCB
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public finish_open_fail_callback()
    {
    }


    /// <summary>
    /// Change the OMOpenCloseCallback method so that it queues
    /// an invalid message that will make the device open fail.<br>
    /// </summary>
    public override void OMcall(String sDeviceName, Object oContext)
    {
        OMByteBuffer oByteBuf = new OMByteBuffer (new byte[] { (byte)'X', (byte)'X', (byte)'0', (byte)'0' });

        System.Console.WriteLine(sDeviceName + " entering finish open");
        OMMisc.OMpause(1000);
        PRO_oVerse.OMsendMessage(sDeviceName, new OMMessage(oByteBuf));
        OMMisc.OMpause(1000);
        System.Console.WriteLine(sDeviceName + " exiting finish open");
   }
}

}
