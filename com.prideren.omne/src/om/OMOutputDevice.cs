using System;
using System.Threading;

namespace com.prideren.omne.om
{
    public class OMOutputDevice : OMDevice
    {
        protected internal OMStream PRO_oStream = null;
        protected internal OMMessage PRO_oMsg = null;
        protected internal OMByteBuffer PRO_oBuffer = null;
        protected internal OMRendezvous PRO_oTrigger = null;
        protected internal bool PRO_bDeferClose = false;

        protected internal OMOutputDevice(string sName, OMStatus oStatus, OMStream oStream, OMNotifier oController,
                                          OMDeviceInfo oDeviceInfo, OMRendezvous oLock, System.Threading.ThreadPriority iPriority, bool bLockClose)
            : base(sName, oStatus, oController, oDeviceInfo, oLock, bLockClose)
        {
            initOutputDevice(sName, oStatus, oStream, iPriority);
        }

        protected internal OMOutputDevice(string sName, OMStatus oStatus, OMStream oStream, OMNotifier oController,
                                          OMDeviceInfo oDeviceInfo, OMRendezvous oLock, bool bLockClose)
            : base(sName, oStatus, oController, oDeviceInfo, oLock, bLockClose)
        {
            initOutputDevice(sName, oStatus, oStream, OMTags.DEFAULT_PRIORITY);
        }

        // Ctor support methods
        // initOutputDevice - support Ctor
        protected internal virtual void initOutputDevice(string sName, OMStatus oStatus,
                                                        OMStream oStream, System.Threading.ThreadPriority iPriority)
        {
            // out_buf_size from env
            string sSize;
            int iBufSize;
            if ((sSize = OMMisc.OMgetEnv(OMTags.OUTPUT_BUFFER_SIZE)) != null)
            {
                iBufSize = System.Convert.ToInt32(sSize);
            }
            else { iBufSize = OMTags.DEFAULT_BUFFER_SIZE; }

            setStream(oStream);       // can't be null
            PRO_bDeferClose = false; // by default, call if needed, close per req/sec
            PRO_oTrigger = new OMRendezvous();
            PRO_oBuffer = new OMByteBuffer(iBufSize); // per io device sdk instance

            // adjust name, create thread, put in pg
            sName += ":output";
            PRO_oThread = new Thread(new ThreadStart(this.Run));
            PRO_oThread.Name = sName;
            OMMisc.OMgetProcGroup().Add(PRO_oThread);
            PRO_oThread.Priority = iPriority;
            PRO_oThread.IsBackground = true;
            PRO_oThread.Start();
        }


        // PublicAPI Impl
        public virtual OMStream OMgetStream()
        {
            return PRO_oStream;
        }

        public virtual OMStreamMeters OMgetStreamMeters()
        {
            return PRO_oStream.OMgetMeters();
        }

        public virtual void OMresetStreamMeters()
        {
            PRO_oStream.OMresetMeters();
        }

        public virtual OMByteBuffer OMgetBuffer() { return PRO_oBuffer; }

        public virtual void OMsendMessage(OMMessage oMsg)
        {
            if (oMsg == null)
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this,
                                         "OMsendMessage");

            if (! PRO_oStatus.OMisEnabled())
                throw OMErrors.OMcreate(OMErrors.OUTPUT_INHIBITED, this,
                                         "OMsendMessage");


            lock(PRO_oTrigger)
            {
                // OK, add the message and proceed as if queued

                PRO_oBuffer.OMappend(oMsg.OMgetBuffer());
                PRO_oTrigger.OMsignal(0, 1, true);
            }
        }

        public virtual void OMqueueMessage(OMMessage oMsg)
        {
            if (oMsg == null)
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this,
                                       "OMqueueMessage");

