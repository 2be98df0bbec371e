/*
 * Timer callback that dispatches a channel's user timers: it finds the TimerPair stored under this
 * timer device name and calls its callback with the pair's own context.
 */
using System;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.omnechannel {
public class omnechannel_user_timer_callback: OMStdTimerCB{
	public omnechannel_user_timer_callback() {
	}
	public override void  OMcall( string sDeviceName , Object oContext) {
		 OmneChannel oChannel  =  (OmneChannel) oContext;
		 TimerPair oPair  =  (TimerPair) oChannel.PRO_oTimerMap[sDeviceName] ;
		// A timer with no pair in the map is extinguished instead of firing; exceptions from the
		// user callback are swallowed.
		if(oPair == null) {
			oChannel.extinguishTimer(sDeviceName);
			return ;
		}
		OMTimerCallback oCallback  =  oPair.PRO_oCallback;
		Object oContextP  =  oPair.PRO_oContext;
		try {
			oCallback.OMcall(sDeviceName, oContextP);
		}
		catch (Exception e) {
		}
	}
}
} // end namespace com.prideren.omne.omnechannel
