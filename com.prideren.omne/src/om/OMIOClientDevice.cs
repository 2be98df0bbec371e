using System;

namespace com.prideren.omne.om
{

    /// <summary>A client IO device.
    /// <para>
    /// Devices have OMStatus objects that show the current status of the
    /// device.  The enabled state of a device is determined by the enabled state
    /// of its input and output status objects.  In general, when disabled
    /// a device cannot request services.
    /// </para></summary>
    /// <seealso cref="OMDeviceMeters"/>
    /// <seealso cref="OMStreamMeters"/>
    public class OMIOClientDevice : OMIODevice
    {
        /// <summary>Creates a client device blocking on I/O network startup in the
        /// constructor until I/O completes.
        /// <para>
        /// This is just here for backward compatability.
        /// </para></summary>
        /// <param name="sName">the name of the device.</param>
        /// <param name="oCallback">This callback object should probably provide
        /// further synchronization if the callback services multiple devices
        /// simultaneously.</param>
        /// <seealso cref="OMIOClientDevice(String,String,String,OMStreamCallback,OMOpenCloseCallback,Object,OMNotifier,OMIODeviceInfo,int,int)"/>
        protected internal OMIOClientDevice(string sName, OMStreamCallback oCallback)
			: base(OMMisc.OM_INOUTDEV, sName, sName, oCallback, null, null)
        {

            initIOClientDevice(sName, sName, null, oCallback, null, null, null, OMMisc.OM_BLOCKING_IO, OMTags.OS_PROTOCOL);
        }

		/// <summary>Creates a client device.
		/// <para>
		/// With OMMisc.OM_BLOCKING_IO this component blocks on I/O network
		/// startup in the constructor until I/O completes, and the open callback
		/// is called before the constructor returns.  With
		/// OMMisc.OM_NON_BLOCKING_IO I/O is opened in a separate thread.
		/// </para></summary>
		/// <param name="sName">the name of the device.</param>
		/// 
		/// <param name="sPhysicalName">This will be used to communicate over the
		/// network.</param>
		/// 
		/// <param name="oCallback">This callback object should probably provide
		/// futher synchronization if the callback services multiple devices
		/// simultaneously.</param>
		/// 
		/// <param name="oFinishOpen">This callback is sent after I/O has been
		/// established.  The device is in the input enabled state and must
		/// be disabled to cease input processing.</param>
		/// 
		/// <param name="oContext">This is the context used by the callbacks.</param>
		/// 
		/// <param name="oController">The controller of this device.  This would
		/// typically be an OMNEVerse instance if this device is a member of a
		/// Verse.</param>
		/// 
		/// <param name="oDeviceInfo">The device's device info.</param>
		/// 
		/// <param name="iBlocking">OMMisc.OM_BLOCKING_IO or OMMisc.OM_NON_BLOCKING_IO.</param>
		/// 
		protected internal OMIOClientDevice(string sName, string sPhysicalName,
		OMStreamCallback oCallback, OMOpenCloseCallback oFinishOpen, object
		oContext, OMNotifier oController, OMIODeviceInfo oDeviceInfo, int
		iBlocking) 
		: base(OMMisc.OM_INOUTDEV, sName, sPhysicalName, oCallback, oController, oContext)
		{

            initIOClientDevice(sName, sPhysicalName, null, oCallback, oFinishOpen,
				oContext, oDeviceInfo, iBlocking, OMTags.OS_PROTOCOL);
		}

		/// <summary>Creates a client device.
		/// <para>
		/// I/O is opened in a separate thread, so the constructor returns before
		/// I/O completes.
		/// </para></summary>
		/// <param name="sName">the name of the device.</param>
		/// <param name="sPhysicalName">This is used for communication.</param>
		/// <param name="oCallback">This callback object should probably provide
		/// futher synchronization if the callback services multiple devices
		/// simultaneously.</param>
		/// <param name="oFinishOpen">This callback is sent after I/O has been
		/// established.  The device is in the input enabled state and must
		/// be disabled to cease input processing.</param>
		/// <param name="oContext">This is the context used by the callbacks.</param>
		/// <param name="oController">The controller of this device.  This would
		/// typically be an OMNEVerse instance if this device is a member of a
		/// Verse.</param>
		/// <param name="oDeviceInfo">The device's device info.</param>

