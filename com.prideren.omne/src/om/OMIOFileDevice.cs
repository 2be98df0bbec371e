namespace com.prideren.omne.om
{
    public class OMIOFileDevice : OMIODevice
    {
        /* The actual stream for this file */
        protected internal OMFileStream PRO_oFileStream;

        /*********************************************************************
        Constructor For OMIOFileDevice
        *********************************************************************/
	    protected internal OMIOFileDevice(int iType, System.String sName, System.String sPhysicalName, OMStreamCallback oCallback, OMOpenCloseCallback oFinishOpen, OMOpenCloseCallback oStartClose, System.Object oContext, OMNotifier oController, OMIODeviceInfo oDeviceInfo) : base(iType, sName, sPhysicalName, oCallback, oController, oContext)
        {
            initIOFileDevice(iType, sName, sPhysicalName, oCallback, oFinishOpen, oStartClose, oContext, oController, oDeviceInfo);
        }

        /*********************************************************************
        Initialize OMIOFileDevice
        *********************************************************************/
	    protected internal virtual void initIOFileDevice(int iType, System.String sName, System.String sPhysicalName, OMStreamCallback oCallback, OMOpenCloseCallback oFinishOpen, OMOpenCloseCallback oStartClose, System.Object oContext, OMNotifier oController, OMIODeviceInfo oDeviceInfo)
        {
            /* create a new fire object for the stream */
            if (sPhysicalName == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_NO_ASSOCIATED_DEVICE, this, "initIOFileDevice");
            }
            try
            {
                if (oDeviceInfo != null)
                {
                    /* Let listener know we are in the open state */
                    oDeviceInfo.OMsetState(OMConsts.IO_OPEN_STATE);
                }
                switch (iType)
                {
                    case OMIODevice.INPUT_FILE_DEVICE:
                        /* for a file we just create a regular file */
                        PRO_oFileStream = new OMFileStream(OMFileStream.INPUT, sPhysicalName, sName);
                        break;

                    case OMIODevice.OUTPUT_FILE_DEVICE:
                        /* for a file we just create a regular file */
                        PRO_oFileStream = new OMFileStream(OMFileStream.OUTPUT, sPhysicalName, sName);
                        break;
                
                    default:
                        throw OMErrors.OMcreate(OMConsts.OM_INVALID_VALUE, this, "initIOFileDevice");
                }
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
                                        this, "initIOFileDevice");
            }
            try
            {
		        OMRendezvous oRndV = new OMRendezvous();

                if (PRO_iType == OMIODevice.INPUT_FILE_DEVICE)
                {
                    /* create an input device */
                    /* listen = false if a client and true if a server */
                    /* attach = false if a client device because we do not want to follow
		                a proxied stream */
		            /* ...true if a put input device recvs on the port - and sends to output */
                    PRO_oInputDevice = new OMInputDevice(sName, oCallback, oContext, PRO_oInputStatus, PRO_oFileStream, this, oDeviceInfo, oRndV, false, true);
                }
                if (PRO_iType == OMIODevice.OUTPUT_FILE_DEVICE)
                {
                    /* create an output device */
                    PRO_oOutputDevice = new OMOutputDevice(sName, PRO_oOutputStatus, PRO_oFileStream, oController, oDeviceInfo, oRndV, true);
                }
                /* Create the threads to manage this device - return when both threads
                   are up or one fails */
                OMopenIO(oDeviceInfo, oFinishOpen, oRndV, oContext);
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
                                        this, "initIOFileDevice");
            }
        }

        /*********************************************************************
        Destructor for OMIOFileDevice
        *********************************************************************/
	    ~OMIOFileDevice()
        {
            extinguish();   /* Release device */
        }

        /*********************************************************************
        Clean up an OMIOFileDevice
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
                if (PRO_oFileStream != null)
                {
                    PRO_oFileStream.OMcloseStream();
                    PRO_oFileStream = null;
                }
            }
            catch (System.Exception) {}
        }
    }
}
