/*
 * Pairs a user timer callback with its own context object; the user timer callback looks one up in
 * the channel's timer map by timer device name and invokes it.
 */
using System;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.omnechannel {
public class TimerPair{
     protected internal OMTimerCallback PRO_oCallback;
     protected internal Object PRO_oContext;
	public TimerPair( OMTimerCallback oCallback , Object oContext) {
		 this.PRO_oCallback = oCallback;
		 this.PRO_oContext = oContext;
	}
}
} // end namespace com.prideren.omne.omnechannel
