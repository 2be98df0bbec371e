/*
 * Holds the configuration and runtime state of one I/O device: its type (client, server, input
 * file or output file), protocol, broadcast flag, recovery settings, proxy address, thread
 * priority, status objects, meters, output buffer and the attached stream device. The constructor
 * checks the type and protocol, stores the settings, and sets the remaining values through
 * setters. The stream device is attached later through OMsetDevice. Until then, and again after
 * OMclear, closing, enabling, disabling and the enabled checks all throw OM_NO_ASSOCIATED_DEVICE,
 * because they reach the device through OMgetIODevice. Recovery flags and handler thread codes are
 * read and written under a lock on the instance, so input and output threads can share them.
 */
namespace com.prideren.omne.om
{
    public class OMIODeviceInfo : OMDeviceInfo
    {
        /// <summary>
        /// Accepted values for the constructor's iType argument, kept in PRO_iIOType and returned
        /// by OMgetIOType; any other value makes the constructor throw OM_INVALID_VALUE.
        /// </summary>
        public const int CLIENT_TYPE = 1;
        public const int SERVER_TYPE = 2;
        public const int INPUT_FILE_TYPE = 3;
        public const int OUTPUT_FILE_TYPE = 4;
        /// <summary>
        /// Alias of SERVER_TYPE, so both names match a stored type of 2.
        /// </summary>
        public const int OM_DEVTYPE_SERVER = SERVER_TYPE;

        /* Identify the type of device */
        protected internal int PRO_iIOType;

        /* recover a client when it disconnects */
        protected internal long PRO_lRecoverFrequency;
        /// <summary>
        /// Transport protocol; the constructor accepts only OMTags.OS_PROTOCOL or
        /// OMTags.HTTP_TNL_PROTOCOL, and no method in this class changes it afterwards.
        /// </summary>
        protected internal int PRO_iProtocol;

        /// <summary>
        /// Set by the constructor and changed afterwards only through OMsetBroadcastFlag and
        /// OMclearBroadcastFlag; this class stores and reports it but does not act on it.
        /// </summary>
        protected internal bool PRO_bBroadcast;

        /* recover a client when it disconnects */
        protected internal string PRO_sRecoverDevice;

        /* Proxy server for now just for client type*/
        protected internal string PRO_sProxyAddr;

        /* Manage Input Status for the device */
        protected internal OMStatus PRO_oInputStatus;

        /* Manage Output Status for the device */
        protected internal OMStatus PRO_oOutputStatus;

        /* Count stream segments for the device */
        protected internal OMStreamMeters PRO_oStreamMeters;

        /* Keep data waiting to be written for the device */
        protected internal OMByteBuffer PRO_oOutputBuffer;

        /* Stream device */
        protected internal OMIODevice PRO_oDevice;

        /* Thread priority */
        protected internal System.Threading.ThreadPriority PRO_iPriority;
       
        /* Thread handlers for this IODevice */

        protected internal int PRO_iInputHandler;
        /// <summary>
        /// Hash codes of the threads registered as input and output handlers. They start at 0 and
        /// are compared by OMisInputHandler and OMisOutputHandler against the calling thread's hash
        /// code.
        /// </summary>
        protected internal int PRO_iOutputHandler;

