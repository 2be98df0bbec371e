/*
 * Page that detaches one device from a named channel. It reads the channel name and the transport
 * field, fetches the object stored in the verse under the channel name plus ":OmneChannel", and
 * passes the transport name to removeDevice.
 */
using System;

using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	public class remove_channel_transport:OMPage
	{
		public remove_channel_transport()
		{
			OMsetHelp("MNM_OMNECHANNEL_NAME 1 data MNM_DEVICE_NAME 1 data" + '\n');
		}

		public override void OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			System.String sChannel = getParam(oReadNM, OMReqPrc_Fields.channel);
			System.String sTransport = getParam(oReadNM, OMReqPrc_Fields.transport);

			System.Object oChannel = oVerse.OMfetchObject(sChannel + ":OmneChannel");
			// No object gives page_param_bad, and an object of another type gives page_param_type.
			if (oChannel == null)
				throw OMErrors.OMcreate(OMErrors.page_param_bad, this, "remove_channel_transport");
			OmneChannel pChannel;
			try
			{
				pChannel = (OmneChannel) oChannel;
			}
			catch (System.InvalidCastException)
			{
				throw OMErrors.OMcreate(OMErrors.page_param_type, this, "remove_channel_transport");
			}

			pChannel.removeDevice(sTransport);

		}
	}
}
