using System;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Add a new outbound entry.
	/// <p>
	/// Adds an addtional transport to connect to a remote OmneChannel.
	/// The transport must be setup in COMM_DEVICE already.
	/// </p>
	/// @omdb add_channel_transport
	/// @omnm add_channel_transport Msg#add_channel_transport:Add a channel transport
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// @omnmparam DEVICE_NAME Req MNM_DEVICE_NAME.  Network device of channel destination.
	/// </summary>
    public class add_channel_transport : OMPage
    {
        /// <summary>
		/// Constructor.
        /// </summary>
        public add_channel_transport()
        {
            OMsetHelp("MNM_OMNECHANNEL_NAME 1 data MNM_DEVICE_NAME 1 data\n");
        }
        /// <summary>
		/// Execute page.
        /// </summary>
        /// <param name="oVerse">A reference to an OMNEVerse.</param>
        /// <param name="sDeviceName">Name of device client is connected on.</param>
        /// <param name="oReadNM">Input network message.</param>
        /// <param name="oWriteMsg">Output messages.</param>
        /// <param name="sLang">Language.</param> 
        public override void OMrunPage(OMNEVerse oVerse, String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, String sLang)
        {
			OmneChannel oChannel;
			object oObj;
			string omneChannelName = getParam(oReadNM, OMMsgDef.MNM_OMNECHANNEL_NAME);
			string transportName = getParam(oReadNM, OMMsgDef.MNM_DEVICE_NAME);
			oObj = oVerse.OMfetchObject(omneChannelName + ":OmneChannel");
			if(oObj == null)
			{
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "add_channel_transport");
			}
            try
            {
                oChannel = (OmneChannel) oObj;
			}
            catch (InvalidCastException)
            {
				throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "add_channel_transport");
			}
			oChannel.addDevice(transportName);
		}
	}
}
