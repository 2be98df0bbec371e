/*
 * Routes messages read from the channel. A response is looked up by the last value of field 32760,
 * first among watch requests and then among other requests, whose RqCb is notified. Unsolicited
 * messages go to every matching watch as updates. Flash state is shared with FlashHandler through
 * PRO_bFlashState and PRO_lLastMsg.
 */
using System;
using System.IO;
using System.Collections;


using om = com.prideren.omne.om;
using oc = com.prideren.omne.omnechannel;
using cb = com.prideren.omne.callbacks;


namespace com.prideren.omne.ose 
{	
	public class ose_stream_callback : oc.OmneChannelRqRpCB
	{
		/**
          *i Callback function for Omneview Stream Enginefunction callback for OmneChannel
          */
		public ose_stream_callback () : base()
		{
		}

		public override void OMhandleResponse(string sDeviceName, string sResponse, 
			                                    om.OMNM oReadNM, Object oContext) 
		{
			OmneStreamEngine oVE = (OmneStreamEngine)oContext;

			WatchInfo oWatch = null;
			om.OMRequest request = null;
			RqCb rqCb = null;
			int iNumParts;
			string sSeqRspId;


			// Uses the last occurrence of field 32760 as the lookup key; a response without that
			// field is ignored.
			iNumParts = oReadNM.OMgetFieldCount(32760);

			if (iNumParts > 0) 
			{
				sSeqRspId = oReadNM.OMgetDataString(32760,
					                                  iNumParts-1);
				
				//first look for a request thats a watch
				if ( (request = (om.OMRequest)(oVE.PRO_oWatchRqs[sSeqRspId])) != null)
				{
					// The image is counted and delivered only when OMconsume accepts the message
					// and OMisDone then reports the request complete.
					if (request.OMconsume(oReadNM))
					{
						if (request.OMisDone()) 
						{
							oWatch = (WatchInfo)request.OMgetContext();
							oWatch.PRO_lImages++;

							if (oWatch.PRO_bEnabled)
							{
								try 
								{
									//image
									oWatch.PRO_oNotify.notify(oReadNM,OmneStreamEngine.IMAGE_CB,
										oWatch,oWatch.PRO_oContext);
								}
								catch (Exception e) {}

								//callback could have deleted watch!
								if (oWatch.PRO_bDeleted)
								{
									return;
								}			
							}
							else
							{
								oWatch.PRO_lIgnored++;
							}

							// Removes a timed watch's request from the call-out once its image
							// arrives. NO_DATA_ERROR from the delete is ignored; any other error
							// is rethrown.
							if (oWatch.PRO_bTimeOut)
							{
								try
								{
									oVE.PRO_oCallOut.OMdelete(oWatch.PRO_oRequest);
								}
								catch (om.OMException e)
								{
									if (e.OMgetLastError() != om.OMErrors.NO_DATA_ERROR)
									{
										throw e;
									}
								}
							}

							if (oWatch.PRO_bNotifyFlash)
							{
								handleFlash(oVE,oReadNM,oWatch);
							}
						}
					}

					// Returns even when the message was not consumed, so a key found among watch
					// requests is never also checked against the other requests.
					return;
				}



				//since not a watch, see if we should notify user
				if ( (request = 
					            (om.OMRequest)(oVE.PRO_oOtherRqs[sSeqRspId])) != null)
				{				
					if (request.OMconsume(oReadNM))
					{
						// Notifies the callback on completion, or on every consumed part when the
						// request is not storing reply messages.
						if (request.OMisDone() || (!request.OMstoringRpMsgs()))
						{
							rqCb = (RqCb)(oVE.PRO_oOtherCbs[request.OMgetId()]);
							
							try 
							{
								rqCb.notify(request,oReadNM,request.OMgetContext());
							}
							catch (Exception e) {}
							
							// A request with a positive timeout is removed from the call-out after
							// notification, with the same NO_DATA_ERROR tolerance as above.
							if (request.OMgetTimeOut() > 0) 
							{
								try 
								{
									oVE.PRO_oCallOut.OMdelete(request);
								}
								catch (om.OMException e)
								{
									if (e.OMgetLastError() != om.OMErrors.NO_DATA_ERROR)
									{
										throw e;
									}
								}
							}
						}

					}					
				}
			}
		}

