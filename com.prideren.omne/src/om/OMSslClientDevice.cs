using System;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;
using System.Security.Authentication;

namespace com.prideren.omne.om
{
	/**
	 * OMSslClientDevice is used when an a newly connected but unencrypted 
	 * connection needs to be converted to SSL.
	 * @since OMne 3.0.0
	 */
	public class OMSslClientDevice : OMIODevice
	{
		protected internal OMSslClientStream PRO_oClientStream;

		/******************* Constructors ********************/

		protected internal OMSslClientDevice(String sName, String sPhysicalName, 
			OMStreamCallback oCallback, OMOpenCloseCallback oFinishOpen, Object oContext, 
			OMNotifier oController, OMSslDeviceInfo oDeviceInfo): 
			base(OMnlayer.OM_OBJ_TYPE_CLIENT, sName, sPhysicalName, oCallback, oController, oContext)
		{
			initSslClientDevice(sName, sPhysicalName, oCallback, oFinishOpen, oContext, oDeviceInfo);
		}

		/************************ OMIODevice Overrides *************************/
		
		/**
		 * This method is called in the NotifyThread (this is especially important to
		 * remember when using resources shared with the InputThread or OutputThread as
		 * you will require synchronization) just prior to notifying the application
		 * that a device is released and will be destroyed.
		 * @param sDeviceName The name of the device being destroyed.
		 */
		public override void OMpreNotify(String sDeviceName)
		{
            try
            {
                PRO_oClientStream.OMstopInput();
            }
            catch (Exception e)
            { }

			base.OMpreNotify(sDeviceName);
		}

		/**
		 * Sets the SSL client stream used by this device.
		 */
		protected internal virtual void setClientStream (OMSslClientStream oStream)
		{
			if (oStream == null)
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "setClientStream");

			PRO_oClientStream = oStream;
		}

		protected internal virtual void initSslClientDevice(String sName, 
			String sPhysicalName, OMStreamCallback oCallback, 
			OMOpenCloseCallback oFinishOpen, Object oContext, OMSslDeviceInfo oDeviceInfo)
		{
			if (oDeviceInfo == null)
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "initSslClientDevice");

			try
			{
				OMRendezvous oThreadRendezvous = new OMRendezvous();
				OMResolver oRes = new OMResolver();
				OMAddress oResolveAddress = oRes.OMresolveAddr(sPhysicalName);
				String sResolveAddr;

				if (oResolveAddress.OMgetAddress() == null)
				{
					sResolveAddr = oResolveAddress.OMgetHost();
				}
				else
				{
					sResolveAddr = oResolveAddress.OMgetAddress();
				}

				// we need to set the device state to open in progress so the subsystems don't try and
				// reset it to an active state when the I/O devices are initialized.
				oDeviceInfo.OMsetState(OMStatus.DEVICE_OPEN_IN_PROGRESS);

				PRO_oClientStream = new OMSslClientStream(sResolveAddr, oResolveAddress.OMgetPort(), 
					sName, oResolveAddress.OMgetName(), OMnlayer.OM_RELAY_FLAG_PASS_NO_ENTITLEMENT_CHECK,
					oDeviceInfo.OMgetCertFile());

				PRO_oOutputDevice = new OMOutputDevice(sName, PRO_oOutputStatus, 
					(OMStream)PRO_oClientStream, (OMNotifier)this, (OMDeviceInfo)oDeviceInfo,
					oThreadRendezvous, true);

				PRO_oInputDevice = new OMInputDevice(sName, oCallback, oContext, PRO_oInputStatus,
					(OMStream)PRO_oClientStream, (OMNotifier)this, (OMDeviceInfo)oDeviceInfo,
					oThreadRendezvous, true, true);

				OMopenIO(oDeviceInfo, oFinishOpen, oThreadRendezvous, oContext);
			}
			catch (OMException e)
			{
				oDeviceInfo.OMsetState(OMnlayer.OM_DEVICE_STATE_CLOSED);
				extinguish();
				throw OMErrors.OMappend(e, OMErrors.CREATE_ERROR, this, "initSslClientDevice");
			}
		}

		/**
		 * The required destructor.
		 */

		~OMSslClientDevice()
		{
			extinguish();
		}

		protected internal override void triggerRelease()
		{
			try
			{
				OMqueueMessage (OMMisc.OMcreateDestroyRequest());
			}
			catch (OMException e) {}
		}

        protected internal virtual void extinguish()
        {
            try
            {
                PRO_oInputDevice.OMclose();
            }
            catch (Exception e) { }
            try
            {
                PRO_oOutputDevice.OMclose();
            }
            catch (Exception e) { }
            try
            {
                if (PRO_oClientStream != null)
                {
                    PRO_oClientStream.OMcloseStream();
                    PRO_oClientStream = null;
                }
            }
            catch (Exception e) { }
        }
	}
}
