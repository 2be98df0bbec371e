/*
 * When notified, runs the callback carried by a UserEvent with the event name and the event's own
 * context, ignoring the second argument of update.
 */
using System;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.omnechannel {
public class UserEventObserver: Observer{
	public void  update( Observable oRq , Object oArg) {
		UserEvent oEvent = (UserEvent)oRq;
		string sEvent = oEvent.PRO_sEvent;
		OMTimerCallback oCallback = oEvent.PRO_oCallback;
		Object oContext = oEvent.PRO_oContext;
		// Exceptions from the callback are swallowed here and never reach the notifier.
		try {
			oCallback.OMcall(sEvent, oContext);
		}
		catch (Exception e) {
		}
	}
}
} // end namespace com.prideren.omne.omnechannel
