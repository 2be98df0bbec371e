using System;

namespace com.prideren.omne.om {

    /// <summary>An abstract input and/or output device.
    /// Subclass for clients, servers, or local devices.
    /// <para>
    /// Devices have OMStatus objects that show the current status of the
    /// device.  The enabled state of a device is determined by the enabled
    /// state of its input and output status objects.  In general, when disabled
    /// a device cannot request services.
    /// </para><para>
    /// Subclass and implement for specialized devices.
    /// </para></summary>
    /// <seealso cref="OMDeviceMeters"/>
    /// <seealso cref="OMStreamMeters"/>
    public class OMIODevice : OMPrimal, OMNotifier{

        /// <summary>Device types of the file and server subclasses.</summary>
        public const int INPUT_FILE_DEVICE = OMMisc.OM_INDEV;
        public const int OUTPUT_FILE_DEVICE = OMMisc.OM_OUTDEV;
        public const int SERVER_STREAM_DEVICE = OMMisc.OM_INOUTDEV;

        // Creates the device.
        protected internal OMIODevice(int iType, string sName, string sPhysicalName, OMStreamCallback oCallback, OMNotifier oController, object oContext) {

            if (sName == null || sPhysicalName == null) {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMIODevice");
            }

            PRO_oCallback = oCallback;
            PRO_oController = oController;
            PRO_oContext = oContext;
            PRO_sIOName = sName;
            PRO_sPhysicalName = sPhysicalName;
            PRO_bCloseFlag = false;

            switch (iType) {

            case OMMisc.OM_INDEV :
                PRO_iType = iType;
                PRO_oInputStatus = new OMStatus();
                break;

            case OMMisc.OM_OUTDEV :
                PRO_iType = iType;
                PRO_oOutputStatus = new OMStatus();
                break;

            case OMMisc.OM_INOUTDEV :
                PRO_iType = iType;
                PRO_oInputStatus = new OMStatus();
                PRO_oOutputStatus = new OMStatus();
                break;

            default :
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMIODevice");
            }
        }

        /// <summary>Called just before I/O is closed.
        /// <para>
        /// This allows the device's controller to preform actions just before
        /// I/O is closed.
        /// </para></summary>
        /// <param name="sDeviceName">the name of this device.</param>
        /// <see cref="OMNotifier.OMpreNotify(String)">OMNotifier.OMpreNotify(String)</see>
        public virtual void OMpreNotify(string sDeviceName) {

            if (PRO_oController != null) {

                PRO_oController.OMpreNotify(sDeviceName);
            }
        }

        /// <summary>Called just after I/O is closed.
        /// <para>
        /// This closes the actual device so <code>super.OMpostNotify()</code>
        /// should be called last.
        /// </para></summary>
        /// <param name="sDeviceName">the name of this device.</param>
        /// <see cref="OMNotifier.OMpostNotify(String)">OMNotifier.OMpostNotify(String)</see>
        public virtual void OMpostNotify(string sDeviceName) {

            switch (PRO_iType) {

            case OMMisc.OM_INDEV :

                if (PRO_oInputDevice != null) {

                    try {

                        PRO_oInputDevice.OMclose();
                    }
                    catch (OMException oException) {

                        if (oException.OMgetFirstError() != 8) {

                            OMMisc.OMlog(this + " : " + oException);
                        }
                    }
                    catch (SystemException item) {
                    }
                }
                break;

            case OMMisc.OM_OUTDEV :

                if (PRO_oOutputDevice != null) {

                    try {

                        PRO_oOutputDevice.OMclose();
                    }
                    catch (OMException oException) {

                        if (oException.OMgetFirstError() != 8) {

                            OMMisc.OMlog(this + " : " + oException);
                        }
                    }
                    catch (SystemException item) {
                    }
                }
                break;

            case OMMisc.OM_INOUTDEV :

                if (PRO_oInputDevice != null) {

                    try {

                        PRO_oInputDevice.OMclose();
                    }
                    catch (OMException oException) {

                        if (oException.OMgetFirstError() != 8) {

                            OMMisc.OMlog(this + " : " + oException);
                        }
                    }
                    catch (SystemException item) {
                    }
                }

                if (PRO_oOutputDevice != null) {

                    try {

                        PRO_oOutputDevice.OMclose();
                    }
                    catch (OMException oException) {

                        if (oException.OMgetFirstError() != 8) {

                            OMMisc.OMlog(this + " : " + oException);
                        }
                    }
                    catch (SystemException item) {
                    }
                }
                break;
            }

            if (PRO_oController != null) {

                PRO_oController.OMpostNotify(sDeviceName);
            }
        }

