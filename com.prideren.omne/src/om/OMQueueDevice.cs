using System;
using System.Collections;
using System.Threading;
namespace com.prideren.omne.om
{
	/// <summary> The OMQueueDevice class defines an in-process message queue:
	/// messages added with OMaddToQueue are handed, in order, to its
	/// stream callback by the device's own thread while it is enabled.
	/// </summary>
	public class OMQueueDevice:OMDevice
	{
		protected internal Queue PRO_oQueue;
		protected internal OMRendezvous PRO_oTrigger;

		protected internal OMQueueDevice(string sName, OMStreamCallback oCallback, OMNotifier oController, OMQueueDeviceInfo oDeviceInfo, OMRendezvous oLock, System.Object oContext):base(sName, oCallback, oContext, oController, oDeviceInfo, oLock, true)
		{
			setStatus(new OMStatus());
			setDeviceMeters(new OMQueueMeters());
			PRO_oQueue = new Queue();
			PRO_oTrigger = new OMRendezvous();

			PRO_oThread = new Thread(new ThreadStart(Run));
			PRO_oThread.Name = sName;
			OMMisc.OMgetProcGroup().Add(PRO_oThread);
			PRO_oThread.Priority = OMTags.DEFAULT_PRIORITY;
			PRO_oThread.IsBackground = true;
			PRO_oThread.Start();
		}

		/// <summary> Adds a message at the end of the queue.
		/// </summary>
		public virtual void  OMaddToQueue(OMMessage oMsg)
		{
			if (oMsg == null)
			{
				throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddToQueue");
			}
			lock (PRO_oTrigger)
			{
				PRO_oQueue.Enqueue(oMsg);
				((OMQueueMeters) PRO_oMeters).OMincQueued();
				((OMQueueMeters) PRO_oMeters).OMincBytesQueued(oMsg.OMgetMsgLen());
				PRO_oTrigger.OMsignal(0, 1, true);
			}
		}

		/// <summary> Waits for messages, then hands each queued message to the
		/// callback while the device is enabled.
		/// </summary>
		public override void  OMrun()
		{
			OMMessage oMsg;

			PRO_oTrigger.OMsignalAndReset(1, false);

			while (PRO_bOkToRun && PRO_bEnabled)
			{
				lock (PRO_oTrigger)
				{
					if (PRO_oQueue.Count == 0)
					{
						return;
					}
					oMsg = (OMMessage) PRO_oQueue.Dequeue();
					// consumed before the call: the callback sees what is left
					((OMQueueMeters) PRO_oMeters).OMincConsumed();
					((OMQueueMeters) PRO_oMeters).OMincBytesConsumed(oMsg.OMgetMsgLen());
				}
				try
				{
					((OMStreamCallback) OMgetCallback()).OMcall(OMgetDeviceName(), oMsg, OMgetContext());
				}
				catch (OMException e)
				{
					OMMisc.OMlog(this + "(" + OMgetDeviceName() + ") : " + e);
				}
			}
		}

		protected override void  doOpen()
		{
			OMQueueDeviceInfo oDeviceInfo;
			if ((oDeviceInfo = (OMQueueDeviceInfo) OMgetDeviceInfo()) != null)
			{
				oDeviceInfo.OMsetState(OMStatus.DEVICE_OPEN_IN_PROGRESS);

				OMOpenCloseCallback oUserCallBack = oDeviceInfo.OMgetFinishOpen();
				PRO_oEx = null;
				if (oUserCallBack != null)
				{
					try
					{
						oUserCallBack.OMcall(oDeviceInfo.OMgetDeviceName(), oDeviceInfo.OMgetContext());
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
							oDeviceInfo.OMsetState(OMStatus.DEVICE_CLOSED);
							doSignal();
							throw OMErrors.OMcreate(OMErrors.CREATE_ERROR, this, "doOpen");
						}
					}
				}
				oDeviceInfo.OMsetDevice(this);
				oDeviceInfo.OMsetDeviceMeters(OMgetDeviceMeters());
				oDeviceInfo.OMsetStatus(OMgetStatus());
				oDeviceInfo.OMincOpenCount();
				oDeviceInfo.OMsetState(OMStatus.DEVICE_OPEN);
			}
		}

		protected override void  doSignal()
		{
			if (PRO_oLock != null)
			{
				PRO_oLock.OMsignal(0, 1, true);
			}
		}

		protected override void  doClose()
		{
			OMQueueDeviceInfo oDeviceInfo;
			OMException oCallEx = null;

			if ((oDeviceInfo = (OMQueueDeviceInfo) OMgetDeviceInfo()) != null)
			{
				oDeviceInfo.OMsetState(OMStatus.DEVICE_CLOSE_IN_PROGRESS);
				OMOpenCloseCallback oUserCallback = oDeviceInfo.OMgetStartClose();
				if (oUserCallback != null)
				{
					try
					{
						oUserCallback.OMcall(oDeviceInfo.OMgetDeviceName(), oDeviceInfo.OMgetContext());
					}
					catch (OMException oEx)
					{
						oCallEx = oEx;
					}
					catch (System.Exception e)
					{
						oCallEx = OMErrors.OMcreate(OMErrors.RUNTIME_ERROR, this, "Exception : " + e);
					}
				}
				oDeviceInfo.OMincCloseCount();
				oDeviceInfo.OMsetDevice(null);
				oDeviceInfo.OMsetDeviceMeters(null);
				oDeviceInfo.OMsetState(OMStatus.DEVICE_CLOSED);
			}

			// wake the queue thread so that it can end
			enable_internal();
			PRO_oTrigger.OMsignal(0, 1, true);

			if (oCallEx != null)
			{
				throw oCallEx;
			}
		}

		protected internal override void  enable()
		{
			base.enable();
			PRO_oTrigger.OMsignal(0, 1, true);
		}
	}
}
