using System;
using System.Collections;
using System.Text;
using com.prideren.omne;
using com.prideren.omne.omnechannel;
using com.prideren.omne.om;

namespace com.prideren.omne.ose
{

    /// <summary>
    /// The <c>OmneStreamEngine</c> class encapsulates the functionality
    /// required to build and run streams applications.  It provides
    /// standard methods for the registration of services and the setting
    /// of cascaded watches on data.  Request messages can be sent and
    /// accompanying responses received.  Caller-designed timers can be
    /// set up to generate arbitrary events.
    /// <para>
    ///
    /// This class provides two separate mechanisms by which an application
    /// can receive responses to the requests it submits.  The watch
    /// mechanism is intended for use in setting up hierarchical
    /// subscriptions - it allows an application to select and listen to
    /// only desired subsets of the response messages it receives.
    /// Requests sent along with a key may have zero or multiple watches
    /// associated with that key.  Refresh requests and updates use the
    /// cascaded watch mechanism.
    /// </para>
    /// <para>
    ///
    /// The OmneStreamEngine has an alternate, more simplistic method, for
    /// receiving responses to individual requests.  These are sent using
    /// addRq commands, and with each the user provides a specific callback
    /// that will handle incoming responses.  Requests sent with addRq
    /// store their responses in the OMRequest, while those sent with
    /// addRqDontStore do not.
    /// </para>
    /// <para>
    ///
    /// @see          com.prideren.omne.ose.RqInfo
    /// @see          com.prideren.omne.ose.WatchInfo
    /// @see          com.prideren.omne.ose.WatchCb
    /// @see          com.prideren.omne.om.OMRequest
    /// @see          com.prideren.omne.om.OMNM
    /// @see          com.prideren.omne.om.OMTimerCallback
    /// @see          com.prideren.omne.om.OMCallOut
    /// </para>
    /// <para>
    ///
    /// @version      15.0
    /// @since        15.0
    /// </para>
    /// </summary>
    public class OmneStreamEngine : OMPrimal
    {

        // ==============================================================
        // CONSTANTS
        // ==============================================================
        public const string OMNESTREAMENGINE_VERSION = "15.0.0.0";

        /// <summary>
        /// Indicator of watch-type "image," used with "addWatch" and
        /// "findWatch" methods.
        /// </summary>
        public const int IMAGE_CB = 1;

        /// <summary>
        /// Indicator of watch-type "update," used with "addWatch" and
        /// "findWatch" methods.
        /// </summary>
        public const int UPDATE_CB = 2;

        /// <summary>
        /// Indicator of watch-type "time-out," used with "addWatch" and
        /// "findWatch" methods
        /// </summary>
        public const int TIMEOUT_CB = 3;

        /// <summary>
        /// Indicator of watch-type "flashing," used with "addWatch" and
        /// "findWatch" methods
        /// </summary>
        public const int FLASH_ON_CB = 4;

        /// <summary>
        /// Indicator of watch-type "non-flashing," used with "addWatch" and
        /// "findWatch" methods
        /// </summary>
        public const int FLASH_OFF_CB = 5;

        /// <summary>
        /// Indicator of forwarding MQ model of sending update to ALL
        /// nodes within a cluster.
        /// </summary>
        public const int FORWARD_ALL = 1;

        /// <summary>
        /// Indicator of forwarding MQ model of sending updates to nodes in
        /// a round-robin manner.
        /// </summary>
        public const int FORWARD_ROUND_ROBIN = 2;

        /// <summary>
        /// Indicator of forwarding MQ model of sending updates ALL
        /// nodes within a cluster and to other clusters along the cascade.
        /// </summary>
        public const int FORWARD_ALL_AND_CASCADE = 3;

        public const int ENABLE_QUIET_MODE = 1;
        public const int DISABLE_QUIET_MODE = 2;

        public const int INITIAL_SEQ_NUM = -1;

        // ==============================================================
        // EXTERNAL VARIABLES
        // ==============================================================
        protected internal const string PACKAGE_PREFIX = "com.prideren.omne";
        protected internal const string DEFAULT_HELP = "No help specified.";

        // ==============================================================
        // INTERNAL VARIABLES
        // ==============================================================
        protected internal OmneChannel PRO_oChannel = null;
        protected internal OMNEVerse PRO_oVerse = null;
        protected internal OMCallOut PRO_oCallOut = null;
        protected internal OMSubscriptions PRO_oSubs = null;
        protected internal OseEnc PRO_oEnc = null;

        protected internal TimeOutHandler PRO_oTimeOutHandler = null;
        protected internal RqTimeOutHandler PRO_oRqTimeOutHandler = null;
        protected internal FlashHandler PRO_oFlashHandler = null;

        protected internal IList PRO_oRqKeys = null;
        protected internal IList PRO_oWatches = null;

        protected internal IDictionary PRO_oRegistrations = null;
        protected internal IDictionary PRO_oWatchRqs = null;
        protected internal IDictionary PRO_oOtherRqs = null;
        protected internal IDictionary PRO_oOtherCbs = null;

        protected internal string PRO_sDevice = null;
        protected internal string PRO_sName = null;

        protected internal long PRO_lTimeOut = 4000;
        protected internal long PRO_lFlashInterval = 2000;

        protected internal bool PRO_bStarted = false;
        protected internal bool PRO_bStopped = false;
        protected internal bool PRO_bOwn = false;
        protected internal bool PRO_bTimeOut = true;
        protected internal bool PRO_bCleaned = false;

        protected internal object PRO_oCaller = null;

        protected internal long PRO_lWatchesAdded = 0;
        protected internal long PRO_lWatchesRemoved = 0;
        protected internal long PRO_lRequestsAdded = 0;
        protected internal long PRO_lRequestsRemoved = 0;
        protected internal long PRO_lSvcsRegistered = 0;
        protected internal long PRO_lSvcsUnregistered = 0;
        protected internal long PRO_lSeqNum = INITIAL_SEQ_NUM;

        protected internal bool PRO_bQuietMode = false;

        protected internal CmdCb PRO_oCmdCb = null;

        protected internal string PRO_sHotSpareGrp = null;

        // ==============================================================
        // CONSTRUCTORS
        // ==============================================================

        /// <summary>
        /// Creates an engine named "ose_channel" that constructs and owns
        /// its own OmneVerse from the given admin configuration.
        /// <para>
        /// @param  sAdmin  The admin configuration used to build the OmneVerse.
        /// @param  sDevice The device name through which this application
        ///                 may be reached (e.g. "REQ").
        /// </para>
        /// </summary>
        public OmneStreamEngine(string sAdmin, string sDevice)
        {
            initOmneStreamEngine(sAdmin, "ose_channel", null, false, null, null, sDevice, true, OmneChannel.NO_FLOW_CONTROL, 0);
        }

        /// <summary>
        /// Creates an engine named "ose_channel" on an OmneVerse that is
        /// managed by the caller.
        /// <para>
        /// @param  oVerse  An OmneVerse, which has been constructed
        ///                 somewhere external to this class.
        /// @param  sDevice The device name through which this application
        ///                 may be reached (e.g. "REQ").
        /// </para>
        /// </summary>
        public OmneStreamEngine(OMNEVerse oVerse, string sDevice)
        {
            initOmneStreamEngine(null, "ose_channel", oVerse, false, null, null, sDevice, true, OmneChannel.NO_FLOW_CONTROL, 0);
        }

        /// <summary>
        /// Creates an engine that constructs and owns its own OmneVerse
        /// from the given admin configuration.
        /// <para>
        /// @param  sAdmin  The admin configuration used to build the OmneVerse.
        /// @param  sName   This OmneStreamEngine's encyclopedia will be
        ///                 known by this name.
        /// @param  sDevice The device name through which this application
        ///                 may be reached (e.g. "REQ").
        /// </para>
        /// </summary>
        public OmneStreamEngine(string sAdmin, string sName, string sDevice)
        {
            initOmneStreamEngine(sAdmin, sName, null, false, null, null, sDevice, true, OmneChannel.NO_FLOW_CONTROL, 0);
        }

        /// <summary>
        /// Creates an engine on an OmneVerse that is managed by the caller.
        /// <para>
        /// @param  oVerse  An OmneVerse, which has been constructed
        ///                 somewhere external to this class.
        /// @param  sName   This OmneStreamEngine's encyclopedia will be
        ///                 known by this name.
        /// @param  sDevice The device name through which this application
        ///                 may be reached (e.g. "REQ").
        /// </para>
        /// </summary>
        public OmneStreamEngine(OMNEVerse oVerse, string sName, string sDevice)
        {
            initOmneStreamEngine(null, sName, oVerse, false, null, null, sDevice, true, OmneChannel.NO_FLOW_CONTROL, 0);
        }

