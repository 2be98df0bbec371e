/*
 * Page that resets the meters of the channel stored in the verse under the channel name plus
 * ":OmneChannel". A missing or wrongly typed object fails with page_param_bad or page_param_type
 * before anything is reset.
 */
using System;
using System.Text;

using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	public class reset_channel_meters:OMPage
	{
		public reset_channel_meters()
		{
			OMsetHelp("MNM_OMNECHANNEL_NAME 1 data" + '\n');
		}

		public override void OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			System.String sChannel = getParam(oReadNM, OMReqPrc_Fields.channel);
			System.Object oChannel = oVerse.OMfetchObject(sChannel + ":OmneChannel");

			if (oChannel == null)
				throw OMErrors.OMcreate(OMErrors.page_param_bad, this, "reset_channel_meters");

			OmneChannel pChannel;
			try
			{
				pChannel = (OmneChannel) oChannel;
			}
			catch (System.InvalidCastException)
			{
				throw OMErrors.OMcreate(OMErrors.page_param_type, this, "reset_channel_meters");
			}

			pChannel.resetMeters();

			// Only english requests get a confirmation: channel "c1" yields "Meters for channel c1
			// have been reset." and a newline. Other languages produce no output.
			if (String.CompareOrdinal(sLang, "english") == 0)
			{
				OMNM oNM = new OMNM();
				StringBuilder sBuf = new StringBuilder();
				sBuf.Append("Meters for channel " + sChannel + " have been reset." + '\n');
				oNM.OMaddData(OMReqPrc_Fields.text, sBuf.ToString());
			
				// The message is serialised and appended to the page output.
				oWriteMsg.OMappendMsg(oNM.OMwriteMsg());
			}
		}
	}
}