        /// <summary>
        /// Recovery-mode flags for each direction. They start false, and every read and write of
        /// them in this class happens inside a lock on this instance.
        /// </summary>
        protected internal bool PRO_bInputRecovery;
        protected internal bool PRO_bOutputRecovery;
        /*************************************************************************
	    Constructor 
         *************************************************************************/
	    protected internal OMIODeviceInfo(System.String sDeviceName, System.String sPhysicalName, System.String sProxyAddr, System.String sRelatedDevice,
            bool bBroadcast, OMStreamCallback oCallback, OMOpenCloseCallback oFinishOpen, OMOpenCloseCallback oStartClose, OMOpenCloseCallback oEndNotify,
            System.String sSalvager, System.Object oContext, int iType, long lRecoverFrequency, System.String sRecoverDevice, OMNEVerse oController,
            System.Threading.ThreadPriority iPriority, int iProtocol): base(sDeviceName, null, sRelatedDevice, null, OMConsts.DEVICE_IO, oCallback, oFinishOpen,
                                                                            oStartClose, oContext, oController)
        {
            // The type is checked before anything is stored; for example iType 5 throws
            // OM_INVALID_VALUE, while 1 through 4 pass.
            if ((iType != CLIENT_TYPE) && (iType != SERVER_TYPE) && (iType != INPUT_FILE_TYPE) && (iType != OUTPUT_FILE_TYPE))
            {
                /* Bad device type */
                throw OMErrors.OMcreate(OMConsts.OM_INVALID_VALUE, this, "OMIODeviceInfo");
            }
            // Only two protocols are accepted; any other value throws the same invalid-value error
            // as a bad type.
            if (iProtocol != OMTags.OS_PROTOCOL && iProtocol != OMTags.HTTP_TNL_PROTOCOL)
            {
                throw OMErrors.OMcreate(OMConsts.OM_INVALID_VALUE, this, "OMIODeviceInfo");
            }
            /* Save broadcast flag */
            PRO_bBroadcast = bBroadcast;

            /* Save device type */
            PRO_iIOType = iType;

            // Broadcast flag, type and protocol are stored only after both checks have passed, so
            // a rejected construction never reaches these assignments.
            PRO_iProtocol = iProtocol;
            
            // No handler threads are registered yet; OMsetInputHandler and OMsetOutputHandler fill
            // these in later.
            PRO_iInputHandler = 0;
            PRO_iOutputHandler = 0;

            // Neither direction starts in recovery; OMsetInputRcvry and OMsetOutputRcvry change
            // this under the instance lock.
            PRO_bInputRecovery = false;
            PRO_bOutputRecovery = false;

            /* Save proxy address only used for client device */
            PRO_sProxyAddr = sProxyAddr;

            /* Setup recover frequency (only used for client devices) */
            if (iType == OMIODeviceInfo.CLIENT_TYPE)
            {
                // Recovery settings are stored only for client devices. For server and file types
                // the frequency stays 0 and the recover device stays null. A client with
                // lRecoverFrequency of 0 or less makes OMsetRecoverFrequency throw and aborts
                // construction.
                OMsetRecoverFrequency(lRecoverFrequency);
                OMsetRecoverDevice(sRecoverDevice);
            }
            // Priority, physical name, salvager and end notifier are set through setters here,
            // after validation, rather than through the base constructor call.
            OMsetPriority(iPriority);
            OMsetPhysicalName(sPhysicalName);
            OMsetSalvager(sSalvager);
            OMsetEndNotifier(oEndNotify);
        }
	    /**************************************************************************
	    Set priority of this IO device
	    **************************************************************************/
	    public virtual void OMsetPriority(System.Threading.ThreadPriority iPriority)
        {
            // The value is stored as given; this class does not apply it to any thread itself.
            PRO_iPriority = iPriority;
        }

        /**************************************************************************
        Get Protocol
        **************************************************************************/
        public virtual int OMgetProtocol()
        {
            return PRO_iProtocol;
        }

	    /**************************************************************************
	    Get priority of this IO device
	    **************************************************************************/
	    public virtual System.Threading.ThreadPriority OMgetPriority()
        {
            return PRO_iPriority;
        }

        /************************************************************************
	    Set broadcast flag
	    ************************************************************************/
	    public virtual void OMsetBroadcastFlag()
        {
            PRO_bBroadcast = true;
        }

        /************************************************************************
	    Clear broadcast flag
	    ************************************************************************/
	    public virtual void OMclearBroadcastFlag()
        {
            PRO_bBroadcast = false;
        }

        /************************************************************************
	    Get broadcast flag
	    ************************************************************************/
	    public virtual bool OMgetBroadcastFlag()
        {
            return PRO_bBroadcast;
        }

        /*********************************************************************
        Set the IO sub-device that is managed by this IODeviceinfo
        *********************************************************************/
        public virtual void OMsetDevice(OMIODevice oDevice)
        {
            /* Save stream device */
            PRO_oDevice = oDevice;
        }

        /**********************************************************************
        Returns the associated IODevice
        **********************************************************************/
        public virtual OMIODevice OMgetIODevice()
        {
            // Throws OM_NO_ASSOCIATED_DEVICE while no device is attached, so every caller of this
            // method either gets a non-null device or an exception.
            if (PRO_oDevice == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_NO_ASSOCIATED_DEVICE, this, "OMgetIODevice");
            }
            return PRO_oDevice;
        }

	    /********************************************************************
	    Return Device Type
	    ********************************************************************/
	    public virtual int OMgetIOType()
        {
            return PRO_iIOType;
        }

