/*
 * Timer callback that acts only while the channel is open. It measures the time since the last
 * received message, warns the heartbeat listener once a full interval passes quietly, and sends a
 * heartbeat request as the silence nears the send period.
 */
using System;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.omnechannel {
public class omnechannel_heartbeat_timer_callback: OMStdTimerCB{
	  private  const  int  APPROX_TRANSIT_TIME = 1000;
	public omnechannel_heartbeat_timer_callback() {
	}
	public override void  OMcall( string sDeviceName , Object oContext) {
		 OmneChannel oChannel  =  (OmneChannel) oContext ;
		if(oChannel.getStatus() != OmneChannel.OPEN  ) {
			return ;
		}
		 OMNM oNM;

		 DateTime oCurTime = DateTime.Now;
		 TimeSpan oSpan = oCurTime.Subtract(oChannel.PRO_oLastMsgRcpt );
		 long lMilliSpan = (long) oSpan.TotalMilliseconds;
		 long lMilliSendPeriod  =  oChannel.PRO_lHeartBeatInterval  /  OmneChannel.HEARTBEAT_INTERVAL_SEGMENTS;
		 // Typically takes some time for message to get to other side
		 // use const to make it practical...
		if(lMilliSendPeriod  ==  0) {
			lMilliSendPeriod = 1L;
		}
		if(lMilliSpan >= oChannel.PRO_lHeartBeatInterval  &&  oChannel.PRO_oHeartBeatListener  !=  null ) {
			try {
				oChannel.PRO_oHeartBeatListener.quietChannel(lMilliSpan, oChannel, oChannel.PRO_oContext);
			}
			catch (Exception e) {
			}
		}
		// The threshold is the interval divided by HEARTBEAT_INTERVAL_SEGMENTS, minus the transit
		// allowance. For example, a 5000 ms period sends once 4000 ms pass without input, and any
		// period of 1000 ms or less sends on every tick.
		if(lMilliSpan >= ( lMilliSendPeriod  -  APPROX_TRANSIT_TIME )) {
			oNM = new  OMNM();
			oNM.OMaddData(OMFieldIds.MNM_REQUEST, oChannel.PRO_sHeartBeatRq);
			try {
				oChannel.sendMsg(oNM);
			}
			catch (OMException e) {
			}
		}
	}
}
} // end namespace com.prideren.omne.omnechannel
