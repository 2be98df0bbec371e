using System;

namespace com.prideren.omne.om
{
	using System;
	using System.Threading;

	// ===========================================================================
	//                      THE GRIM REAPER
	// ===========================================================================

	internal class OMReaper : OMPrimal
	{
		// ------------------------------------------------------------------------
		//  PROTECTED METHODS & ATTRIBUTES
		// ------------------------------------------------------------------------

		protected internal OMNEVerse PRO_oVerse;

		protected internal Thread PRO_oThread;

		protected internal bool PRO_bOkToRun;

		protected internal OMRendezvous PRO_oTrigger;

		// ------------------------------------------------------------------------
		//  PUBLIC METHODS
		// ------------------------------------------------------------------------

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="oVerse"> the virtual environment </param>
		public OMReaper(OMNEVerse oVerse)
		{
			if (oVerse == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMReaper");
			}

			string sName = "grim reaper";

			PRO_bOkToRun = true;

			PRO_oVerse = oVerse;

			// setup trigger.
			PRO_oTrigger = new OMRendezvous();

			// create thread
			PRO_oThread = new Thread(new ThreadStart(Run));
			PRO_oThread.Name = sName;
			// add to processor groups
			OMMisc.OMgetProcGroup().Add(PRO_oThread);
			PRO_oThread.Priority = OMTags.REAPER_PRIORITY;
			// Set thread as daemon
			PRO_oThread.IsBackground = true;
			// start thread
			PRO_oThread.Start();
			// initialization complete
		}

		/// <summary>
		/// Puts the reaper on the trigger.
		/// </summary>
		public virtual void OMtrigger()
		{
			PRO_oTrigger.OMsignal(0, 1, true);
		}

		/// <summary>
		/// Stops the reaper and kills the thread it is running on.
		/// </summary>
		public virtual void OMstop()
		{
			PRO_bOkToRun = false;
			OMtrigger();
		}

		// ----------------------------------------------
		//  PROTECTED METHODS
		// ----------------------------------------------

		/// <summary>
		/// Attempts to recover any inputs flagged with recovery flags.
		/// </summary>
		protected internal virtual void recoverDevices()
		{
            System.Collections.IEnumerator oIter = null;
            OMDeviceInfo oDvInfo;
			OMIODeviceInfo oInfo;
			string sTmrDevName;

			bool bReset = true;
			bool bMore = true;

			while (bMore)
			{
				if (bReset)
				{
					oIter = PRO_oVerse.OMgetDeviceList().GetEnumerator();
					bReset = false;
				}

				if (!oIter.MoveNext())
					bMore = false;
				else
				{
					oDvInfo = (OMDeviceInfo) oIter.Current;

					if ((oDvInfo.OMgetType() != OMDeviceInfo.IO_DEVICE) || !oDvInfo.OMgetRecoveryFlag())
						continue;

					oInfo = (OMIODeviceInfo) oDvInfo;

					if (oInfo.OMgetIOType() == OMIODeviceInfo.CLIENT_TYPE)
					{
						try
						{
							try
							{
								PRO_oVerse.OMdisableInput(oInfo.OMgetDeviceName());
							}
							catch (Exception ignored)
							{
							}

							try
							{
								PRO_oVerse.OMdisableOutput(oInfo.OMgetDeviceName());
							}
							catch (Exception ignored)
							{
							}

							if ((oInfo.OMgetSalvager() == null) || (oInfo.OMgetSalvager().Length == 0))
							{
								continue;
							}

							sTmrDevName = oInfo.OMgetDeviceName() + ":recover";

							try
							{
								PRO_oVerse.OMaddTimer(sTmrDevName, oInfo.OMgetDeviceName(), oInfo.OMgetRecoverFrequency(), "callbacks_encyclopaedia", oInfo.OMgetSalvager(), null, null, oInfo.OMgetContext());
							    PRO_oVerse.OMopenTimer(sTmrDevName);
							    PRO_oVerse.OMenableTimer(sTmrDevName);
							}
							catch (OMException oEx)
							{
								if (oEx.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
								{
									throw oEx;
								}
							}

						    OMMisc.OMlog("A timer device " + sTmrDevName + " has been established to attempt recovery every " + oInfo.OMgetRecoverFrequency() + " milliseconds.");
						    bReset = true;
						}
						catch (OMException oEx)
						{
							OMMisc.OMlog(this + " : " + oEx);
						}

						// DO NOT CHANGE THIS BACK TO NESTED IF-STATEMENT!!!
						oInfo.OMclearRecoveryFlag();
					}
					else
					{
						// Clean up half-baked servers
						if (oInfo.OMgetIOType() == 2)
						{
							try
							{
							    PRO_oVerse.OMdisableInput(oInfo.OMgetDeviceName());
							}
							catch (Exception ignored)
							{
							}

						    try
							{
							    PRO_oVerse.OMdisableOutput(oInfo.OMgetDeviceName());
							}
							catch (Exception ignored)
							{
							}

						    try
							{
							    PRO_oVerse.OMcloseServer(oInfo.OMgetDeviceName());
							}
							catch (Exception ignored)
							{
							}

						    try
							{
								PRO_oVerse.OMremoveServer(oInfo.OMgetDeviceName());
							}
							catch (OMException oEx)
							{
								OMMisc.OMlog(this + " : " + oEx);
								oInfo.OMclearRecoveryFlag();
							}
							finally
							{
								// if we encounter an exception we should clean up for the second time.
								bReset = true;
							}
						}
						else
						{
							//  Do not change this, I REPEAT DO NOT CHANGE THIS BACK TO NESTED
							// IF STATEMENT !!!!!
							oInfo.OMclearRecoveryFlag();
						}
					}
				}
			}
		}

		/// <summary>
		/// The OMReaper's thread procedure.
		/// </summary>
		public void Run()
		{
			while (PRO_bOkToRun)
			{
				PRO_oTrigger.OMsignal(1, -1, false);

				try
				{
				    recoverDevices();
				}
				catch (System.SystemException xe)
				{
					OMMisc.OMlog(this + "(" + Thread.CurrentThread + ") RuntimeException : " + xe);
				}
				catch (System.ApplicationException e)
				{
					OMMisc.OMlog(this + "(" + Thread.CurrentThread + ") Error : " + e);
				}
			}
		}
	}
}