	    /********************************************************************
	    Retry connecting to a server every lRecoverFrequency millsecs
	    ********************************************************************/
	    public virtual System.Int64 OMgetRecoverFrequency()
        {
            return PRO_lRecoverFrequency;
        }
        public virtual void OMsetRecoverFrequency(System.Int64 lFrequency)
        {
            // A frequency of zero or less is rejected with OM_INVALID_VALUE and leaves the
            // previous value unchanged; for example 0 throws, while 1 is stored.
            if (lFrequency <= 0) throw OMErrors.OMcreate(OMConsts.OM_INVALID_VALUE, this, "OMsetRecoverFrequency");
            PRO_lRecoverFrequency = lFrequency;
        }

	    /********************************************************************
	    Recover after we disconnect from this device
	    ********************************************************************/
	    public virtual System.String OMgetRecoverDevice()
        {
            return PRO_sRecoverDevice;
        }
        public virtual void OMsetRecoverDevice(System.String sDevice)
        {
            // No check is made here, so null is stored as given.
            PRO_sRecoverDevice = sDevice;
        }


        /*************************************************************
	    Get Input Status for device
	    *************************************************************/
	    public virtual OMStatus OMgetInputStatus()
        {
            return PRO_oInputStatus;
        }
	    public virtual void OMsetInputStatus(OMStatus oStatus)
        {
            // Stores the status reference on this info object only; OMisInputEnabled reads the
            // attached device's status, not this field.
            PRO_oInputStatus = oStatus;
        }


        /*************************************************************
	    Get Output Status for device
	    *************************************************************/
	    public virtual OMStatus OMgetOutputStatus()
        {
            return PRO_oOutputStatus;
        }
	    public virtual void OMsetOutputStatus(OMStatus oStatus)
        {
            // As with input, OMisOutputEnabled consults the device's output status rather than
            // this field.
            PRO_oOutputStatus = oStatus;
        }

        /********************************************************************
	    Returns if we are in recovery mode
	    ********************************************************************/
	    public virtual bool OMgetInputRcvry()
        {
            // Locking on the instance serializes this read with the recovery setters, so a flag
            // set by one thread is seen by the next reader.
            lock (this)
            {
                return PRO_bInputRecovery;
            }
        }
        public virtual bool OMgetOutputRcvry()
        {
            lock (this)
            {
                return PRO_bOutputRecovery;
            }
        }
	    /********************************************************************
	    Set/Clear recover
	    ********************************************************************/
	    public virtual void OMsetInputRcvry(bool bFlag)
        {
            lock (this)
            {
                // Same effect as assigning bFlag directly, carried out under the lock.
                if (bFlag == true)
                {
                    PRO_bInputRecovery = true;
                }
                else
                {
                    PRO_bInputRecovery = false;
                }
            }
        }
        public virtual void OMsetOutputRcvry(bool bFlag)
        {
            lock (this)
            {
                // Mirrors OMsetInputRcvry for the output direction, under the same instance lock.
                if (bFlag == true)
                {
                    PRO_bOutputRecovery = true;
                }
                else
                {
                    PRO_bOutputRecovery = false;
                }
            }
        }

	    /************************************************************
	    Store Stream Meter Information
	    ************************************************************/
	    public virtual void OMsetStreamMeters(OMStreamMeters oMeters)
        {
            // Only the reference is kept; OMclear sets it back to null.
            PRO_oStreamMeters = oMeters;
        }

	    /************************************************************
	    Store Stream Output Buffer
	    ************************************************************/
	    public virtual void OMsetOutputBuffer(OMByteBuffer oBuffer)
        {
            // Output buffer reference; unlike the meters and statuses, OMclear leaves it in place.
            PRO_oOutputBuffer = oBuffer;
        }

	    /************************************************************
	    Return stream meter info
	    ************************************************************/
	    public virtual OMStreamMeters OMgetStreamMeters()
        {
            return PRO_oStreamMeters;
        }

	    /************************************************************
	    Return output buffer
	    ************************************************************/
	    public virtual OMByteBuffer OMgetOutputBuffer()
        {
            return PRO_oOutputBuffer;
        }

	    /*******************************************************************
	    Set the thread handlers for this IODeviceInfo
	    *******************************************************************/
	    public virtual void OMsetInputHandler(System.Int32 iHashCode)
        {
            lock (this)
            {
                // Stores the caller-supplied hash code under the lock; passing 0 restores the
                // value the constructor set.
                PRO_iInputHandler = iHashCode;
            }
        }
        public virtual void OMsetOutputHandler(System.Int32 iHashCode)
        {
            lock (this)
            {
                PRO_iOutputHandler = iHashCode;
            }
        }

	    /*******************************************************************
	    Returns the address of the proxy for this client
	    *******************************************************************/
	    public virtual System.String OMgetProxy()
        {
            return PRO_sProxyAddr;
        }

