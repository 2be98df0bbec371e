/*
 * Wraps an event name, a timer-style callback and that callback's context in an Observable. It is
 * marked changed at construction, and UserEventObserver unpacks these fields to run the callback.
 */
using System;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.omnechannel {
public class UserEvent: Observable{
     protected internal string PRO_sEvent;
     protected internal OMTimerCallback PRO_oCallback;
     protected internal Object PRO_oContext;
	public UserEvent( string sEvent , OMTimerCallback oCallback , Object oContext) {
		 this.PRO_sEvent = sEvent;
		 this.PRO_oCallback = oCallback;
		 this.PRO_oContext = oContext;
		 setChanged();
	}
}
} // end namespace com.prideren.omne.omnechannel
