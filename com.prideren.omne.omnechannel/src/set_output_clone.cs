/*
 * Page that sets an output clone on a named channel. The device name is read from the transport
 * field, and the channel is fetched from the verse under its name plus ":OmneChannel". The device
 * is then passed to setOutputClone.
 */
using System;

using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	public class set_output_clone:OMPage
	{
		public set_output_clone()
		{
			OMsetHelp("MNM_OMNECHANNEL_NAME 1 data MNM_DEVICE_NAME 1 data" + '\n');
		}

		public override void OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			System.String sChannel = getParam(oReadNM, OMReqPrc_Fields.channel);
			System.String sDevice = getParam(oReadNM, OMReqPrc_Fields.transport);

			System.Object oChannel = oVerse.OMfetchObject(sChannel + ":OmneChannel");

			// No object gives page_param_bad, and an object of another type gives page_param_type.
			if (oChannel == null)
				throw OMErrors.OMcreate(OMErrors.page_param_bad, this, "set_output_clone");

			OmneChannel pChannel;
			try
			{
				pChannel = (OmneChannel) oChannel;
			}
			catch (System.InvalidCastException)
			{
				throw OMErrors.OMcreate(OMErrors.page_param_type, this, "set_output_clone");
			}
			pChannel.setOutputClone(sDevice);
		}
	}
}
