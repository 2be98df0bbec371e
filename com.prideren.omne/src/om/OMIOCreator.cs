/*
 * Opens a client device's network I/O on a background thread, for the non-blocking path of
 * OMIOClientDevice.initIOClientDevice, which builds this object and starts Run on a thread named
 * after the device. Run follows the blocking path's steps: resolve the addresses, create the
 * client stream for the protocol, build input and output devices that share one rendezvous, attach
 * them to the device, then call OMopenIO. Failures stay on this thread and show only through the
 * device info state and the log.
 */
using System;

namespace com.prideren.omne.om {

    internal class OMIOCreator : OMPrimal {

        /// <summary>
        /// Stores the arguments and creates the rendezvous; all network work waits for Run.
        /// </summary>
        public OMIOCreator(OMIOClientDevice oIOClientDevice, string sName, 
            string sPhysicalName, string sProxyAddr, OMStreamCallback oCallback, OMOpenCloseCallback oFinishOpen,
			object oContext, OMNotifier oController, OMIODeviceInfo oDeviceInfo, OMStatus oInputStatus,
			OMStatus oOutputStatus, OMNEVerse oVerse, int iProtocol) {

			PRI_oIOClientDevice = oIOClientDevice;
			PRI_sName = sName;
			PRI_sPhysicalName = sPhysicalName;
            PRI_sProxyAddr = sProxyAddr;
			PRI_oCallback = oCallback;
			PRI_oFinishOpen = oFinishOpen;
			PRI_oContext = oContext;
			PRI_oController = oController;
			PRI_oDeviceInfo = oDeviceInfo;
			PRI_oInputStatus = oInputStatus;
			PRI_oOutputStatus = oOutputStatus;
			PRI_oVerse = oVerse;
			// The same rendezvous is handed to both devices and to OMopenIO, whose waitForDevices
			// signals it with a count of 2 for an in-out device.
			PRI_oLock = new OMRendezvous();
			PRI_iProtocol = iProtocol;
            PRI_sMachine = null;
        }

        public void Run() {

            try {
                PRI_oResolver = new OMResolver();
				PRI_oAddr = PRI_oResolver.OMresolveAddr(PRI_sPhysicalName);

				// Uses the resolved numeric address when there is one and otherwise falls back to
				// the host name.
				if (PRI_oAddr.OMgetAddress() == null)
					PRI_sMachine = PRI_oAddr.OMgetHost();
				else
					PRI_sMachine =PRI_oAddr.OMgetAddress();

                // With no proxy, the stream gets a null proxy machine and port 0.
                if (PRI_sProxyAddr != null)
                {
                    PRI_oProxyAddr = PRI_oResolver.OMresolveAddr(PRI_sProxyAddr);
                    if (PRI_oProxyAddr.OMgetAddress() == null)
                    {
                        PRI_sProxyMachine = PRI_oProxyAddr.OMgetHost();
                        PRI_iProxyPort = PRI_oProxyAddr.OMgetPort();
                    }
                    else 
                    {
                        PRI_sProxyMachine = PRI_oProxyAddr.OMgetAddress();
                        PRI_iProxyPort = PRI_oProxyAddr.OMgetPort();
                    }
                }
                else 
                {
                    PRI_sProxyMachine = null;
                    PRI_iProxyPort = 0;
                }

				if (PRI_oDeviceInfo != null)
				{
					PRI_oDeviceInfo.OMsetState(3);
				}

				// initIOClientDevice has already checked iProtocol, so one of these branches runs;
				// the tunnel stream takes no proxy.
				if (PRI_iProtocol == OMTags.OS_PROTOCOL)
				{
					PRI_oClientStream = new OMClientStream(PRI_sMachine,
						 PRI_oAddr.OMgetPort(), PRI_sProxyMachine, PRI_iProxyPort, PRI_sName,
						 PRI_oAddr.OMgetName(), OMTags.AUTHENTICATE);
				}
				else if (PRI_iProtocol == OMTags.HTTP_TNL_PROTOCOL)
				{
					PRI_oClientStream = new OMTnlClientStream(PRI_sMachine,
						PRI_oAddr.OMgetPort(), PRI_sName, PRI_oAddr.OMgetName(),
						OMTags.AUTHENTICATE);
				}
				PRI_oOutputDevice = new OMOutputDevice(PRI_sName, PRI_oOutputStatus,
					PRI_oClientStream, PRI_oController, PRI_oDeviceInfo, PRI_oLock,
					true);
				PRI_oInputDevice = new OMInputDevice(PRI_sName, PRI_oCallback,
					PRI_oContext, PRI_oInputStatus, PRI_oClientStream, PRI_oController,
					PRI_oDeviceInfo, PRI_oLock, true, true);
				// These setters must run before OMopenIO, which throws NO_HANDLE_ERROR when the
				// input or output device is null.
				PRI_oIOClientDevice.setClientStream(PRI_oClientStream);
				PRI_oIOClientDevice.setInputDevice(PRI_oInputDevice);
				PRI_oIOClientDevice.setOutputDevice(PRI_oOutputDevice);
				PRI_oIOClientDevice.OMopenIO(PRI_oDeviceInfo, PRI_oFinishOpen,
					PRI_oLock, PRI_oContext);
			}
			catch (OMException oException)
			{

				// Run has no caller to throw to, so the failure is recorded by setting the device
				// info state to 2, as the blocking path does, and any stream already built is
				// released.
				if (PRI_oDeviceInfo != null)
				{
					PRI_oDeviceInfo.OMsetState(2);
				}

				if (PRI_oClientStream != null)
				{
					PRI_oClientStream.extinguish();
				}
			}
			catch (SystemException oSystemException)
			{
				// Unlike the OMException branch, runtime exceptions are logged with the thread
				// before the same cleanup.
				OMMisc.OMlog(this + "(" + System.Threading.Thread.CurrentThread + ") RuntimeException : " + oSystemException);

				if (PRI_oDeviceInfo != null)
				{
					PRI_oDeviceInfo.OMsetState(2);
				}

				if (PRI_oClientStream != null)
				{
					PRI_oClientStream.extinguish();
				}
			}
            catch (ApplicationException oError) {
				// This branch only logs: it sets no state and releases no stream.
				OMMisc.OMlog(this + "(" + System.Threading.Thread.CurrentThread + ") Error : " + oError);
			}
		}
		
		private OMClientStream PRI_oClientStream;
		private OMIOClientDevice PRI_oIOClientDevice;
		private OMInputDevice PRI_oInputDevice;
		private OMOutputDevice PRI_oOutputDevice;
        private OMResolver PRI_oResolver;
		private OMAddress PRI_oAddr;
        private OMAddress PRI_oProxyAddr;
		private string PRI_sName;
		private string PRI_sPhysicalName;
        private string PRI_sProxyAddr;
		private string PRI_sMachine;
        private string PRI_sProxyMachine;
		private OMStreamCallback PRI_oCallback;
		private OMOpenCloseCallback PRI_oFinishOpen;
		private object PRI_oContext;
		private OMNotifier PRI_oController;
		private OMIODeviceInfo PRI_oDeviceInfo;
		private OMStatus PRI_oInputStatus;
		private OMStatus PRI_oOutputStatus;
		private OMNEVerse PRI_oVerse;
		private OMRendezvous PRI_oLock;
		private int PRI_iProtocol;
        private int PRI_iProxyPort;
	}
}
