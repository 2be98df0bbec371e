/*
 * Runs when a channel's device finishes opening. It queues a device info request and then any data
 * buffered for the open, and folds their meters into the channel totals. After that it calls the
 * user's finish-open callback and notifies the caller that the connection opened; the OmneChannel
 * arrives as the context object.
 */
using System;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.omnechannel {
public class omnechannel_finish_open_callback: OMStdOpenCloseCB{
	public omnechannel_finish_open_callback() {
	}
	public override void  OMcall( string sDevice , Object oContext) {
		 OmneChannel oChannel  =  (OmneChannel) oContext ;
		 OmneChannelMeters oMyMeters  = new  OmneChannelMeters() ;
		 OMMessage oRq  =  OMMisc.OMcreateDeviceInfoRequest(this.PRO_oVerse, sDevice);
		oChannel.measure(oRq, oMyMeters);
		this.PRO_oVerse.OMqueueMessage(sDevice, oRq);
		oChannel.PRO_oMeters.accumulate(oMyMeters);
		oChannel.PRO_oMeters.OMincLogicalWrites();
		if(oRq.OMgetMsgLen() > oChannel.PRO_oMeters.OMgetLargestLogicalSent()) {
			oChannel.PRO_oMeters.OMsetLargestLogicalSent(oRq.OMgetMsgLen());
		}
		oChannel.PRO_lTpOpenCount++;
		if(oChannel.PRO_oOpenBuffer.OMgetCurLen() > 0) {
			// Buffered open data goes out as one message after the device info request, and only
			// when non-empty; the open-time meters below are added either way.
			this.PRO_oVerse.OMqueueMessage(sDevice, new  OMMessage( oChannel.PRO_oOpenBuffer));
			oChannel.PRO_oMeters.OMincLogicalWrites();
			if(oChannel.PRO_oOpenBuffer.OMgetCurLen() > oChannel.PRO_oMeters.OMgetLargestLogicalSent()) {
				oChannel.PRO_oMeters.OMsetLargestLogicalSent(oChannel.PRO_oOpenBuffer.OMgetCurLen());
			}
		}
		oChannel.PRO_oMeters.accumulate(oChannel.PRO_oOpenMeters);
		if(oChannel.PRO_oFnshOpnCB  !=  null ) {
			oChannel.PRO_oFnshOpnCB.OMcall(sDevice, oChannel.PRO_oContext);
		}
		oChannel.notifyCaller(sDevice, OmneChannel.EV_IN_FINISH_OPEN, OMConnectionEvent.OM_CONNECTION_OPENED);
	}
}
} // end namespace com.prideren.omne.omnechannel
