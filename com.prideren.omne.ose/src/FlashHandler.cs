/*
 * Ends or extends a watch's flash when a queued Flasher fires with its WatchInfo. It compares the
 * current time with the watch's last message time, both in milliseconds. Past the interval less 10
 * ms, it clears the flash state and sends FLASH_OFF_CB. Otherwise it requeues the flasher.
 */
using System;
using om = com.prideren.omne.om;

namespace com.prideren.omne.ose 
{
	public class FlashHandler : com.prideren.omne.om.Observer
	{
		private OmneStreamEngine PRI_oVE = null;

		public FlashHandler(OmneStreamEngine oVE)
		{			
			PRI_oVE = oVE;
		}

		public void update(om.Observable oRq, Object oArg)
		{
			Flasher flasher = (Flasher)oRq;
			WatchInfo oWatch = (WatchInfo)oArg;
			long lTime = System.DateTime.Now.Ticks - 621355968000000000L;
			lTime /= TimeSpan.TicksPerMillisecond;

			// Example: with an interval of 500 and the last message at 1000, a check at 1495 gives
			// a gap of 495, which exceeds 490, so the flash ends; a check at 1300 requeues the
			// flasher.
			if ((lTime - oWatch.PRO_lLastMsg) > (oWatch.PRO_lFlashInterval - 
				                                      10L))
			{
				oWatch.PRO_bFlashState = false;

				try
				{
					if (oWatch.PRO_bNotifyFlash && oWatch.PRO_bEnabled)
					{
						//flash end
						oWatch.PRO_oNotify.notify(null,OmneStreamEngine.FLASH_OFF_CB,oWatch,oWatch.PRO_oContext);
					}

					if (oWatch.PRO_bDeleted)
					{
						return;
					}
				}
				catch (om.OMException e) {}
			}
			else
			{
				oWatch.PRO_oFlasher.change();

				try
				{
					PRI_oVE.PRO_oCallOut.OMinsert(
						oWatch.PRO_oFlasher,oWatch,false,oWatch.PRO_lFlashInterval);
				}
				catch (om.OMException e) {}
			}

		}

	}


}
