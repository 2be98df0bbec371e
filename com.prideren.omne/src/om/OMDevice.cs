/*
 * Abstract worker whose Run method drives a lifecycle recorded in an OMStatus. Under the status
 * lock Run moves from state 3 through doOpen to state 5, then calls doSignal and calls OMrun in a
 * loop until PRO_bOkToRun is cleared or an exception escapes. While disabled, the loop meets the
 * enabler rendezvous that enable and enable_internal signal. OMclose marks state 7, clears the run
 * flag, calls doClose and sets state 2; when PRO_bLockClose is set and it runs on another thread,
 * it waits for the coup-de-grace rendezvous that Run signals on exit.
 */
using System;
using System.Threading;

namespace com.prideren.omne.om
{
	public abstract class OMDevice : OMPrimal
	{
		/// <summary>
		/// Compared with the calling thread in OMclose; when they match, OMclose does not wait for
		/// Run to finish.
		/// </summary>
		protected internal Thread PRO_oThread;
		protected internal string PRO_sDeviceName;
		protected internal OMCallback PRO_oCallback;
		protected internal object PRO_oContext;
		protected internal OMStatus PRO_oStatus;
		protected internal OMDeviceMeters PRO_oMeters;
		protected internal OMNotifier PRO_oController;
		protected internal OMDeviceInfo PRO_oDeviceInfo;
		/// <summary>
		/// Cleared by OMclose to end the Run loop; if it is still true after the loop, an exception
		/// ended it.
		/// </summary>
		protected internal bool PRO_bOkToRun;
		/// <summary>
		/// Starts false, so Run meets the enabler rendezvous before its first OMrun until the
		/// device is enabled.
		/// </summary>
		protected internal bool PRO_bEnabled;
		/// <summary>
		/// When true, Run signals PRO_oCoupDeGrace on exit and OMclose waits for that signal.
		/// </summary>
		protected internal bool PRO_bLockClose;
		protected internal OMRendezvous PRO_oEnabler;
		protected internal OMRendezvous PRO_oLock;
		protected internal OMRendezvous PRO_oCoupDeGrace;
		protected internal OMException PRO_oEx;

		protected internal OMDevice()
		{
			PRO_oEnabler = new OMRendezvous();
			PRO_oCoupDeGrace = new OMRendezvous();
			PRO_oStatus = new OMStatus();
			PRO_oMeters = new OMDeviceMeters();
			PRO_bOkToRun = false;
			PRO_bEnabled = false;

			// This constructor builds its own status and always uses the close handshake.
			PRO_bLockClose = true;

		}

		protected internal OMDevice(string sDeviceName, OMStatus oStatus, OMNotifier oController, OMDeviceInfo oDeviceInfo, OMRendezvous oLock, bool bLockClose)
		{
			setDeviceName(sDeviceName);
			setStatus(oStatus);
			setController(oController);
			setDeviceInfo(oDeviceInfo);
			PRO_oEnabler = new OMRendezvous();
			PRO_oCoupDeGrace = new OMRendezvous();
			PRO_oLock = oLock;
			PRO_oMeters = new OMDeviceMeters();
			PRO_bOkToRun = false;
			PRO_bEnabled = false;

			PRO_bLockClose = bLockClose;
		}

		protected internal OMDevice(string sDeviceName, OMCallback oCallback, object oContext, OMNotifier oController, OMDeviceInfo oDeviceInfo, OMRendezvous oLock, bool bLockClose)
		{
			setDeviceName(sDeviceName);
			setCallback(oCallback);
			setContext(oContext);
			setController(oController);
			setDeviceInfo(oDeviceInfo);
			PRO_oEnabler = new OMRendezvous();
			PRO_oCoupDeGrace = new OMRendezvous();
			PRO_oLock = oLock;
			PRO_oMeters = new OMDeviceMeters();
			PRO_bOkToRun = false;
			PRO_bEnabled = false;

			PRO_bLockClose = bLockClose;
		}