		public override void OMhandleElse(string sDeviceName, om.OMNM oReadNM, 
			                                      Object oContext) 
		{
			OmneStreamEngine oVE = (OmneStreamEngine)oContext;

			// Counts every unsolicited message, whether or not any watch matches it.
			oVE.PRO_lSeqNum++;

			WatchInfo oWatch;
			IList list;
			IList theList;
			int i,j;

			//first see if it matches any watches
			lock (oVE.PRO_oSubs)
			{
				// Only the matching step runs under the PRO_oSubs lock. The returned list of lists
				// is walked after the lock is released.
				list = oVE.PRO_oSubs.OMmatch(oReadNM);
			}

			for (i = 0; i < list.Count; i++) 
			{
				theList = (IList)(list[i]);

				for (j = 0; j < theList.Count; j++) 
				{
					oWatch = (WatchInfo)(theList[j]);

					// Updates are counted even for disabled watches, and those updates also add to
					// the ignored count.
					oWatch.PRO_lUpdates++;

					if (oWatch.PRO_bEnabled)
					{
						try 
						{
							//update
							oWatch.PRO_oNotify.notify(oReadNM, OmneStreamEngine.UPDATE_CB, 
								oWatch, oWatch.PRO_oContext);
						}
						catch (Exception e) {}
						
						//callback could have deleted watch!
						if (oWatch.PRO_bDeleted)
						{
							j--;	// removeWatch took it out of theList
							continue;
						}
					}
					else
					{
						oWatch.PRO_lIgnored++;
					}

					// Flash tracking runs whether or not the watch is enabled; the enabled flag
					// only gates the callbacks.
					if (oWatch.PRO_bNotifyFlash)
					{
						handleFlash(oVE,oReadNM,oWatch);
					}
				}
			}
		}

		/// <summary>
		/// Starts a flash only when none is active: it marks the flasher, fires FLASH_ON_CB if the
		/// watch is enabled, and queues the flasher for PRO_lFlashInterval ms. Every call refreshes
		/// PRO_lLastMsg, which FlashHandler checks to end or extend the flash.
		/// </summary>
		protected virtual void handleFlash(OmneStreamEngine oVE, om.OMNM oReadNM, 
			                                    WatchInfo oWatch) 
		{
			if (!oWatch.PRO_bFlashState)
			{
				oWatch.PRO_oFlasher.change();

				if (oWatch.PRO_bEnabled)
				{
					try 
					{
						//flash start
						oWatch.PRO_oNotify.notify(oReadNM, OmneStreamEngine.FLASH_ON_CB, 
							oWatch, oWatch.PRO_oContext);
					}
					catch (om.OMException e) {}
					
					//callback could have deleted watch!
					if (oWatch.PRO_bDeleted)
					{
						// Returning here leaves PRO_bFlashState false and skips queuing, so a
						// watch deleted by its callback is never scheduled.
						return;
					}					
				}

				oVE.PRO_oCallOut.OMinsert(oWatch.PRO_oFlasher,oWatch,false,
					oWatch.PRO_lFlashInterval);				

				
				oWatch.PRO_bFlashState = true;
			}

			// Must use the same clock as FlashHandler (ticks minus the same offset, divided by
			// TicksPerMillisecond); otherwise the gap that FlashHandler computes would be
			// meaningless.
			oWatch.PRO_lLastMsg = System.DateTime.Now.Ticks - 621355968000000000L;
			oWatch.PRO_lLastMsg /= TimeSpan.TicksPerMillisecond;
		}
	}
}