	    /*******************************************************************
	    See if the current thread is handling IODevice input
	    *******************************************************************/
	    public virtual bool OMisInputHandler()
        {
            lock (this)
            {
                // Returns true only when the calling thread's Thread.GetHashCode equals the code
                // stored by OMsetInputHandler; before any registration the stored value is 0.
                if (System.Threading.Thread.CurrentThread.GetHashCode() == PRO_iInputHandler)
                {
                    return true;
                }
                return false;
            }
        }

	    /*******************************************************************
	    See if the current thread is handling IODevice output
	    *******************************************************************/
	    public virtual bool OMisOutputHandler()
        {
            lock (this)
            {
                // Same comparison as OMisInputHandler, but against the code stored by
                // OMsetOutputHandler.
                if (System.Threading.Thread.CurrentThread.GetHashCode() == PRO_iOutputHandler)
                {
                    return true;
                }
                return false;
            }
        }

        /*******************************************************************
        Close this device
        *******************************************************************/
	    public override void OMcloseDevice()
        {
            // Delegates the close to the attached device, passing this info object with the
            // start-close callback and context held by the base class; with no device attached,
            // OMgetIODevice throws first.
            OMIODevice oDevice = OMgetIODevice();
            if (oDevice == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_NO_ASSOCIATED_DEVICE, this, "OMcloseDevice");
            }
            oDevice.OMcloseIO(this, OMgetStartClose(), OMgetContext());
        }

        /*******************************************************************
        See if the device input is enabled
        *******************************************************************/
        public virtual bool OMisInputEnabled()
        {
            OMIODevice oDevice = OMgetIODevice();
            if (oDevice == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_NO_ASSOCIATED_DEVICE, this, "OMcloseDevice");
            }
            // The enabled state comes from the device's own input status object, so calling
            // OMsetInputStatus on this class does not affect the result.
            if (oDevice.OMgetInputStatus().OMisEnabled())
            {
                return true;
            }
            return false;
        }

        /*******************************************************************
        See if the device output is enabled
        *******************************************************************/
        public virtual bool OMisOutputEnabled()
        {
            OMIODevice oDevice = OMgetIODevice();
            if (oDevice == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_NO_ASSOCIATED_DEVICE, this, "OMisOutputEnabled");
            }
            // Reads the device's output status object, in the same way as OMisInputEnabled does
            // for input.
            if (oDevice.OMgetOutputStatus().OMisEnabled())
            {
                return true;
            }
            return false;
        }

        /*******************************************************************
        Enable device input
        *******************************************************************/
        public virtual void OMenableInput()
        {
            // Enabling and disabling are forwarded to the attached device; this class keeps no
            // enabled state of its own.
            OMIODevice oDevice = OMgetIODevice();
            if (oDevice == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_NO_ASSOCIATED_DEVICE, this, "OMenableInput");
            }
            oDevice.OMenableInput();
        }

        /*******************************************************************
        Enable device output
        *******************************************************************/
        public virtual void OMenableOutput()
        {
            OMIODevice oDevice = OMgetIODevice();
            if (oDevice == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_NO_ASSOCIATED_DEVICE, this, "OMenableOutput");
            }
            oDevice.OMenableOutput();
        }

        /*******************************************************************
        Disable device input
        *******************************************************************/
        public virtual void OMdisableInput()
        {
            OMIODevice oDevice = OMgetIODevice();
            if (oDevice == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_NO_ASSOCIATED_DEVICE, this, "OMdisableInput");
            }
            oDevice.OMdisableInput();
        }

        /*******************************************************************
        Disable device output
        *******************************************************************/
        public virtual void OMdisableOutput()
        {
            OMIODevice oDevice = OMgetIODevice();
            if (oDevice == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_NO_ASSOCIATED_DEVICE, this, "OMdisableOutput");
            }
            oDevice.OMdisableOutput();
        }

	    /*******************************************************************
	    Clear Object
	    *******************************************************************/
	    public override void OMclear()
        {
            /* Remove Meter information */
            OMsetDeviceMeters(null);
            // Drops the meters, the status objects and the stream device. Afterwards,
            // device-facing methods throw OM_NO_ASSOCIATED_DEVICE until OMsetDevice is called
            // again. The output buffer, recovery flags and handler codes are left unchanged.
            OMsetStreamMeters(null);
            /* Remove low level i/o objects */
            OMsetInputStatus(null);
            OMsetOutputStatus(null);
            OMsetDevice(null);
        }
    }
}