		protected internal OMDevice(string sDeviceName, OMCallback oCallback, object oContext, OMStatus oStatus, OMNotifier oController, OMDeviceInfo oDeviceInfo, OMRendezvous oLock, bool bLockClose)
		{
			setDeviceName(sDeviceName);
			setCallback(oCallback);
			setContext(oContext);
			setStatus(oStatus);
			setController(oController);
			setDeviceInfo(oDeviceInfo);
			PRO_oEnabler = new OMRendezvous();
			PRO_oCoupDeGrace = new OMRendezvous();
			PRO_oLock = oLock;
			PRO_oMeters = new OMDeviceMeters();
			PRO_bOkToRun = false;
			PRO_bEnabled = false;

			PRO_bLockClose = bLockClose;
		}

		protected virtual void doOpen()
		{

			//OM_NOP - OMDevice is abstract

		}

		protected virtual void doClose()
		{

			//OM_NOP - OMDevice is abstract

		}

		protected virtual void doSignal()
		{

			//OM_NOP - OMDevice is abstract

		}

		public abstract void OMrun();


		public void Run()
		{
			int iDeviceState;
			OMNotifier oCtrl;
			OMDeviceInfo oDvInfo;


			// If the status lock cannot be taken, Run returns without opening the device.
			if (!PRO_oStatus.OMlock())
			{
				return;
			}

			iDeviceState = PRO_oStatus.OMgetState();
			PRO_bOkToRun = true;

			// A device in state 3, 4, 5, 6 or 7 is left alone, so a second Run during an open or
			// while the loop runs returns at once.
			switch (iDeviceState)
			{
				case 3:
				case 4:
				case 6:
				case 7:
				case 5:
					PRO_oStatus.OMunlock();
					return;
			}

			oDvInfo = OMgetDeviceInfo();
			if (oDvInfo != null)
			{
				// Stores the current thread's hash code in the device info so checkHandler can
				// later ask the device info about it.
				setHandler(oDvInfo);
			}

			try
			{
				try
				{
					PRO_oStatus.OMsetState(3);

					doOpen();

					PRO_oStatus.OMsetState(5);
					// The lock is released before doSignal and the loop, so OMclose and OMenable
					// can take it while the device runs; if unlocking fails, the device goes to
					// state 2 and Run ends.
					if (!PRO_oStatus.OMunlock())
					{
						PRO_oStatus.OMsetState(2);
						return;
					}
				}
				catch (OMException)
				{
					// This exit happens while the lock is still held, so the failed open both
					// marks state 2 and unlocks.
					PRO_oStatus.OMsetState(2);
					PRO_oStatus.OMunlock();
					return;
				}
				try
				{
					doSignal();
				}
				catch (OMException)
				{
					// The lock is already released here, so only the state is reset.
					PRO_oStatus.OMsetState(2);
					return;
				}

				while (PRO_bOkToRun)
				{
					if (!PRO_bEnabled)
					{
						PRO_oEnabler.OMsignalAndReset(1, false);
					}

					OMrun();

					// The pass during which OMclose cleared the flag is not counted as served.
					if (PRO_bOkToRun)
					{
						PRO_oMeters.OMincSrvcCount();
					}
				}
			}
			catch (OMException)
			{
				//do nothing
			}
			catch (System.SystemException e)
			{
				// Runtime and application exceptions end the loop like OMException but are logged
				// with the thread; the cleanup below runs in every case.
				OMMisc.OMlog(this + "(" + Thread.CurrentThread + ") RuntimeException : " + e);
			}
			catch (System.ApplicationException e)
			{
				OMMisc.OMlog(this + "(" + Thread.CurrentThread + ") Error : " + e);
			}

			oDvInfo = OMgetDeviceInfo();
			oCtrl = getController();

			bool bDvHandled;
			// Notification, device info update and recovery happen only when device info exists
			// and checkHandler returns true.
			if (oDvInfo == null)
			{
				bDvHandled = false;
			}
			else if (checkHandler(oDvInfo) == true)
			{
				bDvHandled = true;
			}
			else
			{
				bDvHandled = false;
			}

			if (oCtrl != null)
			{
				if (bDvHandled == true)
				{
					oCtrl.OMpreNotify(OMgetDeviceName());
				}
			}

			if (oDvInfo != null)
			{
				if (bDvHandled == true)
				{
					try
					{
						// Failures while marking the device info and disabling the status are
						// ignored so the close handshake below still runs.
						oDvInfo.OMsetState(2);
						PRO_oStatus.OMsetDisable();
					}
					catch (OMException)
					{
						//do nothing
					}
				}
			}
			if (PRO_bLockClose)
			{
				// Releases an OMclose that is waiting on the coup-de-grace rendezvous.
				PRO_oCoupDeGrace.OMsignal(0, 1, true);
			}

			// A run flag still set means OMclose did not end the loop, so the exit counts as
			// unserviced and may set the recovery flag before post-notification.
			if (PRO_bOkToRun == true)
			{
				PRO_oMeters.OMincUnsrvcCount();

				if (oDvInfo != null)
				{
					if (bDvHandled == true)
					{
						if (oDvInfo.OMgetEnableRecovery() == true)
						{
							oDvInfo.OMsetRecoveryFlag();
						}
					}
				}

				if (oCtrl != null)
				{
					if (bDvHandled == true)
					{
						oCtrl.OMpostNotify(OMgetDeviceName());
					}
				}
			}
		}

