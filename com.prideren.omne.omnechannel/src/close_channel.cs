using System;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Close the OmneChannel.
	/// <p>
	/// Closing an OmneChannel causes no destructive actions to occur.
	/// </p>
	/// @omdb close_channel
	/// @omnm close_channel Msg#close_channel:Close the channel
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// </summary>
    public class close_channel : OMPage
    {
        /// <summary>
		/// Constructor.
        /// </summary>
        public close_channel()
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
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "close_channel");
			}
            try
            {
                oChannel = (OmneChannel) oObj;
            }
            catch (InvalidCastException)
            {
                throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "close_channel");
            }
			oChannel.closeChannel();
		}
	}
}
