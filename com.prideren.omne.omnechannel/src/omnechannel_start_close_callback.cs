/*
 * Runs when a channel's device starts closing. It sends any buffered close data at once, folds in
 * the close-time meters and counts the close. Then it calls the user's start-close callback,
 * queues a destroy request and notifies the caller that the connection closed.
 */
using System;
using com.prideren.omne.omnechannel;
using com.prideren.omne.callbacks;
using com.prideren.omne.om;
namespace com.prideren.omne.omnechannel {
public class omnechannel_start_close_callback: OMStdOpenCloseCB{
	public omnechannel_start_close_callback() {
	}
	public override void  OMcall( string sDevice , Object oContext) {
		 OmneChannel oChannel  =  (OmneChannel) oContext ;
		 OmneChannelMeters oLocalMeters  = new  OmneChannelMeters( ) ;
		 OMMessage oDestroyRq;
		if(oChannel.PRO_oCloseBuffer.OMgetCurLen() > 0) {
			// The close buffer is sent with OMsendMessage, while the destroy request below is only
			// queued, and only after the user callback has run.
			this.PRO_oVerse.OMsendMessage(sDevice, new  OMMessage( oChannel.PRO_oCloseBuffer));
			oChannel.PRO_oMeters.OMincLogicalWrites();
			if(oChannel.PRO_oCloseBuffer.OMgetCurLen() > oChannel.PRO_oMeters.OMgetLargestLogicalSent()) {
				oChannel.PRO_oMeters.OMsetLargestLogicalSent(oChannel.PRO_oCloseBuffer.OMgetCurLen());
			}
		}
		oChannel.PRO_oMeters.accumulate(oChannel.PRO_oCloseMeters);
		oChannel.PRO_lTpCloseCount++;
		if(oChannel.PRO_oStrtClsCB  !=  null ) {
			oChannel.PRO_oStrtClsCB.OMcall(sDevice, oChannel.PRO_oContext);
		}
		oDestroyRq = OMMisc.OMcreateDestroyRequest();
		this.PRO_oVerse.OMqueueMessage(sDevice, oDestroyRq);
		// The destroy request is measured into local meters and added to the totals, as the
		// finish-open callback does for its device info request.
		oChannel.measure(oDestroyRq, oLocalMeters);
		oChannel.PRO_oMeters.accumulate(oLocalMeters);
		oChannel.PRO_oMeters.OMincLogicalWrites();
		if(oDestroyRq.OMgetMsgLen() > oChannel.PRO_oMeters.OMgetLargestLogicalSent()) {
			oChannel.PRO_oMeters.OMsetLargestLogicalSent(oDestroyRq.OMgetMsgLen());
		}
		oChannel.notifyCaller(sDevice, OmneChannel.EV_IN_START_CLOSE, OMConnectionEvent.OM_CONNECTION_CLOSED);
	}
}
} // end namespace com.prideren.omne.omnechannel