		public virtual void OMclose()
		{
			Thread oCurThread;

			// The catch restores this initial 8 if reading the state itself fails.
			int iDeviceState = 8;



			if (!PRO_oStatus.OMlock())
			{
				throw OMErrors.OMcreate(OMErrors.SYNCH_ERROR, this, "OMclose");
			}

			try
			{
				iDeviceState = PRO_oStatus.OMgetState();

				if (iDeviceState == 2)
				{
					throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "OMclose");
				}
				else if (iDeviceState == 7 || iDeviceState == 3 || iDeviceState == 4 || iDeviceState == 6)
				{
					throw OMErrors.OMcreate(OMErrors.IN_PROGRESS_ERROR, this, "OMclose");
				}

				PRO_oStatus.OMsetState(7);
				// Clearing the flag before doClose lets the Run loop stop after its current OMrun.
				PRO_bOkToRun = false;

				doClose();

				PRO_oStatus.OMsetState(2);

				if (PRO_bLockClose)
				{
					oCurThread = Thread.CurrentThread;
					// On PRO_oThread the wait is skipped, since Run cannot reach its signal while
					// that thread is inside OMclose.
					if (!oCurThread.Equals(PRO_oThread))
					{
						// Waits up to OMMisc.OMgetSynchTimeOut for Run to signal; a timeout raises
						// SYNCH_ERROR, and the catch then restores the earlier state although
						// doClose has already run.
						if (!PRO_oCoupDeGrace.OMsignalTimed(1, -1, false, OMMisc.OMgetSynchTimeOut()))
						{
							throw OMErrors.OMcreate(OMErrors.SYNCH_ERROR, this, "OMclose");
						}
					}
				}
			}
			catch (OMException e)
			{
				PRO_oStatus.OMsetState(iDeviceState);
				throw OMErrors.OMappend(e, OMErrors.UNSPECIFIED_ERROR, this, "OMclose");
			}
			finally
			{
				// The status lock is released on every path, including the errors above.
				PRO_oStatus.OMunlock();
			}
		}

		protected internal virtual void setDeviceInfo(OMDeviceInfo oDeviceInfo)
		{
			PRO_oDeviceInfo = oDeviceInfo;
		}

		public virtual OMDeviceInfo OMgetDeviceInfo()
		{
			return PRO_oDeviceInfo;
		}

		protected internal virtual void setController(OMNotifier oController)
		{
			PRO_oController = oController;
		}

		protected internal virtual OMNotifier getController()
		{
			return PRO_oController;
		}

