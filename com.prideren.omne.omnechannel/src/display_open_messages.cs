using System;
using System.Collections;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Write all open messages.
	/// <p>
	/// Displays all saved open messages.
	/// </p>
	/// @omdb display_open_messages
	/// @omnm display_open_messages Msg#display_open_messages:Display open messages
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// </summary>
    public class display_open_messages : OMPage
    {
        /// <summary>
		/// Constructor.
        /// </summary>
        public display_open_messages()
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
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "display_open_messages");
			}
            try
            {
                oChannel = (OmneChannel) oObj;
			}
            catch (InvalidCastException)
            {
				throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "display_open_messages");
			}
			IList list = oChannel.getOpenMsgList();
            int numList = list.Count;
			for(int i=0; i<numList; i++)
				oWriteMsg.OMappendMsg((OMMessage)list[i]);
		}
	}
}
