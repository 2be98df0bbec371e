/*
 * Replays the engine's state once the channel finishes opening. It sends an add-hot-spare request
 * if a group is set, then each watch's requests by type, then one registration request per
 * RegInfo.
 */
using System;
using System.Collections;

using om = com.prideren.omne.om;
using oc = com.prideren.omne.omnechannel;
using cb = com.prideren.omne.callbacks;


namespace com.prideren.omne.ose 
{	
	public class ose_finish_open_callback : cb.OMStdOpenCloseCB
	{
		/**
          *i Function callback for the finish Open operation 
          *i @reqParam sDeviceName device name on the OmneChannel
          *i @reqParam oContext boxed OmneStreamEngine context
          */
		public ose_finish_open_callback () : base()
		{
		}

		public override void OMcall(string sDeviceName, Object oContext) 
		{
			OmneStreamEngine oVE = (OmneStreamEngine)oContext;
			int i, j;

			if (oVE.PRO_sHotSpareGrp != null)
			{				
				oVE.PRO_oChannel.sendMsg(oVE.buildAddHotSpareRq(oVE.PRO_sHotSpareGrp));	
			}

			WatchInfo oWatch;

			for (i = 0; i < oVE.PRO_oWatches.Count; i++) 
			{
				oWatch = (WatchInfo)(oVE.PRO_oWatches[i]);
				
				// A WATCH_IMAGE_AND_UPDATES watch passes both checks, so it sends two messages:
				// its stored image request first, then a newly built subscribe.
				if ((oWatch.getType() == WatchInfo.WATCH_IMAGE) ||
					(oWatch.getType() == WatchInfo.WATCH_IMAGE_AND_UPDATES))
				{
					oVE.PRO_oChannel.sendMsg(oWatch.PRO_oRequest.OMgetRqNM());
				}			
	
				if ((oWatch.getType() == WatchInfo.WATCH_UPDATES) ||
					(oWatch.getType() == WatchInfo.WATCH_IMAGE_AND_UPDATES))
				{
					oVE.PRO_oChannel.sendMsg(oWatch.buildUpdatesRq());
				}
			}

			IList list;

			// The registration values are copied into a list so they can be walked by index.
			list = new ArrayList(oVE.PRO_oRegistrations.Values);

			for (j = 0; j < list.Count; j++)
			{
				oVE.PRO_oChannel.sendMsg(oVE.buildRegRq((RegInfo)list[j]));
			}
		}

	}

}
