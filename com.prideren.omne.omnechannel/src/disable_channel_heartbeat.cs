using System;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Disable channel heartbeat. Used to detect a connection is lost 
	/// and which attempts to get a connection if one is lost.
	/// <p>
	/// Causes the channel to cease exchange of connection 
	/// heartbeat messages with the remote OmneChannel.
	/// </p>
	/// @omdb disable_channel_heartbeat
	/// @omnm disable_channel_heartbeat Msg#disable_channel_heartbeat:Disable channel heartbeat
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// </summary>
    public class disable_channel_heartbeat : OMPage
    {
        /// <summary>
		/// Constructor.
        /// </summary>
        public disable_channel_heartbeat()
        {
            OMsetHelp("MNM_OMNECHANNEL_NAME 1 data\n");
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
			oObj = oVerse.OMfetchObject(omneChannelName + ":OmneChannel");
			if(oObj == null)
			{
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "disable_channel_heartbeat");
			}
            try
            {
                oChannel = (OmneChannel) oObj;
            }
            catch (InvalidCastException)
            {
                throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "disable_channel_heartbeat");
            }
			oChannel.disableHeartbeat();
		}
	}
}
