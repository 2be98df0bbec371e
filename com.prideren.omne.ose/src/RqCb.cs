using System;

using om = com.prideren.omne.om;

namespace com.prideren.omne.ose 
{
	public abstract class RqCb
	{
		/**
          *i notify the RqCb when the request is finished
          *i @reqParam void
          *i @return void
          *i @exception void
          *i 
          */

		public abstract void notify(om.OMRequest oRq, om.OMNM oNM, Object oContext);

	}
}
