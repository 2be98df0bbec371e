/*
 * Wraps one client connection held by an OMNEVerse as a named channel that keeps a list of
 * registered devices, one of which is current, and sends messages and runs timers and events for
 * its caller. initOmneChannel registers callbacks, pages, a metrics timer, an optional service
 * queue and the first device, then stores the channel in the verse. After that, openChannel and
 * closeChannel move it between the closed, open and in-recovery states recorded by
 * PRO_sCurTransport and PRO_bInRecovery. Most members lock on the instance, and these locks nest
 * safely because Monitor locks are re-entrant. Open and close messages are kept both as lists and
 * as byte buffers with their own meters. Finalizer, reached through clean or the destructor, tears
 * everything down once and swallows each step's failure so later steps still run.
 */
using System;
using System.Collections;
using System.Text;
using com.prideren.omne.om;
using com.prideren.omne.callbacks;
using com.prideren.zenberix.om;

namespace com.prideren.omne.omnechannel
{
    /// <summary>
    /// Most public members take lock(this) before reading or changing these fields. A non-null
    /// PRO_sCurTransport means the channel is open, and PRO_bInRecovery true with no transport
    /// means a reconnect is pending.
    /// </summary>
    public class OmneChannel : OMPrimal {
        /// <summary>
        /// All device, timer, queue and event operations go through this verse. When it is null,
        /// Finalizer returns at once.
        /// </summary>
        protected internal OMNEVerse        PRO_oVerse = null;
        /// <summary>
        /// Physical device names in the order they were added. PRO_iCurDv indexes this list, and
        /// getTransport builds each client's registered name from an entry.
        /// </summary>
        protected internal IList            PRO_oPhysDvList = null;
        /// <summary>
        /// Recovery frequency in milliseconds; dump divides it by 1000 to print seconds.
        /// setRecoverFreq accepts only positive values.
        /// </summary>
        protected internal long             PRO_lRecoverFreq = 2000;
        protected internal OMStdNmCB        PRO_oNmCB = null;
        protected internal OMStdOpenCloseCB PRO_oFnshOpnCB = null;
        protected internal OMStdOpenCloseCB PRO_oStrtClsCB = null;
        protected internal OMConnectionListener PRO_oConnectionListener = null;
        protected internal HeartbeatListener    PRO_oHeartBeatListener = null;
        /// <summary>
        /// Name of the pending recovery, set by open as the transport name plus ":recover".
        /// extinguishTimer clears it, which closeChannel triggers when it abandons a recovery.
        /// </summary>
        protected internal string           PRO_sRecoveryTimer = null;
        protected internal string           PRO_sChannel = null;
        protected internal string           PRO_sQueue = null;
        /// <summary>
        /// Set only by open once the client is enabled, and cleared on any failure or close. The
        /// I/O accessors throw NO_HANDLE_ERROR while it is null, and getStatus reports OPEN while
        /// it is set.
        /// </summary>
        protected internal string           PRO_sCurTransport = null;
        protected internal string           PRO_sCurPhysDv = null;
        protected internal string           PRO_sMetricsTimer = null;
        protected internal string           PRO_sHeartBeatTimer = null;
        protected internal string           PRO_sInputClone = null;
        /// <summary>
        /// When set, sendMsg and sendRawMsg also send each message to this device and ignore any
        /// OMException that copy raises.
        /// </summary>
        protected internal string           PRO_sOutputClone = null;
        protected internal string           PRO_sHeartBeatRq = null;
        protected internal string           PRO_sProxyAddr = null;
        protected internal string           PRO_sCertFile = null;
        protected internal object           PRO_oContext = null;
        /// <summary>
        /// Index into PRO_oPhysDvList of the device that open connects to. disableAndStopClient
        /// resets it to 0, and removeDevice shifts it down when an earlier entry is removed.
        /// </summary>
        protected internal int              PRO_iCurDv = 0;
        /// <summary>
        /// Holds an EV_IN_ phase value only while notifyCaller is inside the listener. openChannel
        /// and closeChannel read it to refuse calls made from that phase.
        /// </summary>
        protected internal int              PRO_iWhere = 0;
        /// <summary>
        /// Set by open before it tries to connect. It is cleared only on full success or when
        /// extinguishTimer removes the recovery timer.
        /// </summary>
        protected internal bool             PRO_bInRecovery = false;
        protected internal bool             PRO_bBroadcast = false;
        protected internal bool             PRO_bQueued = false;
        protected internal bool             PRO_bCleaned = false;
        protected internal bool             PRO_bSecure = false;
        protected internal bool             PRO_bHeartBeat = false;
        /// <summary>
        /// Set by closeChannel when it abandons a recovery, and cleared again at the start of every
        /// open.
        /// </summary>
        protected internal bool             PRO_bExtinguish = false;
        /// <summary>
        /// Concatenated bytes of every stored open message, kept alongside PRO_oOpenMsgList;
        /// clearOpenMsgs resets both together, and dump reports this buffer's length.
        /// </summary>
        protected internal OMByteBuffer     PRO_oOpenBuffer = null;
        protected internal OMByteBuffer     PRO_oCloseBuffer = null;
        protected internal IList            PRO_oOpenMsgList = null;
        protected internal IList            PRO_oCloseMsgList = null;
        /// <summary>
        /// Maps each user timer name from addTimer to its TimerPair of callback and context.
        /// Whether a name is present decides if startTimer, stopTimer and removeTimer accept it.
        /// </summary>
        protected internal IDictionary      PRO_oTimerMap = null;
        /// <summary>
        /// Maps each event name returned by postEvent to its UserEvent, so cancelEvent can find the
        /// object to delete from the verse.
        /// </summary>
        protected internal IDictionary      PRO_oEventMap = null;
        /// <summary>
        /// Traffic meters updated by sendMsg and sendRawMsg. getMeters hands out this same object
        /// rather than a copy.
        /// </summary>
        protected internal OmneChannelMeters PRO_oMeters = null;
        /// <summary>
        /// Lifetime counters printed by dump. PRO_lTimersAdded and PRO_lEventsPosted also supply
        /// the numeric suffix of each generated name, so a name is never handed out twice.
        /// </summary>
        protected internal long             PRO_lChOpenCount = 0L;
        protected internal long             PRO_lChCloseCount = 0L;
        protected internal long             PRO_lTpOpenCount = 0L;
        protected internal long             PRO_lTpCloseCount = 0L;
        protected internal long             PRO_lTpBreakCount = 0L;
        protected internal long             PRO_lTimersAdded = 0L;
        protected internal long             PRO_lTimersRemoved = 0L;
        protected internal long             PRO_lEventsPosted = 0L;
        protected internal long             PRO_lEventsCancelled = 0L;
        protected internal long             PRO_lHeartBeatInterval = 0L;
        protected internal string           PRO_sEnc = null;
        /// <summary>
        /// Rendezvous created with a count of 1. openChannel, and closeChannel outside the recovery
        /// phase, signal it before their locked body and again in finally, always in matching
        /// pairs.
        /// </summary>
        protected internal OMRendezvous     PRO_oRcvryTimerSem = null;
        protected internal UserEventObserver PRO_oEventObserver = null;
        /// <summary>
        /// Set to DateTime.Now by openChannel. While heartbeats are on, dump prints how many
        /// seconds have passed since it.
        /// </summary>
        protected internal DateTime         PRO_oLastMsgRcpt;
        protected internal DateTime         PRO_oStartDate;
        /// <summary>
        /// While a queued channel is open, these are the service queue's own meters; otherwise a
        /// fresh OMQueueMeters. moreToProcess compares the bytes queued and consumed that it
        /// reports.
        /// </summary>
        protected internal OMQueueMeters    PRO_oQueueMeters = null;
        /// <summary>
        /// When true, moreToProcess returns true without looking at the queue meters.
        /// </summary>
        protected internal bool             PRO_bMore = false;
        protected internal int              PRO_iFlowControl = NO_FLOW_CONTROL;
        /// <summary>
        /// Set by queueToDisk while messages are diverted to the disk store. fillQueue clears it
        /// once a call has moved every record back to the queue.
        /// </summary>
        protected internal bool             PRO_bRedirect = false;
        /// <summary>
        /// Both thresholds start at the constructor's lThreshold. enableThrottling changes only the
        /// memory threshold, and fillQueue uses the disk threshold as its byte batch limit.
        /// </summary>
        protected internal long             PRO_lMemThreshold = 0L;
        protected internal long             PRO_lDiskThreshold = 0L;
        /// <summary>
        /// Record number for the next write to PRO_oMsgStore. fillQueue restarts it at 0 whenever
        /// it renumbers or resets the store.
        /// </summary>
        protected internal long             PRO_lRecNum = 0L;
        /// <summary>
        /// Suffix for the next store name. queueToDisk and fillQueue post-increment it, so the
        /// first store gets 0, the next 1, and so on.
        /// </summary>
        protected internal long             PRO_lDataQueueNum = 0L;
        /// <summary>
        /// Created only when first needed, by queueToDisk. PRO_oMsgStoreLock sits beside it for
        /// code that shares the store.
        /// </summary>
        protected internal OMMsgStore       PRO_oMsgStore = null;
        protected internal object           PRO_oMsgStoreLock = null;
        /// <summary>
        /// Set by suspendInput and cleared by resumeInput or by disableAndStopClient when the
        /// channel closes.
        /// </summary>
        protected internal bool             PRO_bSuspended = false;
        /// <summary>
        /// Meters that only measure the stored open and close messages; addInitMsg feeds them
        /// through measure, and the clear methods reset them.
        /// </summary>
        protected internal OmneChannelMeters PRO_oOpenMeters = null;
        protected internal OmneChannelMeters PRO_oCloseMeters = null;

        /// <summary>
        /// The heartbeat timer period is the interval divided by this value. For example, the
        /// default 10000 ms gives a 5000 ms timer.
        /// </summary>
        protected internal const int HEARTBEAT_INTERVAL_SEGMENTS = 2;

        /// <summary>
        /// Values returned by getStatus and mapped to text by ToString.
        /// </summary>
        public const int    OPEN            = 1;
        public const int    CLOSED          = 2;
        public const int    IN_RECOVERY     = 3;
        /// <summary>
        /// Values of PRO_iFlowControl. THROTTLED_FLOW_CONTROL requires a positive threshold in
        /// initOmneChannel and in enableThrottling.
        /// </summary>
        public const int    THROTTLED_FLOW_CONTROL       = 1;
        public const int    NO_FLOW_CONTROL = 2;
        public const string OMNECHANNEL_VERSION = "15.0.0.0";

