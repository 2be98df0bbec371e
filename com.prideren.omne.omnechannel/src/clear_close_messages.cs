using System;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Clears the close messages of omnechannel.
	/// <p> 
	/// Clears the close messages used during recovery of an omnechannel.
	/// Calling this also changes the recover frequency to 0.  When recover
	/// frequency is 0, no recovery actually takes place.  
	/// To turn recovery back on call ChangeChannelRecoverFrequency with 
	/// a valid value > 0.
	/// </p>
	/// @omdb clear_close_messages
	/// @omnm clear_close_messages Msg#clear_close_messages:Clear close messages
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// </summary>
    public class clear_close_messages : OMPage
    {
        /// <summary>
		/// Constructor.
        /// </summary>
        public clear_close_messages()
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
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "clear_close_messages");
			}
            try
            {
                oChannel = (OmneChannel) oObj;
            }
            catch (InvalidCastException)
            {
                throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "clear_close_messages");
            }
			oChannel.clearCloseMsgs();
		}
	}
}