		protected internal OMIOClientDevice(string sName, string sPhysicalName,
		OMStreamCallback oCallback, OMOpenCloseCallback oFinishOpen, object
		oContext, OMNotifier oController, OMIODeviceInfo oDeviceInfo) 
		: base(OMMisc.OM_INOUTDEV, sName, sPhysicalName, oCallback, oController, oContext)
		{

            initIOClientDevice(sName, sPhysicalName, null, oCallback, oFinishOpen,
				oContext, oDeviceInfo, OMMisc.OM_NON_BLOCKING_IO, OMTags.OS_PROTOCOL);
		}

		/// <summary>Creates a client device.
		/// <para>
		/// With OMMisc.OM_BLOCKING_IO this component blocks on I/O network
		/// startup in the constructor until I/O completes, and the open callback
		/// is called before the constructor returns.  With
		/// OMMisc.OM_NON_BLOCKING_IO I/O is opened in a separate thread.
		/// </para></summary>
		/// <param name="sName">the name of the device.</param>
		/// <param name="sPhysicalName">This will be used to create the remote
		/// datagram socket.</param>
		/// <param name="sProxyAddr">The proxy address.  This may be null.</param>
		/// <param name="oCallback">This callback object should probably provide
		/// futher synchronization if the callback services multiple devices
		/// simultaneously.</param>
		/// <param name="oFinishOpen">This callback is sent after I/O has been
		/// established.  The device is in the input enabled state and must
		/// be disabled to cease input processing.</param>
		/// <param name="oContext">This is the context used by the callbacks.</param>
		/// <param name="oController">The controller of this device.  This would
		/// typically be an OMNEVerse instance if this device is a member of a
		/// Verse.</param>
		/// <param name="oDeviceInfo">The device's device info.</param>
		/// <param name="iBlocking">OMMisc.OM_BLOCKING_IO or OMMisc.OM_NON_BLOCKING_IO.</param>
		/// <param name="iProtocol">The protocol - OMTags.OS_PROTOCOL or OMTags.HTTP_TNL_PROTOCOL.</param>

		protected internal OMIOClientDevice(string sName, string sPhysicalName,
			string sProxyAddr, OMStreamCallback oCallback, OMOpenCloseCallback
			oFinishOpen, object oContext, OMNotifier oController, OMIODeviceInfo
			oDeviceInfo, int iBlocking, int iProtocol) 
			: base(OMMisc.OM_INOUTDEV, sName, sPhysicalName, oCallback, oController, oContext)
		{

            initIOClientDevice(sName, sPhysicalName, sProxyAddr, oCallback, oFinishOpen,
			oContext, oDeviceInfo, iBlocking, iProtocol);
		}

		/// <summary>Called just before I/O is closed.
		/// <para>
		/// This allows the device's controller to preform actions just before
		/// I/O is closed.
		/// </para></summary>
		/// <param name="sDeviceName">the name of this device.</param>
		/// <see cref="OMNotifier.OMpreNotify(String)">OMNotifier.OMpreNotify(String)</see>
		public override void OMpreNotify(string sDeviceName)
		{

			try
			{

				PRO_oClientStream.OMstopInput();
			}
			catch (Exception oException)
			{
			}
			base.OMpreNotify(sDeviceName);
		}

		/// <summary>Sets the client stream. This is used internally.</summary>
		protected internal virtual void setClientStream(OMClientStream oStream)
		{

			if (oStream == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "setClientStream");
			}

			PRO_oClientStream = oStream;
		}
		
		protected internal virtual void initIOClientDevice(string sName, string
			sPhysicalName, string sProxyAddr, OMStreamCallback oCallback,
			OMOpenCloseCallback oFinishOpen, object oContext, OMIODeviceInfo
			oDeviceInfo, int iBlocking, int iProtocol)
		{

			OMResolver oResolver;
			OMAddress oAddr;
			OMAddress oProxyAddr;
			if (iBlocking != OMMisc.OM_BLOCKING_IO && iBlocking !=
				OMMisc.OM_NON_BLOCKING_IO)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMIOClientDevice");
			}

