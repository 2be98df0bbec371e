/*
 * Page that sets the heartbeat request of a named channel. It reads the channel name, then reads
 * the request field with an extra argument of 1. It fetches the object stored in the verse under
 * the channel name plus ":OmneChannel" and passes the request text to setHeartbeatRq.
 */
using System;

using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	public class set_heartbeat_request:OMPage
	{
		public set_heartbeat_request()
		{
			OMsetHelp("MNM_OMNECHANNEL_NAME 1 data"
				+ " "
				+ "MNM_REQUEST 1 data" + '\n');
		}

		public override void OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			System.String sChannel = getParam(oReadNM, OMReqPrc_Fields.channel);
			System.String sHeartbeat = getParam(oReadNM, OMReqPrc_Fields.request, 1);

			System.Object oChannel = oVerse.OMfetchObject(sChannel + ":OmneChannel");

			// No object gives page_param_bad, and an object of another type gives page_param_type.
			if (oChannel == null)
				throw OMErrors.OMcreate(OMErrors.page_param_bad, this, "set_heartbeat_request");

			OmneChannel pChannel;
			try
			{
				pChannel = (OmneChannel) oChannel;
			}
			catch (System.InvalidCastException)
			{
				throw OMErrors.OMcreate(OMErrors.page_param_type, this, "set_heartbeat_request");
			}

			pChannel.setHeartbeatRq(sHeartbeat);
		}
	}
}
