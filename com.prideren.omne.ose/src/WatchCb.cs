using System;

using om = com.prideren.omne.om;

namespace com.prideren.omne.ose 
{
	public interface WatchCb
	{
		/**
          *i notify the WatchCb of an image, update, timeout or flash for a watch
          *i @reqParam void
          *i @return void
          *i @exception void if anything goes wrong
          *i 
          */
		void notify(om.OMNM oNM, int iType, 
			         WatchInfo oWatch, Object oContext);

	}
}
