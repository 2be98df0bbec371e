using System;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Enable channel task throttling.
	/// <p>
	/// Causes the OmneChannel to break a larger than max message into 
	/// smaller ones before sending and also to break up mult-buffer reads
	/// after receive complete buffer message.
	/// </p>
	/// @omdb enable_channel_throttling
	/// @omnm enable_channel_throttling Msg#enable_channel_throttling:Enable channel task throttling
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME. Name the address.
	/// @omnmparam BUFFER_LOGICAL_MAX_LEN Req MNM_BUFFER_LOGICAL_MAX_LEN.  Length to use when throttling.
	/// </summary>
    public class enable_channel_throttling : OMPage
    {
        /// <summary>
		/// Constructor.
        /// </summary>
        public enable_channel_throttling()
        {
            OMsetHelp("MNM_OMNECHANNEL_NAME 1 data MNM_BUFFER_LOGICAL_MAX_LEN 1 data\n");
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
			string sMaxSize = getParam(oReadNM, OMMsgDef.MNM_BUFFER_LOGICAL_MAX_LEN);
			oObj = oVerse.OMfetchObject(omneChannelName + ":OmneChannel");
			if(oObj == null)
			{
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "enable_channel_throttling");
			}
            try
            {
                oChannel = (OmneChannel) oObj;
			}
            catch (InvalidCastException)
            {
				throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "enable_channel_throttling");
			}
			long maxSize;
			try
			{
				maxSize = Convert.ToInt64(sMaxSize);
			}
            catch (FormatException)
            {
                throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "enable_channel_throttling");
            }
			oChannel.enableThrottling(maxSize);
		}
	}
}
