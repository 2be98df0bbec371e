using System;

using om = com.prideren.omne.om;

namespace com.prideren.omne.ose 
{
	public interface RqCb
	{
		/**
          *i notify the RqCb when the request is finished
          *i @reqParam void
          *i @return void
          *i @exception void
          *i 
          */

		void notify(om.OMRequest oRq, om.OMNM oNM, Object oContext);

	}
}