        /// <summary>Begins closing I/O for this device.
        /// <para>
        /// Input and output must be disabled before calling this method.
        /// </para></summary>
        /// <param name="oDeviceInfo">the device info for this device.  This may
        /// be null.</param>
        /// <param name="oStartClose">the callback to be sent before closing
        /// I/O.</param>
        /// <param name="oContext">the context to be sent with the
        /// callback.</param>
        protected internal virtual void OMcloseIO(OMIODeviceInfo oDeviceInfo, OMOpenCloseCallback oStartClose, object oContext) {

            OMException oException;
            bool bSavedException;

            lock (this) PRO_bCloseFlag = true;

            bSavedException = false;
            oException = null;

            switch (PRO_iType) {

            case OMMisc.OM_INDEV :

                if (PRO_oInputStatus.OMisEnabled()) {

                    throw OMErrors.OMcreate(OMErrors.IN_USE_ERROR, this, "OMcloseIO");
                }
                break;

            case OMMisc.OM_OUTDEV :

                if (PRO_oOutputStatus.OMisEnabled()) {

                    throw OMErrors.OMcreate(OMErrors.IN_USE_ERROR, this, "OMcloseIO");
                }
                break;

            case OMMisc.OM_INOUTDEV :

                if (PRO_oInputStatus.OMisEnabled()) {

                    throw OMErrors.OMcreate(OMErrors.IN_USE_ERROR, this, "OMcloseIO");
                }

                if (PRO_oOutputStatus.OMisEnabled()) {

                    throw OMErrors.OMcreate(OMErrors.IN_USE_ERROR, this, "OMcloseIO");
                }
                break;
            }

            switch (PRO_iType) {

            case OMMisc.OM_INOUTDEV :

                PRO_oOutputDevice.OMenable();
                break;

            case OMMisc.OM_INDEV :

                break;

            case OMMisc.OM_OUTDEV :

                break;
            }

            if (oStartClose != null) {

                if (oDeviceInfo != null) {

                    oDeviceInfo.OMsetState(6);
                }

                try {

                    oStartClose.OMcall(PRO_sIOName, oContext);
                }
                catch (OMException oCallException) {

                    bSavedException = true;
                    oException = oCallException;
                }
                catch (Exception oSystemException) {

                    bSavedException = true;
                    oException = OMErrors.OMcreate(OMErrors.RUNTIME_ERROR, this, "Exception : " + oSystemException);
                }
            }

            try {

                try {

                    triggerRelease();

                    switch (PRO_iType) {

                    case OMMisc.OM_INOUTDEV :

                        PRO_oOutputDevice.OMdisable();
                        break;

                    case OMMisc.OM_INDEV :

                        break;

                    case OMMisc.OM_OUTDEV :

                        break;
                    }

                    if (oDeviceInfo != null) {

                        oDeviceInfo.OMsetState(7);
                    }
                    if (oDeviceInfo != null) {

                        oDeviceInfo.OMsetState(2);
                        oDeviceInfo.OMincCloseCount();
                        oDeviceInfo.OMsetDevice(null);
                        oDeviceInfo.OMsetDeviceMeters(null);
                        oDeviceInfo.OMsetStreamMeters(null);
                    }
                    closeDevice();
                }
                catch (OMException oCloseException) {

                    if (bSavedException) {

                        throw oException;
                    } 
                    throw oCloseException;
                }
            }
            finally {

                if (bSavedException) {

                    throw oException;
                }
            }
        }

        /// <summary>Opens I/O for this device.</summary>
        /// <param name="oDeviceInfo">the device info for this device.  This may be null.</param>
        /// <param name="oFinishOpen">the callback to be sent before finishing opening
        /// I/O.  This may be null.</param>
        /// <param name="oLock">the lock which may be shared with other devices.  This
        /// may not be null.</param>
        /// <param name="oContext">the context to be sent with the callback.</param>
        protected internal virtual void OMopenIO(OMIODeviceInfo oDeviceInfo, OMOpenCloseCallback oFinishOpen, OMRendezvous oLock, object oContext) {

            if (oLock == null) {

                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "openIO");
            }

