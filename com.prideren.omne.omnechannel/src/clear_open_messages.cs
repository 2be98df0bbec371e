using System;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Clears the open messages in omnechannel.
	/// <p>
	/// Clears the open messages used during recovery of an
	/// omnechannel.
	/// </p>
	/// @omdb clear_open_messages
	/// @omnm clear_open_messages Msg#clear_open_messages:Clear open messages
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// </summary>
    public class clear_open_messages : OMPage
    {
        /// <summary>
		/// Constructor.
        /// </summary>
        public clear_open_messages()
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
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "clear_open_messages");
			}
            try
            {
                oChannel = (OmneChannel) oObj;
            }
            catch (InvalidCastException)
            {
                throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "clear_open_messages");
            }
			oChannel.clearOpenMsgs();
		}
	}
}