        /// <summary>
        /// Suffixed with ".omnechannel" and added as a package to both the page and callback
        /// encyclopaedias in initOmneChannel.
        /// </summary>
        private string PACKAGE_PREFIX       = "com.prideren.omne";
        /// <summary>
        /// Default value of PRO_sHeartBeatRq, assigned in initOmneChannel and replaceable through
        /// setHeartbeatRq.
        /// </summary>
        private string HEARTBEAT            = "are_you_there";
        /// <summary>
        /// Callback names used for the metrics, user and heartbeat timers. addCallbacks adds all
        /// three to the callback encyclopaedia.
        /// </summary>
        private string METRICS_TIMER_CB     = "omnechannel_metrics_timer_callback";
        private string USER_TIMER_CB        = "omnechannel_user_timer_callback";
        private string HEARTBEAT_TIMER_CB   = "omnechannel_heartbeat_timer_callback";

        /// <summary>
        /// Metrics timer period in milliseconds, 60 × 1000 = one minute.
        /// </summary>
        private long METRICS_TIMER_FREQ     = 60 * 1000;
        /// <summary>
        /// Interval in milliseconds used by the parameterless enableHeartbeat.
        /// </summary>
        private long HEARTBEAT_INTERVAL     = 10 * 1000;
        /// <summary>
        /// Passed unchanged as the last numeric argument to OMaddClient and OMaddSslClient in
        /// addDevice.
        /// </summary>
        private long BLINK                  =  1;

        /// <summary>
        /// Phase values for PRO_iWhere. EV_ELSEWHERE means no listener call is in progress, and
        /// notifyCaller always restores it.
        /// </summary>
        protected internal const int EV_ELSEWHERE               =   0;
        protected internal const int EV_IN_RECOVERY             =   1;
        protected internal const int EV_IN_START_CLOSE          =   2;
        protected internal const int EV_IN_FINISH_OPEN          =   3;
        /// <summary>
        /// Selectors for addInitMsg. They are used apart from the EV_IN_ phase values even where
        /// the numbers are the same.
        /// </summary>
        private int EV_OPEN = 1;
        private int EV_CLOSE = 2;


        /// <summary>
        /// Looks up the current transport among devices in any state and returns that device's
        /// meters. Throws NO_HANDLE_ERROR while the channel is not open.
        /// </summary>
        public virtual OMDeviceMeters DeviceMeters
        {
            get
            {
                OMDeviceInfo oDv = null;
                OMDeviceMeters oRes = null;
    
                lock (this)
                {
                    if (PRO_sCurTransport == null)
                        throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getDeviceMeters");

                    oDv = PRO_oVerse.OMgetDeviceInState(PRO_sCurTransport,
                                                        OMTags.DEV_STATE_IN_ANY_STATE,
                                                        OMTags.DEV_IO,
                                                        false);
                   oRes = oDv.OMgetDeviceMeters();
                }
                return oRes;
            }
        }

        /// <summary>
        /// Does the same lookup as DeviceMeters but casts the result to OMIODeviceInfo to reach its
        /// stream meters, so the transport must be an I/O device.
        /// </summary>
        public virtual OMStreamMeters StreamMeters
        {
            get
            {
                OMIODeviceInfo      oInDv = null;
                OMStreamMeters      oRes = null;
    
                lock (this)
                {
                    if (PRO_sCurTransport == null)
                        throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getStreamMeters");
    
                    oInDv = (OMIODeviceInfo) PRO_oVerse.OMgetDeviceInState(PRO_sCurTransport,
                                                                           OMTags.DEV_STATE_IN_ANY_STATE,
                                                                           OMTags.DEV_IO,
                                                                           false);
                    oRes = oInDv.OMgetStreamMeters();
                }
                return oRes;
            }
        }

        /// <summary>
        /// Returns the current length of the open transport's output buffer, read under the lock.
        /// The value can change as soon as the lock is released.
        /// </summary>
        public virtual int getPendingOutput()
        {
            OMIODeviceInfo      oInDv = null;
            int                 iRes = 0;
    
            lock (this)
            {
                if (PRO_sCurTransport == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getPendingOutput");
    
                oInDv = (OMIODeviceInfo) PRO_oVerse.OMgetDeviceInState(PRO_sCurTransport,
                                                                       OMTags.DEV_STATE_IN_ANY_STATE,
                                                                       OMTags.DEV_IO,
                                                                       false);

                iRes = oInDv.OMgetIODevice().OMgetOutputBuffer().OMgetCurLen();
            }
            return iRes;
        }

        /// <summary>
        /// Input-side counterpart of getPendingOutput; it reads the current length of the
        /// transport's input buffer instead.
        /// </summary>
        public virtual int getPendingInput()
        {
            OMIODeviceInfo      oInDv = null;
            int                 iRes = 0;
    
            lock (this)
            {
                if (PRO_sCurTransport == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getPendingInput");
    
                oInDv = (OMIODeviceInfo) PRO_oVerse.OMgetDeviceInState(PRO_sCurTransport,
                                                                       OMTags.DEV_STATE_IN_ANY_STATE,
                                                                       OMTags.DEV_IO,
                                                                       false);
    
                iRes = oInDv.OMgetIODevice().OMgetInputBuffer().OMgetCurLen();
            }
            return iRes;
        }

        /// <summary>
        /// Disables input on the open transport. Calling it twice fails with ALREADY_EXISTS_ERROR.
        /// </summary>
        public virtual void suspendInput()
        {
            lock (this)
            {
                if (PRO_bSuspended)
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "suspendInput");
    
                if (PRO_sCurTransport == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "suspendInput");
    
                disableInput();
                // The flag is set only after disableInput returns, so a failure leaves the channel
                // recorded as not suspended.
                PRO_bSuspended = true;
            }
        }

        /// <summary>
        /// Reverses suspendInput. It fails with ALREADY_EXISTS_ERROR when input is not suspended,
        /// which also covers a channel that was closed and reopened, because closing clears the
        /// flag.
        /// </summary>
        public virtual void resumeInput()
        {
            lock (this)
            {
                if (!PRO_bSuspended)
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "resumeInput");
   
                if (PRO_sCurTransport == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "resumeInput");
    
                enableInput();
                PRO_bSuspended = false;
            }
        }

        /// <summary>
        /// Throttling applies only to queued channels and needs a positive lLim. The limit becomes
        /// the memory threshold, while the disk threshold keeps its constructor value.
        /// </summary>
        public virtual void enableThrottling(long lLim)
        {
            lock (this)
            {
                if (!PRO_bQueued)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "enableThrottling");
    
                if (lLim <= 0L)
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "enableThrottling");
    
