using System;
namespace com.prideren.omne.om
{
    public class OMIOServerDevice : OMIODevice
    {
        /* The actual stream for this client */
        protected internal OMServerStream PRO_oServerStream;

        /*********************************************************************
        Constructor For OMIOServerDevice
        *********************************************************************/
	    protected internal OMIOServerDevice(System.String sName, OMServerStream oServer, OMStreamCallback oCallback, System.Object oContext, OMNotifier oController, OMIODeviceInfo oDeviceInfo, System.Threading.ThreadPriority iPriority) : base(OMIODevice.SERVER_STREAM_DEVICE, sName, sName, oCallback, oController, oContext)
        {
            initIOServerDevice(sName, oServer, oCallback, oContext, oDeviceInfo, iPriority);
        }

        /*********************************************************************
        Constructor For OMIOServerDevice
        *********************************************************************/
	    protected internal OMIOServerDevice(System.String sName, OMServerStream oServer, OMStreamCallback oCallback, System.Object oContext, OMNotifier oController) : base(OMIODevice.SERVER_STREAM_DEVICE, sName, sName, oCallback, oController, oContext)
        {
            initIOServerDevice(sName, oServer, oCallback, oContext, null, OMTags.SERVER_PRIORITY);
        }

        /*********************************************************************
        Initialize OMIOServerDevice
        *********************************************************************/
	    protected internal virtual void initIOServerDevice(System.String sName, OMServerStream oServer, OMStreamCallback oCallback, System.Object oContext, OMIODeviceInfo oDeviceInfo, System.Threading.ThreadPriority iPriority)
        {
            if (oServer == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_NO_ASSOCIATED_DEVICE, this, "OMIOServerDevice");
            }
            try
            {
                /* create a new er object for the stream */
                OMRendezvous oRndV = new OMRendezvous();
                PRO_oServerStream = oServer;

                /* Create the output device always open and can block when a client
                is connected but the output is not being read */
                PRO_oOutputDevice = new OMOutputDevice(sName, PRO_oOutputStatus, PRO_oServerStream, null, oDeviceInfo, oRndV, iPriority, true);

                /* Create the input device always open and can block when no one is
                connected to the server */
                PRO_oInputDevice = new OMInputDevice(sName, oCallback, oContext, PRO_oInputStatus, PRO_oServerStream, this, oDeviceInfo, oRndV, iPriority, true, true);

                /* Create the threads to manage this device - return when both threads
                are up or one fails */
                OMopenIO(oDeviceInfo, null, oRndV, oContext);
            }
            catch (OMException e)
            {
                if (oDeviceInfo != null)
                {
                    /* Let listener know we stopped in the middle of the open */
                    oDeviceInfo.OMsetState(OMConsts.IO_TERMINATE_STATE);
                }
                extinguish();
                throw OMErrors.OMappend(e, OMConsts.OM_COULD_NOT_INITIALIZE_DEVICE,
                                        this, "OMIOServerDevice");
            }
        }

	    /*********************************************************************
	    Destructor for OMIOServerDevice
	    *********************************************************************/
	    ~OMIOServerDevice()
        {
            extinguish();   /* Release device */
        }

        /*********************************************************************
        Cancel the er of this queue and remove the device
        *********************************************************************/
	    protected internal override void triggerRelease()
        {
            try
            {
                OMqueueMessage(OMMisc.OMcreateDestroyRequest());
            }
            catch (OMException) {}
        }

        /*********************************************************************
        Extinguish an OMIOServerDevice
        *********************************************************************/
	    protected internal virtual void extinguish()
        {
            try
            {
                PRO_oInputDevice.OMclose();
            }
            catch (System.Exception) {}
            try
            {
                PRO_oOutputDevice.OMclose();
            }
            catch (System.Exception) {}
            try
            {
                if (PRO_oServerStream != null)
                {
                    PRO_oServerStream.OMcloseStream();
                    PRO_oServerStream = null;
                }
            }
            catch (System.Exception) {} /* Fail silently */
        }
    }
}