        public OmneStreamEngine(string sAdmin, string sName, bool bSecure, string sDevice, bool bQueued)
        {
            initOmneStreamEngine(sAdmin, sName, null, bSecure, null, null, sDevice, bQueued, OmneChannel.NO_FLOW_CONTROL, 0);
        }

        public OmneStreamEngine(OMNEVerse oVerse, string sName, bool bSecure, string sDevice, bool bQueued)
        {
            initOmneStreamEngine(null, sName, oVerse, bSecure, null, null, sDevice, bQueued, OmneChannel.NO_FLOW_CONTROL, 0);
        }

        public OmneStreamEngine(string sAdmin, string sName, bool bSecure, string sCertFile, string sProxyAddr, string sDevice, bool bQueued)
        {
            initOmneStreamEngine(sAdmin, sName, null, bSecure, sCertFile, sProxyAddr, sDevice, bQueued, OmneChannel.NO_FLOW_CONTROL, 0);
        }

        public OmneStreamEngine(OMNEVerse oVerse, string sName, bool bSecure, string sCertFile, string sProxyAddr, string sDevice, bool bQueued)
        {
            initOmneStreamEngine(null, sName, oVerse, bSecure, sCertFile, sProxyAddr, sDevice, bQueued, OmneChannel.NO_FLOW_CONTROL, 0);
        }

        public OmneStreamEngine(string sAdmin, string sName, bool bSecure, string sCertFile, string sProxyAddr, string sDevice, bool bQueued, int iFlowControlType, long lMemThreshold)
        {
            initOmneStreamEngine(sAdmin, sName, null, bSecure, sCertFile, sProxyAddr, sDevice, bQueued, iFlowControlType, lMemThreshold);
        }

        public OmneStreamEngine(OMNEVerse oVerse, string sName, bool bSecure, string sCertFile, string sProxyAddr, string sDevice, bool bQueued, int iFlowControlType, long lMemThreshold)
        {
            initOmneStreamEngine(null, sName, oVerse, bSecure, sCertFile, sProxyAddr, sDevice, bQueued, iFlowControlType, lMemThreshold);
        }

        // ==============================================================
        // PUBLIC METHODS
        // ==============================================================

        /// <summary>
        /// Starts the engine by opening its channel.
        /// </summary>
        public virtual void start()
        {
            lock (this)
            {
                if (PRO_bStopped)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "start");
                if (PRO_bStarted)
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "start");

