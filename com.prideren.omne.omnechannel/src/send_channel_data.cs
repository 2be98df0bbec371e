/*
 * Page that sends text on a named channel. The channel object is fetched from the verse under the
 * channel name plus ":OmneChannel", and a missing or wrongly typed object fails the page.
 */
using System;

using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	public class send_channel_data:OMPage
	{
		public send_channel_data()
		{
			OMsetHelp("MNM_OMNECHANNEL_NAME 1 data"
				+ " "
				+ "MNM_TEXT 1 data" + '\n');
		}

		public override void OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			System.String sChannel = getParam(oReadNM, OMReqPrc_Fields.channel);
			System.Object oChannel = oVerse.OMfetchObject(sChannel + ":OmneChannel");

			if (oChannel == null)
				throw OMErrors.OMcreate(OMErrors.page_param_bad, this, "send_channel_data");

			OmneChannel pChannel;
			try
			{
				pChannel = (OmneChannel) oChannel;
			}
			catch (System.InvalidCastException)
			{
				throw OMErrors.OMcreate(OMErrors.page_param_type, this, "send_channel_data");
			}

			System.String sMessage = getParam(oReadNM, OMReqPrc_Fields.text);

			OMNM oMsg;
			// OMMisc.OMtoBytes turns the text into bytes, and the OMNM is constructed from them,
			// so the text supplies the raw bytes of the message sent.
			OMByteBuffer oBuf = new OMByteBuffer(OMMisc.OMtoBytes(sMessage));
			oMsg = new OMNM(oBuf);
			
			pChannel.sendMsg(oMsg);
		}
	}
}
