using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Schedule a task similiar to a plugin that wants the
/// plugin to continue its open upon completion of the
/// task at hand.<br>
/// </summary>
public class finish_open_client_callback : OMStdOpenCloseCB
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public finish_open_client_callback()
    {
    }


    /// <summary>
    /// Change the OMOpenCloseCallback method to queue the message
    /// to get the output device to continue its open.<br>
    /// </summary>
    public override void OMcall(String sDeviceName, Object oContext)
    {
        PRO_oVerse.OMqueueMessage(sDeviceName,
                                 OMMisc.OMcreateDeviceInfoRequest (PRO_oVerse,
        sDeviceName));
   }
}
}
