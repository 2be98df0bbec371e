using System;
using System.Threading;

namespace com.prideren.omne.om
{
    /// <summary>The reader half of an I/O device: its thread reads framed
    /// messages from the stream while enabled and hands each one to the
    /// stream callback. The output half is OMOutputDevice.</summary>
    public class OMInputDevice : OMDevice
    {
        protected internal OMStream PRO_oStream = null;
        protected internal OMByteBuffer PRO_oBuffer = null;     // current input buffer
        protected internal OMByteBuffer PRO_oIdleBuffer = null; // input buffer between messages

        protected internal OMInputDevice(string sName, OMStreamCallback oCallback, object oContext, OMStatus oStatus,
                                         OMStream oStream, OMNotifier oController, OMDeviceInfo oDeviceInfo, OMRendezvous oLock,
                                         ThreadPriority iPriority, bool bListen, bool bLockClose)
            : base(sName, oCallback, oContext, oStatus, oController, oDeviceInfo, oLock, bLockClose)
        {
            initInputDevice(sName, oStream, iPriority);
        }

        /// <summary>bListen: false for a file, true for a socket; every stream
        /// here is read the same way.</summary>
        protected internal OMInputDevice(string sName, OMStreamCallback oCallback, object oContext, OMStatus oStatus,
                                         OMStream oStream, OMNotifier oController, OMDeviceInfo oDeviceInfo, OMRendezvous oLock,
                                         bool bListen, bool bLockClose)
            : this(sName, oCallback, oContext, oStatus, oStream, oController, oDeviceInfo, oLock,
                   OMTags.DEFAULT_PRIORITY, bListen, bLockClose)
        {
        }

        // initInputDevice - support Ctor
        protected internal virtual void initInputDevice(string sName, OMStream oStream, ThreadPriority iPriority)
        {
            // in_buf_size from env
            string sSize;
            int iBufSize;
            if ((sSize = OMMisc.OMgetEnv(OMTags.INPUT_BUFFER_SIZE)) != null)
            {
                iBufSize = System.Convert.ToInt32(sSize);
            }
            else { iBufSize = OMTags.DEFAULT_BUFFER_SIZE; }

            if (oStream == null)
            { throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "initInputDevice"); }
            PRO_oStream = oStream;
            PRO_oIdleBuffer = new OMByteBuffer(iBufSize);
            PRO_oBuffer = PRO_oIdleBuffer;

            // adjust name, create thread, put in pg
            PRO_oThread = new Thread(new ThreadStart(this.Run));
            PRO_oThread.Name = sName + ":input";
            OMMisc.OMgetProcGroup().Add(PRO_oThread);
            PRO_oThread.Priority = iPriority;
            PRO_oThread.IsBackground = true;
            PRO_oThread.Start();
        }

        public virtual OMStreamMeters OMgetStreamMeters()
        {
            return PRO_oStream.OMgetMeters();
        }

        /// <summary>The current input buffer: the message read and not yet
        /// handed to the callback (empty when none).</summary>
        public virtual OMByteBuffer OMgetBuffer() { return PRO_oBuffer; }

        protected override void doOpen()
        {
            OMIODeviceInfo oIODevInfo = (OMIODeviceInfo) OMgetDeviceInfo();

            if (oIODevInfo != null)
            {
                oIODevInfo.OMsetInputStatus(OMgetStatus());
            }
        }

        protected override void doClose()
        {
            OMIODeviceInfo oIODevInfo = (OMIODeviceInfo) OMgetDeviceInfo();

            if (oIODevInfo != null)
            {
                oIODevInfo.OMsetInputStatus(null);
            }

            enable_internal();            // let RUN leave its wait and end

            // wake the reader blocked on the stream
            try
            {
                if (PRO_oStream is OMClientStream)
                {
                    ((OMClientStream) PRO_oStream).OMstopInput(); // the output side still flushes
                }
                else if (PRO_oStream is OMSslClientStream)
                {
                    ((OMSslClientStream) PRO_oStream).OMstopInput();
                }
                else
                {
                    PRO_oStream.OMcloseStream();
                }
            }
            catch (OMException)
            {
                // already closed : the reader has ended
            }
        }

        protected override void doSignal()
        {
            if (PRO_oLock != null)
                PRO_oLock.OMsignal(0, 1, true);
        }

        // per io device Run : read one message, hand it to the callback
        public override void OMrun()
        {
            OMMessage oMsg;

            if (!PRO_bOkToRun)
            {
                return;
            }

            try
            {
                oMsg = PRO_oStream.OMgetMessage();
            }
            catch (OMException oX)
            {
                if (!PRO_bOkToRun)
                {
                    return;               // closed under the read
                }
                OMMisc.OMlog(this + "(" + OMgetDeviceName() + ") : " + oX);
                throw oX;                 // device fails, recovery as set
            }

            if (oMsg == null)             // end of stream
            {
                if (!PRO_bOkToRun)
                {
                    return;
                }
                throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMrun");
            }

            PRO_oBuffer = oMsg.OMgetBuffer();
            try
            {
                // hold the message while input is disabled
                if (!PRO_bEnabled)
                {
                    PRO_oEnabler.OMsignalAndReset(1, false);
                }
                if (!PRO_bOkToRun)
                {
                    return;
                }

                ((OMStreamCallback) OMgetCallback()).OMcall(OMgetDeviceName(), oMsg, OMgetContext());
            }
            catch (OMException oX)
            {
                OMMisc.OMlog(this + "(" + OMgetDeviceName() + ") : " + oX);
            }
            finally
            {
                PRO_oBuffer = PRO_oIdleBuffer;
            }
        }
    }
}