                PRO_bStarted = true;
                PRO_oChannel.openChannel();
            }
        }

        /// <summary>
        /// Clean up all data structures and close connection.
        /// </summary>
        public virtual void stop()
        {
            lock (this)
            {
                if ((PRO_bStopped) || !PRO_bStarted)
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "stop");

                PRO_bStopped = true;
                PRO_bCleaned = true;

                PRO_oVerse.OMremoveObject(PRO_sName + ":OmneStreamEngine");

                try
                {
                    PRO_oChannel.clean();
                }
                catch (OMException e)
                {
                    if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR && e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                        throw e;
                }

                PRO_oVerse.OMremoveEnc(PRO_sName + "_encyclopedia");

                PRO_oCallOut.OMclose();

                if (PRO_bOwn)
                    PRO_oVerse.OMshutdown();
            }
        }

        /// <summary>
        /// Clean up all of the OmneStreamEngine's data structures, 
        /// typically called by the garbage collector when the user
        /// de-references the Engine.
        /// </summary>
        public virtual void clean()
        {
            lock (this)
            {
                try
                {
                    Finalizer(); // last-ditch attempt at cleaning
                }
                catch (Exception)
                {
                    throw OMErrors.OMcreate(OMErrors.OS_ERROR, this, "clean");
                }
            }
        }

        /// <summary>
        /// Registers an operation that may use a particular combination
        /// of keys.  This exists for performance and convenience
        /// purposes (creates watches faster and easier), and 
        /// is not absolutely required of any StreamEngine app.
        /// </summary>
        public virtual RqInfo addRqInfo(int[] aiKeys, string sRqName) 
        {
            lock (this)
            {
                RqInfo oInfo = new RqInfo(aiKeys, sRqName);
                PRO_oRqKeys.Add(oInfo);

                return oInfo;
            }
        }

        /// <summary>
        /// Returns the state of the connection, as reported by the 
        /// OmneChannel.
        /// </summary>
        public virtual int getConnectionStatus()
        {
            lock (this)
            {
                return PRO_oChannel.getStatus();
            }
        }

        /// <summary>
        /// Submits a request message (OMNM) to Verse without a timeout,
        /// storing the responses in the returned OMRequest.
        /// </summary>
        public virtual OMRequest addRq(OMNM oRqMsg, RqCb oNotify, object oContext)
        {
            lock (this)
            {
                return configureRq(oRqMsg, oNotify, 0, true, oContext);
            }
        }

        /// <summary>
        /// operates as the same as the addRq method but does not store
        /// the responses in the returned OMRequest.
        /// </summary>
        public virtual OMRequest addRqDontStore(OMNM oRqMsg, RqCb oNotify, object oContext)
        {
            lock (this)
            {
                return configureRq(oRqMsg, oNotify, 0, false, oContext);
            }
        }

        /// <summary>
        /// Submits a request message (OMNM) to Verse and registers
        /// it with the callout functionality (i.e. initiates timeout
        /// callbacks) with a user-defined timeout value.
        /// </summary>
        public virtual OMRequest addRq(OMNM oRqMsg, RqCb oNotify, long lTimeOut, object oContext)
        {
            lock (this)
            {
                return configureRq(oRqMsg, oNotify, lTimeOut, true, oContext);
            }
        }

        /// <summary>
        /// operates as the same as the addRq method but does not store
        /// the responses in the returned OMRequest.
        /// </summary>
        public virtual OMRequest addRqDontStore(OMNM oRqMsg, RqCb oNotify, long lTimeOut, object oContext)
        {
            lock (this)
            {
                return configureRq(oRqMsg, oNotify, lTimeOut, false, oContext);
            }
        }

        /// <summary>
        /// Removes an existing OMRequest from the internal callout
        /// functionality.
        /// </summary>
        public virtual void removeRq(OMRequest oRq)
        {
            lock (this)
            {
                if (oRq == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "removeRq");

                oRq.OMsetTimeOut(0);

                PRO_oOtherRqs.Remove(oRq.OMgetId());
                PRO_oOtherCbs.Remove(oRq.OMgetId());

                try
                {
                    PRO_oCallOut.OMdelete(oRq);
                }
                catch (OMException e)
                {
                    if (e.OMgetLastError() != OMErrors.NO_DATA_ERROR)
                        throw e;
                }

                PRO_lRequestsRemoved++;
            }
        }

        /// <summary>
        /// Registers this app as offering service under the "sSrvc"
        /// message class and page name, using the default help string
        /// and signon rule.
        /// </summary>
        public virtual void registerSrvc(string sSrvc)
        {
            registerSrvc(sSrvc, sSrvc, DEFAULT_HELP, FORWARD_ALL);
        }

        /// <summary>
        /// Registers this app as offering service under the "sSrvc"
        /// message class and page name.
        /// </summary>
        public virtual void registerSrvc(string sSrvc, int iRule)
        {
            registerSrvc(sSrvc, sSrvc, DEFAULT_HELP, iRule);
        }

        /// <summary>
        /// Registers this app as offering service under the "sSrvc"
        /// message class, as well as under the page name sPage.
        /// </summary>
        public virtual void registerSrvc(string sSrvc, string sPage, int iRule)
        {
            registerSrvc(sSrvc, sPage, DEFAULT_HELP, iRule);
        }

        /// <summary>
        /// Registers this app as offering service under the "sSrvc"
        /// message class, as well as under the page name sPage, whose
        /// help string is sHelp.
        /// </summary>
        public virtual void registerSrvc(string sSrvc, string sPage, string sHelp, int iRule)
        {
            lock (this)
            {
                RegInfo oRegInfo = null;

                try
                {
                    oRegInfo = new RegInfo(sSrvc, sPage, iRule);
                }
                catch (OMException e)
                {
                    throw OMErrors.OMappend(e, OMErrors.BAD_INPUT_ERROR, this, "registerSrvc");
                }

                try
                {
                    PRO_oEnc.OMaddPageRef(sSrvc, sPage, sHelp, 0, false);
                }
                catch (OMException e)
                {
                    throw OMErrors.OMappend(e, OMErrors.UNSPECIFIED_ERROR, this, "registerSrvc");
                }

                PRO_oRegistrations[sSrvc] = oRegInfo;

                if (getConnectionStatus() == OmneChannel.OPEN)
                {
                    try
                    {
                        PRO_oChannel.sendMsg(buildRegRq(oRegInfo));
                    }
                    catch (OMException e)
                    {
                        if (e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                        {
                            PRO_oRegistrations.Remove(sSrvc);
                            PRO_oEnc.OMremovePageRef(sSrvc);
                            throw e;
                        }
                    }
                }

                PRO_lSvcsRegistered++;
            }
        }

        /// <summary>
        /// Unregisters the app as offering service under the particular
        /// message class and page name.
        /// </summary>
        public virtual void unregisterSrvc(string sSrvc)
        {
            lock (this)
            {
                if (sSrvc == null)
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "unregisterSrvc");

                RegInfo oRegInfo = (RegInfo)PRO_oRegistrations[sSrvc];
                if (oRegInfo == null)
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "unregisterSrvc");

                PRO_oRegistrations.Remove(sSrvc);

                try
                {
                    PRO_oEnc.OMremovePageRef(sSrvc);
                }
                catch (OMException e)
                {
                    throw OMErrors.OMappend(e, OMErrors.UNSPECIFIED_ERROR, this, "unregisterSrvc");
                }

                if (getConnectionStatus() == OmneChannel.OPEN)
                {
                    try
                    {
                        PRO_oChannel.sendMsg(buildUnregRq(oRegInfo));
                    }
                    catch (OMException e)
                    {
                        if (e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                            throw e;
                    }
                }

                PRO_lSvcsUnregistered++;
            }
        }

        /// <summary>
        /// Registers this StreamEngine to be a hotspare; it will be put
        /// under the list of reserves servers, and utilized as needed.
        /// </summary>
        /// <param name="sGroup"> A hotspare group, which may not represent all
        /// reserves.
        /// </param>
        public virtual void registerHotSpare(string sGroup)
        {
            lock (this)
            {
                if (PRO_sHotSpareGrp != null)
                    throw OMErrors.OMcreate(OMErrors.IN_USE_ERROR, this, "registerHotSpare");

                if (getConnectionStatus() == OmneChannel.OPEN)
                {
                    try
                    {
                        PRO_oChannel.sendMsg(buildAddHotSpareRq(sGroup));
                    }
                    catch (OMException e)
                    {
                        if (e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                            throw e;
                    }
                }

                PRO_sHotSpareGrp = sGroup;
            }
        }

        /// <summary>
        /// Causes this StreamEngine to to be removed from its reserves
        /// list.
        /// </summary>
        public virtual void unregisterHotSpare()
        {
            if (PRO_sHotSpareGrp == null)
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "unregisterHotSpare");

            if (getConnectionStatus() == OmneChannel.OPEN)
            {
                try
                {
                    PRO_oChannel.sendMsg(buildRmvHotSpareRq(PRO_sHotSpareGrp));
                }
                catch (OMException e)
                {
                    if (e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                        throw e;
                }
            }

            PRO_sHotSpareGrp = null;
        }

        /// <summary>
        /// Returns name of group registered as hot spare to which
        /// this instance belongs.
        /// </summary>
        public string getHotSpareGroup() 
        {
            return PRO_sHotSpareGrp;
        }

        /// <summary>
        /// Adds a new "watch" on the given request info object and key
        /// values, using the engine's default flash interval and timeout
        /// settings.
        /// <para>
        ///
        /// @param oRqInfo The RqInfo object this WatchInfo observes.
        /// @param asKeysIn The key values matching the keys of the RqInfo
        ///                 object.
        /// @param iType    WatchInfo.WATCH_IMAGE, WATCH_UPDATES or WATCH_IMAGE_AND_UPDATES.
        /// @param oNotify  The callback to invoke when this watch is triggered.
        /// @param oContext An object that the user can reference within the
        ///                 callback.
        /// @param bFlash   true, if the watch callback will be flashed
        /// @param bEnabled Whether the watch is enabled when added.  It can
        ///                 be changed using the enableWatch and disableWatch
        ///                 methods.
        ///
        /// @return         A WatchInfo object which may be passed to other methods
        ///                 such a findWatch, removeWatch, or disableWatch,
        ///                 enableWatch etc.
        /// </para>
        /// </summary>
        public virtual WatchInfo addWatch(RqInfo oRqInfo, string[] asKeysIn, int iType, WatchCb oNotify, object oContext, bool bFlash, bool bEnabled)
        {
            return configureWatch(oRqInfo, asKeysIn, iType, oNotify, oContext, bFlash, PRO_lFlashInterval, PRO_bTimeOut, PRO_lTimeOut, bEnabled);
        }

        /// <summary>
        /// This is an overloaded version that accepts timeout, flash and enabled
        /// settings as additional input parameters at the time of watch addition
        /// itself, overriding the engine's defaults.
        /// <para>
        ///
        /// @param oRqInfo The RqInfo object this WatchInfo observes.
        /// @param asKeysIn The key values matching the keys of the RqInfo
        ///                 object.
        /// @param iType    WatchInfo.WATCH_IMAGE, WATCH_UPDATES or WATCH_IMAGE_AND_UPDATES.
        /// @param oNotify  The callback to invoke when this watch is triggered.
        /// @param oContext An object that the user can reference within the
        ///                 callback.
        /// @param bFlash   true, if the watch callback will be flashed
        /// @param lFlashInterval If bFlash == true then the callback will be
        ///                       invoked on every "lFlashInterval" if matches
        ///                       have been detected.
        /// @param bTimeOut if true then callback will be invoked for timeout upon lTimeOut time elapsed
        /// @param lTimeOut Time, in milliseconds, after which the image
        ///                 request times out.  Must be positive when
        ///                 bTimeOut is true.
        /// @param bEnabled Whether the watch is enabled when added.  It can
        ///                 be changed using the enableWatch and disableWatch
        ///                 methods.
        ///
        /// @return         A WatchInfo object which may be passed to other methods
        ///                 such a findWatch, removeWatch, or disableWatch,
        ///                 enableWatch etc.
        /// </para>
        /// </summary>
        public virtual WatchInfo addWatch(RqInfo oRqInfo, string[] asKeysIn, int iType, WatchCb oNotify, object oContext, bool bFlash, long lFlashInterval, bool bTimeOut, long lTimeOut, bool bEnabled)
        {
            return configureWatch(oRqInfo, asKeysIn, iType, oNotify, oContext, bFlash, lFlashInterval, bTimeOut, lTimeOut, bEnabled);
        }

        /// <summary>
        /// Adds a new "generic watch," which consists of only a set of
        /// fields and match data, without a RqInfo object.
        /// <para>
        ///
        /// @param aiFlds           The fields to match
        /// @param asData           The data to match in each field, or null
        ///                         to match the field only
        /// @param oNotify          An instance of a callback object
        /// @param oContext         A context object passed to the callback
        /// @param bFlash           A boolean denoting whether callback should flash
        /// @param lFlashInterval   The flash interval in milliseconds
        /// @param bEnabled         A boolean denoting whether this callback should
        ///                         be enabled
        ///
        /// @return         A WatchInfo object which may be passed to other methods
        ///                 such a findWatch, removeWatch, or disableWatch,
        ///                 enableWatch etc.
        /// </para>
        /// </summary>
        public virtual WatchInfo addWatch(int[] aiFlds, string[] asData, WatchCb oNotify, object oContext, bool bFlash, long lFlashInterval, bool bEnabled)
        {
            lock (this)
            {
                WatchInfo oWatch = null;
                OMField[] aoFields = null;
                IList listeners = null;

                if (bFlash && (lFlashInterval <= 0))
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "addWatch");

                oWatch = new WatchInfo(aiFlds, asData, oNotify, oContext, bFlash, lFlashInterval, bEnabled);

                aoFields = new OMField[aiFlds.Length];
                for (int i = 0; i < aoFields.Length; i++)
                {
                    if (asData[i] != null)
                        aoFields[i] = new OMField(aiFlds[i], asData[i]);
                    else
                        aoFields[i] = new OMField(aiFlds[i]);
                }

                // Add subscription
                listeners = (IList)PRO_oSubs.OMfind(aoFields);
                if (listeners == null)
                {
                    listeners = new ArrayList();
                    PRO_oSubs.OMadd(aoFields, listeners);
                }
                listeners.Add(oWatch);
                int iIndex = listeners.Count - 1;

                PRO_oWatches.Add(oWatch);
                if (bFlash)
                    oWatch.PRO_oFlasher.addObserver(PRO_oFlashHandler);

                if (getConnectionStatus() == OmneChannel.OPEN) // Try sending Request
                {
                    try
                    {
                        // Send out request
                        PRO_oChannel.sendMsg(oWatch.buildUpdatesRq());
                    }
                    catch (OMException e)
                    {
                        if (e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                        {
                            listeners.RemoveAt(iIndex);
                            if (iIndex == 0)
                                PRO_oSubs.OMremove(aoFields);

                            PRO_oWatches.Remove(oWatch);
                            if (bFlash)
                                oWatch.PRO_oFlasher.deleteObserver(PRO_oFlashHandler);

                            throw e;
                        }
                    }
                }

                PRO_lWatchesAdded++;

                return oWatch;
            }
        }

        /// <summary>
        /// Finds the watches of the given type on the given RqInfo object
        /// whose keys equal the given keys; null keys match any value.
        ///
        /// <para>
        ///
        /// @param oRqInfo      The RqInfo object that this WatchInfo is
        ///                     attached to
        /// @param asKeysIn     The list of keys that this watch has
        /// @param iType        The type of watch
        ///
        /// @return             An IList object of WatchInfo instances
        /// </para>
        /// </summary>
        public virtual IList findWatch(RqInfo oRqInfo, string[] asKeysIn, int iType)
        {
            lock (this)
            {
                IList result = new ArrayList();
                WatchInfo oCurr = null;
                bool bSuccess;

                for (int i = 0; i < PRO_oWatches.Count; i++)
                {
                    oCurr = (WatchInfo)PRO_oWatches[i];

                    if (oCurr.getType() == iType && oCurr.getRqInfo() == oRqInfo &&
                         asKeysIn.Length == oCurr.getKeys().Length)
                    {
                        bSuccess = true;

                        for (int j = 0; j < asKeysIn.Length; j++)
                        {
                            if (asKeysIn[j] != null)
                            {
                                if (asKeysIn[j].CompareTo(oCurr.getKeys()[j]) != 0)
                                {
                                    bSuccess = false;
                                    break;
                                }
                            }
                        }
                        if (bSuccess)
                            result.Add(oCurr);
                    }
                }
                return result;
            }
        }


        /// <summary>
        /// Method attempts to find only those generic watches currently subscribed
        /// that match the following criteria: exact field positions and exact data
        ///
        /// <para>
        ///
        /// @param aiFlds       The fields of the watch
        /// @param asData       The data strings to match in the aiFlds positions,
        ///                     must be same length as aiFlds
        /// </para>
        /// </summary>
        public virtual IList findWatch(int[] aiFlds, string[] asData)
        {
            lock (this)
            {
                IList result = new ArrayList();
                WatchInfo oCurr = null;
                bool bSuccess;

                if (aiFlds.Length != asData.Length)
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "findWatch");

                for (int i = 0; i < PRO_oWatches.Count; i++)
                {
                    oCurr = (WatchInfo)PRO_oWatches[i];

                    if (oCurr.getType() == WatchInfo.WATCH_UPDATES &&
                         oCurr.getRqInfo() == null &&
                         aiFlds.Length == oCurr.PRO_aiFlds.Length)
                    {
                        bSuccess = true;

                        for (int j = 0; j < asData.Length; j++)
                        {
                            if (aiFlds[j] != oCurr.PRO_aiFlds[j])
                            {
                                bSuccess = false;
                                break;
                            }

                            if (asData[j] == null)
                            {
                                if (oCurr.PRO_asData[j] == null)
                                    continue;

                                bSuccess = false;
                                break;
                            }

                            if (asData[j].CompareTo(oCurr.PRO_asData[j]) != 0)
                            {
                                bSuccess = false;
                                break;
                            }
                        }

                        if (bSuccess)
                            result.Add(oCurr);
                    }
                }

                return result;
            }
        }

        /// <summary>
        /// Removes this watch from the subscription tree.
        /// </summary>
        public virtual void removeWatch(WatchInfo oWatch)
        {   
            lock (this)
            {
                OMField[] aoFields;
                IList listeners;
                WatchInfo oCurr;

                if (oWatch == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "removeWatch");

                if (!PRO_oWatches.Contains(oWatch))
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "removeWatch");

                PRO_oWatches.Remove(oWatch);

                if (oWatch.PRO_bNotifyFlash)
                    oWatch.PRO_oFlasher.deleteObserver(PRO_oFlashHandler);

                // Remove callouts
                if (oWatch.PRO_oRequest != null)
                {
                    if (oWatch.PRO_bTimeOut)
                    {
                        try
                        {
                            PRO_oCallOut.OMdelete(oWatch.PRO_oRequest);
                        }
                        catch (OMException e)
                        {
                            if (e.OMgetLastError() != OMErrors.NO_DATA_ERROR)
                                throw e;
                        }
                    }
                }

                // Remove watch from data structures
                if (oWatch.PRO_oRequest != null)
                    PRO_oWatchRqs.Remove(oWatch.PRO_oRequest.OMgetId());

                if (oWatch.PRO_oRqInfo != null)
                {
                    if ((oWatch.getType() == WatchInfo.WATCH_UPDATES) ||
                        (oWatch.getType() == WatchInfo.WATCH_IMAGE_AND_UPDATES))
                    {
                        aoFields = new OMField[oWatch.PRO_asKeys.Length];
                        for (int i = 0; i < aoFields.Length; i++)
                            aoFields[i] = new OMField(oWatch.PRO_oRqInfo.PRO_aiKeys[i], oWatch.PRO_asKeys[i]);

                        listeners = (IList)PRO_oSubs.OMfind(aoFields);
                        for (int i = 0, n = listeners.Count; i < n; i++)
                        {
                            oCurr = (WatchInfo)listeners[i];
                            if (oCurr == oWatch)
                            {
                                listeners.RemoveAt(i);

                                if (listeners.Count != 0)
                                    break;

                                PRO_oSubs.OMremove(aoFields);
                                break;
                            }
                        }
                    }
                }
                else
                {
                    aoFields = new OMField[oWatch.PRO_asData.Length];

                    for (int i = 0; i < aoFields.Length; i++)
                    {
                        if (oWatch.PRO_asData[i] != null)
                            aoFields[i] = new OMField(oWatch.PRO_aiFlds[i], oWatch.PRO_asData[i]);
                        else
                            aoFields[i] = new OMField(oWatch.PRO_aiFlds[i]);
                    }

                    // Remove subscription
                    listeners = (IList)PRO_oSubs.OMfind(aoFields);
                    for (int i = 0, n = listeners.Count; i < n; i++)
                    {
                        oCurr = (WatchInfo)listeners[i];
                        if (oCurr == oWatch)
                        {
                            listeners.RemoveAt(i);

                            if (listeners.Count != 0)
                                break;

                            PRO_oSubs.OMremove(aoFields);
                            break;
                        }
                    }
                }

                PRO_lWatchesRemoved++;

                oWatch.PRO_bDeleted = true;
                oWatch.PRO_bEnabled = false;
                oWatch.PRO_bNotifyFlash = false;

                if (getConnectionStatus() == OmneChannel.OPEN)
                {
                    if (oWatch.getType() == WatchInfo.WATCH_UPDATES ||
                        oWatch.getType() == WatchInfo.WATCH_IMAGE_AND_UPDATES)
                    {
                        try
                        {
                            PRO_oChannel.sendMsg(oWatch.buildCancelUpdatesRq());
                        }
                        catch (OMException e)
                        {
                            if (e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                                throw e;
                        }
                    }
                }
            }
        }

        /// Enables the passed in watch object, so that matches will be
        /// triggered for that watch.
        /// @param oWatch   The watch object to be enabled
        /// @exception OMException if the watch object is null, if the watch
        ///                        is not found or if the watch object is
        ///                        already enabled.
        public virtual void enableWatch(WatchInfo oWatch)
        {
            lock (this)
            {
                if (oWatch == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "enableWatch");

                if (!PRO_oWatches.Contains(oWatch))
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "enableWatch");

                if (oWatch.isEnabled())
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "enableWatch");

                oWatch.enable();
            }
        }

        /// Disables the passed in watch object, so that matches will not be
        /// triggered for that watch.
        /// @param oWatch   The watch object to be disabled
        /// @exception OMException if the watch object is null, if the watch
        ///                        is not found or if the watch object is
        ///                        already disabled.
        public virtual void disableWatch(WatchInfo oWatch)
        {
            lock (this)
            {
                if (oWatch == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "disableWatch");

                if (!PRO_oWatches.Contains(oWatch))
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "disableWatch");

                if (!oWatch.isEnabled())
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "disableWatch");

                oWatch.disable();
            }
        }

        /// <summary>
        /// Removes all watches held by this engine.
        /// </summary>
        public virtual void removeAllWatches()
        {
            IList oWatches;

            lock (this)
            {
                oWatches = new ArrayList(PRO_oWatches);    // Copy to avoid conflicts
                for (int i = 0, n = oWatches.Count; i < n; i++)
                    removeWatch((WatchInfo)oWatches[i]);
            }
        }

        /// <summary>
        /// Removes all requests added with addRq or addRqDontStore.
        /// </summary>
        public virtual void removeAllRqs()
        {
            IList oRequests;

            lock (this)
            {
                oRequests = new ArrayList(PRO_oOtherRqs.Values);    // Copy to avoid conflicts
                for (int i = 0, n = oRequests.Count; i < n; i++)
                    removeRq((OMRequest)oRequests[i]);

            }
        }

        /// <summary>
        /// Requests a new image for the associated WatchInfo object
        /// by resending its OMRequest
        /// </summary>
        /// 
        public virtual void refreshImage(WatchInfo oWatch, bool bFlash)
        {
            lock (this)
            {
                OMRequest oRqObj = null;
                long lTimeOut;

                if (oWatch == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "refreshImage");

                if (!PRO_oWatches.Contains(oWatch))
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "refreshImage");

                if (getConnectionStatus() != OmneChannel.OPEN)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "refreshImage");

                if ((oWatch.getType() != WatchInfo.WATCH_IMAGE) &&
                    (oWatch.getType() != WatchInfo.WATCH_IMAGE_AND_UPDATES))
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "refreshImage");


                oWatch.PRO_oFlasher.deleteObserver(PRO_oFlashHandler);
                if (bFlash)
                {
                    oWatch.PRO_oFlasher.addObserver(PRO_oFlashHandler);
                    oWatch.enableFlash();
                }
                else
                {
                    oWatch.disableFlash();
                }

                oRqObj = oWatch.getRqObj();
                lTimeOut = oRqObj.OMgetTimeOut();

                oRqObj.OMreset();

                if (oWatch.PRO_bTimeOut)
                {
                    oRqObj.OMsetTimeOut(lTimeOut);
                    oRqObj.OMstartClock();

                    try
                    {
                        PRO_oCallOut.OMinsert(oRqObj, oWatch, false, lTimeOut);
                    }
                    catch (OMException e)
                    {
                        if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                            throw e;

                        // The old request is still held by the callout;
                        // remove it and insert the request again.
                        PRO_oCallOut.OMdelete(oRqObj);
                        PRO_oCallOut.OMinsert(oRqObj, oWatch, false, lTimeOut);
                    }
                }

                PRO_oChannel.sendMsg(oRqObj.OMgetRqNM());
            }
        }

        /// <summary>
        /// Resends an existing request message.
        /// </summary>
        /// 
        public virtual void resendRq(OMRequest oRq)
        {
            lock (this)
            {
                RqCb oNotify;
                long lTimeOut;

                if (oRq == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "resendRq");

                oNotify = (RqCb)PRO_oOtherCbs[oRq.OMgetId()];
                if (oNotify == null)
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "resendRq");

                if (getConnectionStatus() != OmneChannel.OPEN)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "resendRq");

                lTimeOut = oRq.OMgetTimeOut();
                oRq.OMreset();

                if (lTimeOut != 0)
                {
                    oRq.OMstartClock();
                    oRq.OMsetTimeOut(lTimeOut);

                    try
                    {
                        PRO_oCallOut.OMinsert(oRq, oNotify, false, lTimeOut);
                    }
                    catch (OMException e)
                    {
                        if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                            throw e;

                        // The old request is still held by the callout;
                        // remove it and insert the request again.
                        PRO_oCallOut.OMdelete(oRq);
                        PRO_oCallOut.OMinsert(oRq, oNotify, false, lTimeOut);
                    }
                }

                PRO_oChannel.sendMsg(oRq.OMgetRqNM());
            }
        }

        /// <summary>
        /// Sends a message (OMNM).
        /// </summary>
        /// 
        public void sendMsg(OMNM oMsg)
        {
            if (getConnectionStatus() == OmneChannel.OPEN)
                PRO_oChannel.sendMsg(oMsg);
            else
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "sendMsg");
        }

        /// <summary>
        /// Sends a raw message (OMMessage).
        /// </summary>
        /// 
        public void sendRawMsg(OMMessage oMsg)
        {
            if (getConnectionStatus() == OmneChannel.OPEN)
                PRO_oChannel.sendRawMsg(oMsg);
            else
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "sendRawMsg");
        }

        /// <summary>
        /// Adds a new timer on the channel.
        ///
        /// <para>
        ///
        /// @param oCallback    The callback that is to be invoked when this
        ///                     timer runs out.
        /// @param lFreq        The duration of the timer in milliseconds.
        /// @param oContext     The object that is passed onto the callback
        ///                     method when timer expires.
        ///
        /// @return             A string containing the registered timer's ID.
        /// </para>
        /// </summary>
        public string addTimer(OMTimerCallback oCallback, long lFreq, object oContext)
        {
            return PRO_oChannel.addTimer(oCallback, lFreq, oContext);
        }

        /// <summary>
        /// Starts a previously registered timer with the OmneStreamEngine.
        /// </summary>
        /// 
        public void startTimer(string sTimer)
        {
            PRO_oChannel.startTimer(sTimer);
        }

        /// <summary>
        /// Stops a previously registered timer with the OmneStreamEngine.
        /// </summary>
        /// 
        public void stopTimer(string sTimer)
        {
            PRO_oChannel.stopTimer(sTimer);
        }

        /// <summary>
        /// Removes a previously registered timer with the OmneStreamEngine.
        /// </summary>
        /// 
        public void removeTimer(string sTimer)
        {
            PRO_oChannel.removeTimer(sTimer);
        }

        /// <summary>
        /// Posts an event with the OmneStreamEngine, to go off after
        /// the lDelay time has elapsed.
        ///
        /// <para>
        ///
        /// @param oCallback    The callback that is to be invoked when this
        ///                     event occurs.
        /// @param lDelay       The delay of the event in milliseconds.
        /// @param oContext     The object that is passed onto the callback
        ///                     method when event occurs.
        ///
        /// @return             A string containing the event's ID.
        /// </para>
        /// </summary>
        public string postEvent(OMTimerCallback oCallback, long lDelay, object oContext)
        {
            return PRO_oChannel.postEvent(oCallback, lDelay, oContext);
        }

        /// <summary>
        /// Cancels a previously registered event with the OmneStreamEngine.
        ///
        /// <para>
        ///
        /// @param sEvent       The event ID of the event that is to be canceled.
        /// </para>
        /// </summary>
        public void cancelEvent(string sEvent)
        {
            PRO_oChannel.cancelEvent(sEvent);
        }

        /// <summary>
        /// Returns an IList of RqInfos stored in this engine instance.
        /// </summary>
        /// 
        public virtual IList getRqInfoList()
        {
            return new ArrayList(PRO_oRqKeys);
        }

        /// <summary>
        /// Returns an IList of WatchInfos stored in this engine instance.
        /// </summary>
        /// 
        public virtual IList getWatchList()
        {
            return new ArrayList(PRO_oWatches);
        }

        /// <summary>
        /// Returns an IList of requests stored in this engine instance.
        /// </summary>
        /// 
        public virtual IList getRqList()
        {
            return new ArrayList(PRO_oOtherRqs.Values);
        }

        /// <summary>
        /// Queries if this watch is contained in the engine instance.
        /// </summary>
        /// 
        public virtual bool containsWatch(WatchInfo oWatch)
        {
            if (oWatch == null)
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "containsWatch");

            return PRO_oWatches.Contains(oWatch);
        }

        /// <summary>
        /// Queries if this request is contained in the engine instance.
        /// </summary>
        /// 
        public virtual bool containsRq(OMRequest oRq)
        {
            if (oRq == null)
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "containsRq");

            return PRO_oOtherRqs.Contains(oRq.OMgetId());
        }

        /// <summary>
        /// Dumps the internal subscription tree.
        /// </summary>
        /// 
        public virtual void dumpSubscriptions()
        {
            PRO_oSubs.OMdump();
        }

        /// <summary>
        /// Dumps the list of outstanding call out messages, used
        /// primarily in debugging.
        /// </summary>
        /// 
        public virtual void dumpCallOut()
        {
            if (PRO_oCallOut != null)
                PRO_oCallOut.OMdump();
        }

        /// <summary>
        /// Sets an OMConnectionListener for the OmneStreamEngine.
        /// </summary>
        /// 
        public virtual void setConnectionListener(OMConnectionListener oListener)
        {
            PRO_oChannel.setConnectionListener(oListener);
        }

        /// <summary>
        /// Sets a callback to be notified on receipt of commands on the
        /// device(s) serviced by this object
        /// </summary>
        public virtual void setCmdListener(CmdCb oListener)
        {
            PRO_oCmdCb = oListener;
        }

        /// <summary>
        /// Enables heartbeats from the channel to the Omne infrastructure.
        ///
        /// <para>
        ///
        /// @param oListener    The heartbeat listener.
        /// @param lInterval    The interval at which the heartbeats will be
        ///                     sent out.
        /// </para>
        /// </summary>
        public virtual void enableHeartbeat(HeartbeatListener oListener, long lInterval)
        {
            lock (this)
            {
                PRO_oChannel.setHeartbeatListener(oListener);
                PRO_oChannel.enableHeartbeat(lInterval);
            }
        }

        /// <summary>
        /// Disables heartbeats from the channel to the Omne infrastructure.
        /// </summary>
        public virtual void disableHeartbeat()
        {
            lock (this)
            {
                PRO_oChannel.disableHeartbeat();
            }
        }


        /// <summary>
        /// Sets the OmneStreamEngine to search for one (true) or potentially
        /// more than one (false) match in the subscriptions.
        /// </summary>
        public virtual void setSingleMatch(bool bMatch)
        {
            PRO_oSubs.OMsetSingleMode(bMatch);
        }

        /// <summary>
        /// Sets the default watch timeout.
        /// </summary>
        public virtual void setTimeOut(long lTimeOut)
        {
            if (lTimeOut <= 0)
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "setTimeOut");

            PRO_lTimeOut = lTimeOut;
        }

        /// <summary>
        /// Sets the default flash interval
        /// </summary>
        public virtual void setFlashInterval(long lFlashInterval)
        {
            if (lFlashInterval <= 0)
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "setFlashInterval");

            PRO_lFlashInterval = lFlashInterval;
        }

        /// <summary>
        /// Gets the default flash interval
        /// </summary>
        public virtual long getFlashInterval()
        {
            return PRO_lFlashInterval;
        }


        /// <summary>
        /// Returns quiet mode setting.
        /// </summary>
        public virtual bool inQuietMode()
        {
            return PRO_bQuietMode;
        }

        /// <summary>
        /// Returns timeout mode setting.
        /// </summary>
        public virtual bool timeoutEnabled()
        {
            return PRO_bTimeOut;
        }

        /// <summary>
        /// Enables default watch timeouts.
        /// </summary>
        public virtual void enableTimeOut()
        {
            PRO_bTimeOut = true;
        }

        /// <summary>
        /// Disables default watch timeouts.
        /// </summary>
        public virtual void disableTimeOut()
        {
            PRO_bTimeOut = false;
        }

        /// <summary>
        /// Returns the OmneVerse being encapsulated by this Engine
        /// instance.
        /// </summary>
        /// 
        public virtual OMNEVerse getOmneVerse()
        {
            return PRO_oVerse;
        }


        /// <summary>
        /// Returns the OmneChannel being encapsulated by this Engine
        /// instance.
        /// </summary>
        /// 
        public virtual OmneChannel getOmneChannel()
        {
            return PRO_oChannel;
        }

        /// <summary>
        /// Sets a "caller" object to be passed into this class.
        /// </summary>
        /// 
        public virtual void setCaller(object oCaller)
        {
            PRO_oCaller = oCaller;
        }

        /// <summary>
        /// Returns the caller object set on this class.
        /// </summary>
        /// 
        public virtual object getCaller()
        {
            return PRO_oCaller;
        }

        /// <summary>
        /// Adds a device to the channel associated with this
        /// instance.
        /// </summary>
        /// 
        public virtual void addDevice(string sDevice)
        {
            // must call start before adding any devices
            lock (this)
            {
                if ((PRO_bStopped) || !PRO_bStarted)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "addDevice");


                PRO_oChannel.addDevice(sDevice);
            }
        }

        /// <summary>
        /// Removes the device from the channel associated with this
        /// instance.
        /// </summary>
        /// 
        public virtual void removeDevice(string sDevice)
        {
            // must call start before removing any devices
            lock (this)
            {
                if ((PRO_bStopped) || !PRO_bStarted)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "removeDevice");


                PRO_oChannel.removeDevice(sDevice);
            }
        }

        /// <summary>
        /// Returns the encyclopedia being encapsulated by this Engine
        /// instance.
        /// </summary>
        /// 
        public virtual OseEnc getEnc()
        {
            return PRO_oEnc;
        }

        /// <summary>
        /// Retrieve sequence number of last message received.
        /// </summary>
        public virtual long getCurSeqNum()
        {
            return PRO_lSeqNum;
        }

        /// <summary>
        /// Outputs a String representation of the OmneStreamEngine.
        /// </summary>
        /// 
        public override String ToString()
        {
            StringBuilder oRet = new StringBuilder();
            String sDesc = null;

            if (!PRO_bStarted && !PRO_bStopped)
                sDesc = "initialized";
            else if (PRO_bStarted && !PRO_bStopped)
                sDesc = "running";
            else if (PRO_bStopped)
                sDesc = "stopped";
            else
                sDesc = "unknown";

            oRet.Append("OmneStreamEngine[" + PRO_sName + "] (" +
                (PRO_oWatches.Count) + " watches) <" + sDesc + ">");

            return oRet.ToString();
        }

        // ==============================================================
        // PROTECTED METHODS
        // ==============================================================

        ~OmneStreamEngine()
        {
            Finalizer();
        }

        /// <summary>
        /// Sets up a register request message (OMNM).
        /// </summary>
        /// 
        protected internal OMNM buildRegRq(RegInfo oRegInfo)
        {
            OMNM result = new OMNM();

            result.OMaddData(OMFieldIds.MNM_REQUEST, "register");
            result.OMaddData(OMFieldIds.MNM_REQUEST, oRegInfo.getSrvc());
            result.OMaddData(OMFieldIds.MNM_RULE, Convert.ToString(oRegInfo.getRule()));

            return result;
        }

        /// <summary>
        /// Sets up an unregister request message (OMNM).
        /// </summary>
        /// 
        protected internal OMNM buildUnregRq(RegInfo oRegInfo)
        {
            OMNM result = new OMNM();

            result.OMaddData(OMFieldIds.MNM_REQUEST, "unregister");
            result.OMaddData(OMFieldIds.MNM_REQUEST, oRegInfo.getSrvc());

            return result;
        }

        /// <summary>
        /// Sets up an add_hot_spare request message (OMNM).
        /// </summary>
        /// 
        protected internal OMNM buildAddHotSpareRq(string sGroup)
        {
            OMNM result = new OMNM();

            result.OMaddData(OMFieldIds.MNM_REQUEST, "add_hot_spare");
            result.OMaddData(OMFieldIds.MNM_HOT_SPARE_GROUP, sGroup);

            return result;
        }

        /// <summary>
        /// Sets up a remove_hot_spare request message (OMNM).
        /// </summary>
        /// 
        protected internal OMNM buildRmvHotSpareRq(string sGroup)
        {
            OMNM result = new OMNM();

            result.OMaddData(OMFieldIds.MNM_REQUEST, "remove_hot_spare");
            result.OMaddData(OMFieldIds.MNM_HOT_SPARE_GROUP, sGroup);

            return result;
        }

        /// <summary>
        /// Discards all internal data structures, if this method has "never"
        /// been called before, driven by a "PRO_bCleaned" boolean to ensure
        /// this.
        /// </summary>
        /// 
        protected internal virtual void Finalizer()
        {
            lock (this)
            {
                if (PRO_bCleaned)
                    return;

                PRO_bCleaned = true;

                if (PRO_oVerse != null)
                    PRO_oVerse.OMremoveObject(PRO_sName + ":OmneStreamEngine");

                try
                {
                    PRO_oChannel.clean();
                }
                catch (Exception) { }

                try
                {
                    PRO_oVerse.OMremoveEnc(PRO_sName + "_encyclopedia");
                }
                catch (Exception) { }

                try
                {
                    PRO_oCallOut.OMclose();
                }
                catch (Exception) { }

                if (PRO_bOwn)
                {
                    try
                    {
                        PRO_oVerse.OMshutdown();
                    }
                    catch (Exception) { }
                }
            }
        }

        /// <summary>
        /// Assigns default values to private member objects, as well
        /// as asserting that supplied arguments are sufficient.  This
        /// is a constructor helper method.
        /// </summary>
        /// 
        protected internal virtual void initOmneStreamEngine(string sAdmin, string sName, OMNEVerse oVerse, bool bSecure, string sCertFile, string sProxyAddr, string sDevice, bool bQueued, int iFlowControlType, long lMemThreshold)
        {
            if (oVerse == null)
            {
                if ((sAdmin == null) || (sAdmin.Length == 0))
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "initOmneStreamEngine");
            }

            if (oVerse != null)
            {
                if ((sAdmin != null) && (sAdmin.Length > 0))
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "initOmneStreamEngine");
            }

            if ((sDevice == null) || (sDevice.Length == 0))
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "initOmneStreamEngine");

            if ((sName == null) || (sName.Length == 0))
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "initOmneStreamEngine");

            switch (iFlowControlType)
            {
                case OmneChannel.THROTTLED_FLOW_CONTROL:
                    if (lMemThreshold <= 0)
                        throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "initOmneStreamEngine");
                    break;
                case OmneChannel.NO_FLOW_CONTROL:
                    break;
                default:
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "initOmneStreamEngine");
            }
            //end error checking section

            PRO_sDevice = new string(sDevice.ToCharArray());
            PRO_sName = new string(sName.ToCharArray());

            PRO_oSubs = new OMSubscriptions();

            PRO_oTimeOutHandler = new TimeOutHandler();
            PRO_oRqTimeOutHandler = new RqTimeOutHandler();
            PRO_oFlashHandler = new FlashHandler(this);

            PRO_oRqKeys = new ArrayList();
            PRO_oWatches = new ArrayList();
            PRO_oRegistrations = new System.Collections.Hashtable();
            PRO_oWatchRqs = new System.Collections.Hashtable();
            PRO_oOtherRqs = new System.Collections.Hashtable();
            PRO_oOtherCbs = new System.Collections.Hashtable();

            if (oVerse == null)
            {
                PRO_oVerse = new OMNEVerse(sAdmin);
                PRO_bOwn = true;
            }
            else
            {
                PRO_oVerse = oVerse;
                PRO_bOwn = false;
            }

            PRO_oEnc = new OseEnc(PRO_oVerse, PRO_sName + "_encyclopedia");
            PRO_oCallOut = new OMCallOut(false);

            // Be sure all the static public methods are accessible
            PRO_oEnc.OMaddPackage(PACKAGE_PREFIX + "." + "ose");

            // Add the quiet mode pages
            addClientPages(PRO_oEnc);

            PRO_oVerse.OMaddPageEnc(PRO_oEnc);

            PRO_oSubs.OMsetSingleMode(false);

            PRO_oVerse.OMsetCaller(this);

            // Add the OmneStreamEngine package to "pages_encyclopaedia"
            // as well as to the "callbacks_encyclopaedia" area, so these are
            // callable
            OMEnc oPageEnc = PRO_oVerse.OMgetPageEnc("pages_encyclopaedia");
            try
            {
                oPageEnc.OMaddPackage(PACKAGE_PREFIX + "." + "ose");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                    throw e;
            }

            OMEnc oCallbackEnc = PRO_oVerse.OMgetCallbackEnc("callbacks_encyclopaedia");
            try
            {
                oCallbackEnc.OMaddPackage(PACKAGE_PREFIX + "." + "ose");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                    throw e;
            }

            // add internal callbacks so they are callable
            addCallbacks(oCallbackEnc);
            #region AddUtilities
            // add utilities to the encyclopedia
            addPages(oPageEnc);
            #endregion

            // The OmneChannelGenerator creates the OmneChannel object.
            OmneChannelGenerator.setSecure(bSecure);
            OmneChannelGenerator.setOmneVerse(PRO_oVerse);
            OmneChannelGenerator.setContext(this);
            OmneChannelGenerator.setQueued(bQueued);
            OmneChannelGenerator.setServiceCB("ose_stream_callback");
            OmneChannelGenerator.setFinishOpenCB("ose_finish_open_callback");
            OmneChannelGenerator.setStartCloseCB("ose_start_close_callback");
            OmneChannelGenerator.setProxyAddr(sProxyAddr);

            // set congestion params if need be
            if (iFlowControlType == OmneChannel.THROTTLED_FLOW_CONTROL)
            {
                OmneChannelGenerator.setFlowControl(iFlowControlType);
                OmneChannelGenerator.setQueueThreshold(lMemThreshold);
            }

            if (sCertFile != null)
            {
                OmneChannelGenerator.setCertFile(sCertFile);
            }

            try
            {
                PRO_oChannel = OmneChannelGenerator.createOmneChannel(PRO_sName, PRO_sDevice);
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() == OMErrors.ALREADY_EXISTS_ERROR)
                    throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "initOmneStreamEngine");
                else
                    throw e;
            }

            PRO_oEnc.setChannel(PRO_oChannel);
            PRO_oEnc.setEngine(this);

            PRO_oChannel.setEnc(PRO_sName + "_encyclopedia");

            PRO_oVerse.OMstoreObject(PRO_sName + ":OmneStreamEngine", this);

            OMMisc.OMappendVersion("OmneStreamEngine", OMNESTREAMENGINE_VERSION);
        }

        /// <summary>
        /// This is just the implementation of watch configuration.  Used by
        /// the addWatch methods that take a RqInfo object.
        ///
        /// <para>
        ///
        /// @param oRqInfo The RqInfo object this WatchInfo observes.
        /// @param asKeysIn The key values matching the keys of the RqInfo
        ///                 object.
        /// @param iType    WatchInfo.WATCH_IMAGE, WATCH_UPDATES or WATCH_IMAGE_AND_UPDATES.
        /// @param oNotify  The callback to invoke when this watch is triggered.
        /// @param oContext An object that the user can reference within the
        ///                 callback.
        /// @param bFlash   true, if the watch callback will be flashed
        /// @param lFlashInterval If bFlash == true then the callback will be
        ///                       invoked on every "lFlashInterval" if matches
        ///                       have been detected.
        /// @param bTimeOut if true then callback will be invoked for timeout upon lTimeOut time elapsed
        /// @param lTimeOut Time, in milliseconds, after which the image
        ///                 request times out.  Must be positive when
        ///                 bTimeOut is true.
        /// @param bEnabled Whether the watch is enabled when added.
        ///
        /// @return         A WatchInfo object which may be passed to other methods
        ///                 such a findWatch, removeWatch, or disableWatch,
        ///                 enableWatch etc.
        /// </para>
        /// </summary>
        protected internal virtual WatchInfo configureWatch(RqInfo oRqInfo, string[] asKeysIn, int iType, WatchCb oNotify, object oContext, bool bFlash, long lFlashInterval, bool bTimeOut, long lTimeOut, bool bEnabled)
        {
            lock (this)
            {
                OMRequest oRq = null;
                WatchInfo oWatch = null;
                OMField[] aoFields = null;
                IList listeners = null;
                int iIndex = 0;

                // Assert watch criteria
                if (bFlash && (lFlashInterval <= 0))
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "addWatch");

                if (bTimeOut && (lTimeOut <= 0))
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "addWatch");

                oWatch = new WatchInfo(oRqInfo, asKeysIn, iType, oNotify, oContext, bTimeOut, bFlash, lFlashInterval, bEnabled);

                // Add subscription
                if ((oWatch.getType() == WatchInfo.WATCH_UPDATES) || (oWatch.getType() == WatchInfo.WATCH_IMAGE_AND_UPDATES))
                {
                    // Append RqInfo keys with actual values for subscription
                    aoFields = new OMField[oRqInfo.PRO_aiKeys.Length];
                    for (int i = 0; i < aoFields.Length; i++)
                        aoFields[i] = new OMField(oRqInfo.PRO_aiKeys[i], oWatch.PRO_asKeys[i]);

                    // Register subscription
                    listeners = (IList)PRO_oSubs.OMfind(aoFields);
                    if (listeners == null)
                    {
                        listeners = new ArrayList();
                        PRO_oSubs.OMadd(aoFields, listeners);
                    }
                    listeners.Add(oWatch);
                    iIndex = listeners.Count - 1;
                }

                // Setup request callout
                if ((oWatch.getType() == WatchInfo.WATCH_IMAGE) ||
                     (oWatch.getType() == WatchInfo.WATCH_IMAGE_AND_UPDATES))
                {
                    oRq = new OMRequest(oWatch.buildImageRq(), true, true, true, oWatch);

                    oRq.OMsetMaxRpCount(0);

                    // Setup internal time-out notification on request
                    if (oWatch.PRO_bTimeOut)
                    {
                        oRq.addObserver(PRO_oTimeOutHandler);
                        oRq.OMsetTimeOut(lTimeOut);
                        oRq.OMstartClock();
                        PRO_oCallOut.OMinsert(oRq, oWatch, false, lTimeOut);
                    }

                    oWatch.PRO_oRequest = oRq;
                }


                PRO_oWatches.Add(oWatch);

                if (oRq != null)
                    PRO_oWatchRqs[oRq.OMgetId()] = oRq;

                if (bFlash)
                    oWatch.PRO_oFlasher.addObserver(PRO_oFlashHandler);

                if (getConnectionStatus() == OmneChannel.OPEN) // Try sending Request
                {
                    try
                    {
                        // Send out request(s)
                        if ((oWatch.getType() == WatchInfo.WATCH_IMAGE) ||
                             (oWatch.getType() == WatchInfo.WATCH_IMAGE_AND_UPDATES))
                            PRO_oChannel.sendMsg(oRq.OMgetRqNM());

                        if ((oWatch.getType() == WatchInfo.WATCH_UPDATES) ||
                             (oWatch.getType() == WatchInfo.WATCH_IMAGE_AND_UPDATES))
                        {
                            PRO_oChannel.sendMsg(oWatch.buildUpdatesRq());
                        }
                    }
                    catch (OMException e)
                    {
                        if (e.OMgetLastError() != OMErrors.NO_HANDLE_ERROR)
                        {
                            PRO_oWatches.Remove(oWatch);

                            if ((oWatch.getType() == WatchInfo.WATCH_UPDATES) || (oWatch.getType() == WatchInfo.WATCH_IMAGE_AND_UPDATES))
                            {
                                listeners.RemoveAt(iIndex);

                                if (iIndex == 0)
                                    PRO_oSubs.OMremove(aoFields);
                            }

                            if ((oWatch.getType() == WatchInfo.WATCH_IMAGE) || (oWatch.getType() == WatchInfo.WATCH_IMAGE_AND_UPDATES))
                            {
                                PRO_oWatchRqs.Remove(oRq.OMgetId());

                                if (oWatch.PRO_bTimeOut)
                                    PRO_oCallOut.OMdelete(oRq);
                            }

                            if (bFlash)
                                oWatch.PRO_oFlasher.deleteObserver(PRO_oFlashHandler);

                            throw e;
                        }
                    }
                }

                PRO_lWatchesAdded++;

                // Return watch object
                return oWatch;
            }
        }

        /// <summary>
        /// This is just the implementation of request configuration.  Used by
        /// addRq and addRqDontStore methods.
        ///
        /// <para>
        ///
        /// @param oRqMsg     The request message sent out.
        /// @param oNotify    The callback for the request.
        /// @param lTimeOut   Time, in milliseconds, after which a timeout is
        ///                   triggered, or 0 for no timeout.
        /// @param bStoreMsgs Whether responses are stored in the request.
        /// @param oContext   A context object for the request.
        /// </para>
        /// </summary>
        protected internal virtual OMRequest configureRq(OMNM oRqMsg, RqCb oNotify, long lTimeOut, bool bStoreMsgs, object oContext)
        {
            if ((oRqMsg == null) || (oNotify == null))
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "configureRq");

            if (lTimeOut < 0)
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "configureRq");

            if (getConnectionStatus() != OmneChannel.OPEN)
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "configureRq");

            OMRequest oRq = null;

            // Setup request callout
            if (bStoreMsgs)
                oRq = new OMRequest(oRqMsg, true, true, true, oContext);
            else
                oRq = new OMRequest(oRqMsg, true, false, true, oContext);

            oRq.OMsetMaxRpCount(0);

            // Setup internal time-out notification on request
            if (lTimeOut > 0)
            {
                oRq.addObserver(PRO_oRqTimeOutHandler);
                oRq.OMsetTimeOut(lTimeOut);
                oRq.OMstartClock();
                PRO_oCallOut.OMinsert(oRq, oNotify, false, lTimeOut);
            }

            PRO_oOtherRqs[oRq.OMgetId()] = oRq;
            PRO_oOtherCbs[oRq.OMgetId()] = oNotify;

            try
            {
                PRO_oChannel.sendMsg(oRq.OMgetRqNM());
            }
            catch (OMException e)
            {
                PRO_oOtherRqs.Remove(oRq.OMgetId());
                PRO_oOtherCbs.Remove(oRq.OMgetId());

                if (lTimeOut > 0)
                    PRO_oCallOut.OMdelete(oRq);

                throw e;
            }

            PRO_lRequestsAdded++;

            return oRq;
        }

        /// <summary>
        /// Internal method to add internal callbacks to the callback enc so that
        /// they are callable.
        /// </summary>
        protected internal virtual void addCallbacks(OMEnc oCallbackEnc)
        {
            try
            {
                oCallbackEnc.OMaddPageRef("ose_finish_open_callback");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }

            try
            {
                oCallbackEnc.OMaddPageRef("ose_start_close_callback");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }

            try
            {
                oCallbackEnc.OMaddPageRef("ose_stream_callback");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }
        }

        /// <summary>
        /// Internal method to add the pages which enable and disable quiet mode.
        /// </summary>
        protected internal virtual void addClientPages(OseEnc oEnc)
        {
            try
            {
                oEnc.OMaddPageRef("enable_quiet_mode", "enable_quiet_mode", "Input is not required", 0, false);
            }
            catch (OMException e)
            {
                throw OMErrors.OMappend(e, OMErrors.UNSPECIFIED_ERROR, this, "initOmneStreamEngine");
            }

            try
            {
                oEnc.OMaddPageRef("disable_quiet_mode", "disable_quiet_mode", "Input is not required", 0, false);
            }
            catch (OMException e)
            {
                throw OMErrors.OMappend(e, OMErrors.UNSPECIFIED_ERROR, this, "initOmneStreamEngine");
            }
        }

        /// <summary>
        /// Adds internal pages to the encyclopedia so that they are callable.
        /// </summary>
        protected internal virtual void addPages(OMEnc oPageEnc)
        {
            try
            {
                oPageEnc.OMaddPageRef("display_streamengine_info");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }

            try
            {
                oPageEnc.OMaddPageRef("display_request_key_info");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }

            try
            {
                oPageEnc.OMaddPageRef("display_watch_info");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }

            try
            {
                oPageEnc.OMaddPageRef("display_request_info");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }

            try
            {
                oPageEnc.OMaddPageRef("display_callout_info");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }

            try
            {
                oPageEnc.OMaddPageRef("enable_watch");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }

            try
            {
                oPageEnc.OMaddPageRef("disable_watch");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }

            try
            {
                oPageEnc.OMaddPageRef("enable_all_watches");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }

            try
            {
                oPageEnc.OMaddPageRef("disable_all_watches");
            }
            catch (OMException e)
            {
                if (e.OMgetLastError() != OMErrors.ALREADY_EXISTS_ERROR)
                {
                    throw e;
                }
            }
        }
    }
}
