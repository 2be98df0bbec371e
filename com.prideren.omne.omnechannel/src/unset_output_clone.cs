/*
 * Page that clears a channel's output clone. Only the channel name is read, and the object stored
 * under it plus ":OmneChannel" gets unsetOutputClone, which takes no device name.
 */
using System;

using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	public class unset_output_clone:OMPage
	{
		public unset_output_clone()
		{
			OMsetHelp("MNM_OMNECHANNEL_NAME 1 data" + '\n');
		}

		public override void OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			System.String sChannel = getParam(oReadNM, OMReqPrc_Fields.channel);
			System.Object oChannel = oVerse.OMfetchObject(sChannel + ":OmneChannel");

			// No object gives page_param_bad, and an object of another type gives page_param_type.
			if (oChannel == null)
				throw OMErrors.OMcreate(OMErrors.page_param_bad, this, "unset_output_clone");

			OmneChannel pChannel;
			try
			{
				pChannel = (OmneChannel) oChannel;
			}
			catch (System.InvalidCastException)
			{
				throw OMErrors.OMcreate(OMErrors.page_param_type, this, "unset_output_clone");
			}

			pChannel.unsetOutputClone();
		}
	}
}
