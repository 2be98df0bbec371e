/*
 * Page that suspends input on a named channel. It fetches the object stored in the verse under the
 * channel name plus ":OmneChannel" and calls suspendInput on it; resume_channel_input calls
 * resumeInput on the same kind of object.
 */
using System;

using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	public class suspend_channel_input:OMPage
	{
		public suspend_channel_input()
		{
			OMsetHelp("MNM_OMNECHANNEL_NAME 1 data" + '\n');
		}

		public override void OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			System.String sChannel = getParam(oReadNM, OMReqPrc_Fields.channel);
			System.Object oChannel = oVerse.OMfetchObject(sChannel + ":OmneChannel");

			// No object gives page_param_bad, and an object of another type gives page_param_type.
			if (oChannel == null)
				throw OMErrors.OMcreate(OMErrors.page_param_bad, this, "suspend_channel_input");

			OmneChannel pChannel;
			try
			{
				pChannel = (OmneChannel) oChannel;
			}
			catch (System.InvalidCastException)
			{
				throw OMErrors.OMcreate(OMErrors.page_param_type, this, "suspend_channel_input");
			}

			pChannel.suspendInput();
		}
	}
}