            switch (PRO_iType) {

            case OMMisc.OM_INDEV :

                if (PRO_oInputDevice == null) {

                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "openIO");
                }
                break;

            case OMMisc.OM_OUTDEV :

                if (PRO_oOutputDevice == null) {

                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "openIO");
                }
                break;

            case OMMisc.OM_INOUTDEV :

                if (PRO_oInputDevice == null || PRO_oOutputDevice == null) {

                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "openIO");
                }
                break;

            default :

                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "openIO");
            }

            PRO_oDeviceMeters = new OMDeviceMeters();

            lock (this) PRO_bCloseFlag = false;

            switch (PRO_iType) {

            case OMMisc.OM_INDEV :

            case OMMisc.OM_INOUTDEV :

                PRO_oInputDevice.setDeviceMeters(PRO_oDeviceMeters);
                setStreamMeters(PRO_oInputDevice.OMgetStreamMeters());
                break;

            case OMMisc.OM_OUTDEV :

                PRO_oOutputDevice.setDeviceMeters(PRO_oDeviceMeters);
                setStreamMeters(PRO_oOutputDevice.OMgetStreamMeters());
                break;
            }

            if (oDeviceInfo != null) {

                oDeviceInfo.OMsetDeviceMeters(PRO_oDeviceMeters);
                oDeviceInfo.OMsetStreamMeters(PRO_oStreamMeters);
                oDeviceInfo.OMsetState(3);
            }

            waitForDevices(PRO_iType, oLock);

            if (oDeviceInfo != null) {

                oDeviceInfo.OMsetDevice(this);
            }

            if (oDeviceInfo != null) {

                oDeviceInfo.OMsetState(4);
            }

            if (oFinishOpen != null) {

                switch (PRO_iType) {

                case OMMisc.OM_INDEV :

                    break;

                case OMMisc.OM_OUTDEV :

                    break;

                case OMMisc.OM_INOUTDEV :

                    PRO_oInputDevice.OMenable();
                    PRO_oOutputDevice.OMenable();
                    break;
                }

                try {

                    oFinishOpen.OMcall(PRO_sIOName, oContext);
                }
                catch (OMException oException) {

                    throw oException;
                }
                catch (Exception oSystemException) {

                    throw OMErrors.OMcreate(OMErrors.RUNTIME_ERROR, this, "Exception : " + oSystemException);
                }
                finally {

                    switch (PRO_iType) {

                    case OMMisc.OM_INDEV :

                        break;

                    case OMMisc.OM_OUTDEV :

                        break;

                    case OMMisc.OM_INOUTDEV :

                        try {

                            PRO_oInputDevice.OMdisable();
                        }
                        catch (OMException oException) {
                        }
                        try {

                            PRO_oOutputDevice.OMdisable();
                        }
                        catch (OMException oException) {
                        }
                        break;
                    }
                }
            }

            if (oDeviceInfo != null && oDeviceInfo.OMgetState() != 4) {

                throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "openIO");
            }

            if (oDeviceInfo != null) {

                switch (PRO_iType) {

                case OMMisc.OM_INDEV :

                    if (oDeviceInfo.OMgetInputRcvry()) {

                        PRO_oInputDevice.OMenable();
                    }
                    oDeviceInfo.OMsetInputRcvry(false);
                    break;

                case OMMisc.OM_OUTDEV :

                    if (oDeviceInfo.OMgetOutputRcvry()) {

                        PRO_oOutputDevice.OMenable();
                    }
                    oDeviceInfo.OMsetOutputRcvry(false);
                    break;

                case OMMisc.OM_INOUTDEV :

                    if (oDeviceInfo.OMgetInputRcvry()) {

                        PRO_oInputDevice.OMenable();
                    }
                    oDeviceInfo.OMsetInputRcvry(false);
                    if (oDeviceInfo.OMgetOutputRcvry()) {

                        PRO_oOutputDevice.OMenable();
                    }
                    oDeviceInfo.OMsetOutputRcvry(false);
                    break;
                }
            }

            if (oDeviceInfo != null) {

                oDeviceInfo.OMsetDevice(this);
                oDeviceInfo.OMincOpenCount();
                oDeviceInfo.OMsetState(5);
            }
        }

        /// <summary>Sets the input device.  This is just used internally.</summary>
        /// <param name="oInput">the input device.</param>
        protected internal virtual void setInputDevice(
			OMInputDevice oInput) {

			if (PRO_iType != OMMisc.OM_INDEV && PRO_iType !=
				OMMisc.OM_INOUTDEV)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "setInputDevice");
			}

			if (oInput == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "setInputDevice");
			}

			PRO_oInputDevice = oInput;
		}

        /// <summary>Sets the output device.  This is just used internally.</summary>
        /// <param name="oOutput">the output device.</param>
        protected internal virtual void setOutputDevice(
			OMOutputDevice oOutput)
		{

			if (PRO_iType != OMMisc.OM_OUTDEV && PRO_iType !=
				OMMisc.OM_INOUTDEV)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "setOutputDevice");
			}

			if (oOutput == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "setOutputDevice");
			}

			PRO_oOutputDevice = oOutput;
		}

        /// <summary>Temporarily disables input on this device.  Requests to disabled
        /// devices may be ignored.</summary>
        public virtual void OMdisableInput() {

            switch (PRO_iType) {

            case OMMisc.OM_INOUTDEV :

                checkDevice(PRO_oInputDevice, "OMdisableInput");
                PRO_oInputDevice.OMdisable();
                break;

            case OMMisc.OM_INDEV :

                checkDevice(PRO_oInputDevice, "OMdisableInput");
                PRO_oInputDevice.OMdisable();
                break;

            case OMMisc.OM_OUTDEV :

                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMdisableInput");
            }
        }

        /// <summary>Temporarily disables output on this device.  Requests to disabled
        /// devices may be ignored.</summary>
        public virtual void OMdisableOutput() {

            switch (PRO_iType) {

            case OMMisc.OM_INOUTDEV :

                checkDevice(PRO_oOutputDevice, "OMdisableOutput");
                PRO_oOutputDevice.OMdisable();
                break;

            case OMMisc.OM_OUTDEV :

                checkDevice(PRO_oOutputDevice, "OMdisableOutput");
                PRO_oOutputDevice.OMdisable();
                break;

            case OMMisc.OM_INDEV :

                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMdisableOutput");
            }
        }

        /// <summary>Enables input on this device.</summary>
        public virtual void OMenableInput() {

            switch (PRO_iType) {

            case OMMisc.OM_INOUTDEV :

                checkDevice(PRO_oInputDevice, "OMenableInput");
                PRO_oInputDevice.OMenable();
                break;

            case OMMisc.OM_INDEV :

                checkDevice(PRO_oInputDevice, "OMenableInput");
                PRO_oInputDevice.OMenable();
                break;

            case OMMisc.OM_OUTDEV :

                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMenableInput");
            }
        }

        /// <summary>Enables output on this device.</summary>
        public virtual void OMenableOutput() {

            switch (PRO_iType) {

            case OMMisc.OM_INOUTDEV :

                checkDevice(PRO_oOutputDevice, "OMenableOutput");
                PRO_oOutputDevice.OMenable();
                break;

            case OMMisc.OM_OUTDEV :

                checkDevice(PRO_oOutputDevice, "OMenableOutput");
                PRO_oOutputDevice.OMenable();
                break;

            case OMMisc.OM_INDEV :

                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMenableOutput");
            }
        }

        /// <summary>Sends a message on this device only after output is enabled.
        /// <para>
        /// Call flush() after calling this method to force the message to be
        /// sent and to guarantee all queued messages are sent.
        /// </para></summary>
        /// <param name="oMsg">a message to be sent.</param>
        public virtual void OMsendMessage(OMMessage oMsg) {

            switch (PRO_iType) {

            case OMMisc.OM_INOUTDEV :

                if (oMsg == null) {

                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMsendMessage");
                }
                checkDevice(PRO_oOutputDevice, "OMsendMessage");
                if (PRO_oOutputStatus.OMgetState() != 5) {

                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMsendMessage");
                }
                PRO_oOutputDevice.OMsendMessage(oMsg);
                break;

            case OMMisc.OM_OUTDEV :

                if (oMsg == null) {

                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMsendMessage");
                }
                checkDevice(PRO_oOutputDevice, "OMsendMessage");
                if (PRO_oOutputStatus.OMgetState() != 5) {

                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMsendMessage");
                }
                PRO_oOutputDevice.OMsendMessage(oMsg);
                break;

            case OMMisc.OM_INDEV :

                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMsendMessage");
            }
        }

        /// <summary>Queues a message on this device.
        /// <para>
        /// This method allows for queuing messages even when output is disabled
        /// so that the messages will be guaranteed to be sent even if output is
        /// disabled before flushing.
        /// </para></summary>
        /// <param name="oMsg">a message to be sent.</param>
        public virtual void OMqueueMessage(OMMessage oMsg) {

            switch (PRO_iType) {

            case OMMisc.OM_INOUTDEV :

                if (oMsg == null) {

                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMqueueMessage");
                }
                checkDevice(PRO_oOutputDevice, "OMqueueMessage");
                if (PRO_oOutputStatus.OMgetState() != 5) {

                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMqueueMessage");
                }
                PRO_oOutputDevice.OMqueueMessage(oMsg);
                break;

            case OMMisc.OM_OUTDEV :

                if (oMsg == null) {

                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMqueueMessage");
                }
                checkDevice(PRO_oOutputDevice, "OMqueueMessage");
                if (PRO_oOutputStatus.OMgetState() != 5) {

                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMqueueMessage");
                }
                PRO_oOutputDevice.OMqueueMessage(oMsg);
                break;

            case OMMisc.OM_INDEV :

                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMqueueMessage");
            }
        }

        /// <summary>Gets the device meters for this device.</summary>
        /// <returns>the device meters.</returns>
        public virtual OMDeviceMeters OMgetDeviceMeters() {

            return PRO_oDeviceMeters;
        }

        /// <summary>Gets the stream meters for this device.</summary>
        /// <returns>the stream meters.</returns>
        public virtual OMStreamMeters OMgetStreamMeters() {

            return PRO_oStreamMeters;
        }

        /// <summary>Resets the stream meters for this device.</summary>
        public virtual void OMresetStreamMeters() {

            PRO_oStreamMeters.OMreset();
        }

        /// <summary>Gets the input status for this device.</summary>
        /// <returns>the input status for this device.</returns>
        public virtual OMStatus OMgetInputStatus() {

            switch (PRO_iType) {

            case OMMisc.OM_INOUTDEV :

                return PRO_oInputStatus;

            case OMMisc.OM_INDEV :

                return PRO_oInputStatus;

            case OMMisc.OM_OUTDEV :

                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetInputStatus");
            }

            return PRO_oInputStatus;
        }

        /// <summary>Gets the output status for this device.</summary>
        /// <returns>the output status for this device.</returns>
        public virtual OMStatus OMgetOutputStatus() {

            switch (PRO_iType) {

            case OMMisc.OM_INOUTDEV :

                return PRO_oOutputStatus;

            case OMMisc.OM_OUTDEV :

                return PRO_oOutputStatus;

            case OMMisc.OM_INDEV :

                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetOutputStatus");
            }

            return PRO_oOutputStatus;
        }

        /// <summary>Gets a reference to the input buffer.
        /// <para>
        /// This method causes the current input buffer to be sent to the callback
        /// and a new buffer to be created.  Thus this method is useful for
        /// controlling when buffers arrive at the callback.  NOTE : new buffers
        /// will not be created until this method is called on the device so if
        /// it is not called then only one buffer will ever arrive and the
        /// transport mechanism will block if more messages arrive.
        /// </para></summary>
        /// <returns>the current input buffer.</returns>
        public virtual OMByteBuffer OMgetInputBuffer() {

            switch (PRO_iType) {

            case OMMisc.OM_INOUTDEV :

                checkDevice(PRO_oInputDevice, "OMgetInputBuffer");
                return PRO_oInputDevice.OMgetBuffer();

            case OMMisc.OM_INDEV :

                checkDevice(PRO_oInputDevice, "OMgetInputBuffer");
                return PRO_oInputDevice.OMgetBuffer();

            case OMMisc.OM_OUTDEV :

                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetInputBuffer");
            }

            return null;
        }

        /// <summary>Gets a reference to the output buffer.
        /// <para>
        /// This returns the device's private buffer not the stream's private
        /// buffer.
        /// </para></summary>
        /// <returns>the current output buffer.</returns>
        public virtual OMByteBuffer OMgetOutputBuffer() {

            switch (PRO_iType) {

            case OMMisc.OM_INOUTDEV :

                checkDevice(PRO_oOutputDevice, "OMgetOutputBuffer");
                return PRO_oOutputDevice.OMgetBuffer();

            case OMMisc.OM_OUTDEV :

                checkDevice(PRO_oOutputDevice, "OMgetOutputBuffer");
                return PRO_oOutputDevice.OMgetBuffer();

            case OMMisc.OM_INDEV :

                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetOutputBuffer");
            }

            return null;
        }

        /// <summary>Gets the close flag.  This is just used internally.</summary>
        /// <returns>the close flag.</returns>
        protected internal virtual bool getCloseFlag() {

            bool bCloseFlag;

            lock (this) bCloseFlag = PRO_bCloseFlag;

            return bCloseFlag;
        }

        /// <summary>Sets the close flag.  This is just used internally.</summary>
        protected internal virtual void setCloseFlag() {

            lock (this) PRO_bCloseFlag = true;
        }

        /// <summary>Waits for any devices.  This is just used internally.</summary>
        /// <param name="iType">the type of device.</param>
        /// <param name="oLock">the lock shared with the devices.</param>
        protected internal virtual void waitForDevices(int iType, OMRendezvous oLock) {

            switch (iType) {

            case OMMisc.OM_INDEV :

                oLock.OMsignal(1, 0, false);
                break;

            case OMMisc.OM_OUTDEV :

                oLock.OMsignal(1, 0, false);
                break;

            case OMMisc.OM_INOUTDEV :

                oLock.OMsignal(2, 0, false);
                break;
            }
        }

        /// <summary>Closes one or both devices for this pair.  This is just used
        /// internally.</summary>
        protected internal virtual void closeDevice() {

            switch (PRO_iType) {

            case OMMisc.OM_OUTDEV :

                checkDevice(PRO_oOutputDevice, "closeDevice");
                PRO_oOutputDevice.OMclose();
                break;

            case OMMisc.OM_INDEV :

                checkDevice(PRO_oInputDevice, "closeDevice");
                PRO_oInputDevice.OMclose();
                break;

            case OMMisc.OM_INOUTDEV :

                checkDevice(PRO_oInputDevice, "closeDevice");
                checkDevice(PRO_oOutputDevice, "closeDevice");
                PRO_oInputDevice.OMclose();
                try {

                    PRO_oInputDevice.OMdisable();
                }
                catch (Exception oException) {
                }
                PRO_oOutputDevice.OMclose();
                try {

                    PRO_oInputDevice.OMenable();
                }
                catch (Exception oException) {
                }
                break;
            }

            PRO_oInputDevice = null;
            PRO_oOutputDevice = null;
        }

        /// <summary>Sets the stream meters for this device.  This is just used
        /// internally.</summary>
        /// <param name="oMeters">the stream meters.</param>
        protected internal virtual void setStreamMeters(OMStreamMeters oMeters) {

            PRO_oStreamMeters = oMeters;
        }

        /// <summary>Triggers a release of the input and/or output devices.
        /// Called only when the client is closing I/O.</summary>
        protected internal virtual void triggerRelease() {
        }

        /// <summary>Checks the device and throws an exception if null.</summary>
        protected internal virtual void checkDevice(OMDevice oDevice, string sMethod)

		{

			if (oDevice == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, sMethod);
			}
		}

		~OMIODevice()
		{
			try
			{

				closeDevice();
			}
			catch (OMException oException)
			{
			}
		}

        protected internal OMInputDevice      PRO_oInputDevice;
        protected internal OMOutputDevice     PRO_oOutputDevice;
        protected internal OMStatus           PRO_oInputStatus;
        protected internal OMStatus           PRO_oOutputStatus;
        protected internal OMStreamCallback   PRO_oCallback;
        protected internal OMNotifier         PRO_oController;
        protected internal OMDeviceMeters     PRO_oDeviceMeters;
        protected internal OMStreamMeters     PRO_oStreamMeters;
        protected internal object             PRO_oContext;
        protected internal string             PRO_sIOName;
        protected internal string             PRO_sPhysicalName;
        protected internal int                PRO_iType;
        protected internal bool               PRO_bCloseFlag;
    }
}
