/*
 * Stream callback for queued channels. It stamps the receipt time that the heartbeat timer reads,
 * applies throttling and appends each read message to the channel's queue.
 */
using System;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.omnechannel {
public class omnechannel_queue_callback: OMStdStreamCB{
	public omnechannel_queue_callback() {
	}
	public override void  OMcall( string sDeviceName , OMMessage oReadMsg , Object oContext) {
		 OmneChannel oChannel  =  (OmneChannel) oContext;
		oChannel.PRO_oLastMsgRcpt = DateTime.Now;
		long lBytesQueued;
		 int iFlowControl  =  oChannel.PRO_iFlowControl;
		// Under throttled flow control, input is disabled once the unconsumed backlog exceeds the
		// channel threshold; the stream callback re-enables it when the backlog reaches zero.
		if(iFlowControl == OmneChannel.THROTTLED_FLOW_CONTROL ) {
			lock(oChannel.PRO_oMsgStoreLock) {
				// now let's see if we've overwhelmed the queue...
				lBytesQueued = oChannel.PRO_oQueueMeters.OMgetBytesQueued() - oChannel.PRO_oQueueMeters.OMgetBytesConsumed();
				if(lBytesQueued > oChannel.PRO_lMemThreshold ) {
					oChannel.disableInput();
				}
			}
		}
		try {
			this.PRO_oVerse.OMaddToQueue(oChannel.PRO_sQueue, oReadMsg);
		}
		catch (OMException e) {
			// NO_HANDLE_ERROR is ignored only while no current transport is set; otherwise, and
			// for any other error, the exception is rethrown.
			if(e.OMgetLastError() == OMErrors.NO_HANDLE_ERROR ) {
				if(oChannel.PRO_sCurTransport  !=  null ) {
					throw e;
				}
				else {
					// So who cares?  We're not connected!
				}
			}
			else  {
				throw e;
			}
		}
	}
}
} // end namespace com.prideren.omne.omnechannel
