/*
 * Page that sets a channel's encoder by name. It reads the channel and enc_name parameters and
 * fetches the object stored in the verse under the channel name plus ":OmneChannel". It then calls
 * setEnc with the encoder name.
 */
using System;

using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	public class set_channel_enc:OMPage
	{
		public set_channel_enc()
		{
			OMsetHelp("MNM_OMNECHANNEL_NAME 1 data"
				+ " "
				+ "MNM_ENC_NAME 1 data" + '\n');
		}

		public override void OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			System.String sChannel = getParam(oReadNM, OMReqPrc_Fields.channel);
			System.String sEncName = getParam(oReadNM, OMReqPrc_Fields.enc_name);

			System.Object oChannel = oVerse.OMfetchObject(sChannel + ":OmneChannel");

			// No object gives page_param_bad, and an object of another type gives page_param_type.
			if (oChannel == null)
				throw OMErrors.OMcreate(OMErrors.page_param_bad, this, "set_channel_enc");

			OmneChannel pChannel;
			try
			{
				pChannel = (OmneChannel) oChannel;
			}
			catch (System.InvalidCastException)
			{
				throw OMErrors.OMcreate(OMErrors.page_param_type, this, "set_channel_enc");
			}
			pChannel.setEnc(sEncName);
		}
	}
}
