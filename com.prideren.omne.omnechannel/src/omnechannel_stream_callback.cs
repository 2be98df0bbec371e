/*
 * Stream callback that processes each buffer read from a channel. It can mirror the buffer to an
 * input clone device and updates the buffer-level meters. It then walks each message in the
 * buffer, classifies it for the meters, adjusts throttling and hands it to the service callback,
 * reusing one OMNM2 walker per instance.
 */
using System;
using System.Threading;
using com.prideren.omne.callbacks;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
namespace com.prideren.omne.omnechannel {
public class omnechannel_stream_callback: OMStdStreamCB{
	private  OMNM PRI_oNM;
	public omnechannel_stream_callback() {
		 PRI_oNM  =  new  OMNM2() ;
	}
	public override void  OMcall( string sDevice , OMMessage oMsg , Object oContext) {
		 OmneChannel oChannel  =  (OmneChannel) oContext;
		if(oChannel.PRO_sInputClone  !=  null ) {
			try {
				this.PRO_oVerse.OMsendMessage(oChannel.PRO_sInputClone, oMsg);
			}
			catch (OMException e) {
				// Eat exceptions, not that important
			}
		}
		PRI_oNM.OMsetMsg(oMsg);
		 bool bDone ;
		 int iLen  =  oMsg.OMgetMsgLen() ;
		// OM unformatted meters
		oChannel.PRO_oMeters.OMincLogicalReads();
		oChannel.PRO_oMeters.OMincBytesRecv(iLen);
		if(iLen > oChannel.PRO_oMeters.OMgetLargestLogicalRcvd()) {
			oChannel.PRO_oMeters.OMsetLargestLogicalRcvd(iLen);
		}
		// For queued channels the queue callback records the receipt time, so it is stamped here
		// only when the channel is not queued.
		if(!oChannel.PRO_bQueued ) {
			oChannel.PRO_oLastMsgRcpt = DateTime.Now;
		}
		for(bDone = PRI_oNM.OMfirst(); bDone ; bDone = PRI_oNM.OMnext()) {
			oChannel.PRO_oMeters.incMsgsRcvd();
			// A response field wins. Otherwise a request field with a non-null first item counts
			// as explicit and one with a null item as implicit, and everything else counts as
			// else, and also as empty when it has no fields.
			if(PRI_oNM.OMgetFieldCount(OMFieldIds.MNM_RESPONSE) > 0 ) {
				oChannel.PRO_oMeters.incRpsRcvd();
			}
			else if(PRI_oNM.OMgetFieldCount(OMFieldIds.MNM_REQUEST) > 0 ) {
				if(PRI_oNM.OMgetDataItem(OMFieldIds.MNM_REQUEST, 0) != null) {
					 // It's an EXPLICIT request!!!
					oChannel.PRO_oMeters.incRqsRcvd();
				}
				else {
					 // it's a Implicit request!
					oChannel.PRO_oMeters.incImplicitRqsRcvd();
				}
			}
			else {
				oChannel.PRO_oMeters.incElseRcvd();
				// Check for empty messages
				if(PRI_oNM.OMgetNumberOfFields() == 0L) {
					 // An empty record...
					oChannel.PRO_oMeters.incEmptyRcvd();
				}
			}
			 long lCurLen  =  oChannel.PRO_oMeters.getLargestMsgRcvd() ;
			if(PRI_oNM.OMgetCurMsgLen() > lCurLen) {
				oChannel.PRO_oMeters.setLargestMsgRcvd(PRI_oNM.OMgetCurMsgLen());
			}
			oChannel.PRO_bMore = PRI_oNM.OMmore();
			 int iFlowControl = oChannel.PRO_iFlowControl;
			if(iFlowControl == OmneChannel.THROTTLED_FLOW_CONTROL ) {
				lock(oChannel.PRO_oMsgStoreLock) {
					// now let's see if we've drained the queue...
					if(oChannel.PRO_oQueueMeters.OMgetBytesQueued() - oChannel.PRO_oQueueMeters.OMgetBytesConsumed() == 0L && !oChannel.PRO_bSuspended ) {
						oChannel.enableInput();
					}
				}
			}
			// Walking is off while the service callback holds the walker and is back on before
			// OMnext advances the loop.
			PRI_oNM.OMdisableWalk();
			try {
				oChannel.PRO_oNmCB.OMcall(sDevice, PRI_oNM, oChannel.PRO_oContext);
			}
			catch (Exception e) {
				// The channel is closed after a failing service callback, but the loop still
				// continues with the rest of the buffer.
				OMMisc.OMlog(this +  "(" +  Thread.CurrentThread +  ") Exception : " +  e);
				// Closing channel because Service Callback might have broken comms.
				oChannel.closeChannel();
			}
			PRI_oNM.OMenableWalk();
		}
	}
}
} // end namespace com.prideren.omne.omnechannel
