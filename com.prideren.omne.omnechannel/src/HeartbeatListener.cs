/*
 * Callback contract: one method receiving a long, the OmneChannel and an opaque context.
 */
using System;

namespace com.prideren.omne.omnechannel
{
	public interface HeartbeatListener
	{
		void quietChannel(long lLastMsgRcvd, OmneChannel oChannel, System.Object oContext);
	}
}