		protected internal virtual void setStatus(OMStatus oStatus)
		{
			// A null status is rejected because Run, OMclose, OMenable and OMdisable all lock it.
			if (oStatus == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "setStatus");
			}
			PRO_oStatus = oStatus;
		}

		public virtual OMStatus OMgetStatus()
		{
			return PRO_oStatus;
		}

		protected internal virtual void setDeviceName(string sName)
		{
			if (sName == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "setDeviceName");
			}
			PRO_sDeviceName = sName;
		}

		public virtual string OMgetDeviceName()
		{
			return PRO_sDeviceName;
		}

		protected internal virtual void setCallback(OMCallback oCallback)
		{
			if (oCallback == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "setCallback");
			}
			PRO_oCallback = oCallback;
		}

		public virtual OMCallback OMgetCallback()
		{
			return PRO_oCallback;
		}

		protected internal virtual void setContext(Object oContext)
		{
			PRO_oContext = oContext;
		}

		public virtual object OMgetContext()
		{
			return PRO_oContext;
		}

		public virtual void OMenable()
		{
			if (!PRO_oStatus.OMlock())
			{
				throw OMErrors.OMcreate(OMErrors.SYNCH_ERROR, this, "OMenable");
			}

			try
			{
				enable();
			}
			catch (OMException e)
			{
				throw e;
			}
			finally
			{
				// An unlock failure raises SYNCH_ERROR from the finally block, which replaces any
				// exception coming from enable.
				if (!PRO_oStatus.OMunlock())
				{
					throw OMErrors.OMcreate(OMErrors.SYNCH_ERROR, this, "OMenable");
				}
			}
		}

		public virtual void OMdisable()
		{
			if (!PRO_oStatus.OMlock())
			{
				throw OMErrors.OMcreate(OMErrors.SYNCH_ERROR, this, "OMdisable");
			}

			try
			{
				disable();
			}
			catch (OMException e)
			{
				throw e;
			}
			finally
			{
				if (!PRO_oStatus.OMunlock())
				{
					throw OMErrors.OMcreate(OMErrors.SYNCH_ERROR, this, "OMdisable");
				}
			}
		}

		public virtual OMDeviceMeters OMgetDeviceMeters()
		{
			return PRO_oMeters;
		}

		protected internal virtual void setDeviceMeters(OMDeviceMeters oMeters)
		{
			PRO_oMeters = oMeters;
		}

		public virtual void OMresetDeviceMeters()
		{
			PRO_oMeters.OMreset();
		}

		protected internal virtual void enable()
		{
			// Enabling an enabled device raises ALREADY_EXISTS_ERROR; otherwise the status, the
			// flag and the enabler rendezvous that the Run loop meets while disabled are all
			// updated.
			if (PRO_oStatus.OMisEnabled())
			{
				throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "enable");
			}

			PRO_oStatus.OMsetEnable();
			PRO_bEnabled = true;
			PRO_oEnabler.OMsignal(0, 1, true);
		}

		/// <summary>
		/// Unlike enable, this skips the status check and leaves OMStatus unchanged; it only sets
		/// the flag and signals the enabler.
		/// </summary>
		protected internal virtual void enable_internal()
		{
			PRO_bEnabled = true;
			PRO_oEnabler.OMsignal(0, 1, true);
		}

		/// <summary>
		/// Disabling signals nothing; the loop meets the enabler rendezvous on its next pass.
		/// </summary>
		protected internal virtual void disable()
		{
			if (!PRO_oStatus.OMisEnabled())
			{
				throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "disable");
			}

			PRO_oStatus.OMsetDisable();
			PRO_bEnabled = false;
		}

		protected internal virtual void setHandler(OMDeviceInfo oDvInfo)
		{
			// The handler is identified by the hash code of the thread running Run.
			oDvInfo.OMsetHandler((Thread.CurrentThread).GetHashCode());
		}

		protected internal virtual bool checkHandler(OMDeviceInfo oDvInfo)
		{
			return(oDvInfo.OMisHandler());
		}

	}

}