			if (iProtocol != OMTags.OS_PROTOCOL && iProtocol != OMTags.HTTP_TNL_PROTOCOL)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMIOClientDevice");
			}
			if (iBlocking == OMMisc.OM_NON_BLOCKING_IO)
			{
                OMIOCreator creator = new OMIOCreator(
					this,
					sName,
					sPhysicalName,
                    sProxyAddr,
					oCallback,
					oFinishOpen,
					oContext,
					this,
					oDeviceInfo,
					PRO_oInputStatus,
					PRO_oOutputStatus,
					(OMNEVerse) PRO_oController,
					iProtocol);

				System.Threading.Thread oThread = new System.Threading.Thread(new System.Threading.ThreadStart(creator.Run));
				oThread.Name = "creator:"+sName;

				OMMisc.OMgetProcGroup().Add(oThread);
                
				oThread.Start();
			}
			else
			{
				try
				{
					OMRendezvous oLock;

					oLock = new OMRendezvous();
					oResolver = new OMResolver();
					oAddr = oResolver.OMresolveAddr(sPhysicalName);

					string sMachine;
					if (oAddr.OMgetAddress() == null)
						sMachine = oAddr.OMgetHost();
					else
						sMachine = oAddr.OMgetAddress();

                    string sProxyMachine; 
                    int iProxyPort;

                    if (sProxyAddr != null)
                    {
                        oProxyAddr = oResolver.OMresolveAddr(sProxyAddr);
                        if (oProxyAddr.OMgetAddress() == null)
                        {
                            sProxyMachine = oProxyAddr.OMgetHost();
                            iProxyPort = oProxyAddr.OMgetPort();
                        }
                        else 
                        {
                            sProxyMachine = oProxyAddr.OMgetAddress();
                            iProxyPort = oProxyAddr.OMgetPort();
                        }

                    }
                    else 
                    {
                        sProxyMachine = null;
                        iProxyPort = 0;
                    }
					if (oDeviceInfo != null)
					{
						oDeviceInfo.OMsetState(3);
					}
                    if (iProtocol == OMTags.OS_PROTOCOL)
					{
						PRO_oClientStream = new OMClientStream(sMachine, 
							oAddr.OMgetPort(), sProxyMachine, iProxyPort, sName,  oAddr.OMgetName(),
							OMTags.AUTHENTICATE);
					}
					else if (iProtocol == OMTags.HTTP_TNL_PROTOCOL)
					{
						PRO_oClientStream = new OMTnlClientStream(sMachine, 
                            oAddr.OMgetPort(), sName, oAddr.OMgetName(),
							OMTags.AUTHENTICATE);
					}

					PRO_oOutputDevice = new OMOutputDevice(sName, PRO_oOutputStatus,
						PRO_oClientStream, this, oDeviceInfo, oLock, true);
					PRO_oInputDevice = new OMInputDevice(sName, oCallback,
						oContext, PRO_oInputStatus, PRO_oClientStream, this,
						oDeviceInfo, oLock, true, true);
					OMopenIO(oDeviceInfo, oFinishOpen, oLock, oContext);
				}
				catch (OMException oException)
				{

					if (oDeviceInfo != null)
					{
						oDeviceInfo.OMsetState(2);
					}

					extinguish();
					throw OMErrors.OMappend(oException, OMErrors.CREATE_ERROR, this,
						"initIOClientDevice");
				}
			}
		}
		
		~OMIOClientDevice()
		{

			extinguish();
		}
		
		/// <summary>Triggers a release of the device and stream.
		/// <para>
		/// Called only when the client is closing I/O.
		/// </para></summary>
		protected internal override void triggerRelease()
		{

			try
			{

				OMqueueMessage(OMMisc.OMcreateDestroyRequest());
			}
			catch (OMException oException)
			{
			}
		}
		
		/// <summary>Releases any resources used by this device.</summary>
		protected internal virtual void extinguish()
		{

			try
			{

				PRO_oInputDevice.OMclose();
			}
			catch (Exception oException)
			{
			}

			try
			{

				PRO_oOutputDevice.OMclose();
			}
			catch (Exception oException)
			{
			}

			try
			{
				if( PRO_oClientStream != null )
				{
					PRO_oClientStream.OMcloseStream();
					PRO_oClientStream = null;
				}
			}
			catch (Exception oException2)
			{
			}
		}
		
		/// <summary>A reference to the client stream created by this device.</summary>
		protected internal OMClientStream PRO_oClientStream;
    }
}
