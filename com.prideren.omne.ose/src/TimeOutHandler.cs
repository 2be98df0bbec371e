/*
 * Observer for watch timeouts that reads the WatchInfo from the request's context. It fires
 * TIMEOUT_CB with a null message only while the watch is enabled.
 */
using System;
using om = com.prideren.omne.om;

namespace com.prideren.omne.ose 
{
	public class TimeOutHandler : com.prideren.omne.om.Observer
	{
		public TimeOutHandler()
		{			
		}

		public void update(om.Observable oRq, Object oArg)
		{
			om.OMRequest request = (om.OMRequest)oRq;
			WatchInfo oWatch = (WatchInfo)request.OMgetContext();

			if (oWatch.PRO_bEnabled)
			{
				try
				{
					//timed out
					oWatch.PRO_oNotify.notify(null,OmneStreamEngine.TIMEOUT_CB,oWatch,oWatch.PRO_oContext);
				}
				catch (om.OMException e) {}
			}


		}

	}


}
