using System;
using System.Text;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Information about an OmneChannel.
	/// <p>
	/// Create a display of current OmneChannel values.
	/// </p>
	/// @omdb display_channel_info
	/// @omnm display_channel_info Msg#display_channel_info:Display channel info
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// </summary>
    public class display_channel_info : OMPage
    {
        /// <summary>
		/// Constructor.
        /// </summary>
        public display_channel_info()
        {
            OMsetHelp("MNM_OMNECHANNEL_NAME 1 data\n");
        }
		/// <summary>
		/// Displays information about channel.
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
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "display_channel_info");
			}
            try
            {
                oChannel = (OmneChannel)oObj;
			}
            catch (InvalidCastException)
            {
				throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "display_channel_info");
			}
			
			OMNM oOn = new OMNM();
			StringBuilder sb = new StringBuilder();
			oChannel.dump(sb);
			oOn.OMaddData(OMMsgDef.MNM_OMLIST, sb.ToString());
			oWriteMsg.OMappendMsg(oOn.OMwriteMsg());
		}
	}
}
