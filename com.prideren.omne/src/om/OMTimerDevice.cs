using System;
using System.Threading;
using System.Runtime.CompilerServices;
namespace com.prideren.omne.om
{
	/// <summary> The OMTimerDevice class defines a monitor device that executes
	/// its callback periodically: it waits for a given amount of time and
	/// then calls the callback again.
	/// Its purpose is to allow a pre-defined,
	/// pre-packaged object to execute some actions based on time, such as
	/// a heartbeat device.
	/// </summary>
	
	public class OMTimerDevice:OMDevice
	{
        public virtual void  OMsetTimerFreq(long lFrequency)
		{
			if (lFrequency < 0)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMTimerDevice");
			}
			PRO_lFrequency = lFrequency;
			interrupt();
		}
        public virtual long OMgetTimerFreq()
		{
			return PRO_lFrequency;
		}
		protected internal virtual void  interrupt()
		{
			PRO_bInterrupted = true;
			PRO_oThread.Interrupt();
            
		}
		
		/// <summary> Define device behavior.  The Timer Device always makes the device to
		/// it's monitoring callback routine every t milliseconds.
		/// 
		/// </summary>
		public override void  OMrun()
		{
			// Sleep for the specified time, and then call
			// the callback routine
			OMTimerCallback oCallback;
			try
			{
				Thread.Sleep(new TimeSpan((System.Int64) 10000 * PRO_lFrequency));
			}
			catch (System.Threading.ThreadInterruptedException e)
			{
				// We've been interrupted.  This should only be through the close
				// method.  In that case it's okay.  Otherwise, we've been
				// interrupted for another reason!  Log it!
				if (PRO_bOkToRun)
				{
					if (!PRO_bInterrupted)
					{
						OMMisc.OMlog(this + " InterruptedException : " + e);
					}
				}
				else
				{
					// We interrupted it because we need to kill it
					// so make sure that it is disabled!
					PRO_oStatus.OMsetDisable();
				}
				PRO_bInterrupted = false;
				return ;
			}
			catch (System.Exception e)
			{
				OMMisc.OMlog(this + " Exception : " + e);
				throw OMErrors.OMcreate(OMErrors.UNSPECIFIED_ERROR, this, "OMrun");
			}
			if (!PRO_bEnabled || !PRO_bOkToRun)	// a close re-enables a stopped timer: no call then
			{
				return ;
			}

			oCallback = (OMTimerCallback) OMgetCallback();
			try
			{
				oCallback.OMcall(OMgetDeviceName(), OMgetContext());
			 }
			catch (OMException e)
			{
				OMMisc.OMlog(this + "(" + OMgetDeviceName() + ") : " + e);
			}
		}
		
		protected internal long PRO_lFrequency;
		protected internal bool PRO_bInterrupted;
        protected internal OMTimerDevice(string sName, long lFrequency, OMTimerCallback oCallback, System.Object oContext, OMNotifier oController, OMTimerDeviceInfo oDeviceInfo, OMRendezvous oLock):base(sName, oCallback, oContext, oController, oDeviceInfo, oLock, true)
		{
			if (lFrequency < 0)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMTimerDevice");
			}
			PRO_lFrequency = lFrequency;
			setStatus(new OMStatus());

			PRO_bInterrupted = false;
			PRO_oThread = new Thread(new ThreadStart(Run));
            PRO_oThread.Name = sName;
            