            lock(PRO_oTrigger)
            { 
                // OK, add the message into the device stream

                PRO_oBuffer.OMappend(oMsg.OMgetBuffer());
                if (PRO_oStatus.OMisEnabled())
                    PRO_oTrigger.OMsignal(0, 1, true);
            }
        }

        // setStream - support Ctor
        protected internal virtual void setStream(OMStream oStream)
        {
            if (oStream == null)
            { throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "setStream"); }

            PRO_oStream = oStream;
        }


        protected override void doOpen()
        {
            OMIODeviceInfo oIODevInfo;
            
            // get the metrics pipeline data reporting device (mdrd) dev info
            oIODevInfo = (OMIODeviceInfo) OMgetDeviceInfo();

            // tell mdrd where to find wrapped buffer and status flags
            if (oIODevInfo != null)
            {
                oIODevInfo.OMsetOutputBuffer(OMgetBuffer());
                oIODevInfo.OMsetOutputStatus(OMgetStatus());
            }
        }

        protected override void doClose()
        {
            OMIODeviceInfo oIODevInfo;
            
            // get the metrics pipeline data reporting device (mdrd) dev info
            oIODevInfo = (OMIODeviceInfo) OMgetDeviceInfo();

            // tell mdrd to stop reporting metrics
            if (oIODevInfo != null)
            {
                oIODevInfo.OMsetOutputStatus(null);
                oIODevInfo.OMsetOutputBuffer(null);
            }

            enable_internal();            // allow RUN to execute

            lock(PRO_oTrigger)
            {
                if (PRO_oBuffer.OMgetCurLen() > 0)
                {
                    PRO_bOkToRun = true;  // force last ops before close
                    PRO_bDeferClose = true;
                }
            }

            // run one more time
            PRO_oTrigger.OMsignal(0, 1,  true);
        }


        protected override void doSignal()
        {
            if (PRO_oLock != null)
                PRO_oLock.OMsignal(0, 1, true);
        }


        // per io device Run
        public override void OMrun()
        {
            PRO_oTrigger.OMsignalAndReset(1, false); // flush pre-data Close

            try
            {
                // first time through builds msg from pre-enable/open API
                if (PRO_oBuffer.OMgetCurLen() > 0)
                {
                    // data, non-close ...
                    lock(PRO_oTrigger)
                    {
                        // 1st time through need to wrap msg
                        // after we've sent want to reuse the same object
                        // so only 1 call to unwrap in the pipeline
                        PRO_oMsg = new OMMessage(PRO_oBuffer);
                        PRO_oBuffer.OMreset();
                    }
                    PRO_oStream.OMputMessage(PRO_oMsg);         // write to stream
                }

            }
            catch(OMException oX)
            {
                /*
                **   OMKernel.obtainWriteLock calls disable when it encounters
                **   the deadlined select, which wakes up this RUN invocation
                **   But because deadlined select is not interruptable, 
                **   this invocation of RUN will quietly complete and the if
                **   below will not trigger while NM:OMput proceeds with a 
                **   close() that triggers the RUN cycle needed to finally 
                **   handle the disabled condition and move on. (but an
                **   actual exception from anywhere here other than from
                **   this object being disabled, needs to be printed so we'll
                **   use bOkToRun to detect the conditions for logging and 
                **   finally rethrow.
                **
                **   bOkToRun is not a "valid condition" from the API caller
                **   so no need to getter and setter handling.
                **
                */
                if (PRO_bOkToRun)
                {
                    OMMisc.OMlog(this + "(" + OMgetDeviceName() + ") : " + oX);
                }
                throw oX; // totally destructive to the consumer of NM:OMput

            }
            finally
            {
                if (PRO_bDeferClose)
                {
                    PRO_bOkToRun = false;
                }


                /*
                **  comes through with PRO_bOkToRun false under these conditions
                **    1. first time through object is disabled
                **    2. first time through client calls close with no data in queue
                **    3. run after close has been called, after final buf of data written
                **    4. when OMKernel.obtainWriteLock calls disable
                */
                if (!PRO_bOkToRun && PRO_oStream != null)
                {
                    try { PRO_oStream.OMcloseStream(); } // shouldn't be needed
                    // but does kick back any non-OMErrors.ME_SOCK_ERROR events
                    catch(OMException oX)
                    { 
                        OMMisc.OMlog(this + " : " + oX);
                    }
                    catch(SystemException oX)
                    { 
                        OMMisc.OMlog(this + " RuntimeException : " + oX);
                    }
                }
            }
        }


        protected internal override void enable()
        {
            base.enable();
            PRO_oTrigger.OMsignal(0, 1,  true);
        }
    }
}