                PRO_iFlowControl = THROTTLED_FLOW_CONTROL;
                PRO_lMemThreshold = lLim;
            }
        }

        /// <summary>
        /// Fails when no flow control is set; otherwise switches it off and zeroes the memory
        /// threshold.
        /// </summary>
        public virtual void  disableThrottling()
        {
            lock (this)
            {
                if (PRO_iFlowControl == NO_FLOW_CONTROL)
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "disableThrottling");
    
                PRO_iFlowControl = NO_FLOW_CONTROL;
                PRO_lMemThreshold = 0L;
            }
        }
                
        /// <summary>
        /// A transport name takes precedence, so the channel reports OPEN even while
        /// PRO_bInRecovery is still set. IN_RECOVERY needs no transport and the flag set.
        /// </summary>
        public virtual int  getStatus()
        {
            int iStatus;

            lock (this)
            {
                if (PRO_sCurTransport != null)
                    iStatus = OPEN;
                else if (PRO_bInRecovery)
                    iStatus = IN_RECOVERY;
                else
                    iStatus = CLOSED;
            }
            return iStatus;
        }

        public virtual string getCurTransport()
        {
            string sCurTransport = null;

            lock (this)
            {
                sCurTransport = PRO_sCurTransport;
            }
            return sCurTransport;
        }

        /// <summary>
        /// Returns a copy made under the lock, so callers can iterate it while addDevice or
        /// removeDevice change the real list.
        /// </summary>
        public virtual IList getDeviceList()
        {
            IList oRes = null;

            lock(this)
            {
                oRes = new ArrayList(PRO_oPhysDvList);
            }
            return oRes;
        }

        public virtual void setConnectionListener(OMConnectionListener oListener)
        {
            PRO_oConnectionListener = oListener;
        }

        public virtual void setHeartbeatListener(HeartbeatListener oListener)
        {
            PRO_oHeartBeatListener = oListener;
        }

        /// <summary>
        /// Rejects a null or empty request with NO_HANDLE_ERROR. Otherwise it replaces the default
        /// value set in initOmneChannel.
        /// </summary>
        public void setHeartbeatRq(string sRq)
        {
            if (sRq == null || sRq.Length == 0)
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "setHeartbeatRq");

            PRO_sHeartBeatRq = sRq;
        }

        /// <summary>
        /// The frequency is in milliseconds; zero and negative values fail with BAD_INPUT_ERROR.
        /// </summary>
        public virtual void setRecoverFreq(long lFreq)
        {
            if (lFreq <= 0L)
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "setRecoverFreq");
    
            PRO_lRecoverFreq = lFreq;
        }

        /// <summary>
        /// All setup is delegated to initOmneChannel, which is virtual, so a derived type can
        /// change it.
        /// </summary>
        protected internal OmneChannel(string sChannel, string sDevice, string sProxyAddr, OMStdNmCB oNmCB, string sNmCB,
                     string sFnshOpnCB, string sStrtClsCB, bool bQueued, bool bSecure, string sCertFile, int iFlowControl,
                     long lThreshold, OMNEVerse oVerse, object oContext) {
            initOmneChannel(sChannel, sDevice, sProxyAddr, oNmCB, sNmCB, sFnshOpnCB, sStrtClsCB, bQueued, bSecure, sCertFile, 
                            iFlowControl, lThreshold, oVerse, oContext);
        }

        /// <summary>
        /// For a queued channel, opens and enables the service queue and then connects through
        /// open(true). If the client cannot be opened, open can return normally and leave the
        /// channel in recovery, so success here does not always mean OPEN. Errors are wrapped as
        /// RUNTIME_ERROR.
        /// </summary>
        public virtual void openChannel() {
            // These three checks refuse a call made from the connection listener, because
            // notifyCaller sets PRO_iWhere for as long as that call lasts.
            if (PRO_iWhere == EV_IN_START_CLOSE)
                throw OMErrors.OMcreate(OMErrors.IN_USE_ERROR,
                                        this, "openChannel");

            if (PRO_iWhere == EV_IN_FINISH_OPEN)
                throw OMErrors.OMcreate(OMErrors.IN_PROGRESS_ERROR,
                                        this, "openChannel");

            if (PRO_iWhere == EV_IN_RECOVERY)
                throw OMErrors.OMcreate(OMErrors.IN_PROGRESS_ERROR,
                                        this, "openChannel");

            // Paired with the OMsignal in finally, which runs on success and failure alike, so the
            // two calls always match.
            PRO_oRcvryTimerSem.OMsignal(1, -1, false);

            try {
               lock (this)
               {
                    if (PRO_sCurTransport != null)
                        throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR,
                                                 this, "openChannel");

                    if (PRO_bInRecovery)
                        throw OMErrors.OMcreate(OMErrors.IN_PROGRESS_ERROR,
                                                this, "openChannel");

                    // The queue is opened before the client, so queued input already has a target
                    // when the transport is enabled. Its live meters then replace the placeholder.
                    if (PRO_bQueued) {
                        PRO_oVerse.OMopenQueue(PRO_sQueue);
                        PRO_oVerse.OMenableQueue(PRO_sQueue);
                        PRO_oQueueMeters = getQueueMeters();
                    } else
                        PRO_oQueueMeters = new OMQueueMeters();

                    // If open throws, the queue steps are undone: the meters are reset and the
                    // queue is disabled and closed, so a failed open leaves no enabled queue
                    // behind.
                    try {
                          open(true);
                    } catch (OMException e) {
                        if (PRO_bQueued) {
                            PRO_oQueueMeters = new OMQueueMeters();
                            PRO_oVerse.OMdisableQueue(PRO_sQueue);
                            PRO_oVerse.OMcloseQueue(PRO_sQueue);
                        }
                        throw  e;
                    }

                    // Reached whenever open returns, including when it left the channel in
                    // recovery, so the open count includes those attempts.
                    PRO_oLastMsgRcpt = DateTime.Now;
                    PRO_lChOpenCount++;
                }
            } catch (OMException x) {
                throw OMErrors.OMappend(x, OMErrors.RUNTIME_ERROR, this, "openChannel");
            } finally {
                PRO_oRcvryTimerSem.OMsignal(0, 1, true);
            }
        }

        /// <summary>
        /// Closes the open transport, or abandons a pending recovery. Closing a channel that is
        /// neither open nor recovering fails with ALREADY_EXISTS_ERROR, and errors are wrapped as
        /// RUNTIME_ERROR.
        /// </summary>
        public virtual void closeChannel() {
            if (PRO_iWhere == EV_IN_START_CLOSE)
                throw OMErrors.OMcreate(OMErrors.IN_PROGRESS_ERROR,
                                        this, "closeChannel");

            if (PRO_iWhere == EV_IN_FINISH_OPEN)
                throw OMErrors.OMcreate(OMErrors.IN_USE_ERROR,
                                        this, "closeChannel");

            // When the listener is running the recovery phase, the rendezvous is not signalled
            // here; the same test in finally keeps the two calls matched.
            if (PRO_iWhere != EV_IN_RECOVERY)
                PRO_oRcvryTimerSem.OMsignal(1, -1, false);

            try {
                lock (this)
                {
                    // Abandons the recovery. extinguishTimer clears PRO_bInRecovery and the
                    // recovery name, and the queue is stopped. The close count does not increase,
                    // because disableAndStopClient is never reached.
                    if (PRO_bInRecovery) {
                        PRO_bExtinguish = true;
                        extinguishTimer(PRO_sRecoveryTimer);

                            if (PRO_bQueued) {
                                disableAndStopQueue();
                            }
                        
                        return;
                    }
                    else if (PRO_sCurTransport == null)
                        throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR,
                                                this, "closeChannel");

                    // Its finally block clears the transport and counts the close, even when one
                    // of the verse calls throws.
                    disableAndStopClient();
                }
            } catch (OMException x) {
                throw OMErrors.OMappend(x, OMErrors.RUNTIME_ERROR,
                                        this, "closeChannel");
            } finally {
                if (PRO_iWhere != EV_IN_RECOVERY)
                        PRO_oRcvryTimerSem.OMsignal(0, 1, true);
            }
        }

        /// <summary>
        /// Serialises and sends each item of oNm in turn. Each item goes to the transport, and also
        /// to broadcast when enabled and to the output clone when set, and then updates the channel
        /// meters. Fails with NO_HANDLE_ERROR for a null message or a closed channel.
        /// </summary>
        public virtual void sendMsg(OMNM oNm) {
            OMMessage           oMsg = null;
            long                lBufLen = 0L;
            bool                bResult;
    
            lock (this) {
                if (oNm == null || PRO_sCurTransport == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,
                                            this, "sendMsg");
    
                // OMfirst and OMnext step through the items, and OMwriteMsg yields one message per
                // step. An OMNM with three items therefore becomes three sends and adds three to
                // the message count.
                for (bResult = oNm.OMfirst(); bResult; bResult = oNm.OMnext()) {
                    oMsg = oNm.OMwriteMsg();
                    lBufLen = oMsg.OMgetMsgLen();
                    // The main send is not caught. If it throws, the loop ends, and items sent
                    // before that remain counted in the meters.
                    PRO_oVerse.OMsendMessage(PRO_sCurTransport, oMsg);
    
                    if (PRO_bBroadcast)
                        PRO_oVerse.OMsendBroadcastMessage(oMsg);
    
                    if (PRO_sOutputClone != null) {
                        try {
                            PRO_oVerse.OMsendMessage(PRO_sOutputClone, oMsg);
                        } catch (OMException) {
                        }
                    }
    
                    // The largest message sent is tracked per item, by comparing the new length
                    // with the stored maximum.
                    if (lBufLen > PRO_oMeters.getLargestMsgSent())
                        PRO_oMeters.setLargestMsgSent(lBufLen);
    
                    // Items are classed in this order. A response field wins. Otherwise a request
                    // field counts as an explicit request if its first item is non-null and as an
                    // implicit one if it is null. Anything else counts as other, and also as empty
                    // when it has no fields. measure applies the same rules.
                    if (oNm.OMgetFieldCount(OMFieldIds.MNM_RESPONSE) > 0) {
                        PRO_oMeters.incRpsSent();
                    } else {
                        if (oNm.OMgetFieldCount(OMFieldIds.MNM_REQUEST) > 0) {
                            if (oNm.OMgetDataItem(OMFieldIds.MNM_REQUEST, 0) != null)
                                PRO_oMeters.incRqsSent();
                            else
                                PRO_oMeters.incImplicitRqsSent();
                        } else {
                            PRO_oMeters.incElseSent();
                            if (oNm.OMgetNumberOfFields() == 0)
                                PRO_oMeters.incEmptySent();
                        }
                    }
    
                    PRO_oMeters.incMsgsSent();
                    PRO_oMeters.OMincBytesSent(lBufLen);
                    PRO_oMeters.OMincLogicalWrites();
    
                        if (lBufLen > PRO_oMeters.OMgetLargestLogicalSent())
                        PRO_oMeters.OMsetLargestLogicalSent(lBufLen);
                    
                }
            }
        }

        /// <summary>
        /// Sends an already built message without looking at its contents; it still goes to
        /// broadcast and the output clone when those are set.
        /// </summary>
        public virtual void sendRawMsg(OMMessage oMsg) {
            long lBufLen = 0L;
    
            lock (this) {
                if (oMsg == null || PRO_sCurTransport == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,
                                            this, "sendRawMsg");
    
                PRO_oVerse.OMsendMessage(PRO_sCurTransport, oMsg);
                if (PRO_bBroadcast)
                    PRO_oVerse.OMsendBroadcastMessage(oMsg);
    
                if (PRO_sOutputClone != null) {
                    try {
                        PRO_oVerse.OMsendMessage(PRO_sOutputClone, oMsg);
                    } catch (OMException) {}
                }

                // Raw messages update only the logical-write, byte and largest-logical meters, not
                // the message-type counters that sendMsg keeps.
                lBufLen = oMsg.OMgetMsgLen();
                PRO_oMeters.OMincLogicalWrites();
                PRO_oMeters.OMincBytesSent(lBufLen);
    
                if (lBufLen > PRO_oMeters.OMgetLargestLogicalSent())
                    PRO_oMeters.OMsetLargestLogicalSent(lBufLen);
            }
        }

        /// <summary>
        /// Adds a physical device and registers a client for it with the verse. The client uses SSL
        /// or a plain connection with the proxy, and the queue or stream callback according to how
        /// the channel was built.
        /// </summary>
        public virtual void addDevice(string sDevice) {
            string sTp = null;
            int iNewDv = 0;
            int iDv;
    
            lock (this) {
                if (sDevice == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,
                                            this, "addDevice");
    
               
                // Device names must be unique, because getTransport builds each client's name from
                // the device name.
                for (iDv = 0; iDv < PRO_oPhysDvList.Count; iDv++) {
                    if (((string) PRO_oPhysDvList[iDv]).CompareTo(sDevice) == 0)
                         throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR,
                                            this, "addDevice");
                }
                // The device is added before registration so getTransport(iNewDv) can build the
                // name, and it is removed again if registration fails, so the list only holds
                // registered clients.
                PRO_oPhysDvList.Add(sDevice);
                iNewDv = PRO_oPhysDvList.Count - 1;
    
                // The callback choice reads PRO_bQueued, which is why initOmneChannel sets that
                // flag before it adds its first device.
                if (PRO_bQueued)
                    sTp = "omnechannel_queue_callback";
                else
                    sTp = "omnechannel_stream_callback";
    
                try {
                    // The SSL client is given the certificate file and no proxy; the plain client
                    // is given the proxy address and no certificate.
                    if (PRO_bSecure)
                        PRO_oVerse.OMaddSslClient(getTransport(iNewDv), sDevice,
                            null, PRO_sCertFile,
                            "pages_encyclopaedia",
                            "callbacks_encyclopaedia", sTp,
                            "omnechannel_finish_open_callback",
                            "omnechannel_start_close_callback", null,
                            "omnechannel_salvager_callback",
                            BLINK, this);
                    else
                        PRO_oVerse.OMaddClient(getTransport(iNewDv), sDevice, PRO_sProxyAddr,
                            null, "pages_encyclopaedia",
                            "callbacks_encyclopaedia", sTp,
                            "omnechannel_finish_open_callback",
                            "omnechannel_start_close_callback", null,
                            "omnechannel_salvager_callback",
                            BLINK, this);
                } catch (OMException e) {
                    PRO_oPhysDvList.RemoveAt(iNewDv);
                    throw OMErrors.OMappend(e,
                             OMErrors.RUNTIME_ERROR, this, "addDevice");
                }
            }
        }

        /// <summary>
        /// Unregisters a device's client and removes the device from the list. Fails with
        /// NO_DATA_ERROR if the name is not listed, and with IN_USE_ERROR if it is the device in
        /// use.
        /// </summary>
        public virtual void removeDevice(string sDevice) {
            int iDv = 0;
            bool bFound;
    
            lock (this) {
                bFound = false;
                if (sDevice == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,
                                            this, "removeDevice");
    
                // The current device cannot be removed while it is in use; closeChannel clears
                // PRO_sCurPhysDv first.
                if (PRO_sCurPhysDv != null &&
                    PRO_sCurPhysDv.CompareTo(sDevice) == 0)
                        throw OMErrors.OMcreate(OMErrors.IN_USE_ERROR,
                                                this, "removeDevice");
    
                for (iDv = 0; iDv < PRO_oPhysDvList.Count; iDv++) {
                    if (((string) PRO_oPhysDvList[iDv]).CompareTo(sDevice) == 0) {
                        bFound = true;
                        break;
                    }
                }

                if (!bFound)
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR,
                                            this, "removeDevice");
    
                       // finally drops the list entry even when OMremoveClient throws, so the
                       // device leaves the list either way.
                       try {
                     PRO_oVerse.OMremoveClient(getTransport(iDv));
                 } catch (OMException e) {
                     throw OMErrors.OMappend(e,
                             OMErrors.RUNTIME_ERROR, this, "open");
                 } finally {
                     PRO_oPhysDvList.RemoveAt(iDv);
                     // Keeps the current index on the same device. For example, with list [a, b,
                     // c] and current index 2 (c), removing a (index 0) lowers the index to 1,
                     // which is still c.
                     if (PRO_iCurDv > iDv)
                         PRO_iCurDv--;
                 }
            }
        }

        /// <summary>
        /// Creates a repeating user timer that calls oCallback with oContext every lFreq
        /// milliseconds, and returns its generated name. The timer is added and opened but not
        /// enabled; startTimer enables it.
        /// </summary>
        public virtual string addTimer(OMTimerCallback oCallback, long lFreq, object oContext) {
            string sTimer;
            string sRes;
    
            lock (this) {
                if (oCallback == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "addTimer");
    
                if (lFreq <= 0L)
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "addTimer");
    
                // For example, channel "feed" whose counter is at 3 gets "feed:timer_3". The
                // counter advances even if registration then fails, so that name is never reused.
                sTimer = PRO_sChannel + ":timer_" + PRO_lTimersAdded;
                PRO_lTimersAdded++;
    
                // The map entry is stored before the verse registration and removed if
                // registration fails, so the map never holds a timer the verse rejected.
                PRO_oTimerMap[sTimer] = new TimerPair(oCallback, oContext);
    
                try {
                    PRO_oVerse.OMaddTimer(sTimer, null, lFreq,
                                          "callbacks_encyclopaedia",
                                          USER_TIMER_CB, null, null, this);
                    PRO_oVerse.OMopenTimer(sTimer);
                } catch (OMException e) {
                    PRO_oTimerMap.Remove(sTimer);
                    throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR, this, "addTimer");
                }
                sRes = sTimer;
            }

            return sRes;
        }

        /// <summary>
        /// Enables a timer made by addTimer. Names outside PRO_oTimerMap fail with NO_DATA_ERROR.
        /// </summary>
        public virtual void startTimer(string sTimer) {
            lock (this) {
                if (sTimer == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "startTimer");
    
                if (!PRO_oTimerMap.Contains(sTimer))
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "startTimer");
    
                try {
                    PRO_oVerse.OMenableTimer(sTimer);
                } catch (OMException e) {
                    // An ALREADY_EXISTS_ERROR from the verse is reported again as this channel's
                    // own error instead of being wrapped, so callers can test for it directly; any
                    // other error is wrapped.
                    if (e.OMgetLastError() == OMErrors.ALREADY_EXISTS_ERROR)
                        throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "startTimer");
                    else
                        throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR,
                                                this, "startTimer");
                }
            }
        }

        /// <summary>
        /// Disables a timer made by addTimer, with the same checks and error mapping as startTimer;
        /// the timer stays registered and can be started again.
        /// </summary>
        public virtual void stopTimer(string sTimer) {
            lock (this) {
                if (sTimer == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "stopTimer");
    
                if (!PRO_oTimerMap.Contains(sTimer))
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "stopTimer");
    
                try {
                    PRO_oVerse.OMdisableTimer(sTimer);
                } catch (OMException e) {
                    if (e.OMgetLastError() == OMErrors.ALREADY_EXISTS_ERROR)
                        throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "stopTimer");
                    else
                        throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR,
                                                this, "stopTimer");
                }
            }
        }

        /// <summary>
        /// Tears the timer down through extinguishTimer before forgetting it, so the verse and the
        /// map lose it together. If teardown throws, the map entry remains.
        /// </summary>
        public virtual void removeTimer(string sTimer) {
            lock (this) {
                if (!PRO_oTimerMap.Contains(sTimer))
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "removeTimer");
    
                extinguishTimer(sTimer);
                PRO_oTimerMap.Remove(sTimer);
                PRO_lTimersRemoved++;
            }
        }

        /// <summary>
        /// Schedules a one-time event that calls oCallback after lDelay milliseconds; zero is
        /// allowed and negative values are not. Returns a name such as "feed:event_0" that
        /// cancelEvent accepts.
        /// </summary>
        public virtual string postEvent(OMTimerCallback oCallback, long lDelay, object oContext) {
            UserEvent oEv = null;
            string sRes = null;
            string sEvent;
    
            lock (this) {
                if (oCallback == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "postEvent");
    
                if (lDelay < 0L)
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "postEvent");
    
                sEvent = PRO_sChannel + ":event_" + PRO_lEventsPosted;
                PRO_lEventsPosted++;
    
                oEv = new UserEvent(sEvent, oCallback, oContext);
                // The observer is attached before the event is stored and inserted into the verse.
                oEv.addObserver(PRO_oEventObserver);
                PRO_oEventMap[sEvent] = oEv;
    
                try {
                    PRO_oVerse.OMinsertEvent(oEv, oContext, false, lDelay);
                } catch (OMException e) {
                    PRO_oEventMap.Remove(sEvent);
                    throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR, this, "postEvent");
                }
                sRes = sEvent;
            }
            return sRes;
        }

        /// <summary>
        /// Removes a posted event from the verse and the map. Names not in PRO_oEventMap, such as
        /// events already cancelled, fail with NO_DATA_ERROR.
        /// </summary>
        public virtual void cancelEvent(string sEvent) {
            UserEvent oEv = null;

            lock (this) {
                oEv = (UserEvent) (PRO_oEventMap[sEvent]);
                if (oEv == null)
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "cancelEvent");
    
                PRO_oVerse.OMdeleteEvent(oEv);
                PRO_oEventMap.Remove(sEvent);
                PRO_lEventsCancelled++;
            }
        }

        /// <summary>
        /// When enabled, sendMsg and sendRawMsg also broadcast every message. Enabling twice fails
        /// with ALREADY_EXISTS_ERROR, and disableBroadcast mirrors this.
        /// </summary>
        public virtual void enableBroadcast() {
            
            if (PRO_bBroadcast)
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR,
                                        this, "enableBroadcast");
    
            PRO_bBroadcast = true;
        }

        public virtual void disableBroadcast() {
            if (!PRO_bBroadcast)
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR,
                                        this, "disableBroadcast");

            PRO_bBroadcast = false;
        }

        /// <summary>
        /// Returns the live meters object rather than a copy, so later traffic keeps changing what
        /// the caller holds.
        /// </summary>
        public virtual OmneChannelMeters getMeters() {
            
            return PRO_oMeters;
        }

        public virtual void resetMeters() {
            PRO_oMeters.reset();
        }

        /// <summary>
        /// Stores oNm as an open message. If the channel is open at that moment, the message is
        /// also sent right away.
        /// </summary>
        public virtual void addOpenMsg(OMNM oNm) {

            lock (this) {
                if (oNm == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,
                                            this, "addOpenMsg");
    
                addInitMsg(oNm, EV_OPEN);

            }
        }

        /// <summary>
        /// Stores oNm as a close message. Unlike addOpenMsg, it is never sent immediately.
        /// </summary>
        public virtual void addCloseMsg(OMNM oNm) {
            lock (this) {
                if (oNm == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,
                                            this, "addCloseMsg");
    
                addInitMsg(oNm, EV_CLOSE);

            }
        }

        /// <summary>
        /// Reads messages from sFile until OMgetMessage returns null and adds each one as an open
        /// message. finally closes the stream whether reading succeeds or fails.
        /// </summary>
        public virtual void addOpenMsgFile(string sFile) {
            OMFileStream oIn;
            OMMessage oMsg;
            OMNM oNm;
            bool bItem;
    
            lock (this) {
                if (sFile == null || sFile.Length == 0)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,
                                            this, "addOpenMsgFile");
    
                   // The stream is created outside the try, so a failure to open the file is not
                   // wrapped and leaves nothing to close.
                   oIn = new OMFileStream(OMFileStream.INPUT, sFile, "input_file");
    
                try {
                    while ((oMsg = oIn.OMgetMessage()) != null) {
                        oNm = new OMNM(oMsg);
                        for (bItem = oNm.OMfirst(); bItem; bItem = oNm.OMnext())
                            addOpenMsg(oNm);
                    }
                } catch (OMException e) {
                    throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR,
                                                this, "addOpenMsgFile");
                } finally {
                    oIn.OMcloseStream();
                }
            }
        }

        /// <summary>
        /// Close-message counterpart of addOpenMsgFile, with the same reading loop and the same
        /// handling of the stream.
        /// </summary>
        public virtual void addCloseMsgFile(string sFile) {
            OMFileStream oIn;
            OMMessage oMsg;
            OMNM oNm;
            bool bItem;
    
            lock (this) {
                if (sFile == null || sFile.Length == 0)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,
                                            this, "addCloseMsgFile");

                oIn = new OMFileStream(OMFileStream.INPUT, sFile, 
                                              "input_file");
    
                try {
                    while ((oMsg = oIn.OMgetMessage()) != null) {
                        oNm = new OMNM(oMsg);
                        for (bItem = oNm.OMfirst(); bItem; bItem = oNm.OMnext())
                            addCloseMsg(oNm);
                    }
                } catch (OMException e) {
                    throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR,
                                                this, "addCloseMsgFile");
                } finally {
                    oIn.OMcloseStream();
                }
            }
        }

        /// <summary>
        /// Returns copies made under the lock; the stored OMMessage objects themselves are shared,
        /// not copied.
        /// </summary>
        public virtual IList getOpenMsgList() {
            IList oRes;
    
            lock (this) {
                oRes = new ArrayList(PRO_oOpenMsgList);
            }
            return oRes;
        }

        public virtual IList getCloseMsgList() {
            IList oRes;
    
            lock (this) {
                oRes = new ArrayList(PRO_oCloseMsgList);
            }
            return oRes;
        }

        /// <summary>
        /// Clears the list, the byte buffer and the open meters together, so dump and the meters
        /// stay consistent with the list.
        /// </summary>
        public virtual void clearOpenMsgs() {
            lock (this) {
                PRO_oOpenMsgList.Clear();
                PRO_oOpenBuffer.OMreset();
                PRO_oOpenMeters.reset();
            }
        }

        public virtual void clearCloseMsgs() {
            lock (this) {
                PRO_oCloseMsgList.Clear();
                PRO_oCloseBuffer.OMreset();
                PRO_oCloseMeters.reset();
            }
        }

        /// <summary>
        /// Rejects a null or empty name with BAD_INPUT_ERROR; use unsetInputClone to clear it.
        /// </summary>
        public virtual void setInputClone(string sClone) {
            lock (this) {
                if (sClone == null || sClone.Length == 0)
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "setInputClone");
    
                PRO_sInputClone = sClone;
            }
        }

        public virtual void setOutputClone(string sClone) {
            lock (this) {
                if (sClone == null || sClone.Length == 0)
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "setOutputClone");
    
                PRO_sOutputClone = sClone;
            }
        }

        public virtual void unsetInputClone() {
            lock (this) {
                PRO_sInputClone = null;
            }
        }

        public virtual void unsetOutputClone() {
            lock (this) {
                PRO_sOutputClone = null;
            }
        }


        /// <summary>
        /// Uses HEARTBEAT_INTERVAL, 10000 ms.
        /// </summary>
        public virtual void enableHeartbeat() {
            enableHeartbeat(HEARTBEAT_INTERVAL);
        }

        /// <summary>
        /// Starts the heartbeat timer for this channel. It fails if the interval is not positive or
        /// heartbeats are already on.
        /// </summary>
        public virtual void enableHeartbeat(long lInterval) {
            long lTimeout = 0;
    
            lock (this) {
                if (lInterval <= 0)
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR,
                                            this, "enableHeartbeat");
    
                if (PRO_bHeartBeat)
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR,
                                            this, "enableHeartbeat");
    
                // The timer runs at half the interval. For example, 10000 ms gives 5000 ms, and an
                // interval of 1 ms gives 1 / 2 = 0, which is raised to 1 so the timer never gets a
                // zero period.
                lTimeout = lInterval / HEARTBEAT_INTERVAL_SEGMENTS;
                if (lTimeout == 0)
                    lTimeout = 1;
    
                // Unlike a user timer, the heartbeat timer is added, opened and enabled in one
                // step.
                try {
                    PRO_oVerse.OMaddTimer(PRO_sHeartBeatTimer, null, lTimeout,
                                          "callbacks_encyclopaedia",
                                          HEARTBEAT_TIMER_CB, null, null, this);
                    PRO_oVerse.OMopenTimer(PRO_sHeartBeatTimer);
                    PRO_oVerse.OMenableTimer(PRO_sHeartBeatTimer);
                } catch (OMException e) {
                    throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR,
                                            this, "enableHeartbeat");
                }
    
                // The flag and interval are recorded only after the timer has started, so a
                // failure leaves heartbeats recorded as off.
                PRO_bHeartBeat = true;
                PRO_lHeartBeatInterval = lInterval;

            }
        }

        /// <summary>
        /// Stops and removes the heartbeat timer. Each of the three steps ignores errors which show
        /// that step was already done, so a teardown that stopped part way can be run again.
        /// </summary>
        public virtual void disableHeartbeat() {
            lock (this) {
                if (!PRO_bHeartBeat)
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR,
                                            this, "enableHeartbeat");
    
                try {
                    PRO_oVerse.OMdisableTimer(PRO_sHeartBeatTimer);
                } catch (OMException e) {
                    if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR &&
                        e.OMgetLastError() != OMErrors.NO_DATA_ERROR &&
                        e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                        throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR,
                                            this, "disableHeartbeat");
                }
    
                try {
                    PRO_oVerse.OMcloseTimer(PRO_sHeartBeatTimer);
                } catch (OMException e) {
                    if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR &&
                        e.OMgetLastError() != OMErrors.NO_DATA_ERROR)
                        throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR,
                                            this, "disableHeartbeat");
                }
    
                try {
                    PRO_oVerse.OMremoveTimer(PRO_sHeartBeatTimer);
                } catch (OMException e) {
                    if (e.OMgetLastError() != OMErrors.NO_DATA_ERROR)
                        throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR,
                                            this, "disableHeartbeat");
                }
    
                PRO_bHeartBeat = false;
            }
        }

        public virtual bool isBroadcastEnabled() {
            bool bIsEnabled;

            lock (this) {
                bIsEnabled = PRO_bBroadcast;
            }
            return bIsEnabled;
        }

        public virtual bool isHeartbeatEnabled() {
            bool bIsEnabled;
    
            lock (this) {
                bIsEnabled = PRO_bHeartBeat;
            }
            return bIsEnabled;
        }

        /// <summary>
        /// Reports whether work remains: either PRO_bMore is set, or bytes queued minus bytes
        /// consumed is positive. For example, 5000 queued and 4200 consumed leaves 800, so it
        /// returns true.
        /// </summary>
        public bool moreToProcess() {
            if (PRO_bMore)
                return true;
                if ((PRO_oQueueMeters.OMgetBytesQueued() - PRO_oQueueMeters.OMgetBytesConsumed()) > 0L)
                    return true;
            return false;
        }

        public virtual string getEnc() {
            string encCopy;
    
            lock (this) {
                encCopy = PRO_sEnc;
            }
            return encCopy;
        }

        /// <summary>
        /// Attaches a page encyclopaedia by name to the name callback. A second call fails until
        /// unsetEnc runs, and a null or empty name fails with NO_HANDLE_ERROR.
        /// </summary>
        public virtual void setEnc(string sEnc) {
            lock (this) {
                if (PRO_sEnc != null)
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "setEnc");

                if (sEnc == null || sEnc.Length == 0)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "setEnc");
    
                try {
                    // The name is turned into a reference and handed to the callback. PRO_sEnc is
                    // set only after that succeeds, so a failure leaves no encyclopaedia recorded.
                    PRO_oNmCB.OMsetPageEnc(PRO_oVerse.OMgetPageEncRef(sEnc));
                } catch (OMException e) {
                    throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR, this, "setEnc");
                }
                PRO_sEnc = sEnc;
            }
        }

        /// <summary>
        /// Returns the callback's encyclopaedia reference to the verse before detaching it, then
        /// forgets the name. It fails if none is set.
        /// </summary>
        public virtual void unsetEnc() {
            lock (this) {
                if (PRO_sEnc == null)
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "unsetEnc");

                PRO_oVerse.OMputEncRef(PRO_oNmCB.OMgetPageEnc());
                PRO_oNmCB.OMsetPageEnc(null);
                PRO_sEnc = null;
            }
        }

        public virtual void setContext(object oContext) {
            lock (this) {
                PRO_oContext = oContext;
            }
        }

        public virtual object getContext() {
            object oRet;
    
            lock (this) {
                oRet = PRO_oContext;
            }
            return oRet;
        }

        public virtual string getName() {
            string sRet;
    
            lock (this) {
                sRet = PRO_sChannel;
            }
            return sRet;
        }

        /// <summary>
        /// Builds the report with dump(StringBuilder) and writes it to standard output; both locks
        /// are held by the same thread, which re-entrancy allows.
        /// </summary>
        public virtual void dump() {
            lock (this) {
                StringBuilder oBuf = new StringBuilder();
                dump(oBuf);
                Console.Out.WriteLine(oBuf.ToString());
            }
        }

        /// <summary>
        /// Appends a multi-line report of the channel's settings, devices and counters to oBuf. The
        /// state text uses the same precedence as getStatus.
        /// </summary>
        public virtual void dump(StringBuilder oBuf) 
        {
            lock(this) 
            {
              oBuf.Append("         Channel name : " + PRO_sChannel + "\n");
		      if (PRO_sCurTransport != null)
                oBuf.Append("                State : open\n");
              else if (PRO_bInRecovery)
                oBuf.Append("                State : in recovery\n"); 
              else
                oBuf.Append("                State : closed\n"); 

              if (PRO_bBroadcast)
                oBuf.Append("       Send broadcast : enabled\n");
              else
                oBuf.Append("       Send broadcast : disabled\n");

              if (PRO_bQueued) {
                oBuf.Append("        Queue enabled : yes\n");
                oBuf.Append("           Queue name : " + PRO_sQueue + "\n");
		        if (PRO_iFlowControl == THROTTLED_FLOW_CONTROL) {
		        oBuf.Append("            Throttled : yes\n");
		        oBuf.Append("      Queue threshold : " + PRO_lMemThreshold
                            + " bytes\n");
                } else
                    oBuf.Append("            Throttled : no\n");

              } else 
                oBuf.Append("        Queue enabled : no\n");

              if (PRO_bSuspended)
                oBuf.Append("      Input suspended : yes\n");
              else
                oBuf.Append("      Input suspended : no\n");
              
              oBuf.Append("    Heartbeat request : " + PRO_sHeartBeatRq 
		              + "\n");
              if (PRO_bHeartBeat) 
              {
                oBuf.Append("    Heartbeat enabled : yes\n");
                // The interval is in milliseconds, so dividing by 1000f prints seconds. For
                // example, 10000 prints as 10.
                oBuf.Append("   Heartbeat interval : " +  
                           (PRO_lHeartBeatInterval / 1000f) 
		                   + " seconds\n");

                    // Elapsed time since PRO_oLastMsgRcpt in whole milliseconds, printed as
                    // seconds. For example, 2500 ms prints as 2.5.
                    DateTime now = System.DateTime.Now;
                    TimeSpan tDiff = now.Subtract(PRO_oLastMsgRcpt);
                    long lDiffMillis = (long)tDiff.TotalMilliseconds;

                 oBuf.Append("Last message received : " + 
			                   (lDiffMillis / 1000f)
		                   + " seconds ago\n");
              } else
                oBuf.Append("    Heartbeat enabled : no\n");


              if (PRO_bSecure) 
              {
                oBuf.Append("          Secure mode : enabled\n");
                oBuf.Append("     Certificate file : " + PRO_sCertFile 
		                    + "\n");
              } else
                oBuf.Append("          Secure mode : disabled\n");

              oBuf.Append("        Open messages : " + 
			                    PRO_oOpenMsgList.Count +
		                    " (" + 
			                    PRO_oOpenBuffer.OMgetCurLen() +
		                    " bytes)\n");
              oBuf.Append("       Close messages : " + 
			                    PRO_oCloseMsgList.Count +
		                    " (" + 
			                    PRO_oCloseBuffer.OMgetCurLen() +
		                    " bytes)\n");

              if (PRO_sInputClone != null)
              oBuf.Append("   Input clone device : " + PRO_sInputClone + "\n");
              else
                oBuf.Append("   Input clone device : " + "\n");

              if (PRO_sOutputClone != null)
                oBuf.Append("  Output clone device : "
                        + PRO_sOutputClone + "\n");
              else
                oBuf.Append("  Output clone device : " + "\n"); 

              if (PRO_sProxyAddr != null)
                oBuf.Append("         Proxy device : " + PRO_sProxyAddr
                        + "\n");
              else
                oBuf.Append("         Proxy device :" + "\n");

              oBuf.Append("    Recover frequency : " + 
                            (PRO_lRecoverFreq / 1000f) 
		                    + " seconds\n");

              if (PRO_sRecoveryTimer != null)
                oBuf.Append("       Recovery timer : " + PRO_sRecoveryTimer + "\n\n");

              oBuf.Append("\n");
              oBuf.Append("       Event listener : " + PRO_oConnectionListener + "\n");
              oBuf.Append("   Heartbeat listener : " + PRO_oHeartBeatListener + "\n");
              oBuf.Append("\n");

              oBuf.Append("      Stream callback : " + PRO_oNmCB + "\n");
              oBuf.Append(" Finish open callback : " + PRO_oFnshOpnCB + "\n");
              oBuf.Append(" Start close callback : " + PRO_oStrtClsCB + "\n");
              oBuf.Append("\n");

              oBuf.Append(" Channel encyclopedia : " + PRO_sEnc);
              oBuf.Append("\n");
        
              oBuf.Append("\n   Channel transports : " + 
              PRO_oPhysDvList.Count + "\n\n");

              // Lists every device and marks the one whose name equals PRO_sCurPhysDv.
              for (int j = 0; j < PRO_oPhysDvList.Count; j++) {
                string sTp = (string) PRO_oPhysDvList[j];
                oBuf.Append(sTp);
		        if ((PRO_sCurPhysDv != null) && 
                        PRO_sCurPhysDv.CompareTo(sTp) == 0)
		           oBuf.Append(" <= current");
                oBuf.Append("\n");
              }
              oBuf.Append("\n");


              oBuf.Append("         Channel open count : " + PRO_lChOpenCount + "\n");
              oBuf.Append("        Channel close count : " + PRO_lChCloseCount + "\n");
              oBuf.Append("\n");
              oBuf.Append("       Transport open count : " + PRO_lTpOpenCount + "\n");
              oBuf.Append("      Transport close count : " + PRO_lTpCloseCount + "\n");
              oBuf.Append(" Transport disconnect count : " + PRO_lTpBreakCount + "\n");
              oBuf.Append("\n");
              oBuf.Append("               Timers added : " + PRO_lTimersAdded + "\n");
              oBuf.Append("             Timers removed : " + PRO_lTimersRemoved + "\n");
              oBuf.Append("\n");
              oBuf.Append("              Events posted : " + PRO_lEventsPosted + "\n");
              oBuf.Append("           Events cancelled : " + PRO_lEventsCancelled);

              oBuf.Append("\n");
            }
        }

        /// <summary>
        /// Runs the same teardown as the destructor. Any exception becomes OS_ERROR, and once
        /// cleaned, later calls and the destructor do nothing.
        /// </summary>
        public virtual void clean() {
            try {
                Finalizer() ;
            } catch (Exception) {
                throw OMErrors.OMcreate(OMErrors.OS_ERROR, this, "clean");
            }
        }

        /// <summary>
        /// getStatus returns only OPEN, CLOSED or IN_RECOVERY, so one of the three cases always
        /// sets the state text.
        /// </summary>
        public override string ToString()   {
            StringBuilder buf = new StringBuilder() ;
            int iSt = getStatus();
            string state = null ;
            switch (iSt) {
            case OPEN:
                state = "open" ;
                break ;
            case CLOSED:
                state = "closed" ;
                break ;
            case IN_RECOVERY:
                state = "in recovery" ;
                break ;
            }

            // The start time is formatted twice, with format codes 3 and 1, as OMMisc.OMgetFmtTime
            // defines them.
            buf.Append("OmneChannel[" + PRO_sChannel + "] started on " + OMMisc.OMgetFmtTime (PRO_oStartDate,
                                      3) + " " + OMMisc.OMgetFmtTime (PRO_oStartDate,
                                      1) + " <" + state + ">") ;    

            return buf.ToString() ;
        }

        /// <summary>
        /// Validates the arguments, initialises all state, registers the packages, callbacks and
        /// pages, creates the metrics timer, the optional queue and the first device, and stores
        /// the channel in the verse. Failures from the verse are wrapped as CREATE_ERROR.
        /// </summary>
        protected internal virtual void initOmneChannel(string sChannel, string sDevice,
                                      string sProxyAddr, OMStdNmCB oNmCB,
                                      string sNmCB,
                                      string sFnshOpnCB, string sStrtClsCB,
                                      bool bQueued, bool bSecure, string sCertFile,
                                      int iFlowControl, long lThreshold, OMNEVerse oVerse,
                                      object oContext) {
            OMEnc                   oTempEnc = null;
            OMPageEnc               oTempPage = null;
            OmneChannelRqRpCB oRqRpCB = null;
    
            lock (this) {
                // A name, a verse and either a name-callback object or its name are required.
                if (sChannel == null || oVerse == null || (sNmCB == null && oNmCB == null))
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "initOmneChannel");
                // Throttling needs a positive threshold, while no flow control accepts any value,
                // including 0.
                if (iFlowControl == THROTTLED_FLOW_CONTROL && lThreshold <= 0) 
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "initOmneChannel");

                PRO_sChannel = sChannel;
                PRO_oPhysDvList = new ArrayList();
                PRO_oTimerMap = new Hashtable();
                PRO_oEventMap = new Hashtable();
                PRO_oVerse = oVerse;
                PRO_oContext = oContext;
                PRO_sCurTransport = null;
                PRO_sCurPhysDv = null;
                PRO_bInRecovery = false;
                PRO_bBroadcast = false;
                PRO_bCleaned = false;
                PRO_iFlowControl = iFlowControl;
                PRO_lMemThreshold = lThreshold;
                // Both thresholds start equal. With a threshold of 0, fillQueue moves one record
                // per call, because a total of 0 or more always meets the limit.
                PRO_lDiskThreshold = lThreshold;
                PRO_bSecure = bSecure;
                PRO_sCertFile = sCertFile;
                PRO_sProxyAddr = sProxyAddr;

                PRO_sRecoveryTimer = null;
                PRO_oOpenBuffer = new OMByteBuffer();
                PRO_oCloseBuffer = new OMByteBuffer();
                PRO_oOpenMsgList = new ArrayList();
                PRO_oCloseMsgList = new ArrayList();
                PRO_oMeters = new OmneChannelMeters();
                PRO_oOpenMeters = new OmneChannelMeters();
                PRO_oCloseMeters = new OmneChannelMeters();
                PRO_oStartDate = DateTime.Now;
                // The default heartbeat request; setHeartbeatRq can replace it later.
                PRO_sHeartBeatRq = HEARTBEAT;

                PRO_oRcvryTimerSem = new OMRendezvous(1);
                PRO_oEventObserver = new UserEventObserver();

                PRO_oMsgStore = null;
                PRO_oMsgStoreLock = new Object();
                PRO_oQueueMeters = new OMQueueMeters();

                // The package is added to the shared encyclopaedias. ALREADY_EXISTS_ERROR is
                // tolerated, so a second channel in the same verse can be built.
                try {
                    oTempPage = PRO_oVerse.OMgetPageEnc("pages_encyclopaedia");
                    oTempPage.OMaddPackage(PACKAGE_PREFIX + ".omnechannel");

                } catch (OMException e) {
                    if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                        throw  e;
                    }
                }

                try {
                    oTempEnc = PRO_oVerse.OMgetCallbackEnc("callbacks_encyclopaedia");
                    oTempEnc.OMaddPackage(PACKAGE_PREFIX + ".omnechannel");
                } catch (OMException e) {
                    if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                        throw  e;
                    }
                }

                // A supplied callback object is just given the verse as its controller; otherwise
                // one is fetched by name, checked to be a name callback, and wrapped as
                // CREATE_ERROR on failure.
                if (oNmCB != null) {
                    PRO_oNmCB = oNmCB;
                    PRO_oNmCB.OMsetController(PRO_oVerse);
            
                } else {
                    try {
                        PRO_oNmCB = (OMStdNmCB)createCB("callbacks_encyclopaedia",
                                                        sNmCB, OMTags.NM_CALLBACK);
                    } catch (OMException e) {
                        throw OMErrors.OMappend(e, OMErrors.CREATE_ERROR, this,
                                                "OmneChannel");
                    }
                }
        
                // If the name callback is an OmneChannelRqRpCB, it is linked to this channel;
                // callbacks of any other type raise InvalidCastException, which is ignored.
                try {
                    oRqRpCB = (OmneChannelRqRpCB) PRO_oNmCB;
                    oRqRpCB.setChannel(this);
                } catch (InvalidCastException) {
				}

                // The finish-open and start-close callbacks are optional and are created only when
                // named, each checked for the open/close callback type.
                if (sFnshOpnCB != null) {
                    try {
                        PRO_oFnshOpnCB = (OMStdOpenCloseCB)createCB("callbacks_encyclopaedia", sFnshOpnCB, OMTags.OPENCLOSE_CALLBACK);
                    } catch (OMException e) {
                        throw OMErrors.OMappend(e, OMErrors.CREATE_ERROR, this, "OmneChannel");
                    }
                }
        
                if (sStrtClsCB != null) {
                    try {
                        PRO_oStrtClsCB = (OMStdOpenCloseCB)createCB("callbacks_encyclopaedia",sStrtClsCB,OMTags.OPENCLOSE_CALLBACK);
                    } catch (OMException e) {
                        throw OMErrors.OMappend(e, OMErrors.CREATE_ERROR, this, "OmneChannel");
                    }
                }

                addCallbacks(oTempEnc);
                addPages(oTempPage);

                // Per-channel timer names. For example, channel "feed" gets
                // "feed:metrics_log_timer" and "feed:heartbeat_timer".
                PRO_sMetricsTimer = PRO_sChannel + ":metrics_log_timer";
                PRO_sHeartBeatTimer = PRO_sChannel + ":heartbeat_timer";

                // The metrics timer runs from construction, whether or not the channel is ever
                // opened, and Finalizer removes it.
                try {
                    PRO_oVerse.OMaddTimer(PRO_sMetricsTimer, null, METRICS_TIMER_FREQ,
                                          "callbacks_encyclopaedia",
                                          METRICS_TIMER_CB, null, null, this);
                    PRO_oVerse.OMopenTimer(PRO_sMetricsTimer);
                    PRO_oVerse.OMenableTimer(PRO_sMetricsTimer);
        
                    // PRO_bQueued must be set before addDevice below, because addDevice chooses
                    // the queue or stream callback from it.
                    if (bQueued) {
                        PRO_bQueued = true;
                        PRO_sQueue = PRO_sChannel + ":service_queue";
                        PRO_oVerse.OMaddQueue(PRO_sQueue, null,
                                              "callbacks_encyclopaedia",
                                              "omnechannel_stream_callback",
                                              null, null, this);
                    } else {
                        PRO_sQueue = null;
                        PRO_bQueued = false;
                    }

                    // A null or empty device is skipped; addDevice can then be called later.
                    if (sDevice != null && sDevice.Length != 0) {
                        addDevice(sDevice);
                    }

                    // Stored under the channel name plus ":OmneChannel"; Finalizer removes it
                    // under the same name.
                    PRO_oVerse.OMstoreObject(sChannel + ":OmneChannel", this);
        
                } catch (OMException e) {
                    throw OMErrors.OMappend(e, OMErrors.CREATE_ERROR,
                                            this, "OmneChannel");
                }

                OMMisc.OMappendVersion("OmneChannel", OMNECHANNEL_VERSION);
            }
        }

        /// <summary>
        /// Connects the client for the device at PRO_iCurDv and enables its input and output.
        /// ALREADY_EXISTS_ERROR counts as success at each step. The lookup throws NO_HANDLE_ERROR
        /// when PRO_iCurDv is outside the device list, for example when no device has been added.
        /// </summary>
        protected internal virtual void open(bool bRecover) {
            OMDeviceInfo    oDev;
            string          sTp = null;
            string          sPhyDv = null;

            lock (this) {
                sTp = getTransport(PRO_iCurDv);
                sPhyDv = getPhysicalDevice(PRO_iCurDv);
    
                // The channel is marked in recovery up front; only the success path at the end
                // clears the flag.
                PRO_bInRecovery = true;
                PRO_bExtinguish = false;

                PRO_sCurTransport = sTp;
                PRO_sCurPhysDv = sPhyDv;
    
                try {
                    if (PRO_bSecure)
                        PRO_oVerse.OMopenSslClient(sTp);
                    else
                        PRO_oVerse.OMopenClient(sTp);
                } catch (OMException e) {
                    // Any other error clears the transport. With bRecover set, the error is not
                    // thrown: the device is checked instead, and the method returns with the
                    // channel in recovery.
                    if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                        PRO_sCurTransport = null;
                        PRO_sCurPhysDv = null;
            
                        if (bRecover) {
                            oDev = PRO_oVerse.OMgetDeviceInState(sTp, OMTags.DEV_STATE_IN_ANY_STATE,
                                                       OMTags.DEV_IO,
                                                        false);
                            if (oDev == null)
                                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this,
                                                    "open");
                
                            // A closed device gets a recovery name and flag and a notify posted to
                            // the verse. In either case the method returns normally with
                            // PRO_bInRecovery still true and no transport, so getStatus reports
                            // IN_RECOVERY.
                            if (oDev.OMgetState() == OMTags.DEV_STATE_CLOSED) {
                                PRO_sRecoveryTimer = sTp + ":recover";
                                oDev.OMsetRecoveryFlag();
                                PRO_oVerse.OMpostNotify(sTp);
                            }
                            return;
                        } else
                            throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR, this, "open");
                    }
                }
    
                try {
                    // Input and output are enabled one after the other. A failure in either clears
                    // the transport and is thrown even with bRecover, because the client itself is
                    // already open.
                    PRO_oVerse.OMenableInput(sTp);
                } catch (OMException e) {
                    if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                        PRO_sCurTransport = null;
                        PRO_sCurPhysDv = null;
                        throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR, this, "open");
                    }
                }
    
                try {
                    PRO_oVerse.OMenableOutput(sTp);
                } catch (OMException e) {
                    if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                        PRO_sCurTransport = null;
                        PRO_sCurPhysDv = null;
                        throw OMErrors.OMappend(e, OMErrors.RUNTIME_ERROR, this, "open");
                    }
                }
    
                // Assigned again, together with clearing the recovery flag, only once the client
                // is fully enabled.
                PRO_sCurTransport = sTp;
                PRO_sCurPhysDv = sPhyDv;
                PRO_bInRecovery = false;
            }
        }

        /// <summary>
        /// Builds a client name from the channel name and the device at iIndex. For example, "feed"
        /// and "hostA" give "feed=&gt;hostA". A bad index throws NO_HANDLE_ERROR.
        /// </summary>
        protected internal virtual string getTransport(int iIndex) {
            try {
                return  PRO_sChannel + "=>" + (string) PRO_oPhysDvList[iIndex];
            } catch (IndexOutOfRangeException) {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getTransport");
            }
              catch (ArgumentOutOfRangeException) {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getTransport");
            }
        }

        /// <summary>
        /// Returns the device name at iIndex and turns an out-of-range index into NO_HANDLE_ERROR,
        /// like getTransport.
        /// </summary>
        protected internal virtual string getPhysicalDevice(int iIndex) {
            try {
                return (string) PRO_oPhysDvList[iIndex];
            } 
            catch (IndexOutOfRangeException) {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getPhysicalDevice");
            } 
            catch (ArgumentOutOfRangeException) {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getPhysicalDevice");
            }
        }

        /// <summary>
        /// Fetches a callback object by name from the named callback encyclopaedia. It rejects the
        /// object with BAD_INPUT_ERROR if its type tag differs from iType, and otherwise sets the
        /// verse as its controller.
        /// </summary>
        protected internal virtual OMStdCB createCB(string sEnc, string sCallback, int iType) {
            OMStdCB    oTemp;
            OMEnc      oTempEnc = 
                       PRO_oVerse.OMgetCallbackEnc(sEnc);
                    oTemp = (OMStdCB) oTempEnc.OMgetObject(sCallback);

            if (oTemp.OMgetType() != iType)
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "createCallback");

            oTemp.OMsetController(PRO_oVerse);
            return oTemp;
        }

        /// <summary>
        /// Disables, closes and removes a timer. Each step ignores error codes that show it was
        /// already done or was never set up, so the method is safe to call more than once.
        /// </summary>
        protected internal virtual void extinguishTimer(string sTimer) {
            
            if (sTimer == PRO_sRecoveryTimer) {     // user timers leave a recovery running
                PRO_sRecoveryTimer = null;
                PRO_bInRecovery = false;
            }
    
            // A name the verse does not know as a timer has nothing to tear down, so it returns
            // after any recovery state has been cleared.
            OMDeviceInfo oDv = PRO_oVerse.OMgetDeviceInState(sTimer,
                                                             OMTags.DEV_STATE_IN_ANY_STATE,
                                                             OMTags.DEV_TIMER,
                                                             false);
            if (oDv == null)
                return;
    
            try {
                PRO_oVerse.OMdisableTimer(sTimer);
            } catch (OMException e) {
               if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR &&
                   e.OMgetLastError() != OMErrors.NO_DATA_ERROR &&
                   e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR) {
            
                throw  e;
               }
            }
    
            try {
                // Closing also tolerates IN_USE_ERROR, so removal is still attempted on a timer
                // that is busy.
                PRO_oVerse.OMcloseTimer(sTimer);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_DATA_ERROR &&
                    e.OMgetLastError() != OMErrors.IN_USE_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                    throw  e;
            }
    
            try {
                PRO_oVerse.OMremoveTimer(sTimer);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.NO_DATA_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR &&
                    e.OMgetLastError() != OMErrors.IN_USE_ERROR)
                    throw  e;
            }
        }

        /// <summary>
        /// Disables and closes the service queue, ignoring codes that show each step was already
        /// done. The meters are reset first, so moreToProcess sees no backlog even if a step then
        /// throws.
        /// </summary>
        protected internal virtual void disableAndStopQueue() {
            PRO_oQueueMeters = new OMQueueMeters();
    
            try {
                PRO_oVerse.OMdisableQueue(PRO_sQueue);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_DATA_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR) {
                    throw  e;
                }
            }
    
            try {
                PRO_oVerse.OMcloseQueue(PRO_sQueue);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_DATA_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR) {
                    throw  e;
                }
            }
        }

        /// <summary>
        /// Disables output, then input, then closes the client, ignoring codes that show each step
        /// was already done.
        /// </summary>
        protected internal virtual void disableAndStopClient() {
            try {
                PRO_oVerse.OMdisableOutput(PRO_sCurTransport);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_DATA_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR) {
                    throw  e;
                }
            }
    
            try {
                PRO_oVerse.OMdisableInput(PRO_sCurTransport);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_DATA_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                    throw  e;
            }
    
            try {
                PRO_oVerse.OMcloseClient(PRO_sCurTransport);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_DATA_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                    throw  e;
            } finally {
                // This runs even when a step throws: the transport and device are cleared, the
                // device index goes back to 0, suspension is cleared, the queue is stopped and the
                // close is counted.
                PRO_sCurTransport = null;
                PRO_sCurPhysDv = null;
                PRO_iCurDv = 0;
                PRO_bSuspended = false;
                if (PRO_bQueued) {
                 disableAndStopQueue();
                  
                }
                PRO_lChCloseCount++;
            }
        }

        /// <summary>
        /// Disables input on the current transport and treats already-disabled, missing-data and
        /// missing-handle errors as success; enableInput does the reverse.
        /// </summary>
        protected internal virtual void disableInput() {
            try {
                PRO_oVerse.OMdisableInput(PRO_sCurTransport);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_DATA_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR) {
                    throw  e;
                }
            }
        }

        protected internal virtual void enableInput() {
            try {
                PRO_oVerse.OMenableInput(PRO_sCurTransport);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_DATA_ERROR &&
                    e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR) {
                    throw  e;
                }
            }
        }

        /// <summary>
        /// Deletes the disk store if one exists and forgets it, so the next queueToDisk starts a
        /// store with a new name.
        /// </summary>
        protected internal void deleteStore() {
            if (PRO_oMsgStore != null) {
                PRO_oMsgStore.OMdelete();
            }
            PRO_oMsgStore = null;
        }

        /// <summary>
        /// Adds each callback name this channel registers with the verse to the callback
        /// encyclopaedia. Names that already exist, for example from another channel, are skipped
        /// without error.
        /// </summary>
        protected internal virtual void addCallbacks(OMEnc oCallbackEnc) {
            try {
                oCallbackEnc.OMaddPageRef("omnechannel_finish_open_callback");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                    throw  e;
            }
            try {
                oCallbackEnc.OMaddPageRef("omnechannel_queue_callback");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                    throw  e;
            }
            try {
                oCallbackEnc.OMaddPageRef("omnechannel_salvager_callback");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oCallbackEnc.OMaddPageRef("omnechannel_start_close_callback");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oCallbackEnc.OMaddPageRef("omnechannel_stream_callback");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oCallbackEnc.OMaddPageRef(METRICS_TIMER_CB);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oCallbackEnc.OMaddPageRef(HEARTBEAT_TIMER_CB);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oCallbackEnc.OMaddPageRef(USER_TIMER_CB);
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oCallbackEnc.OMaddPageRef("OmneChannelRqRpCB"); 
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
        }

        /// <summary>
        /// Adds each page name used by the channel to the page encyclopaedia, and ignores names
        /// already present, as addCallbacks does.
        /// </summary>
        protected internal virtual void addPages(OMEnc oPageEnc) {
            try {
                oPageEnc.OMaddPageRef("display_channel_info");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("display_channel_meters");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("display_channel_rates");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("reset_channel_meters");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("display_open_messages");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("display_close_messages");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("open_channel");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("close_channel");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("add_channel_transport");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("remove_channel_transport");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("change_channel_recover_frequency");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("enable_channel_throttling");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("disable_channel_throttling");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("suspend_channel_input");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("resume_channel_input");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("clear_open_messages");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("clear_close_messages");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("enable_channel_broadcast");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("disable_channel_broadcast");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("set_input_clone");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("set_output_clone");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("unset_input_clone");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("unset_output_clone");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("send_channel_data");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("enable_channel_heartbeat");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("disable_channel_heartbeat");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("set_heartbeat_request");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("set_channel_enc");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
            try {
                oPageEnc.OMaddPageRef("unset_channel_enc");
            } catch (OMException e) {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR) {
                    throw  e;
                }
            }
        }

        /// <summary>
        /// Serialises oNm once, measures it into the open or close meters, and appends it to the
        /// matching list and buffer. An open message is also sent on an open channel, and a failure
        /// of that send is ignored, so the message stays stored either way.
        /// </summary>
        protected internal virtual void addInitMsg(OMNM oNm, int iWhen) {
            OMMessage oMsg;
            OMByteBuffer oBuf = new OMByteBuffer();
    
            oMsg = oNm.OMwriteMsg();
            if (iWhen == EV_OPEN) {
                measure(oMsg, PRO_oOpenMeters);
            } else {
                measure(oMsg, PRO_oCloseMeters);
            }

            oBuf.OMappend(oMsg.OMgetBuffer());
            if (iWhen == EV_OPEN) {
                PRO_oOpenMsgList.Add(oMsg);
                PRO_oOpenBuffer.OMappend(oBuf);
                if (PRO_sCurTransport != null) {
                    try {
                        sendMsg(oNm);
                    } catch (OMException) {
                    }
                }
            } else if (iWhen == EV_CLOSE) {
                PRO_oCloseMsgList.Add(oMsg);
                PRO_oCloseBuffer.OMappend(oBuf);
            }
        }

        /// <summary>
        /// Rebuilds an OMNM from oMsg and walks its items, updating oMeters with the same
        /// classification sendMsg uses. Only the message, byte and largest-size counters change,
        /// not logical writes.
        /// </summary>
        protected internal void measure(OMMessage oMsg, OmneChannelMeters oMeters) {
            OMNM oNm = new OMNM(oMsg);
            long lMsgLen;
            bool bNext;

            bNext = oNm.OMfirst();
            while (bNext == true) {
                lMsgLen = oNm.OMgetCurMsgLen();
            
                if (lMsgLen > oMeters.getLargestMsgSent())
                    oMeters.setLargestMsgSent(lMsgLen);
            
                if (oNm.OMgetFieldCount(OMFieldIds.MNM_RESPONSE) > 0) {
                    oMeters.incRpsSent();
                } else {
                    if (oNm.OMgetFieldCount(OMFieldIds.MNM_REQUEST) > 0) {
                        if (oNm.OMgetDataItem(OMFieldIds.MNM_REQUEST, 0) != null)
                            oMeters.incRqsSent();
                        else
                            oMeters.incImplicitRqsSent();

                    } else {
                        oMeters.incElseSent();
                        if (oNm.OMgetNumberOfFields() == 0)
                            oMeters.incEmptySent();
                    }
                }
   
                oMeters.incMsgsSent();
                oMeters.OMincBytesSent(lMsgLen);
                bNext = oNm.OMnext();
            }
        }

        /// <summary>
        /// Tells the connection listener about a device event. PRO_iWhere holds the phase during
        /// the call so openChannel and closeChannel can reject re-entry. Listener exceptions are
        /// swallowed, and the phase is always reset; with no listener, nothing changes.
        /// </summary>
        protected internal void notifyCaller(string sDevice, int iWhere, int iEvent) {
            if (PRO_oConnectionListener != null) {
                PRO_iWhere = iWhere;
                try {
                     PRO_oConnectionListener.statusChange(
                                                 new OMConnectionEvent(sDevice,
                                                                       iEvent));
                  } catch (System.Exception) {
                  } finally {
                    PRO_iWhere = EV_ELSEWHERE;
                }
            }
        }

        /// <summary>
        /// Returns the live meters of the service queue device. Fails with NO_HANDLE_ERROR on an
        /// unqueued channel, where PRO_sQueue is null.
        /// </summary>
        protected internal OMQueueMeters getQueueMeters() {
    
            if (PRO_sQueue == null)
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getQueueMeters");
    
            OMDeviceInfo temp = PRO_oVerse.OMgetDeviceInState(PRO_sQueue,
                                                              OMTags.DEV_STATE_IN_ANY_STATE,
                                                              OMTags.DEV_QUEUE,
                                                              false);
            return ((OMQueueDeviceInfo) temp).OMgetQueueMeters();
        }

        /// <summary>
        /// Appends a message to the disk store, creating it on first use with a name such as
        /// "feed_data_queue_0", and marks the channel as diverting to disk.
        /// </summary>
        protected internal void queueToDisk(OMMessage oMsg) {
            if (PRO_oMsgStore == null)
                PRO_oMsgStore = new OMMsgStore(PRO_sChannel +
                                               "_data_queue_" +
                                               PRO_lDataQueueNum++);
    
            PRO_oMsgStore.OMputRec(PRO_lRecNum, oMsg.OMgetBuffer());
            PRO_lRecNum++;
            PRO_bRedirect = true;
        }

        /// <summary>
        /// Moves stored messages back into the service queue in batches. It stops once the bytes
        /// moved reach PRO_lDiskThreshold; any records left go to a new store numbered from 0, and
        /// the old store is deleted. It does nothing unless diverting to a store.
        /// </summary>
        protected internal void fillQueue() {
            OMMsgStore              oNewStore = null;
            if (PRO_bRedirect == false || PRO_oMsgStore == null) 
                return;
    
            OMMsgStoreEntry            oEntry;
            OMMsgStoreMeters    oMeters = PRO_oMsgStore.OMgetMeters();
            OMMessage           oMsg;
            long                lCount = oMeters.OMgetStores();
            long                lCurCount = 0L;
            long                lTotalLen = 0L;
    
            oEntry = PRO_oMsgStore.OMgetFirstRec();
            while (oEntry != null) {
                   oMsg = new OMMessage(oEntry.OMgetBuf(), true);
                lTotalLen += oMsg.OMgetMsgLen();
                PRO_oVerse.OMaddToQueue(PRO_sQueue, oMsg);
                
                   lCurCount++;
                // The message that crosses the threshold is still queued. For example, with a
                // threshold of 10000 and four 4000-byte records, the loop stops after the third
                // (12000 bytes) with lCurCount 3.
                if (lTotalLen >= PRO_lDiskThreshold)
                    break;
        
         oEntry = PRO_oMsgStore.OMgetNextRec();
       }
    
            PRO_lRecNum = 0L;
            // Continuing that example, 3 < 4, so OMgetNextRec returns the fourth record, which
            // becomes record 0 of the new store. If every record was moved, the store is reset
            // instead and diverting ends.
            if (lCurCount < lCount) {
                oNewStore = new OMMsgStore(PRO_sChannel + "_data_queue_" +
                                               PRO_lDataQueueNum++);
                while ((oEntry = PRO_oMsgStore.OMgetNextRec()) != null) {
                    oNewStore.OMputRec(PRO_lRecNum, oEntry.OMgetBuf());
                    PRO_lRecNum++;
                }
                PRO_oMsgStore.OMdelete();
                PRO_oMsgStore = oNewStore;
            } else {
                PRO_oMsgStore.OMreset();
                PRO_bRedirect = false;
            }
        }

        /// <summary>
        /// Runs when the object is collected. Finalizer's PRO_bCleaned check makes it do nothing
        /// after clean.
        /// </summary>
        ~OmneChannel()
        {
            Finalizer() ;
        }

        /// <summary>
        /// Tears the channel down in order: close, remove devices, remove the queue, stop the
        /// metrics and heartbeat timers, release the encyclopaedia, and remove the stored object.
        /// Each step swallows its own exceptions so later steps still run, and PRO_bCleaned ensures
        /// it runs only once.
        /// </summary>
        protected internal virtual void Finalizer(){
        IList oClone;
    
        lock (this) {
            if (PRO_bCleaned || PRO_oVerse == null) {
                return;
            }
            PRO_bCleaned = true;

            try {
                    closeChannel();
            } catch (System.Exception) {}

            // Iterates over a copy because removeDevice removes entries from PRO_oPhysDvList.
            oClone = new ArrayList(PRO_oPhysDvList);
            for (int j = 0; j < oClone.Count; j++) {
                try {
                    removeDevice((string) oClone[j]);
                } catch (System.Exception) {}
            }

            if (PRO_bQueued) {
                try {
                    PRO_oVerse.OMremoveQueue(PRO_sQueue);
                } catch (System.Exception) {}
            }

            try {
                PRO_oVerse.OMdisableTimer(PRO_sMetricsTimer);
            }
            catch (System.Exception) {}

            try {
                PRO_oVerse.OMcloseTimer(PRO_sMetricsTimer);
            }
            catch (System.Exception) {}

            try {
                PRO_oVerse.OMremoveTimer(PRO_sMetricsTimer);
            }
            catch (System.Exception) {}

            if (PRO_bHeartBeat) {
                try {
                    PRO_oVerse.OMdisableTimer(PRO_sHeartBeatTimer);
                } catch (System.Exception) {}
                
                try {
                    PRO_oVerse.OMcloseTimer(PRO_sHeartBeatTimer);
                } catch (System.Exception) {}
                
                try {
                    PRO_oVerse.OMremoveTimer(PRO_sHeartBeatTimer);
                } catch (System.Exception) {}
            }

            try {
                unsetEnc();
            } catch (System.Exception) {}

            PRO_oVerse.OMremoveObject(PRO_sChannel + ":OmneChannel");
        }
        }

    }
}