            OMMisc.OMgetProcGroup().Add(PRO_oThread);
            PRO_oThread.Priority = OMTags.DEFAULT_PRIORITY;
            PRO_oThread.IsBackground = true;
			PRO_oThread.Start();
		}
        /// <summary> Callback handler for open. The openDevice() method calls this
		/// method when a device is actually opened.
		/// 
		/// </summary>
		/// <seealso cref="">
		/// OMDevice#OMopen(String, OMDeviceInfo)
		/// </seealso>
		
		protected override void  doOpen()
		{
			
			OMTimerDeviceInfo oDeviceInfo;
			if ((oDeviceInfo = (OMTimerDeviceInfo) OMgetDeviceInfo()) != null)
			{
				oDeviceInfo.OMsetState(3);
				
				OMOpenCloseCallback oUserCallBack;
				string sDevName = oDeviceInfo.OMgetDeviceName();
				oUserCallBack = oDeviceInfo.OMgetFinishOpen();
				PRO_oEx = null;
				if (oUserCallBack != null)
				{
					try
					{
						oUserCallBack.OMcall(sDevName, oDeviceInfo.OMgetContext());
					}
					catch (OMException oEx)
					{
						PRO_oEx = oEx;
					}
					catch (System.Exception e)
					{
						PRO_oEx = OMErrors.OMcreate(OMErrors.RUNTIME_ERROR, this, "Exception : " + e);
					}
					finally
					{
						if (PRO_oEx != null)
						{
							oDeviceInfo.OMsetState(2);
							doSignal();
							throw OMErrors.OMcreate(OMErrors.CREATE_ERROR, this, "doOpen");
						}
					}
				}
				oDeviceInfo.OMsetDevice(this);
				oDeviceInfo.OMsetDeviceMeters(OMgetDeviceMeters());
				oDeviceInfo.OMsetStatus(OMgetStatus());
				oDeviceInfo.OMincOpenCount();
				oDeviceInfo.OMsetState(5);
			}
		}
		
		/// <summary> Callback handler for signal. The OMsignal() of the OMDevice class calls
		/// this method when signalling other devices that some condition has occurred.
		/// 
		/// </summary>
		
		protected override void  doSignal()
		{
			// Signal our lock, if any
			if (PRO_oLock != null)
			{
				PRO_oLock.OMsignal(0, 1, true);
			}
		}
		
		/// <summary> Callback handler for close. This method is called when the
		/// device has to be close, i.e. when no one is using the
		/// device anymore.
		/// 
		/// </summary>
		/// <exception cref="OMException">int  _OM_EXCEPTION<p>
		/// User provided close_callback threw an OMException or Java Exception<br></exception>
		protected override void  doClose()
		{
			OMTimerDeviceInfo oDeviceInfo;
			bool yJavaEx = false;
			OMException oJavaEx = null;
			
			if ((oDeviceInfo = (OMTimerDeviceInfo) OMgetDeviceInfo()) != null)
			{
				oDeviceInfo.OMsetState(7);
				OMOpenCloseCallback oUserCallback;
				string sDevName = oDeviceInfo.OMgetDeviceName();
				oUserCallback = oDeviceInfo.OMgetStartClose();
				if (oUserCallback != null)
				{
					try
					{
						oUserCallback.OMcall(sDevName, oDeviceInfo.OMgetContext());
					}
					catch (OMException oEx)
					{
						yJavaEx = true;
						oJavaEx = oEx;
					}
					catch (System.Exception e)
					{
						yJavaEx = true;
						oJavaEx = OMErrors.OMcreate(OMErrors.RUNTIME_ERROR, this, "Exception : " + e);
					}
				}
				oDeviceInfo.OMincCloseCount();
				oDeviceInfo.OMsetDevice(null);
				oDeviceInfo.OMsetDeviceMeters(null);
				oDeviceInfo.OMsetState(2);
			}
			try
			{
				// Leave the thread always running: re-enable the device if it
				// is disabled, then interrupt it so that the timer thread can
				// finish its tasks.
				if (!PRO_oStatus.OMisEnabled())
				{
					// device is disabled!
					enable();
				}
				interrupt(); // allow finishing tasks of timer device thread to complete
			}
			catch (OMException oEx)
			{
				if (yJavaEx)
				{
					throw oJavaEx;
				}
				throw oEx;
			}
			finally
			{
				if (yJavaEx)
				{
					throw oJavaEx;
				}
			}
		}
	}
}
