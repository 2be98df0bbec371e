using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{


/// <summary>
/// Contains a server stream name as its context and performs
/// the necessary actions to register it with the configured OMVerse.<br>
/// </summary>
public class connector_callback : OMStdCnnctrCB
    {
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public connector_callback()
    {
    }


    /// <summary>
    /// Add the incoming server to this configured verse.<br>
    /// -Get information on device for which
    ///  this callback has been called.<br>
    /// -If no information about device name found then <br>
    ///   + Throw exception (OMErrors.INVALID_ARGUMENT).<br>
    /// -If the device is not a connector in OPENSERVERNEW state then <br>
    ///   + Throw exception (OMErrors.NULL_INPUT).<br>
    /// </summary>
    public override void OMcall (String sDeviceName, OMServerStream oServer,
                                Object oContext)
    {
        OMDeviceInfo oDevInfo;

        if ((oDevInfo = PRO_oVerse.OMgetDeviceInState (
                               sDeviceName,
                               OMTags.MASK_CONNECTOR,
                               3,
                               false)) == null)
            throw OMErrors.OMcreate (
                       OMErrors.INVALID_ARGUMENT, this, "OMcall");

        if (oDevInfo.OMgetState () != OMTags.STATE_OPENSERVERNEW)
            throw OMErrors.OMcreate (OMErrors.NULL_INPUT,
                                    this, "OMcall");

        OMConnectorInfo oCnnctrInfo = (OMConnectorInfo)oDevInfo;
        if (oCnnctrInfo.OMgetBroadcastFlag())
        {
            PRO_oVerse.OMaddBroadcastServer (
                oServer.OMgetName(),
                sDeviceName,
                PRO_sStreamEnc,
                "callbacks_encyclopaedia",
                PRO_sStreamCB, oContext,
                OMTags.ADMIN_PRIORITY);
        }
        else
        {
            PRO_oVerse.OMaddServer (oServer.OMgetName(),
                                    sDeviceName,
                                    PRO_sStreamEnc,
                                    "callbacks_encyclopaedia",
                                    PRO_sStreamCB, oContext,
                                    OMTags.ADMIN_PRIORITY);
        }
        try
        {
            PRO_oVerse.OMopenServer (oServer.OMgetName(), oServer);
            PRO_oVerse.OMenableOutput (oServer.OMgetName());
            PRO_oVerse.OMenableInput (oServer.OMgetName());
        }
        catch (OMException oExc)
        {
            OMMisc.OMlog(sDeviceName + " failed to open server " +
                         oServer.OMgetName() + ".\n" + oExc);
        }
    }
}
}
