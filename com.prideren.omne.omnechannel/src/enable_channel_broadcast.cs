using System;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Enables channel broadcast.
	/// <p>
	/// Causes the OmneChannel to connect with it's client
	/// and automatically broadcast transaction messages (inserted into history)
	/// received from the remote server.  These will go to all clients
	/// connected to this OmneChannel.
	/// </p>
	/// @omdb enable_channel_broadcast
	/// @omnm enable_channel_broadcast Msg#enable_channel_broadcast:Enable channel broadcast
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// </summary>
    public class enable_channel_broadcast : OMPage
    {
        /// <summary>
		/// Constructor.
        /// </summary>
        public enable_channel_broadcast()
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
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "enable_channel_broadcast");
			}
            try
            {
                oChannel = (OmneChannel) oObj;
			}
            catch (InvalidCastException)
            {
				throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "enable_channel_broadcast");
			}
			oChannel.enableBroadcast();
		}
	}
}
