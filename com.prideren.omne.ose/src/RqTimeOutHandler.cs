/*
 * Observer for request timeouts. It casts its argument to an RqCb and calls it with the request, a
 * null message and a null context, discarding any OMException.
 */
using System;
using om = com.prideren.omne.om;

namespace com.prideren.omne.ose 
{
	public class RqTimeOutHandler : com.prideren.omne.om.Observer
	{
		public RqTimeOutHandler ()
		{			
		}

		public void update(om.Observable oRq, Object oArg)
		{
			om.OMRequest request = (om.OMRequest)oRq;
			RqCb handler = (RqCb)oArg;

			try
			{
				handler.notify(request,null,null);
			}
			catch (om.OMException e) {}
		}
	}


}
