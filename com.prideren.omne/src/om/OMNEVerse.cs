    using System;
    using System.Collections;
    using System.Reflection;
    using System.Security;
    using System.Text;
    using System.Threading;
    using com.prideren.omne.callbacks;
    using com.prideren.omne.om;

namespace com.prideren.omne.om
{
public class OMNEVerse : OMPrimal, OMNotifier
{
    /** Frequency at which the reaper is activated */

    public const long RECOVER_FREQUENCY = 4000L;

    /** Default period of log timer. */

    public const long LOG_TIMER_FREQUENCY = 1800000L;

    /** Default period of process timer. */

    public const long PROC_TIMER_FREQUENCY = 60000L;

    /** Name of the default encyclopaedia for pages */

    public const String PAGES_ENC_NAME = "pages_encyclopaedia";

    /** Name of the default encyclopaedia for callbacks */

    public const String CALLBACKS_ENC_NAME = "callbacks_encyclopaedia";

    /** Name of the salvager callback object */

    public const String SALVAGER_CALLBACK = "salvager_callback";

    /** Name of the administrative admin callback */

    public const String ADMIN_CALLBACK = "standard_admin_callback";

    /** Name of the default admin callback for the broadcast out connector */

    public const String BROADCAST_CALLBACK = "silent_stream_callback";

    /** Name of the default connector callback */

    public const String CONNECTOR_CALLBACK = "connector_callback";

    /** Name of the default log_timer callback */

    public const String LOG_TIMER_CALLBACK = "log_timer_callback";

    /** Name of the default process timer callback */

    public const String PROC_TIMER_CALLBACK = "process_timer_callback";

    internal OMReaper PRO_oReaper;
    protected internal IDictionary PRO_oDeviceMap;
    protected internal IDictionary PRO_oBroadcastDvMap;
    protected internal IDictionary PRO_oEncMap;
    protected internal IList PRO_oDeviceList;
    protected internal IList PRO_oBroadcastDvList;
    protected internal IList PRO_oEncList;
    protected internal OMCallOut PRO_oCallOut;
    protected internal string PRO_sUniqueName;
    protected internal string PRO_sAdminName;
    protected internal string PRO_sOutputCnnctrName;
    protected internal string PRO_sLogTimer;
    protected internal string PRO_sProcTimer;
    protected internal bool PRO_bRecoverable;
    protected internal Object PRO_oCaller;
    protected internal DateTime PRO_oStartTime;
    protected internal bool PRO_bOkToRun;
    protected internal bool PRO_bLogAction;
    protected internal Object PRO_oDeviceLock;
    protected internal IDictionary PRO_oObjectStore;

    public OMNEVerse(String sAdminName)
    {
        initOMNEVerse(sAdminName, OMMisc.OMgetEnv("MML_DMN_SRVR_ADDR"), OMMisc.OMgetEnv("MML_LOC_BROK_ADDR"), OMMisc.OMgetEnv("MML_LOGGER_ADDR"), OMMisc.OMgetEnv("MML_DOMAIN_NAME"), OMMisc.OMgetEnv("MML_LOG_TYPE"), OMMisc.OMgetEnv("MML_LOG_FILE"), OMMisc.OMgetEnv("MML_LOG_FILE_DIR"), null, true, true, false, false);
    }

    public OMNEVerse(String sAdminName, String sDmnSrvrAddr, String sLocBrokAddr, String sLoggerAddr, String sDomainName, String sLogType, String sLogFile, String sLogDir, Object oCaller, bool bStartReaper, bool bOpenCnnctrs, bool bUseLexedEnc)
    {
        initOMNEVerse(sAdminName, sDmnSrvrAddr, sLocBrokAddr, sLoggerAddr, sDomainName, sLogType, sLogFile, sLogDir, oCaller, bStartReaper, bOpenCnnctrs, bUseLexedEnc, false);
    }

    /**
	 * Invoked by devices to tell it is about to change state.
	 * @param sDeviceName The device name.
	 */

    public virtual void OMpreNotify(String sDeviceName)
    {
        try
        {
            OMDeviceInfo dvInfo = OMgetDeviceInState(sDeviceName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);
            if (dvInfo == null)
            {
                return;
            }

            switch (dvInfo.OMgetType())
            {
                case OMTags.DEV_TIMER:
                    break;

                case OMTags.DEV_IO:
                    switch (((OMIODeviceInfo)dvInfo).OMgetIOType())
                    {
                        case OMTags.DEV_IO_CLIENT:
                            notifyClient((OMIODeviceInfo)dvInfo);
                            break;

                        default:
                            break;
                    }

                    break;

                case OMTags.DEV_QUEUE:
                    break;

                case OMTags.DEV_CONNECTOR:
                    break;

                case OMTags.DEV_EXTERNAL:
                    break;
            }
        }
        catch (OMException oEx)
        {
            OMMisc.OMlog(this + " : " + oEx);
        }
    }

    /**
	 * Invoked by devices when it is done changing state. It is normally used
	 * for housekeeping.
	 * @param sDeviceName The device name.
	 */

    public virtual void OMpostNotify(String sDeviceName)
    {
        try
        {
            OMDeviceInfo dvInfo = OMgetDeviceInState(sDeviceName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);
            if (dvInfo == null)
            {
                return;
            }

            switch (dvInfo.OMgetType())
            {
                case OMTags.DEV_TIMER:
                    OMMisc.OMlog("Device " + sDeviceName + " has notified an error.");
                    dvInfo.OMclear();
                    break;

                case OMTags.DEV_QUEUE:
                    OMMisc.OMlog("Device " + sDeviceName + " has notified an error.");
                    dvInfo.OMclear();
                    break;

                case OMTags.DEV_EXTERNAL:
                    OMMisc.OMlog("Device " + sDeviceName + " has notified an error.");
                    dvInfo.OMclear();
                    break;

                case OMTags.DEV_IO:
                    switch (((OMIODeviceInfo)dvInfo).OMgetIOType())
                    {
                        case OMTags.DEV_IO_CLIENT:
                        case OMTags.DEV_IO_OUTPUT_FILE:
                            OMMisc.OMlog("Device " + sDeviceName + " has notified an error.");
                            break;
                    }

                    dvInfo.OMclear();

                    break;

                case OMTags.DEV_CONNECTOR:
                    OMMisc.OMlog("Device " + sDeviceName + " has notified an error.");
                    dvInfo.OMclear();
                    break;
            }

            lock (dvInfo)
            {
                if (dvInfo.OMgetEndNotifier() != null)
                {
                    try
                    {
                        dvInfo.OMgetEndNotifier().OMcall(dvInfo.OMgetDeviceName(), dvInfo.OMgetContext());
                    }
                    catch (Exception)
                    {
                    }
                }
            }

            if (PRO_oReaper != null)
            {
                PRO_oReaper.OMtrigger();
            }
        }
        catch (OMException oEx)
        {
            OMMisc.OMlog(this + " : " + oEx);
        }
    }

    /**
	 * Adds a device to the broadcast list.
	 * @param sName The Device name.
	 * @exception OMException with error. Possible errors :
	 * INPUT_NOT_CLIENT, CANT_EXECUTE, OUTPUT_NOT_CNNCTR, MHA_BE_MEM, ALREADY_BROADCASTER.
	 */

    public virtual void OMinsertIntoBroadcastList(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.COULD_NOT_FIND_DEVICE, this, "OMinsertIntoBroadcastList");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO && oDvInfo.OMgetType() != OMTags.DEV_CONNECTOR)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMinsertIntoBroadcastList");
            }

            if (oDvInfo.OMgetType() == OMTags.DEV_IO)
            {
                OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

                if (oIODvInfo.OMgetBroadcastFlag())
                {
                    throw OMErrors.OMcreate(OMErrors.ALREADY_BROADCASTER, this, "OMinsertIntoBroadcastList");
                }

                oIODvInfo.OMsetBroadcastFlag();

                PRO_oBroadcastDvMap[sName] = sName;
                PRO_oBroadcastDvList.Add(oDvInfo);
            }
            else if (oDvInfo.OMgetType() == OMTags.DEV_CONNECTOR)
            {
                OMConnectorInfo oIODvInfo = (OMConnectorInfo)oDvInfo;

                if (oIODvInfo.OMgetBroadcastFlag())
                {
                    throw OMErrors.OMcreate(OMErrors.ALREADY_BROADCASTER, this, "OMinsertIntoBroadcastList");
                }

                oIODvInfo.OMsetBroadcastFlag();

                PRO_oBroadcastDvMap[sName] = sName;
                PRO_oBroadcastDvList.Add(oDvInfo);
            }
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }
    }

    /**
	 * Removes a device from the broadcast list.
	 * @param sName The Device name.
	 * @exception OMException with the error. Possible errors:
	 * INPUT_NOT_CLIENT, CANT_EXECUTE, OUTPUT_NOT_FILE, MHA_BE_MEM, NOT_BROADCASTER.
	 */

    public virtual void OMremoveFromBroadcastList(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.COULD_NOT_FIND_DEVICE, this, "OMremoveFromBroadcastList");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO && oDvInfo.OMgetType() != OMTags.DEV_CONNECTOR)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveFromBroadcastList");
            }

            if (oDvInfo.OMgetType() == OMTags.DEV_IO)
            {
                OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

                if (!oIODvInfo.OMgetBroadcastFlag())
                {
                    throw OMErrors.OMcreate(OMErrors.NOT_BROADCASTER, this, "OMremoveFromBroadcastList");
                }

                oIODvInfo.OMclearBroadcastFlag();

                PRO_oBroadcastDvMap.Remove(sName);
                PRO_oBroadcastDvList.Remove(oDvInfo);
            }
            else if (oDvInfo.OMgetType() == OMTags.DEV_CONNECTOR)
            {
                OMConnectorInfo oIODvInfo = (OMConnectorInfo)oDvInfo;

                if (!oIODvInfo.OMgetBroadcastFlag())
                {
                    throw OMErrors.OMcreate(OMErrors.NOT_BROADCASTER, this, "OMremoveFromBroadcastList");
                }

                oIODvInfo.OMclearBroadcastFlag();

                PRO_oBroadcastDvMap.Remove(sName);
                PRO_oBroadcastDvList.Remove(oDvInfo);
            }
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }
    }

    public virtual void OMsendMessage(String sName, OMMessage oMsg)
    {
        if (sName == null || oMsg == null)
        {
            throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMsendMessage");
        }

        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

        if (oDvInfo == null)
        {
            if (PRO_bOkToRun)
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMsendMessage");
            }
            else
            {
                return;
            }
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMsendMessage");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;
            OMIODevice oIODev = oIODvInfo.OMgetIODevice();
            int iIOType = oIODvInfo.OMgetIOType();
            int iState = oIODvInfo.OMgetState();

            if (iIOType != OMTags.DEV_IO_CLIENT && iIOType != OMTags.DEV_IO_SERVER && iIOType != OMTags.DEV_IO_OUTPUT_FILE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMsendMessage");
            }

            if (iState != OMTags.DEV_STATE_OPEN && iState != OMTags.DEV_STATE_ENABLED && iState != OMTags.DEV_STATE_DISABLED && iState != OMTags.DEV_STATE_CLOSING && iState != OMTags.DEV_STATE_ENABLE_CLOSING)
            {
                throw OMErrors.OMcreate(OMErrors.CANNOT_SEND, this, "OMsendMessage");
            }

            oIODev.OMsendMessage(oMsg);
        }
        catch (NullReferenceException)
        {
            throw OMErrors.OMcreate(OMErrors.CANNOT_SEND, this, "OMsendMessage");
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
    }

    public void OMsetCaller(Object oCaller)
    {
        PRO_oCaller = oCaller;
    }

    /**
	 * Inserts an event into the call out list
	 * @param oObj The call out object
	 * @param oContext The callBackContext
	 * @param bHandleAsync true if call back in its own thread; false
	 * otherwise.
	 * @param lDelta If positive, the call out will be invoked at least lDelta
	 * milliseconds after the time of insertion. If negative, the call out
	 * will be periodically invoked after at least -lDelta milliseconds.
	 * @exception OMException with the error. Possible error: MHA_BE_MEM.
	 * @see OMCallOut
	 * @see OMCallOut#OMinsert(Object, Object, boolean, long)
	 */

    public virtual void OMinsertEvent(Object oObj, Object oContext, bool bHandleAsync, long lDelta)
    {
        PRO_oCallOut.OMinsert(oObj, oContext, bHandleAsync, lDelta);
    }

    /**
	 * Deletes an event from the call out list.
	 * @param oObj The call out object.
	 * @exception OMException with the error. Possible error: MHA_BE_MEM.
	 * @see OMCallOut
	 */

    public virtual void OMdeleteEvent(Object oObj)
    {
        PRO_oCallOut.OMdelete(oObj);
    }

    /**
	 * Dumps the calls out list into a buffer
	 * @param oBuf - the buffer
	 */

    public virtual void OMdisplayEvents(StringBuilder oBuf)
    {
        PRO_oCallOut.OMdump(oBuf);
    }

    public virtual void OMsendRequest(String sDevice, OMRequest oRq)
    {
        OMsendRequest(sDevice, 0, oRq);
    }

    /**
	 * Sends a request to a target device. The arguments and processing
	 * should be self explanatory.
	 * @param sDevice The target device.
	 * @param lTimeOut The amount of msec the sender is willing to wait for a
	 * response before taking action. It is processed by the box's process
	 * timeout handler callback.
	 * @param oRq The request.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, CANT_SEND.
	 * @see OMRequest
	 */

    public virtual void OMsendRequest(String sDevice, long lTimeOut, OMRequest oRq)
    {
        if (sDevice == null || oRq == null)
        {
            throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMsendRequest");
        }

        request_handler_callback oCallback;

        try
        {
            oCallback = (request_handler_callback)OMgetCallback(sDevice);
        }
        catch (InvalidCastException)
        {
            throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMsendRequest");
        }

        if (oCallback == null)
        {
            throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMsendRequest");
        }

        oRq.OMstartClock();
        oRq.OMsetTimeOut(lTimeOut);
        oCallback.OMaddRequest(oRq);

        OMsendMessage(sDevice, oRq.OMgetRqMsg());
    }

    /**
	 * Adds a message to the queue of a given queue device.
	 * @param sName The queue device name.
	 * @param oMsg The queue device message.
	 * @exception OMException with the error.
	 */

    public virtual void OMaddToQueue(String sName, OMMessage oMsg)
    {
        if (sName == null || oMsg == null)
        {
            throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddToQueue");
        }

        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

        if (oDvInfo == null)
        {
            if (PRO_bOkToRun)
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMaddToQueue");
            }
            else
            {
                return;
            }
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_QUEUE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMaddToQueue");
            }

            OMQueueDeviceInfo oQDvInfo = (OMQueueDeviceInfo)oDvInfo;
            OMQueueDevice oQDev = (OMQueueDevice)oQDvInfo.OMgetDevice();
            int iState = oQDvInfo.OMgetState();

            if (iState != OMTags.DEV_STATE_OPEN && iState != OMTags.DEV_STATE_ENABLED && iState != OMTags.DEV_STATE_DISABLED && iState != OMTags.DEV_STATE_CLOSING && iState != OMTags.DEV_STATE_ENABLE_CLOSING)
            {
                throw OMErrors.OMcreate(OMErrors.CANNOT_SEND, this, "OMaddToQueue");
            }

            oQDev.OMaddToQueue(oMsg);
        }
        catch (NullReferenceException)
        {
            throw OMErrors.OMcreate(OMErrors.CANNOT_SEND, this, "OMaddToQueue");
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
    }

    /**
	 * Insert a message into the input buffer of an IO device to appear as if
	 * it were received from the socket.
	 * @param sName The IO device name. It must be a client.
	 * @param oMsg the message to be queued.
	 * @exception OMException with the error. The possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, CANT_SEND.
	 */

    public virtual void OMqueueMessage(String sName, OMMessage oMsg)
    {
        if (sName == null || oMsg == null)
        {
            throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMqueueMessage");
        }

        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

        if (oDvInfo == null)
        {
            if (PRO_bOkToRun)
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMqueueMessage");
            }
            else
            {
                return;
            }
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMqueueMessage");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;
            OMIODevice oIODev = oIODvInfo.OMgetIODevice();
            int iIOType = oIODvInfo.OMgetIOType();
            int iState = oIODvInfo.OMgetState();

            if (iIOType != OMTags.DEV_IO_CLIENT && iIOType != OMTags.DEV_IO_SERVER && iIOType != OMTags.DEV_IO_OUTPUT_FILE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMqueueMessage");
            }

            if (iState != OMTags.DEV_STATE_OPEN && iState != OMTags.DEV_STATE_ENABLED && iState != OMTags.DEV_STATE_DISABLED && iState != OMTags.DEV_STATE_CLOSING && iState != OMTags.DEV_STATE_ENABLE_CLOSING)
            {
                throw OMErrors.OMcreate(OMErrors.CANNOT_SEND, this, "OMqueueMessage");
            }

            oIODev.OMqueueMessage(oMsg);
        }
        catch (NullReferenceException)
        {
            throw OMErrors.OMcreate(OMErrors.CANNOT_SEND, this, "OMqueueMessage");
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
    }

    /**
	 * Sends a message to all broadcast output devices. For each device the
	 * message will be send using OMsendMessage.
	 * @param oMsg The message.
	 * @exception OMException with the error. Error: NULL_PTR.
	 * @see #OMsendMessage
	 */

    public virtual void OMsendBroadcastMessage(OMMessage oMsg)
    {
        if (oMsg == null)
        {
            throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMsendBroadcastMessage");
        }

        IEnumerator oIter;
        ArrayList oList = new ArrayList(PRO_oBroadcastDvList); // we'll copy the vector to prevent
        // concurrent modification

        for (oIter = oList.GetEnumerator(); oIter.MoveNext(); )
        {
            OMDeviceInfo oDvInfo = (OMDeviceInfo)oIter.Current;

            try
            {
                OMsendMessage(oDvInfo.OMgetDeviceName(), oMsg);
            }
            catch (OMException oEx)
            {
                if (oEx.OMgetLastError() != OMErrors.CANT_SEND && oEx.OMgetLastError() != OMErrors.WRONG_DEVICE_TYPE)
                {
                    throw OMErrors.OMappend(oEx, OMErrors.MHA_BE_MEM, this, "OMsendBroadcastMessage");
                }
            }
        }
    }

    /**
	 * Adds an external device.
	 * @param sName The device name.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sCBEnc The encyclopaedia name for the callbacks.
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @param sExtObject The external device object name
	 * @param sExtParam The external device object parameter string - used by 
	 * external device object initialization and recovery.
	 * @param oContext The device handler object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, WRONG_CNNCTR_TYPE, MHA_BE_MEM.
	 */

    public virtual void OMaddExt(String sName, String sRelatedDevice, String sCBEnc, String sFinishOpen, String sStartClose, String sExtObject, String sExtParam, Object oContext)
    {
        lock (this)
        {
            OMExtDeviceInfo oDvInfo;

            OMStdOpenCloseCB oFinishOpen = null;
            OMStdOpenCloseCB oStartClose = null;

            if (sName == null || sCBEnc == null || sExtObject == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddExt");
            }

            if (PRO_oDeviceMap.Contains(sName))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "OMaddExt");
            }

            try
            {
                if (sFinishOpen != null && sFinishOpen.Length != 0)
                {
                    oFinishOpen = (OMStdOpenCloseCB)createCB(sCBEnc, sFinishOpen, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sStartClose != null && sStartClose.Length != 0)
                {
                    oStartClose = (OMStdOpenCloseCB)createCB(sCBEnc, sStartClose, OMTags.CALLBACK_OPEN_CLOSE);
                }

                oDvInfo = new OMExtDeviceInfo(sName, sRelatedDevice, oFinishOpen, oStartClose, sExtObject, sExtParam, oContext, this);
            }
            catch (OMException oEx)
            {
                throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMaddExt");
            }

            try
            {
                PRO_oDeviceMap[sName] = oDvInfo;
                PRO_oDeviceList.Add(oDvInfo);
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMaddExt");
            }

            logAction("added ext " + sName);
        }
    }

    /**
	 * Invokes the external's device open sequence.
	 * @param sName The external device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_OPEN, ALREADY_OPENING, INCOMPATIBLE.
	 */

    public virtual void OMopenExt(String sName)
    {
        OMDeviceInfo oDvInfo = null;
        OMExtDeviceInfo oExtDvInfo = null;
        OMExtDevice oExtDev = null;
        OMRendezvous oRendez = null;

        bool bOpening = false;

        Type oObjType = null;

        Assembly objAssm = null;

        oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMopenExt");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_EXTERNAL)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenExt");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPEN, this, "OMopenExt");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPENING, this, "OMopenExt");
            }

            bOpening = true;
            oRendez = new OMRendezvous();

            oExtDvInfo = (OMExtDeviceInfo)oDvInfo;

            // Get the caller assembly

            objAssm = Assembly.GetCallingAssembly();

            // Get the type from the caller assembly

            try
            {
                oObjType = objAssm.GetType(oExtDvInfo.OMgetExtObject(), true, false);
            }
            catch (TypeLoadException)
            {
                // The caller assembly has no firm types, let's go hit up all assemblies in the domain

                AppDomain oAppDomain = AppDomain.CurrentDomain;
                Assembly[] oAssemblies = oAppDomain.GetAssemblies();

                int i = 0;

                while (oAssemblies.Length > i)
                {
                    // Get the object type from current assembly

                    try
                    {
                        oObjType = oAssemblies[i].GetType(oExtDvInfo.OMgetExtObject(), true, false);
                        objAssm = oAssemblies[i];

                        break;
                    }
                    catch (TypeLoadException)
                    {
                        ++i;
                    }
                }


                if (oObjType == null)
                {
                    throw OMErrors.OMcreate(OMErrors.UNLOADABLE, this, "OMopenExt");
                }
            }

            try
            {
                oExtDev = (OMExtDevice)objAssm.CreateInstance(oExtDvInfo.OMgetExtObject());
            }
            catch (InvalidCastException)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenExt");
            }
            catch (ArgumentException)
            {
                throw OMErrors.OMcreate(OMErrors.UNLOADABLE, this, "OMopenExt");
            }

            if (oExtDev == null)
            {
                throw OMErrors.OMcreate(OMErrors.UNLOADABLE, this, "OMopenExt");
            }

            oExtDev.setDeviceName(sName);
            oExtDev.setDeviceInfo(oExtDvInfo);
            oExtDev.setController(oExtDvInfo.OMgetController());
            oExtDev.setContext(oExtDvInfo.OMgetContext());
            oExtDev.initExtDevice(sName, oRendez, OMTags.SERVER_PRIORITY);

            oRendez.OMsignal(OMTags.OPEN_OPEN_SIGNAL, 0, false);

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                if (oExtDev.PRO_oEx != null)
                {
                    throw oExtDev.PRO_oEx;
                }
            }
        }
        catch (OMException oEx)
        {
            if (bOpening)
            {
                oDvInfo.OMsetState(OMTags.DEV_STATE_CLOSED);
            }

            throw OMErrors.OMappend(oEx, OMErrors.EXTERNAL_OBJECT_FAILED, this, "OMopenExt");
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("opened external " + sName);
    }

    /**
	 * Enable a external device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, ALREADY_ENABLED.
	 */

    public virtual void OMenableExt(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMenableExt");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_EXTERNAL)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableExt");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMenableExt");
            }

            if (oDvInfo.OMisDeviceEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_ENABLED, this, "OMenableExt");
            }

            oDvInfo.OMenableDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("enabled external " + sName);
    }

    /**
	 * Disables a external device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, NOT_ENABLED.
	 */

    public virtual void OMdisableExt(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMdisableExt");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_EXTERNAL)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableExt");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMdisableExt");
            }

            if (!oDvInfo.OMisDeviceEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_DISABLED, this, "OMdisableExt");
            }

            oDvInfo.OMdisableDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("disabled external " + sName);
    }

    /**
	 * Invokes the termination of an external device.
	 * @param sName The external device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_CLOSED, ALREADY_CLOSING,
	 * MUST_DISABLE.
	 */

    public virtual void OMcloseExt(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMcloseExt");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_EXTERNAL)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMcloseExt");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSED, this, "OMcloseExt");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSING, this, "OMcloseExt");
            }

            if (((OMExtDeviceInfo)oDvInfo).OMisDeviceEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.MUST_DISABLE, this, "OMcloseExt");
            }

            ((OMExtDeviceInfo)oDvInfo).OMcloseDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("closed external " + sName);
    }

    /**
	 * Removes an external device.
	 * @param sName The external device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * WRONG_DEVICE_TYPE, NO_SUCH_DEVICE, MUST_CLOSE.
	 */

    public virtual void OMremoveExt(String sName)
    {
        OMDeviceInfo oDvInfo;
        OMExtDeviceInfo oExtDvInfo;

        lock (this)
        {
            oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

            if (oDvInfo == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMremoveExt");
            }

            if (oDvInfo.OMgetType() != OMTags.DEV_EXTERNAL)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveExt");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.MUST_CLOSE, this, "OMremoveExt");
            }

            oExtDvInfo = (OMExtDeviceInfo)oDvInfo;

            try
            {
                PRO_oDeviceMap.Remove(sName);
                PRO_oDeviceList.Remove(oDvInfo);
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMremoveExt");
            }

            logAction("removed external " + sName);
        }
    }

    /**
	 * Adds a queue device.
	 * @param sName The queue device name.
	 * @param sCallback The queue device message handler callback name.
	 * The encyclopaedia name is given
	 * by CALLBACKS_ENC_NAME.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 */

    public virtual void OMaddQueue(String sName, String sCallback)
    {
        OMaddQueue(sName, null, CALLBACKS_ENC_NAME, sCallback, null, null, null);
    }

    /**
	 * Adds a queue device.
	 * @param sName The queue device name.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sCBEnc The encyclopaedia name for the callbacks.
	 * @param sCallback The queue device message handler callback name.
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @param oContext The queue device object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 */

    public virtual void OMaddQueue(String sName, String sRelatedDevice, String sCBEnc, String sCallback, String sFinishOpen, String sStartClose, Object oContext)
    {
        lock (this)
        {
            OMQueueDeviceInfo oDvInfo;

            OMStdStreamCB oCallBack = null;
            OMStdOpenCloseCB oFinishOpen = null;
            OMStdOpenCloseCB oStartClose = null;

            if (sName == null || sCBEnc == null || sCallback == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddQueue");
            }

            if (PRO_oDeviceMap.Contains(sName))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "OMaddQueue");
            }

            try
            {
                oCallBack = (OMStdStreamCB)createCB(sCBEnc, sCallback, OMTags.CALLBACK_STREAM);

                if (sFinishOpen != null && sFinishOpen.Length != 0)
                {
                    oFinishOpen = (OMStdOpenCloseCB)createCB(sCBEnc, sFinishOpen, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sStartClose != null && sStartClose.Length != 0)
                {
                    oStartClose = (OMStdOpenCloseCB)createCB(sCBEnc, sStartClose, OMTags.CALLBACK_OPEN_CLOSE);
                }

                oDvInfo = new OMQueueDeviceInfo(sName, sRelatedDevice, oCallBack, oFinishOpen, oStartClose, oContext, this);
            }
            catch (OMException oEx)
            {
                throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMaddQueue");
            }

            try
            {
                PRO_oDeviceMap[sName] = oDvInfo;
                PRO_oDeviceList.Add(oDvInfo);
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMaddQueue");
            }

            logAction("added queue " + sName);
        }
    }

    /**
	 * Invokes the queue device open sequence.
	 * @param sName The queue device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_OPEN, ALREADY_OPENING, INCOMPATIBLE.
	 */

    public virtual void OMopenQueue(String sName)
    {
        OMDeviceInfo oDvInfo = null;
        OMQueueDeviceInfo oQDvInfo = null;
        OMQueueDevice oQDev = null;
        OMRendezvous oRendez = null;

        bool bOpening = false;

        oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMopenQueue");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_QUEUE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenQueue");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPEN, this, "OMopenQueue");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPENING, this, "OMopenQueue");
            }

            bOpening = true;
            oRendez = new OMRendezvous();

            oQDvInfo = (OMQueueDeviceInfo)oDvInfo;

            oQDev = new OMQueueDevice(oQDvInfo.OMgetDeviceName(), (OMStreamCallback)oQDvInfo.OMgetCallback(), oQDvInfo.OMgetController(),
                oQDvInfo, oRendez, oQDvInfo.OMgetContext());

            oRendez.OMsignal(OMTags.OPEN_OPEN_SIGNAL, 0, false);

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                if (oQDev.PRO_oEx != null)
                {
                    throw oQDev.PRO_oEx;
                }
            }
        }
        catch (OMException oEx)
        {
            if (bOpening)
            {
                oDvInfo.OMsetState(OMTags.DEV_STATE_CLOSED);
            }

            throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMopenQueue");
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("opened queue " + sName);
    }

    /**
	 * Enable a queue device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, ALREADY_ENABLED.
	 */

    public virtual void OMenableQueue(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMenableQueue");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_QUEUE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableQueue");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMenableQueue");
            }

            if (oDvInfo.OMisDeviceEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_ENABLED, this, "OMenableQueue");
            }

            oDvInfo.OMenableDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("enabled queue " + sName);
    }

    /**
	 * Disables a queue device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, NOT_ENABLED.
	 */

    public virtual void OMdisableQueue(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMdisableQueue");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_QUEUE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableQueue");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMdisableQueue");
            }

            if (!oDvInfo.OMisDeviceEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_DISABLED, this, "OMdisableQueue");
            }

            oDvInfo.OMdisableDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("disabled queue " + sName);
    }

    /**
	 * Invokes the termination of a queue device.
	 * @param sName The queue device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_CLOSED, ALREADY_CLOSING,
	 * MUST_DISABLE.
	 */

    public virtual void OMcloseQueue(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMcloseQueue");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_QUEUE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMcloseQueue");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSED, this, "OMcloseQueue");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSING, this, "OMcloseQueue");
            }

            if (((OMQueueDeviceInfo)oDvInfo).OMisDeviceEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.MUST_DISABLE, this, "OMcloseQueue");
            }

            ((OMQueueDeviceInfo)oDvInfo).OMcloseDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("closed queue " + sName);
    }

    /**
	 * Removes an queue device.
	 * @param sName The queue device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * WRONG_DEVICE_TYPE, NO_SUCH_DEVICE, MUST_CLOSE.
	 */

    public virtual void OMremoveQueue(String sName)
    {
        OMDeviceInfo oDvInfo;
        OMQueueDeviceInfo oIODvInfo;
        OMStdCB oCallback;

        lock (this)
        {
            oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

            if (oDvInfo == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMremoveQueue");
            }

            if (oDvInfo.OMgetType() != OMTags.DEV_QUEUE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveQueue");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.MUST_CLOSE, this, "OMremoveQueue");
            }

            oIODvInfo = (OMQueueDeviceInfo)oDvInfo;

            if ((oCallback = (OMStdCB)oIODvInfo.OMgetCallback()) != null)
            {
                OMputEncRef((OMEnc)oCallback.OMgetPageEnc());
            }

            try
            {
                PRO_oDeviceMap.Remove(sName);
                PRO_oDeviceList.Remove(oDvInfo);
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMremoveQueue");
            }

            logAction("removed queue " + sName);
        }
    }

    /**
	 * Adds a timer device.
	 * @param sName The timer device name.
	 * @param sCallback The timer device call back name.
	 * @param lFrequency The frequency of the timer callback invocation.
	 * The encyclopaedia name is given by CALLBACKS_ENC_NAME.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, WRONG_FREQ, MHA_BE_MEM.
	 */

    public virtual void OMaddTimer(String sName, String sCallback, long lFrequency)
    {
        OMaddTimer(sName, null, lFrequency, CALLBACKS_ENC_NAME, sCallback, null, null, null);
    }

    /**
	 * Adds a timer device.
	 * @param sName The timer device name.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param lFrequency The frequency of the timer callback invocation.
	 * @param sCBEnc The encyclopaedia name for the callbacks.
	 * @param sCallback The timer device call back name.
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @param oContext The timer device object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, WRONG_FREQ, MHA_BE_MEM.
	 */

    public virtual void OMaddTimer(String sName, String sRelatedDevice, long lFrequency, String sCBEnc, String sCallback, String sFinishOpen, String sStartClose, Object oContext)
    {
        lock (this)
        {
            OMTimerDeviceInfo oDvInfo;
            OMStdTimerCB oCallBack = null;
            OMStdOpenCloseCB oFinishOpen = null;
            OMStdOpenCloseCB oStartClose = null;

            if (sName == null || sCBEnc == null || sCallback == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddTimer");
            }

            if (lFrequency <= 0)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_OBJECT, this, "OMaddTimer");
            }

            if (PRO_oDeviceMap.Contains(sName))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "OMaddTimer");
            }

            try
            {
                oCallBack = (OMStdTimerCB)createCB(sCBEnc, sCallback, OMTags.CALLBACK_TIMER);

                if (sFinishOpen != null && sFinishOpen.Length != 0)
                {
                    oFinishOpen = (OMStdOpenCloseCB)createCB(sCBEnc, sFinishOpen, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sStartClose != null && sStartClose.Length != 0)
                {
                    oStartClose = (OMStdOpenCloseCB)createCB(sCBEnc, sStartClose, OMTags.CALLBACK_OPEN_CLOSE);
                }

                oDvInfo = new OMTimerDeviceInfo(sName, sRelatedDevice, lFrequency, (OMTimerCallback)oCallBack, oFinishOpen, oStartClose, oContext, this);
            }
            catch (OMException oEx)
            {
                throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMaddTimer");
            }

            try
            {
                PRO_oDeviceMap[sName] = oDvInfo;
                PRO_oDeviceList.Add(oDvInfo);
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMaddTimer");
            }

            logAction("added timer " + sName);
        }
    }

    public virtual void OMaddInputFile(String sName, String sCallback)
    {
        OMaddInputFile(sName, sName, null, PAGES_ENC_NAME, CALLBACKS_ENC_NAME, sCallback, null, null, null, null);
    }

    /**
	 * Adds an input file device.
	 * @param sName The device name.
	 * @param sPhysicalName The physical name of the file.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The encyclopaedia name for the page.
	 * @param sCBEnc The encyclopaedia name for the callbacks.
	 * @param sCallback The input file device message handler callback name.
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @param sEndNotify This is the end notification callback. This could be null.
	 * It is called when the input file reaches the end.
	 * @param oContext The device handler object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE.
	 */

    public virtual void OMaddInputFile(String sName, String sPhysicalName, String sRelatedDevice, String sPageEnc, String sCBEnc, String sCallback, String sFinishOpen, String sStartClose, String sEndNotify, Object oContext)
    {
        lock (this)
        {
            OMIODeviceInfo oDvInfo;
            OMStdStreamCB oCallBack = null;
            OMStdOpenCloseCB oFinishOpen = null;
            OMStdOpenCloseCB oStartClose = null;
            OMStdOpenCloseCB oEndNotify = null;

            if (sName == null || sCBEnc == null || sCallback == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddInputFile");
            }

            if (PRO_oDeviceMap.Contains(sName))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "OMaddInputFile");
            }

            try
            {
                oCallBack = (OMStdStreamCB)createCB(sCBEnc, sCallback, OMTags.CALLBACK_STREAM);

                if (sPageEnc != null)
                {
                    oCallBack.OMsetPageEnc(OMgetPageEncRef(sPageEnc));
                }

                if (sFinishOpen != null && sFinishOpen.Length != 0)
                {
                    oFinishOpen = (OMStdOpenCloseCB)createCB(sCBEnc, sFinishOpen, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sStartClose != null && sStartClose.Length != 0)
                {
                    oStartClose = (OMStdOpenCloseCB)createCB(sCBEnc, sStartClose, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sEndNotify != null && sEndNotify.Length != 0)
                {
                    oEndNotify = (OMStdOpenCloseCB)createCB(sCBEnc, sEndNotify, OMTags.CALLBACK_OPEN_CLOSE);
                }

                oDvInfo = new OMIODeviceInfo(sName, sPhysicalName, null, sRelatedDevice, false, oCallBack, oFinishOpen, oStartClose, oEndNotify, null, oContext, OMTags.DEV_IO_INPUT_FILE, 0L, sName, this, OMTags.DEFAULT_PRIORITY, OMTags.IO_PROTOCOL_TCPNODELAY);
            }
            catch (OMException oEx)
            {
                throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMaddInputFile");
            }

            try
            {
                PRO_oDeviceMap[sName] = oDvInfo;
                PRO_oDeviceList.Add(oDvInfo);
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMaddInputFile");
            }

            logAction("added input file " + sName);
        }
    }

    public virtual void OMaddClient(String sName, String sCallback)
    {
        OMaddClient(sName, sName, null, PAGES_ENC_NAME, CALLBACKS_ENC_NAME, sCallback, null, null, null, RECOVER_FREQUENCY, null);
    }

    /**
	 * Adds a client device.
	 * @param sName The device name.
	 * @param sPhysicalName The physical name of the file.
	 * @param sProxyAddr The server connection point. This string is of the form
	 * remoteip:port! When the physical name is also supplied, this string is ignored.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The encyclopaedia name for the page.
	 * @param sCallbackEnc The encyclopaedia name for the callbacks.
	 * @param sCallback The client device message handler callback name.
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @param sSalvager The salvager callback name.
	 * @param lFrequency The number of milliseconds between salvage attempts.
	 * @param oContext The device handler object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 */

    public virtual void OMaddClient(String sName, String sPhysicalName, String sProxyAddr, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, String sFinishOpen, String sStartClose, String sEndNotify, String sSalvager, long lFrequency, Object oContext)
    {
        initAddClient(sName, sPhysicalName, sProxyAddr, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, sFinishOpen, sStartClose, sEndNotify, sSalvager, lFrequency, oContext, false, OMTags.IO_PROTOCOL_TCPNODELAY);
    }

    /**
	 * Adds a client device.
	 * @param sName The device name.
	 * @param sPhysicalName The physical name of the file.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The encyclopaedia name for the page.
	 * @param sCallbackEnc The encyclopaedia name for the callbacks.
	 * @param sCallback The client device message handler callback name.
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @param sSalvager The salvager callback name.
	 * @param lFrequency The number of milliseconds between salvage attempts.
	 * @param oContext The device handler object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 */

    public virtual void OMaddClient(String sName, String sPhysicalName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, String sFinishOpen, String sStartClose, String sSalvager, long lFrequency, Object oContext)
    {
        initAddClient(sName, sPhysicalName, null, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, sFinishOpen, sStartClose, null, sSalvager, lFrequency, oContext, false, OMTags.IO_PROTOCOL_TCPNODELAY);
    }

    /**
	 * Adds a ssl client device.
	 * @param sName The device name.
	 * @param sPhysicalName The physical name of the file.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sCertFile Certificate name.
	 * @param sPageEnc The encyclopaedia name for the page.
	 * @param sCallbackEnc The encyclopaedia name for the callbacks.
	 * @param sCallback The client device message handler callback name. 
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @param sSalvager The salvager callback name.
	 * @param lFrequency The number of milliseconds between salvage attempts.
	 * @param oContext The device handler object. 
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE. 
	 */

    public virtual void OMaddSslClient(String sName, String sPhysicalName, String sRelatedDevice, String sCertFile, String sPageEnc, String sCallbackEnc, String sCallback, String sFinishOpen, String sStartClose, String sEndNotify, String sSalvager, long lFrequency, Object oContext)
    {
        lock (this)
        {
            OMSslDeviceInfo oDvInfo;
            OMStdStreamCB oCallBack = null;
            OMStdOpenCloseCB oFinishOpen = null;
            OMStdOpenCloseCB oStartClose = null;
            OMStdOpenCloseCB oEndNotify = null;

            if (sName == null || sCallbackEnc == null || sCallback == null || sCertFile == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddSslClient");
            }

            if (lFrequency <= 0)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_OBJECT, this, "OMaddSslClient");
            }

            if (PRO_oDeviceMap.Contains(sName))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "OMaddSslClient");
            }

            try
            {
                oCallBack = (OMStdStreamCB)createCB(sCallbackEnc, sCallback, OMTags.CALLBACK_STREAM);

                if (sPageEnc != null)
                {
                    oCallBack.OMsetPageEnc(OMgetPageEncRef(sPageEnc));
                }

                if (sFinishOpen != null && sFinishOpen.Length != 0)
                {
                    oFinishOpen = (OMStdOpenCloseCB)createCB(sCallbackEnc, sFinishOpen, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sStartClose != null && sStartClose.Length != 0)
                {
                    oStartClose = (OMStdOpenCloseCB)createCB(sCallbackEnc, sStartClose, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sEndNotify != null && sEndNotify.Length != 0)
                {
                    oEndNotify = (OMStdOpenCloseCB)createCB(sCallbackEnc, sEndNotify, OMTags.CALLBACK_OPEN_CLOSE);
                }

                oDvInfo = new OMSslDeviceInfo(sName, sPhysicalName, sRelatedDevice, false, oCallBack, oFinishOpen, oStartClose, oEndNotify, sSalvager, oContext, OMTags.DEV_IO_CLIENT, lFrequency, sName, this, OMTags.DEFAULT_PRIORITY, OMTags.IO_PROTOCOL_TCPNODELAY, sCertFile);
            }
            catch (OMException oEx)
            {
                throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMaddSslClient");
            }

            try
            {
                PRO_oDeviceMap[sName] = oDvInfo;
                PRO_oDeviceList.Add(oDvInfo);
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMaddSslClient");
            }

            logAction("added ssl client " + sName);
        }
    }

    /**
	 * Adds a client device that uses the plain TCP protocol.
	 * @param sName The device name.
	 * @param sPhysicalName The physical name of the file.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The encyclopaedia name for the page.
	 * @param sCallbackEnc The encyclopaedia name for the callbacks.
	 * @param sCallback The client device message handler callback name. 
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @param sSalvager The salvager callback name.
	 * @param lFrequency The number of milliseconds between salvage attempts.
	 * @param oContext The device handler object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM. 
	 */

    public virtual void OMaddTnlClient(String sName, String sPhysicalName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, String sFinishOpen, String sStartClose, String sSalvager, long lFrequency, Object oContext)
    {
        initAddClient(sName, sPhysicalName, null, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, sFinishOpen, sStartClose, null, sSalvager, lFrequency, oContext, false, OMTags.HTTP_TNL_PROTOCOL);
    }

    /**
	 * Adds a broadcast client device.
	 * @param sName The device name.
	 * @param sPhysicalName The physical name of the file.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The encyclopaedia name for the page.
	 * @param sCallbackEnc The encyclopaedia name for the callbacks.
	 * @param sCallback The client device message handler callback name.
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @param sSalvager The salvager callback name.
	 * @param lFrequency The number of milliseconds between salvage attempts.
	 * 	@param oContext The device handler object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 */

    public virtual void OMaddBroadcastClient(String sName, String sPhysicalName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, String sFinishOpen, String sStartClose, String sEndNotify, String sSalvager, long lFrequency, Object oContext)
    {
        initAddClient(sName, sPhysicalName, null, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, sFinishOpen, sStartClose, sEndNotify, sSalvager, lFrequency, oContext, true, OMTags.IO_PROTOCOL_TCPNODELAY);
    }

    public virtual void OMaddBroadcastClient(String sName, String sPhysicalName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, String sFinishOpen, String sStartClose, String sSalvager, long lFrequency, Object oContext)
    {
        initAddClient(sName, sPhysicalName, null, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, sFinishOpen, sStartClose, null, sSalvager, lFrequency, oContext, true, OMTags.IO_PROTOCOL_TCPNODELAY);
    }

    /**
	 * Adds a broadcast client device that uses the plain TCP protocol.
	 * @param sName The device name.
	 * @param sPhysicalName The physical name of the file.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The encyclopaedia name for the page.
	 * @param sCallbackEnc The encyclopaedia name for the callbacks.
	 * @param sCallback The client device message handler callback name.
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @param sSalvager The salvager callback name.
	 * @param lFrequency The number of milliseconds between salvage attempts.
	 * 	@param oContext The device handler object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 */

    public virtual void OMaddBroadcastTnlClient(String sName, String sPhysicalName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, String sFinishOpen, String sStartClose, String sSalvager, long lFrequency, Object oContext)
    {
        initAddClient(sName, sPhysicalName, null, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, sFinishOpen, sStartClose, null, sSalvager, lFrequency, oContext, true, OMTags.HTTP_TNL_PROTOCOL);
    }

    /**
	 * Is the device callback for the given device.
	 * @param sName The device name.
	 * @return The OMCallback object reference.
	 * @exception OMException with the error. Possible errors : NULL_PTR,
	 * NO_SUCH_DEVICE.
	 */

    public virtual OMCallback OMgetCallback(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMgetCallback");
        }

        return oDvInfo.OMgetCallback();
    }

    /**
	 * Gets the finish open callback for the given device.
	 * @param sName The device name.
	 * @return The callback object reference.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE.
	 */

    public virtual OMCallback OMgetFinishOpen(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMgetFinishOpen");
        }

        return oDvInfo.OMgetFinishOpen();
    }

    /**
	 * Gets the start close callback for the given device.
	 * @param sName The device name.
	 * @return The callback object reference.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE.
	 */

    public virtual OMCallback OMgetStartClose(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMgetStartClose");
        }

        return oDvInfo.OMgetStartClose();
    }

    /**
		 * Gets the end notify callback for the given device.
	 * @param sName The device name.
	 * @return The callback object reference.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE.
	 */

    public virtual OMCallback OMgetEndNotifier(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMgetStartClose");
        }

        return oDvInfo.OMgetEndNotifier();
    }

    /**
	 * Adds a server IO device.
	 * @param sName The device name.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The page encyclopaedia name.
	 * @param sCallbackEnc The callback encyclopaedia name.
	 * @param sCallback The callback name.
	 * @param sFinishOpen The finish open callback name.
	 * @param sStartClose The start close callback name.
	 * @param sEndNotify The end notify callback name.
	 * @param oContext The server device object.
	 * @param iPriority The priority of the server thread.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 * @see OMTags
	 * @see OMTags#DEV_PRI
	 */

    public virtual void OMaddServer(String sName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, String sFinishOpen, String sStartClose, String sEndNotify, Object oContext, ThreadPriority iPriority)
    {
        initAddServer(sName, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, sFinishOpen, sStartClose, sEndNotify, oContext, iPriority, false);
    }

    /**
	 * Adds a server IO device.
	 * @param sName The device name.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The page encyclopaedia name.
	 * @param sCallbackEnc The callback encyclopaedia name.
	 * @param sCallback The callback name.
	 * @param sFinishOpen The finish open callback name.
	 * @param sStartClose The start close callback name.
	 * @param oContext The server device object.
	 * @param iPriority The priority of the server thread.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 * @see OMTags
	 * @see OMTags#DEV_PRI
	 */

    public virtual void OMaddServer(String sName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, String sFinishOpen, String sStartClose, Object oContext, ThreadPriority iPriority)
    {
        initAddServer(sName, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, sFinishOpen, sStartClose, null, oContext, iPriority, false);
    }

    /**
	 * Adds a server IO device.
	 * @param sName The device name.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The page encyclopaedia name.
	 * @param sCallbackEnc The callback encyclopaedia name.
	 * @param sCallback The callback name.
	 * @param oContext The server device object.
	 * @param iPriority The priority of the server thread.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 * @see OMTags
	 * @see OMTags#DEV_PRI
	 */

    public virtual void OMaddServer(String sName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, Object oContext, ThreadPriority iPriority)
    {
        initAddServer(sName, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, null, null, null, oContext, iPriority, false);
    }

    /**
	 * Adds a server IO device.
	 * @param sName The device name.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The page encyclopaedia name.
	 * @param sCallbackEnc The callback encyclopaedia name.
	 * @param sCallback The callback name.
	 * @param oContext The server device object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 * @see OMTags
	 * @see OMTags#DEV_PRI
	 */

    public virtual void OMaddServer(String sName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, Object oContext)
    {
        initAddServer(sName, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, null, null, null, oContext, OMTags.DEFAULT_PRIORITY, false);
    }

    /**
	 * Adds a broadcast server IO device.
	 * @param sName The device name.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The page encyclopaedia name.
	 * @param sCallbackEnc The callback encyclopaedia name.
	 * @param sCallback The callback name.
	 * @param sFinishOpen The finish open callback name.
	 * @param sStartClose The start close callback name.
	 * @param sEndNotify The end notify callback name.
	 * @param oContext The server device object.
	 * @param iPriority The priority of the server thread.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 * @see OMTags
	 * @see OMTags#DEV_PRI
	 */

    public virtual void OMaddBroadcastServer(String sName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, String sFinishOpen, String sStartClose, String sEndNotify, Object oContext, ThreadPriority iPriority)
    {
        initAddServer(sName, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, sFinishOpen, sStartClose, sEndNotify, oContext, iPriority, true);
    }

    /**
	 * Adds a broadcast server IO device.
	 * @param sName The device name.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The page encyclopaedia name.
	 * @param sCallbackEnc The callback encyclopaedia name.
	 * @param sCallback The callback name.
	 * @param sFinishOpen The finish open callback name.
	 * @param sStartClose The start close callback name.
	 * @param oContext The server device object.
	 * @param iPriority The priority of the server thread.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 * @see OMTags
	 * @see OMTags#DEV_PRI
	 */

    public virtual void OMaddBroadcastServer(String sName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, String sFinishOpen, String sStartClose, Object oContext, ThreadPriority iPriority)
    {
        initAddServer(sName, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, sFinishOpen, sStartClose, null, oContext, iPriority, true);
    }

    /**
	 * Adds a broadcast server IO device.
	 * @param sName The device name.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sPageEnc The page encyclopaedia name.
	 * @param sCallbackEnc The callback encyclopaedia name.
	 * @param sCallback The callback name.
	 * @param oContext The server device object.
	 * @param iPriority The priority of the server thread.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 * @see OMTags
	 * @see OMTags#DEV_PRI
	 */

    public virtual void OMaddBroadcastServer(String sName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, Object oContext, ThreadPriority iPriority)
    {
        initAddServer(sName, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, null, null, null, oContext, iPriority, true);
    }

        /**
     * Adds a broadcast server IO device.
     * @param sName The device name.
     * @param sRelatedDevice The related device name. This is useful for display selection.
    * @param sPageEnc The page encyclopaedia name.
     * @param sCallbackEnc The callback encyclopaedia name.
     * @param sCallback The callback name.
     * @param oContext The server device object.
     * @exception OMException with the error. Possible errors: NULL_PTR,
     * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
     * @see OMTags
     * @see OMTags#DEV_PRI
     */

    public virtual void OMaddBroadcastServer(String sName, String sRelatedDevice, String sPageEnc, String sCallbackEnc, String sCallback, Object oContext)
    {
        initAddServer(sName, sRelatedDevice, sPageEnc, sCallbackEnc, sCallback, null, null, null, oContext, OMTags.DEFAULT_PRIORITY, true);
    }


    public virtual void OMaddConnector(String sName, String sCallback)
    {
        OMaddConnector(sName, sName, null, CALLBACKS_ENC_NAME, PAGES_ENC_NAME, CONNECTOR_CALLBACK, sCallback, "", "", null);
    }

    /**
	 * Adds a connector device.
	 * @param sName The device name.
	 * @param sPhysicalDevice The physical name of the device.  In general, this will match the 
	 * device name except when the prefix is an istakill specialized name (file, local, remote).
	 * In this case, the physical name is the device name with the prefix for the specific device stripped.
	 * For file sockets, the physical name is the entire path including prefix.  For local and remote
	 * socket, the prefix is stripped off of the string and physical name is the rest of the string.
	 * Examples :
	 *	device name  			- physical name
	 * 	'.' 					- '.'
	 *	'file:/tmp/sock' 		- 'file:/tmp/sock'
	 *	'local:/tmp/sock'		- '/tmp/sock'
	 *	'remote:127.0.0.1:sock'	- '127.0.0.1:sock'
	 * Physical names for file or multicast sockets MUST have the 'file' or 'mcast' prefix.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sCallbackEnc The encyclopaedia name for the callbacks.
	 * @param sPageEnc The encyclopaedia name for the pages.
	 * @param sCnnctrCallback The connector callback name.
	 * @param sAdminCallback The admin callback name.
	 * @param sFinishOpen The finish open callback name.
	 * @param sStartClose The start close callback name.
	 * @param oContext The connector device object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 */

    public virtual void OMaddConnector(String sName, String sPhysicalDevice, String sRelatedDevice, String sCallbackEnc, String sPageEnc, String sCnnctrCallback, String sAdminCallback, String sFinishOpen, String sStartClose, Object oContext)
    {
        initAddConnector(sName, sPhysicalDevice, sRelatedDevice, sCallbackEnc, sPageEnc, sCnnctrCallback, sAdminCallback, sFinishOpen, sStartClose, oContext, false, OMTags.IO_PROTOCOL_TCPNODELAY);
    }

    public virtual void OMaddTnlConnector(String sName, String sPhysicalDevice, String sRelatedDevice, String sCallbackEnc, String sPageEnc, String sCnnctrCallback, String sAdminCallback, String sFinishOpen, String sStartClose, Object oContext)
    {
        initAddConnector(sName, sPhysicalDevice, sRelatedDevice, sCallbackEnc, sPageEnc, sCnnctrCallback, sAdminCallback, sFinishOpen, sStartClose, oContext, false, OMTags.HTTP_TNL_PROTOCOL);
    }

    /**
	 * Adds a broadcast connector device.
	 * @param sName The device name.
	 * @param sPhysicalDevice The physical name of the device.  In general, this will match the 
	 * device name except when the prefix is an istakill specialized name (file, local, remote).
	 * In this case, the physical name is the device name with the prefix for the specific device stripped.
	 * For file sockets, the physical name is the entire path including prefix.  For local and remote
	 * socket, the prefix is stripped off of the string and physical name is the rest of the string.
	 * Examples :
	 *	device name  			- physical name
	 * 	'.' 					- '.'
	 *	'file:/tmp/sock' 		- 'file:/tmp/sock'
	 *	'local:/tmp/sock'		- '/tmp/sock'
	 *	'remote:127.0.0.1:sock'	- '127.0.0.1:sock'
	 * Physical names for file or multicast sockets MUST have the 'file' or 'mcast' prefix. 
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sCallbackEnc The encyclopaedia name for the callbacks.
	 * @param sPageEnc The encyclopaedia name for the pages.
	 * @param sCnnctrCallback The connector callback name.
	 * @param sAdminCallback The admin callback name.
	 * @param sFinishOpen The finish open callback name.
	 * @param sStartClose The start close callback name.
	 * @param oContext The connector device object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE, MHA_BE_MEM.
	 */

    public virtual void OMaddBroadcastConnector(String sName, String sPhysicalDevice, String sRelatedDevice, String sCallbackEnc, String sPageEnc, String sCnnctrCallback, String sAdminCallback, String sFinishOpen, String sStartClose, Object oContext)
    {
        initAddConnector(sName, sPhysicalDevice, sRelatedDevice, sCallbackEnc, sPageEnc, sCnnctrCallback, sAdminCallback, sFinishOpen, sStartClose, oContext, true, OMTags.IO_PROTOCOL_TCPNODELAY);
    }

    public virtual void OMaddBroadcastTnlConnector(String sName, String sPhysicalDevice, String sRelatedDevice, String sCallbackEnc, String sPageEnc, String sCnnctrCallback, String sAdminCallback, String sFinishOpen, String sStartClose, Object oContext)
    {
        initAddConnector(sName, sPhysicalDevice, sRelatedDevice, sCallbackEnc, sPageEnc, sCnnctrCallback, sAdminCallback, sFinishOpen, sStartClose, oContext, true, OMTags.HTTP_TNL_PROTOCOL);
    }

    public virtual void OMaddOutputFile(String sName)
    {
        OMaddOutputFile(sName, sName, null, CALLBACKS_ENC_NAME, null, null);
    }

    /**
	 * Adds an output file device.
	 * @param sName The device name.
	 * @param sPhysicalName The physical name of the file.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sCallbackEnc The encyclopaedia name for the callbacks.
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE.
	 */

    public virtual void OMaddOutputFile(String sName, String sPhysicalName, String sRelatedDevice, String sCallbackEnc, String sFinishOpen, String sStartClose)
    {
        initAddOutputFile(sName, sPhysicalName, sRelatedDevice, sCallbackEnc, sFinishOpen, sStartClose, false);
    }

    /**
	 * Adds a broadcast output file device.
	 * @param sName The device name.
	 * @param sPhysicalName The physical name of the file.
	 * @param sRelatedDevice The related device name. This is useful for display selection.
	 * @param sCallbackEnc The encyclopaedia name for the callbacks.
	 * @param sFinishOpen The finish open callback name. This could be null.
	 * @param sStartClose The start close callback name. This could be null.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * SAME_NAME, ALREADY_EXIST, INCOMPATIBLE.
	 */

    public virtual void OMaddBroadcastOutputFile(String sName, String sPhysicalName, String sRelatedDevice, String sCallbackEnc, String sFinishOpen, String sStartClose)
    {
        initAddOutputFile(sName, sPhysicalName, sRelatedDevice, sCallbackEnc, sFinishOpen, sStartClose, true);
    }

    /**
	 * Invokes the opening of the timer.
	 * @param sName The timer name.
	 * @exception OMException with the error Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, SAME_NAME, WRONG_DEVICE_TYPE, ALREADY_OPENING, ALREADY_OPEN,
	 * INCOMPATIBLE, MHA_BE_MEM.
	 * @see OMCallback#openTimerClient
	 */

    public virtual void OMopenTimer(String sName)
    {
        OMDeviceInfo oDvInfo = null;
        OMTimerDeviceInfo oTimerDvInfo = null;
        OMTimerDevice oTimerDev;
        OMRendezvous oRendez;

        bool bOpening = false;

        oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMopenTimer");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_TIMER)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenTimer");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPEN, this, "OMopenTimer");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPENING, this, "OMopenTimer");
            }

            bOpening = true;
            oRendez = new OMRendezvous();

            oTimerDvInfo = (OMTimerDeviceInfo)oDvInfo;
            oTimerDev = new OMTimerDevice(oTimerDvInfo.OMgetDeviceName(), oTimerDvInfo.OMgetFrequency(), (OMTimerCallback)oTimerDvInfo.OMgetCallback(), oTimerDvInfo.OMgetContext(), oTimerDvInfo.OMgetController(), oTimerDvInfo, oRendez);

            oRendez.OMsignal(OMTags.OPEN_OPEN_SIGNAL, 0, false);

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                if (oTimerDev.PRO_oEx != null)
                {
                    throw oTimerDev.PRO_oEx;
                }
            }
        }
        catch (OMException oEx)
        {
            if (bOpening)
            {
                oDvInfo.OMsetState(OMTags.DEV_STATE_CLOSED);
            }

            throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMopenTimer");
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("opened timer " + sName);
    }

    /**
	 * Removes an timer device
	 * @param sName The timer device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * WRONG_DEVICE_TYPE, NO_SUCH_DEVICE, MUST_CLOSE.
	 */

    public virtual void OMremoveTimer(String sName)
    {
        OMDeviceInfo oDvInfo;
        OMTimerDeviceInfo oTimerDvInfo;
        OMStdCB oCallback;

        lock (this)
        {
            oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

            if (oDvInfo == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMremoveTimer");
            }

            if (oDvInfo.OMgetType() != OMTags.DEV_TIMER)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveTimer");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.MUST_CLOSE, this, "OMremoveTimer");
            }

            oTimerDvInfo = (OMTimerDeviceInfo)oDvInfo;

            if ((oCallback = (OMStdCB)oTimerDvInfo.OMgetCallback()) != null)
            {
                OMputEncRef((OMEnc)oCallback.OMgetPageEnc());
            }

            try
            {
                PRO_oDeviceMap.Remove(sName);
                PRO_oDeviceList.Remove(oDvInfo);
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMremoveTimer");
            }

            logAction("removed timer " + sName);
        }
    }

    /**
	 * Removes a connector device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, MUST_CLOSE.
	 */

    public virtual void OMremoveConnector(String sName)
    {
        OMDeviceInfo oDvInfo;
        OMConnectorInfo oIODvInfo;
        OMStdCnnctrCB oCallback;

        lock (this)
        {
            oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

            if (oDvInfo == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMremoveConnector");
            }

            if (oDvInfo.OMgetType() != OMTags.DEV_CONNECTOR)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveConnector");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.MUST_CLOSE, this, "OMremoveConnector");
            }

            oIODvInfo = (OMConnectorInfo)oDvInfo;

            if ((oCallback = (OMStdCnnctrCB)oIODvInfo.OMgetCallback()) != null)
            {
                OMputEncRef(oCallback.OMgetCallbackEnc());
                oCallback.OMunsetStreamEnc();
            }

            try
            {
                PRO_oDeviceMap.Remove(sName);
                PRO_oDeviceList.Remove(oDvInfo);

                if (oIODvInfo.OMgetBroadcastFlag())
                {
                    PRO_oBroadcastDvMap.Remove(sName);
                    PRO_oBroadcastDvList.Remove(oDvInfo);
                }
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMremoveConnector");
            }

            logAction("removed connector " + sName);
        }
    }

    /**
	 * Removes a client device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, MUST_CLOSE.
	 */

    public virtual void OMremoveClient(String sName)
    {
        OMDeviceInfo oDvInfo;
        OMIODeviceInfo oIODvInfo;
        OMStdCB oCallback;

        lock (this)
        {
            oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

            if (oDvInfo == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMremoveClient");
            }

            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveClient");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.MUST_CLOSE, this, "OMremoveClient");
            }

            oIODvInfo = (OMIODeviceInfo)oDvInfo;

            if (oIODvInfo.OMgetIOType() != OMTags.DEV_IO_CLIENT)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveClient");
            }

            if ((oCallback = (OMStdCB)oIODvInfo.OMgetCallback()) != null)
            {
                OMputEncRef((OMEnc)oCallback.OMgetPageEnc());
            }

            try
            {
                PRO_oDeviceMap.Remove(sName);
                PRO_oDeviceList.Remove(oDvInfo);

                if (oIODvInfo.OMgetBroadcastFlag())
                {
                    PRO_oBroadcastDvMap.Remove(sName);
                    PRO_oBroadcastDvList.Remove(oDvInfo);
                }
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMremoveClient");
            }

            logAction("removed client " + sName);
        }
    }

    /**
	 * Removes an input file device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, MUST_CLOSE.
	 */

    public virtual void OMremoveInputFile(String sName)
    {
        OMDeviceInfo oDvInfo;
        OMIODeviceInfo oIODvInfo;
        OMStdCB oCallback;

        lock (this)
        {
            oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

            if (oDvInfo == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMremoveInputFile");
            }

            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveInputFile");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.MUST_CLOSE, this, "OMremoveInputFile");
            }

            oIODvInfo = (OMIODeviceInfo)oDvInfo;

            if (oIODvInfo.OMgetIOType() != OMTags.DEV_IO_INPUT_FILE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveInputFile");
            }

            if ((oCallback = (OMStdCB)oIODvInfo.OMgetCallback()) != null)
            {
                OMputEncRef((OMEnc)oCallback.OMgetPageEnc());
            }

            try
            {
                PRO_oDeviceMap.Remove(sName);
                PRO_oDeviceList.Remove(oDvInfo);

                if (oIODvInfo.OMgetBroadcastFlag())
                {
                    PRO_oBroadcastDvMap.Remove(sName);
                    PRO_oBroadcastDvList.Remove(oDvInfo);
                }
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMremoveInputFile");
            }

            logAction("removed input file " + sName);
        }
    }

    /**
	 * Removes an output file device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, MUST_CLOSE.
	 */

    public virtual void OMremoveOutputFile(String sName)
    {
        OMDeviceInfo oDvInfo;
        OMIODeviceInfo oIODvInfo;

        lock (this)
        {
            oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

            if (oDvInfo == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMremoveOutputFile");
            }

            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveOutputFile");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.MUST_CLOSE, this, "OMremoveOutputFile");
            }

            oIODvInfo = (OMIODeviceInfo)oDvInfo;

            if (oIODvInfo.OMgetIOType() != OMTags.DEV_IO_OUTPUT_FILE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveOutputFile");
            }

            try
            {
                PRO_oDeviceMap.Remove(sName);
                PRO_oDeviceList.Remove(oDvInfo);

                if (oIODvInfo.OMgetBroadcastFlag())
                {
                    PRO_oBroadcastDvMap.Remove(sName);
                    PRO_oBroadcastDvList.Remove(oDvInfo);
                }
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMremoveOutputFile");
            }

            logAction("removed output file " + sName);
        }
    }

    /**
	 * Removes a server device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, MUST_CLOSE.
	 */

    public virtual void OMremoveServer(String sName)
    {
        OMDeviceInfo oDvInfo;
        OMIODeviceInfo oIODvInfo;
        OMStdCB oCallback;

        lock (this)
        {
            oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

            if (oDvInfo == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMremoveServer");
            }

            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveServer");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.MUST_CLOSE, this, "OMremoveServer");
            }

            oIODvInfo = (OMIODeviceInfo)oDvInfo;

            if (oIODvInfo.OMgetIOType() != OMTags.DEV_IO_SERVER)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMremoveServer");
            }

            if ((oCallback = (OMStdCB)oIODvInfo.OMgetCallback()) != null)
            {
                OMputEncRef((OMEnc)oCallback.OMgetPageEnc());
            }

            try
            {
                PRO_oDeviceMap.Remove(sName);
                PRO_oDeviceList.Remove(oDvInfo);

                if (oIODvInfo.OMgetBroadcastFlag())
                {
                    PRO_oBroadcastDvMap.Remove(sName);
                    PRO_oBroadcastDvList.Remove(oDvInfo);
                }
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "OMremoveServer");
            }

            logAction("removed server " + sName);
        }
    }

    /**
	 * Enable a timer device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, ALREADY_ENABLED.
	 */

    public virtual void OMenableTimer(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMenableTimer");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_TIMER)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableTimer");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMenableTimer");
            }

            if (oDvInfo.OMisDeviceEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_ENABLED, this, "OMenableTimer");
            }

            oDvInfo.OMenableDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("enabled timer " + sName);
    }

    /**
	 * Enable input for a device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, ALREADY_ENABLED.
	 */

    public virtual void OMenableInput(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMenableInput");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableInput");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

            if (oIODvInfo.OMgetIOType() != OMTags.DEV_IO_CLIENT && oIODvInfo.OMgetIOType() != OMTags.DEV_IO_SERVER && oIODvInfo.OMgetIOType() != OMTags.DEV_IO_INPUT_FILE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableInput");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMenableInput");
            }

            if (oIODvInfo.OMisInputEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_ENABLED, this, "OMenableInput");
            }

            oIODvInfo.OMenableInput();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("enabled input for " + sName);
    }

    /**
	 * Enable input recovery for a device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, CANT_EXECUTE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, RCVRY_ON,
	 * DEV_NOT_IO ,DEV_NOT_CNNCTR, ALREADY_ENABLED.
	 */

    public virtual void OMenableInputRecovery(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMenableInputRecovery");
        }

        try
        {
            if (oDvInfo.OMgetType() == OMTags.DEV_CONNECTOR)
            {
                OMConnectorInfo oCDvInfo = (OMConnectorInfo)oDvInfo;

                if (oCDvInfo.OMgetEnableStateRcvry())
                {
                    throw OMErrors.OMcreate(OMErrors.ALREADY_ENABLED, this, "OMenableInputRecovery");
                }

                oCDvInfo.OMsetEnableStateRcvry(true);
            }
            else if (oDvInfo.OMgetType() == OMTags.DEV_IO)
            {
                OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

                switch (oIODvInfo.OMgetIOType())
                {
                    case OMTags.DEV_IO_CLIENT:
                    case OMTags.DEV_IO_SERVER:
                    case OMTags.DEV_IO_INPUT_FILE:
                        break;

                    default:
                        throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableInputRecovery");
                }

                if (oIODvInfo.OMgetInputRcvry())
                {
                    throw OMErrors.OMcreate(OMErrors.ALREADY_ENABLED, this, "OMenableInputRecovery");
                }

                oIODvInfo.OMsetInputRcvry(true);
            }
            else
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableInputRecovery");
            }
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }
    }

    /**
	 * Enable output recovery for a device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors:
	 * NULL_PTR, NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, RCVRY_ON,DEV_NOT_IO, 
	 * DEV_NOT_CNNCTR, ALREADY_ENABLED.
	 */

    public virtual void OMenableOutputRecovery(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMenableOutputRecovery");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableOutputRecovery");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

            switch (oIODvInfo.OMgetIOType())
            {
                case OMTags.DEV_IO_CLIENT:
                case OMTags.DEV_IO_SERVER:
                case OMTags.DEV_IO_OUTPUT_FILE:
                    break;

                default:
                    throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableOutputRecovery");
            }

            if (oIODvInfo.OMgetOutputRcvry())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_ENABLED, this, "OMenableOutputRecovery");
            }

            oIODvInfo.OMsetOutputRcvry(true);
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }
    }

    /**
	 * Disable input recovery for a device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, CANT_EXECUTE, DEV_NOT_OPEN, RCVRY_OFF,DEV_NOT_IO,
	 * DEV_NOT_CNNCTR, ALREADY_DISABLED.
	 */

    public virtual void OMdisableInputRecovery(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMdisableInputRecovery");
        }

        try
        {
            if (oDvInfo.OMgetType() == OMTags.DEV_IO)
            {
                OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

                switch (oIODvInfo.OMgetIOType())
                {
                    case OMTags.DEV_IO_CLIENT:
                    case OMTags.DEV_IO_SERVER:
                    case OMTags.DEV_IO_INPUT_FILE:
                        break;

                    default:
                        throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableInputRecovery");
                }

                if (!oIODvInfo.OMgetInputRcvry())
                {
                    throw OMErrors.OMcreate(OMErrors.ALREADY_DISABLED, this, "OMdisableInputRecovery");
                }

                oIODvInfo.OMsetInputRcvry(false);
            }
            else if (oDvInfo.OMgetType() == OMTags.DEV_CONNECTOR)
            {
                OMConnectorInfo oCDvInfo = (OMConnectorInfo)oDvInfo;

                if (!oCDvInfo.OMgetEnableStateRcvry())
                {
                    throw OMErrors.OMcreate(OMErrors.ALREADY_DISABLED, this, "OMdisableInputRecovery");
                }

                oCDvInfo.OMsetEnableStateRcvry(false);
            }
            else
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableInputRecovery");
            }
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }
    }

    /**
	 * Disable output recovery for a device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, RCVRY_OFF, DEV_NOT_IO,
	 * DEV_NOT_CNNCTR, ALREADY_DISABLED.
	 */

    public virtual void OMdisableOutputRecovery(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMdisableOutputRecovery");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableOutputRecovery");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

            switch (oIODvInfo.OMgetIOType())
            {
                case OMTags.DEV_IO_CLIENT:
                case OMTags.DEV_IO_SERVER:
                case OMTags.DEV_IO_OUTPUT_FILE:
                    break;

                default:
                    throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableOutputRecovery");
            }

            if (!oIODvInfo.OMgetOutputRcvry())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_DISABLED, this, "OMdisableOutputRecovery");
            }

            oIODvInfo.OMsetOutputRcvry(false);
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }
    }

    /**
	 * Enable output for a device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, RCVRY_ON, DEV_NOT_IO,
	 * DEV_NOT_CNNCTR, ALREADY_ENABLED.
	 */

    public virtual void OMenableOutput(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMenableOutput");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableOutput");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

            switch (oIODvInfo.OMgetIOType())
            {
                case OMTags.DEV_IO_CLIENT:
                case OMTags.DEV_IO_SERVER:
                case OMTags.DEV_IO_OUTPUT_FILE:
                    break;

                default:
                    throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableOutput");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMenableOutput");
            }

            if (oIODvInfo.OMisOutputEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_ENABLED, this, "OMenableOutput");
            }

            oIODvInfo.OMenableOutput();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("enabled output for " + sName);
    }

    /**
	 * Disable output for a device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, RCVRY_OFF, DEV_NOT_IO,
	 * DEV_NOT_CNNCTR, ALREADY_DISABLED.
	 */

    public virtual void OMdisableOutput(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMdisableOutput");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableOutput");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

            switch (oIODvInfo.OMgetIOType())
            {
                case OMTags.DEV_IO_CLIENT:
                case OMTags.DEV_IO_SERVER:
                case OMTags.DEV_IO_OUTPUT_FILE:
                    break;

                default:
                    throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableOutput");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMdisableOutput");
            }

            if (!oIODvInfo.OMisOutputEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_DISABLED, this, "OMdisableOutput");
            }

            oIODvInfo.OMdisableOutput();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("disabled output for " + sName);
    }

    /**
	 * Enable a connector device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, ALREADY_ENABLED.
	 */

    public virtual void OMenableConnector(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMenableConnector");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_CONNECTOR)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMenableConnector");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMenableConnector");
            }

            if (oDvInfo.OMisDeviceEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_ENABLED, this, "OMenableConnector");
            }

            oDvInfo.OMenableDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("enabled connector " + sName);
    }

    /**
	 * Disables a connector device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, NOT_ENABLED.
	 */

    public virtual void OMdisableConnector(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMdisableConnector");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_CONNECTOR)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableConnector");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMdisableConnector");
            }

            if (!oDvInfo.OMisDeviceEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_DISABLED, this, "OMdisableConnector");
            }

            oDvInfo.OMdisableDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("disabled connector " + sName);
    }

    /**
	 * Disable input for a device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, ALREADY_DISABLED.
	 */

    public virtual void OMdisableInput(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMdisableInput");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableInput");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

            if (oIODvInfo.OMgetIOType() != OMTags.DEV_IO_CLIENT && oIODvInfo.OMgetIOType() != OMTags.DEV_IO_SERVER && oIODvInfo.OMgetIOType() != OMTags.DEV_IO_INPUT_FILE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableInput");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMdisableInput");
            }

            if (!oIODvInfo.OMisInputEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_DISABLED, this, "OMdisableInput");
            }

            oIODvInfo.OMdisableInput();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("disabled input for " + sName);
    }

    /**
	 * Disables a timer device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, DEV_NOT_OPEN, NOT_ENABLED.
	 */

    public virtual void OMdisableTimer(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMdisableTimer");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_TIMER)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMdisableTimer");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.DEVICE_NOT_OPEN, this, "OMdisableTimer");
            }

            if (!oDvInfo.OMisDeviceEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_DISABLED, this, "OMdisableTimer");
            }

            oDvInfo.OMdisableDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("disabled timer " + sName);
    }

    /**
	 * Invokes the termination of a timer device.
	 * @param sName The timer device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_CLOSED, ALREADY_CLOSING,
	 * MUST_DISABLE.
	 */

    public virtual void OMcloseTimer(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMcloseTimer");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_TIMER)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMcloseTimer");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSED, this, "OMcloseTimer");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSING, this, "OMcloseTimer");
            }

            if (((OMTimerDeviceInfo)oDvInfo).OMisDeviceEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.MUST_DISABLE, this, "OMcloseTimer");
            }

            ((OMTimerDeviceInfo)oDvInfo).OMcloseDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("closed timer " + sName);
    }

    /**
	 * Invokes the termination of a connector device.
	 * @param sName The connector device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_CLOSED, ALREADY_CLOSING,
	 * MUST_DISABLE.
	 */

    public virtual void OMcloseConnector(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMcloseConnector");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_CONNECTOR)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMcloseConnector");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSED, this, "OMcloseConnector");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSING, this, "OMcloseConnector");
            }

            if (((OMConnectorInfo)oDvInfo).OMgetStatus().OMisEnabled())
            {
                throw OMErrors.OMcreate(OMErrors.MUST_DISABLE, this, "OMcloseConnector");
            }

            ((OMConnectorInfo)oDvInfo).OMcloseDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("closed connector " + sName);
    }

    /**
	 * Invokes the termination of a client device.
	 * @param sName The client device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_CLOSED, ALREADY_CLOSING.
	 */

    public virtual void OMcloseClient(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMcloseClient");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMcloseClient");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSED, this, "OMcloseClient");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSING, this, "OMcloseClient");
            }

            ((OMIODeviceInfo)oDvInfo).OMcloseDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("closed client " + sName);
    }

    /**
	 * Invokes the termination of an input file device.
	 * @param sName The client device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_CLOSED, ALREADY_CLOSING.
	 */

    public virtual void OMcloseInputFile(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMcloseInputFile");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMcloseInputFile");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSED, this, "OMcloseInputFile");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSING, this, "OMcloseInputFile");
            }

            ((OMIODeviceInfo)oDvInfo).OMcloseDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("closed input file " + sName);
    }

    /**
	 * Invokes the termination of an output file device.
	 * @param sName The output file device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_CLOSED, ALREADY_CLOSING.
	 */

    public virtual void OMcloseOutputFile(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMcloseOutputFile");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMcloseOutputFile");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSED, this, "OMcloseOutputFile");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSING, this, "OMcloseOutputFile");
            }

            ((OMIODeviceInfo)oDvInfo).OMcloseDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("closed output file " + sName);
    }

    /**
	 * Invokes the termination of a server device.
	 * @param sName The server device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_CLOSED, ALREADY_CLOSING.
	 */

    public virtual void OMcloseServer(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMcloseServer");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMcloseServer");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSED, this, "OMcloseServer");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_CLOSING, this, "OMcloseServer");
            }

            ((OMIODeviceInfo)oDvInfo).OMcloseDevice();
        }
        catch (OMException oEx)
        {
            throw oEx;
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("closed server " + sName);
    }

    /**
	 * Invokes the opening of a client device.
	 * @param sName The client device name.
	 * @exception OMException with the error Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_OPENING, ALREADY_OPEN.
	 */

    public virtual void OMopenClient(String sName)
    {
        initOpenClient(sName, OMTags.IO_BLOCKING_MODE);
    }

    /**
	 * Invokes the opening of a client device in non-blocking mode.
	 * @param sName The client device name.
	 * @exception OMException with the error Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_OPENING, ALREADY_OPEN.
	 */

    public virtual void OMopenClientAsync(String sName)
    {
        initOpenClient(sName, OMTags.IO_NON_BLOCKING_MODE);
    }

    /**
	 * Invokes the opening of a client ssl device.
	 * @param sName The client device name.
	 * @exception OMException with the error Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_OPENING, ALREADY_OPEN.
	 */

    public virtual void OMopenSslClient(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMopenSslClient");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenSslClient");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPEN, this, "OMopenSslClient");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPENING, this, "OMopenSslClient");
            }

            OMSslDeviceInfo oIODvInfo = (OMSslDeviceInfo)oDvInfo;

            if (oIODvInfo.OMgetIOType() != OMTags.DEV_IO_CLIENT)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenSslClient");
            }

            new OMSslClientDevice(oIODvInfo.OMgetDeviceName(), oIODvInfo.OMgetPhysicalName(), (OMStreamCallback)oIODvInfo.OMgetCallback(), oIODvInfo.OMgetFinishOpen(), oIODvInfo.OMgetContext(), oIODvInfo.OMgetController(), oIODvInfo);
        }
        catch (OMException oEx)
        {
            throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMopenSslClient");
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("opened ssl client " + sName);
    }

    /**
	 * Invokes the opening of an input file device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_OPENING, ALREADY_OPEN.
	 * @see OMCallback#openInputFileClient
	 */

    public virtual void OMopenInputFile(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMopenInputFile");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenInputFile");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPEN, this, "OMopenInputFile");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPENING, this, "OMopenInputFile");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

            if (oIODvInfo.OMgetIOType() != OMTags.DEV_IO_INPUT_FILE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenInputFile");
            }

            new OMIOFileDevice(OMTags.FILE_INPUT, oIODvInfo.OMgetDeviceName(), oIODvInfo.OMgetPhysicalName(), (OMStreamCallback)oIODvInfo.OMgetCallback(), oIODvInfo.OMgetFinishOpen(), oIODvInfo.OMgetStartClose(), oIODvInfo.OMgetContext(), oIODvInfo.OMgetController(), oIODvInfo);
        }
        catch (OMException oEx)
        {
            throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMopenInputFile");
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("opened input file " + sName);
    }

    /**
	 * Invokes the opening of an output file device.
	 * @param sName The device name.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_OPENING, ALREADY_OPEN.
	 * @see OMCallback#openOutputFileClient
	 */

    public virtual void OMopenOutputFile(String sName)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMopenOutputFile");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenOutputFile");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPEN, this, "OMopenOutputFile");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPENING, this, "OMopenOutputFile");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

            if (oIODvInfo.OMgetIOType() != OMTags.DEV_IO_OUTPUT_FILE)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenOutputFile");
            }

            new OMIOFileDevice(OMTags.FILE_OUTPUT, oIODvInfo.OMgetDeviceName(), oIODvInfo.OMgetPhysicalName(), null, oIODvInfo.OMgetFinishOpen(), oIODvInfo.OMgetStartClose(), null, oIODvInfo.OMgetController(), oIODvInfo);
        }
        catch (OMException oEx)
        {
            throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMopenOutputFile");
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("opened output file " + sName);
    }

    /**
	 * Invokes the opening of a server device.
	 * @param sName The device name.
	 * @param oSrvrStream The server stream object. In general, it will
	 * be an IstaDataInputStream.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_OPENING, ALREADY_OPEN.
	 * @see OMCallback#openServerClient
	 */

    public virtual void OMopenServer(String sName, OMServerStream oSrvrStream)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMopenServer");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenServer");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPEN, this, "OMopenServer");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPENING, this, "OMopenServer");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

            if (oIODvInfo.OMgetIOType() != OMTags.DEV_IO_SERVER)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenServer");
            }

            new OMIOServerDevice(oIODvInfo.OMgetDeviceName(), oSrvrStream, (OMStreamCallback)oIODvInfo.OMgetCallback(), oIODvInfo.OMgetContext(), oIODvInfo.OMgetController(), oIODvInfo, oIODvInfo.OMgetPriority());
        }
        catch (OMException oEx)
        {
            throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMopenServer");
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("opened server " + sName);
    }

    /**
	 * Invokes the opening of a connector device.
	 * @param sName The connector device name.
	 * @exception OMException with the error Possible errors: NULL_PTR,
	 * NO_SUCH_DEVICE, WRONG_DEVICE_TYPE, ALREADY_OPENING, ALREADY_OPEN.
	 * @see OMCallback#openConnectorClient
	 */

    public virtual void OMopenConnector(String sName)
    {
                OMDeviceInfo oDvInfo = null;
        OMConnectorInfo oCnnctrDvInfo = null;
        OMConnectorDevice oCnnctrDev;
        OMRendezvous oRendez;

        bool bOpening = false;

        oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMopenConnector");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_CONNECTOR)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenConnector");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPEN, this, "OMopenConnector");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPENING, this, "OMopenConnector");
            }

            bOpening = true;
            oRendez = new OMRendezvous();

            oCnnctrDvInfo = (OMConnectorInfo)oDvInfo;
            oCnnctrDev = new OMConnectorDevice(oCnnctrDvInfo.OMgetDeviceName(), oCnnctrDvInfo.OMgetPhysicalName(), (OMConnectorCallback)oCnnctrDvInfo.OMgetCallback(), oCnnctrDvInfo.OMgetContext(), oCnnctrDvInfo.OMgetController(), oCnnctrDvInfo, oRendez, oCnnctrDvInfo.OMgetProtocol());

            oRendez.OMsignal(OMTags.OPEN_OPEN_SIGNAL, 0, false);

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_OPEN)
            {
                if (oCnnctrDev.PRO_oEx != null)
                {
                    throw oCnnctrDev.PRO_oEx;
                }
            }
        }
        catch (OMException oEx)
        {
            if (bOpening)
            {
                oDvInfo.OMsetState(OMTags.DEV_STATE_CLOSED);
            }

            throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMopenConnector");
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("opened connector " + sName);
    }

    /**
	 * Gets the recoverable flag.
	 * @return true if this box was started as recoverable; false otherwise.
	 */

    public virtual bool OMgetRecoverableFlag()
    {
        return PRO_bRecoverable;
    }

    /**
	 * Get the device list.
	 * @return A synchronized copy of the device list.
	 */

    public virtual IList OMgetDeviceList()
    {
        return new ArrayList(PRO_oDeviceList);
    }

    /**
	 * Get the encyclopaedia list.
	 * @return A synchronized copy of the encyclopaedia list.
	 */

    public virtual IList OMgetEncList()
    {
        return new ArrayList(PRO_oEncList);
    }

    /**
	 * Get the broadcast device list.
	 * @return The broadcast device list.
	 */

    public virtual IList OMgetBroadcastDvList()
    {
        return PRO_oBroadcastDvList;
    }

    /**
	 * Gets the name of the salvager callback object.
	 * @return The name of the salvager callback object.
	 */

    public virtual String OMgetSalvager()
    {
        return SALVAGER_CALLBACK;
    }

    /**
	 * Get an OMEnc object corresponding to a given encyclopaedia name.
	 * NULL_PTR, NO_SUCH_ENC.
	 * @param sEnc The encyclopaedia name.
	 * @return A OMPageEnc object indexed by the encyclopaedia name.
	 * @exception OMException with the error.
	 */

    public virtual OMEnc OMgetEnc(String sEnc)
    {
        OMEnc oEnc = null;

        if (sEnc == null)
        {
            throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMgetEnc");
        }

        if (!PRO_oEncMap.Contains(sEnc))
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_ENC, this, "OMgetEnc");
        }

        oEnc = (OMEnc)PRO_oEncMap[sEnc];

        return oEnc;
    }

    /**
	 * Returns a OMEnc reference corresponding to an encyclopaedia name.
	 * The errors are: NULL_PTR, NO_SUCH_ENC.
	 * @param sEnc The encyclopaedia name.
	 * @return A OMEnc object.
	 * @exception OMException with the error.
	 */

    public virtual OMEnc OMgetEncRef(String sEnc)
    {
        OMEnc oEnc = OMgetEnc(sEnc);

        oEnc.OMincRefCount();

        return oEnc;
    }

    /**
	 * Puts a reference to an encyclopaedia.
	 * @param oEnc The encyclopaedia.
	 */

    public virtual void OMputEncRef(OMEnc oEnc)
    {
        if (oEnc == null || !((Hashtable)PRO_oEncMap).ContainsValue(oEnc))
        {
            return; //this should never happen
        }

        oEnc.OMdecRefCount();

        if (oEnc.OMgetRefCount() < 0)
        {
            throw OMErrors.OMcreate(OMErrors.REF_UNDERFLOW, this, "OMputEncRef");
        }
    }

    /**
	 * Puts a reference to an encyclopaedia.
	 * @param sEnc The encyclopaedia name.
	 */

    public virtual void OMputEncRef(String sEnc)
    {
        if (sEnc == null || !PRO_oEncMap.Contains(sEnc))
        {
            return; //this should never happen
        }

        OMEnc oEnc = (OMEnc)PRO_oEncMap[sEnc];

        oEnc.OMdecRefCount();

        if (oEnc.OMgetRefCount() < 0)
        {
            throw OMErrors.OMcreate(OMErrors.REF_UNDERFLOW, this, "OMputEncRef");
        }
    }

    /**
	 * Gets an OMPageEnc objectcorresponding to a given encyclopaedia name.
	 * The errors are : NULL_PTR, NO_SUCH_ENC, WRONG_ENC_TYPE.
	 * @param sEnc The encyclopaedia name.
	 * @return A OMPageEnc object.
	 * @exception OMException with the error.
	 */

    public virtual OMPageEnc OMgetPageEnc(String sEnc)
    {
        OMEnc oEnc = OMgetEnc(sEnc);

        if (oEnc.OMgetType() != OMTags.ENC_STD_PAGE)
        {
            throw OMErrors.OMcreate(OMErrors.WRONG_ENC_TYPE, this, "OMgetPageEnc");
        }

        return (OMPageEnc)oEnc;
    }

    /**
	 * Get a OMPageEnc reference for a given encyclopaedia name.
	 * The errors are : NULL_PTR, NO_SUCH_ENC, WRONG_ENC_TYPE.
	 * @param sEnc The encyclopaedia name.
	 * @return An OMPageEnc object.
	 * @exception OMException with the error.
	 */

    public virtual OMPageEnc OMgetPageEncRef(String sEnc)
    {
        OMPageEnc oEnc = OMgetPageEnc(sEnc);

        oEnc.OMincRefCount();

        return oEnc;
    }

    /**
	 * Gets an OMLexedEnc objectcorresponding to a given encyclopaedia name.
	 * The errors are: NULL_PTR, NO_SUCH_ENC, WRONG_ENC_TYPE.
	 * @param sEnc The encyclopaedia name.
	 * @return An OMLexedEnc object. 
	 * @exception OMException with the error.
	 */

    public virtual OMLexedEnc OMgetLexedPageEnc(String sEnc)
    {
        OMEnc oEnc = OMgetEnc(sEnc);

        if (oEnc.OMgetType() != OMTags.ENC_STD_PAGE)
        {
            throw OMErrors.OMcreate(OMErrors.WRONG_ENC_TYPE, this, "OMgetLexedPageEnc");
        }

        try
        {
            return (OMLexedEnc)oEnc;
        }
        catch (InvalidCastException)
        {
            throw OMErrors.OMcreate(OMErrors.WRONG_OBJECT, this, "OMgetLexedPageEnc");
        }
    }

    /**
	 * Gets a reference to a OMLexedEnc object corresponding to a given encyclopaedia name.
	 * The errors are: NULL_PTR, NO_SUCH_ENC, WRONG_ENC_TYPE.
	 * @param sEnc The encyclopaedia name.
	 * @return An OMLexedEnc object.
	 * @exception OMException with the error.
	 */

    public virtual OMLexedEnc OMgetLexedPageEncRef(String sEnc)
    {
        OMLexedEnc oEnc = OMgetLexedPageEnc(sEnc);

        oEnc.OMincRefCount();

        return oEnc;
    }

    /**
	 * Gets a OMEnc object for a given encyclopaedia name.
	 * The errors are : NULL_PTR, NO_SUCH_ENC, WRONG_ENC_TYPE.
	 * @param sEnc The encyclopaedia name.
	 * @return An OMEnc object.
	 * @exception OMException with the error.
	 */

    public virtual OMEnc OMgetCallbackEnc(String sEnc)
    {
        OMEnc oEnc = OMgetEnc(sEnc);

        if (oEnc.OMgetType() != OMTags.ENC_CALLBACK)
        {
            throw OMErrors.OMcreate(OMErrors.WRONG_ENC_TYPE, this, "OMgetCallbackEnc");
        }

        return oEnc;
    }

    /**
	 * Gets a OMEnc reference for a given encyclopaedia name.
	 * The errors are : NULL_PTR, NO_SUCH_ENC, WRONG_ENC_TYPE.
	 * @param sEnc The encyclopaedia name.
	 * @return An OMEnc object.
	 * @exception OMException with the error.
	 */

    public virtual OMEnc OMgetCallbackEncRef(String sEnc)
    {
        OMEnc oEnc = OMgetCallbackEnc(sEnc);

        oEnc.OMincRefCount();

        return oEnc;
    }

    /**
	 * Gets the number of devices.
	 * @return The number of devices.
	 */

    public virtual int OMgetDeviceCount()
    {
        int iDvCount;

        lock (this)
        {
            iDvCount = PRO_oDeviceMap.Count;
        }

        return iDvCount;
    }

    /**
	 * Gets the number of encyclopaedias in the encyclopaedia list.
	 * @return The number of encyclopaedias.
	 */

    public virtual int OMgetEncCount()
    {
        int iEncCount;

        lock (this)
        {
            iEncCount = PRO_oEncMap.Count;
        }

        return iEncCount;
    }

    /**
	 * Returns the OMDeviceInfo reference iff the device obeys the given state and type.
	 * in a serialized manner. The device is locked in the specified state and must be unlocked
	 * with OMunlockState. The error is: WRONG_PRIMAL_STATE, NULL_PTR.
	 * @param sName The device name.
	 * @param iState The device state in OMTags (DEV_STATE_IN_ANY_STATE == don't care).
	 * @param iType The device type in OMTags (DEV_TYPE_IN_ANY_TYPE == don't care).
	 * @param bLock Lock flag: When true, the state of the device will be locked during the reading period.
	 * @return An OMDeviceInfo object that contains, among other attributes, the state of the device.
	 * @see #OMunlockState
	 * @exception OMException with the error.
	 */

    public virtual OMDeviceInfo OMgetDeviceInState(String sName, int iState, int iType, bool bLock)
    {
        OMDeviceInfo oDvInfo = null;

        if (sName == null)
        {
            throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMgetDeviceInState");
        }

        lock (PRO_oDeviceLock)
        {

            if (!PRO_oDeviceMap.Contains(sName))
            {
                return null;
            }

            oDvInfo = (OMDeviceInfo)PRO_oDeviceMap[sName];

            if (iState != OMTags.DEV_STATE_IN_ANY_STATE && oDvInfo.OMgetState() != iState)
            {
                return null;
            }

            if (iType != OMTags.DEV_TYPE_IN_ANY_TYPE && oDvInfo.OMgetType() != iType)
            {
                return null;
            }

        }

        if (bLock)
        {
            oDvInfo.OMlockState();
        }

        return oDvInfo;
    }

    /**
	 * Used by istakill to set the unique name. Used in
	 * routing.
	 * @param sUniqueName The unique name of this box.
	 * @exception OMException with the error. Possible errors: NULL_POINTER.
	 */

    public virtual void OMsetUniqueName(String sUniqueName)
    {
        if (sUniqueName == null || sUniqueName.Length == 0)
        {
            throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMsetUniqueName");
        }

        PRO_sUniqueName = sUniqueName;
    }

    /**
	 * Used by routing to get the unqiue name. The unique
	 * name specifies uniquely a camp of virtual boxes. This is
	 * usually a concatenation of box, site, and group.
	 * @return The unique name of currently running virtual box.
	 */

    public virtual string OMgetUniqueName()
    {
        return PRO_sUniqueName;
    }

    /**
		 * Gets the admin name.
	 * @return The admin name.
	 */

    public virtual string OMgetAdminName()
    {
        return PRO_sAdminName;
    }

    /**
		 * Gets the caller object.
	 * @return The caller object.
	 */

    public virtual Object OMgetCaller()
    {
        return PRO_oCaller;
    }

    /**
		 * Gets the standard output connector name.
	 * @return The standard output connector name.
	 */

    public virtual string OMgetOutputCnnctrName()
    {
        return PRO_sOutputCnnctrName;
    }

    /**
		 * Gets the time this run of istakill began.
	 * @return The start time.
	 */

    public virtual DateTime OMgetStartTime()
    {
        return PRO_oStartTime;
    }

    /**
		 * Adds an standard page encyclopaedia to this box.
	 * @param sEnc The name of the encyclopaedia.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * MHA_BE_MEM, SAME_NAME, ALREADY_EXIST.
	 */

    public virtual void OMaddPageEnc(String sEnc)
    {
        OMPageEnc oEnc;

        lock (this)
        {
            if (sEnc == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddPageEnc");
            }

            oEnc = new OMPageEnc(this, sEnc);

            if (PRO_oEncMap.Contains(sEnc))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "OMaddPageEnc");
            }

            PRO_oEncMap[sEnc] = oEnc;
            PRO_oEncList.Add(oEnc);
        }
    }

    /**
		 * Adds an lexical page encyclopaedia to this box.
	 * @param sEnc The name of the encyclopaedia.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * MHA_BE_MEM, SAME_NAME , ALREADY_EXIST.
	 */

    public virtual void OMaddLexedPageEnc(String sEnc)
    {
        OMLexedEnc oEnc;

        lock (this)
        {
            if (sEnc == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddLexedPageEnc");
            }

            oEnc = new OMLexedEnc(this, sEnc);

            oEnc.OMaddPackage("com.prideren.omne.pages");

            oEnc.OMaddPageRef("add_page_ref", "add_page_ref", "no help for now", OMTags.PAGE_REFERENCE_LEVEL, false);
            oEnc.OMaddPageRef("add_page_tbl", "add_page_tbl", "no help for now", OMTags.PAGE_REFERENCE_LEVEL, false);
            oEnc.OMaddPageRef("add_package_to_enc", "add_package_to_enc", "no help for now", OMTags.PAGE_REFERENCE_LEVEL, false);

            if (PRO_oEncMap.Contains(sEnc))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "OMaddLexedPageEnc");
            }

            PRO_oEncMap[sEnc] = oEnc;
            PRO_oEncList.Add(oEnc);
        }
    }

    /**
		 * Adds an encyclopaedia to this box.
	 * @param oEnc The encyclopaedia to be added.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * MHA_BE_MEM, SAME_NAME, ALREADY_EXIST, NO_SUCH_SITE.
	 */

    public virtual void OMaddPageEnc(OMPageEnc oEnc)
    {
        lock (this)
        {
            if (oEnc == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddPageEnc");
            }

            if (PRO_oEncMap.Contains(oEnc.OMgetName()))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "OMaddPageEnc");
            }

            PRO_oEncMap[oEnc.OMgetName()] = oEnc;
            PRO_oEncList.Add(oEnc);
        }
    }

    /**
		 * Adds an callback encyclopaedia to this box.
	 * @param sEnc The name of the encyclopaedia.
	 * @exception OMException with the error. Possible errors: MHA_BE_MEM,
	 * SAME_NAME, ALREADY_EXIST, NO_SUCH_SITE.
	 */

    public virtual void OMaddCallbackEnc(String sEnc)
    {
        OMEnc oEnc;

        lock (this)
        {
            if (sEnc == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddCallbackEnc");
            }

            oEnc = new OMEnc(sEnc, OMTags.ENC_CALLBACK);

            if (PRO_oEncMap.Contains(sEnc))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "OMaddCallbackEnc");
            }

            PRO_oEncMap[sEnc] = oEnc;
            PRO_oEncList.Add(oEnc);
        }
    }

    /**
		 * Add an encyclopaedia object to this box.
	 * @param oEnc The encyclopaedia object.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * MHA_BE_MEM, SAME_NAME, ALREADY_EXIST, NO_SUCH_SITE.
	 */

    public virtual void OMaddCallbackEnc(OMEnc oEnc)
    {
        lock (this)
        {
            if (oEnc == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMaddCallbackEnc");
            }

            if (PRO_oEncMap.Contains(oEnc.OMgetName()))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "OMaddCallbackEnc");
            }

            PRO_oEncMap[oEnc.OMgetName()] = oEnc;
            PRO_oEncList.Add(oEnc);
        }
    }

    /**
		 * Removes an encyclopaedia from the encyclopaedia list.
	 * @param sEnc The name of the encyclopaedia to remove.
	 * @return The encyclopaedia removed.
	 * @exception OMException with the error. Possible errors: NULL_PTR,
	 * NO_SUCH_ENC.
	 */

    public virtual OMEnc OMremoveEnc(String sEnc)
    {
        OMEnc oEnc, oRetEnc;

        lock (this)
        {
            oEnc = null;

            if (sEnc == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "OMremoveEnc");
            }

            if (!PRO_oEncMap.Contains(sEnc))
            {
                throw OMErrors.OMcreate(OMErrors.NO_SUCH_ENC, this, "OMremoveEnc");
            }

            oEnc = (OMEnc)PRO_oEncMap[sEnc];

            PRO_oEncMap.Remove(sEnc);
            PRO_oEncList.Remove(oEnc);

            oRetEnc = oEnc;
        }

        return oRetEnc;
    }

    /**
	 * Removes all devices and encyclopaedias and all other resources used by this box.
	 * Invoked by the finalizer.
	 */

    public virtual void OMshutdown()
    {
        OMDeviceInfo oDvInfo = null;
        IList oTempList = null;
        String sName = null;

        int iCount, iDvType;
        int i;

        lock (this)
        {
            oTempList = new ArrayList(OMgetDeviceList());

            for (iCount = 0; iCount < oTempList.Count; ++iCount)
            {
                oDvInfo = (OMDeviceInfo)oTempList[iCount];

                try
                {
                    iDvType = oDvInfo.OMgetType();

                    switch (iDvType)
                    {
                        case OMTags.DEV_TIMER:
                            extinguishTimer(oDvInfo);
                            break;

                        case OMTags.DEV_QUEUE:
                            extinguishQueue(oDvInfo);
                            break;

                        case OMTags.DEV_EXTERNAL:
                            extinguishExt(oDvInfo);
                            break;

                        case OMTags.DEV_CONNECTOR:
                            extinguishConnector(oDvInfo);
                            break;

                        case OMTags.DEV_IO:

                            switch (((OMIODeviceInfo)oDvInfo).OMgetIOType())
                            {
                                case OMTags.DEV_IO_CLIENT:
                                    extinguishClient(oDvInfo);
                                    break;

                                case OMTags.DEV_IO_SERVER:
                                    extinguishServer(oDvInfo);
                                    break;

                                case OMTags.DEV_IO_INPUT_FILE:
                                    extinguishInputFile(oDvInfo);
                                    break;

                                case OMTags.DEV_IO_OUTPUT_FILE:
                                    extinguishOutputFile(oDvInfo);
                                    break;
                            }

                            break;
                    }
                }
                catch (Exception oEx)
                {
                    OMMisc.OMlog(this + "(" + Thread.CurrentThread + ") in shutdown of device " + oDvInfo.OMgetDeviceName() + " : " +oEx.ToString());
                    
                }
            }


            logAction("removed all devices");

            oTempList = new ArrayList(OMgetEncList());

            for (i = 0; i < oTempList.Count; ++i)
            {
                try
                {
                    sName = ((OMEnc)oTempList[i]).OMgetName();
                    OMremoveEnc(sName);
                }
                catch (Exception oEx)
                {
                    OMMisc.OMlog(this + "(" + Thread.CurrentThread + ") while removing encyclopedia " + sName +" : " +oEx.ToString());
                }
            }

            logAction("removed all encyclopaedias.");

            if (OMgetRecoverableFlag() && PRO_oReaper != null)
            {
                PRO_oReaper.OMstop();
                logAction("stopped reaper");
            }

            if (PRO_oCallOut != null)
            {
                PRO_oCallOut.OMclose();
                logAction("closed event table");
            }

            OMMisc.OMcloseLog();
        }
    }

    /**
		 * Ascertains if logging is turned on.
	 * @return true if logging is turned on; otherwise, returns false.
	 */

    public virtual bool OMloggingEnabled()
    {
        return PRO_bLogAction;
    }

    /**
		 * Enables diagnostic logging.
	 */

    public virtual void OMenableLogging()
    {
        PRO_bLogAction = true;
    }

    /**
		 * Disables diagnostic logging
	 */

    public virtual void OMdisableLogging()
    {
        PRO_bLogAction = false;
    }

    /**
		 * Stores an object to be used by any one box.
	 * @param sKey The name that identifies the object and will be
	 * used to retrieve the object.
	 * @param oObj The object to store.
	 * @see #OMfetchObject
	 * @see #OMremoveObject
	 */

    public virtual void OMstoreObject(String sKey, Object oObj)
    {
        PRO_oObjectStore[sKey] = oObj;
    }

    /**
		 * Retrieves a reference to an object stored by OMstoreObject.
	 * @param sKey The key that uniquely identifies the object.
	 * @return The stored object.
	 * @see #OMstoreObject
	 * @see #OMremoveObject
	 */

    public virtual Object OMfetchObject(String sKey)
    {
        return PRO_oObjectStore[sKey];
    }

    /**
		 * Removes an object from the object store.
	 * @param oObj The key that uniquely identifies the object to remove.
	 * @see #OMstoreObject
	 * @see #OMfetchObject
	 */

    public virtual void OMremoveObject(Object oObj)
    {
        PRO_oObjectStore.Remove(oObj);
    }

    /**
		 * Returns a synchronized (thread-safe) copy of the object store.
	 * @return An IDictionary object reference
	 * of the object store.
	 */

    public virtual IDictionary OMgetObjectStore()
    {
        return new Hashtable(PRO_oObjectStore);
    }

    protected internal virtual void logAction(String sLogMsg)
    {
        if (PRO_bLogAction)
        {
            OMMisc.OMlog(sLogMsg);
        }
    }

    protected void initAddClient(String sName, String sPhysicalName, String sProxyAddr, String sRelatedDevice, String sPageEnc, String sCBEnc, String sCallback, String sFinishOpen, String sStartClose, String sEndNotify, String sSalvager, long lFrequency, Object oContext, bool bBroadcast, int iProtocol)
    {
        lock (this)
        {
            OMIODeviceInfo oDvInfo;
            OMStdStreamCB oCallBack = null;
            OMStdOpenCloseCB oFinishOpen = null;
            OMStdOpenCloseCB oStartClose = null;
            OMStdOpenCloseCB oEndNotify = null;

            if (sName == null || sCBEnc == null || sCallback == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "initAddClient");
            }

            if (lFrequency <= 0)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_OBJECT, this, "initAddClient");
            }

            if (PRO_oDeviceMap.Contains(sName))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "initAddClient");
            }

            try
            {
                oCallBack = (OMStdStreamCB)createCB(sCBEnc, sCallback, OMTags.CALLBACK_STREAM);

                if (sPageEnc != null)
                {
                    oCallBack.OMsetPageEnc(OMgetPageEncRef(sPageEnc));
                }

                if (sFinishOpen != null && sFinishOpen.Length != 0)
                {
                    oFinishOpen = (OMStdOpenCloseCB)createCB(sCBEnc, sFinishOpen, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sStartClose != null && sStartClose.Length != 0)
                {
                    oStartClose = (OMStdOpenCloseCB)createCB(sCBEnc, sStartClose, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sEndNotify != null && sEndNotify.Length != 0)
                {
                    oEndNotify = (OMStdOpenCloseCB)createCB(sCBEnc, sEndNotify, OMTags.CALLBACK_OPEN_CLOSE);
                }

                oDvInfo = new OMIODeviceInfo(sName, sPhysicalName, sProxyAddr, sRelatedDevice, bBroadcast, oCallBack, oFinishOpen, oStartClose, oEndNotify, sSalvager, oContext, OMTags.DEV_IO_CLIENT, lFrequency, sName, this, OMTags.DEFAULT_PRIORITY, iProtocol);
            }
            catch (OMException oEx)
            {
                throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "initAddClient");
            }

            try
            {
                PRO_oDeviceMap[sName] = oDvInfo;
                PRO_oDeviceList.Add(oDvInfo);

                if (bBroadcast)
                {
                    PRO_oBroadcastDvMap[sName] = sName;
                    PRO_oBroadcastDvList.Add(oDvInfo);
                }
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "initAddClient");
            }

            logAction("added client " + sName);
        }
    }

    protected internal virtual void initOpenClient(String sName, int iBlockingMode)
    {
        OMDeviceInfo oDvInfo = OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, true);

        if (oDvInfo == null)
        {
            throw OMErrors.OMcreate(OMErrors.NO_SUCH_DEVICE, this, "OMopenClient");
        }

        try
        {
            if (oDvInfo.OMgetType() != OMTags.DEV_IO)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenClient");
            }

            if (oDvInfo.OMgetState() == OMTags.DEV_STATE_OPEN)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPEN, this, "OMopenClient");
            }

            if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_OPENING, this, "OMopenClient");
            }

            OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;

            if (oIODvInfo.OMgetIOType() != OMTags.DEV_IO_CLIENT)
            {
                throw OMErrors.OMcreate(OMErrors.WRONG_DEVICE_TYPE, this, "OMopenClient");
            }

            new OMIOClientDevice(oIODvInfo.OMgetDeviceName(), oIODvInfo.OMgetPhysicalName(), oIODvInfo.OMgetProxy(), (OMStreamCallback)oIODvInfo.OMgetCallback(), oIODvInfo.OMgetFinishOpen(), oIODvInfo.OMgetContext(), oIODvInfo.OMgetController(), oIODvInfo, iBlockingMode, oIODvInfo.OMgetProtocol());
        }
        catch (OMException oEx)
        {
            throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "OMopenClient");
        }
        finally
        {
            oDvInfo.OMunlockState();
        }

        logAction("opened client " + sName);
    }

    protected void initAddServer(String sName, String sRelatedDevice, String sPageEnc, String sCBEnc, String sCallback, String sFinishOpen, String sStartClose, String sEndNotify, Object oContext, ThreadPriority iPriority, bool bBroadcast)
    {
        lock (this)
        {
            OMIODeviceInfo oDvInfo;
            OMStdStreamCB oCallBack = null;
            OMStdOpenCloseCB oFinishOpen = null;
            OMStdOpenCloseCB oStartClose = null;
            OMStdOpenCloseCB oEndNotify = null;

            if (sName == null || sCBEnc == null || sCallback == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "initAddServer");
            }

            if (PRO_oDeviceMap.Contains(sName))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "initAddServer");
            }

            try
            {
                oCallBack = (OMStdStreamCB)createCB(sCBEnc, sCallback, OMTags.CALLBACK_STREAM);

                if (sPageEnc != null)
                {
                    oCallBack.OMsetPageEnc(OMgetPageEncRef(sPageEnc));
                }

                if (sFinishOpen != null && sFinishOpen.Length != 0)
                {
                    oFinishOpen = (OMStdOpenCloseCB)createCB(sCBEnc, sFinishOpen, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sStartClose != null && sStartClose.Length != 0)
                {
                    oStartClose = (OMStdOpenCloseCB)createCB(sCBEnc, sStartClose, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sEndNotify != null && sEndNotify.Length != 0)
                {
                    oEndNotify = (OMStdOpenCloseCB)createCB(sCBEnc, sEndNotify, OMTags.CALLBACK_OPEN_CLOSE);
                }

                oDvInfo = new OMIODeviceInfo(sName, sName, null, sRelatedDevice, bBroadcast, oCallBack, oFinishOpen, oStartClose, oEndNotify, null, oContext, OMTags.DEV_IO_SERVER, 0L, null, this, iPriority, OMTags.IO_PROTOCOL_TCPNODELAY);
            }
            catch (OMException oEx)
            {
                throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "initAddServer");
            }

            try
            {
                PRO_oDeviceMap[sName] = oDvInfo;
                PRO_oDeviceList.Add(oDvInfo);

                if (bBroadcast)
                {
                    PRO_oBroadcastDvMap[sName] = sName;
                    PRO_oBroadcastDvList.Add(oDvInfo);
                }
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "initAddServer");
            }

            logAction("added server " + sName);
        }
    }

    protected void initAddConnector(String sName, String sPhysicalDevice, String sRelatedDevice, String sCBEnc, String sPageEnc, String sCnnctrCallback, String sAdminCallback, String sFinishOpen, String sStartClose, Object oContext, bool bBroadcast, int iProtocol)
    {
        lock (this)
        {
            OMConnectorInfo oDvInfo;
            OMStdCnnctrCB oCallBack = null;
            OMStdOpenCloseCB oFinishOpen = null;
            OMStdOpenCloseCB oStartClose = null;

            if (sName == null || sCBEnc == null || sCnnctrCallback == null || sAdminCallback == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "initAddConnector");
            }

            if (PRO_oDeviceMap.Contains(sName))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "initAddConnector");
            }

            try
            {
                oCallBack = (OMStdCnnctrCB)createCB(sCBEnc, sCnnctrCallback, OMTags.CALLBACK_CONNECTOR);
                oCallBack.OMsetCallbackEnc(OMgetCallbackEncRef(sCBEnc));
                oCallBack.OMsetStreamCB(sAdminCallback);

                if (sPageEnc != null)
                {
                    oCallBack.OMsetStreamEnc(sPageEnc);
                }

                if (sFinishOpen != null && sFinishOpen.Length != 0)
                {
                    oFinishOpen = (OMStdOpenCloseCB)createCB(sCBEnc, sFinishOpen, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sStartClose != null && sStartClose.Length != 0)
                {
                    oStartClose = (OMStdOpenCloseCB)createCB(sCBEnc, sStartClose, OMTags.CALLBACK_OPEN_CLOSE);
                }

                oDvInfo = new OMConnectorInfo(sName, sPhysicalDevice, sRelatedDevice, bBroadcast, (OMConnectorCallback)oCallBack, oFinishOpen, oStartClose, oContext, this, iProtocol);
            }
            catch (OMException oEx)
            {
                throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "initAddConnector");
            }

            try
            {
                PRO_oDeviceMap[sName] = oDvInfo;
                PRO_oDeviceList.Add(oDvInfo);
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "initAddConnector");
            }

            logAction("added connector " + sName);
        }
    }

    protected void initAddOutputFile(String sName, String sPhysicalName, String sRelatedDevice, String sCBEnc, String sFinishOpen, String sStartClose, bool bBroadcast)
    {
        lock (this)
        {
            OMIODeviceInfo oDvInfo;
            OMStdOpenCloseCB oFinishOpen = null;
            OMStdOpenCloseCB oStartClose = null;

            if (sName == null)
            {
                throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "initAddOutputFile");
            }

            if (PRO_oDeviceMap.Contains(sName))
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXIST, this, "initAddOutputFile");
            }

            try
            {
                if (sFinishOpen != null && sFinishOpen.Length != 0)
                {
                    oFinishOpen = (OMStdOpenCloseCB)createCB(sCBEnc, sFinishOpen, OMTags.CALLBACK_OPEN_CLOSE);
                }

                if (sStartClose != null && sStartClose.Length != 0)
                {
                    oStartClose = (OMStdOpenCloseCB)createCB(sCBEnc, sStartClose, OMTags.CALLBACK_OPEN_CLOSE);
                }

                oDvInfo = new OMIODeviceInfo(sName, sPhysicalName, null, sRelatedDevice, bBroadcast, null, oFinishOpen, oStartClose, null, null, null, OMTags.DEV_IO_OUTPUT_FILE, 0L, sName, this, OMTags.DEFAULT_PRIORITY, OMTags.IO_PROTOCOL_TCPNODELAY);
            }
            catch (OMException oEx)
            {
                throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "initAddOutputFile");
            }

            try
            {
                PRO_oDeviceMap[sName] = oDvInfo;
                PRO_oDeviceList.Add(oDvInfo);

                if (bBroadcast)
                {
                    PRO_oBroadcastDvMap[sName] = sName;
                    PRO_oBroadcastDvList.Add(oDvInfo);
                }
            }
            catch (Exception)
            {
                throw OMErrors.OMcreate(OMErrors.MHA_BE_MEM, this, "initAddOutputFile");
            }

            logAction("added output file " + sName);
        }
    }

    protected internal OMNEVerse(String sAdminName, String sDmnSrvrAddr, String sLocBrokAddr, String sLoggerAddr, String sDomainName, String sLogType, String sLogFile, String sLogDir, Object oCaller, bool bStartReaper, bool bOpenCnnctrs, bool bUseLexedEnc, bool bDeviceLogging)
    {
        initOMNEVerse(sAdminName, sDmnSrvrAddr, sLocBrokAddr, sLoggerAddr, sDomainName, sLogType, sLogFile, sLogDir, oCaller, bStartReaper, bOpenCnnctrs, bUseLexedEnc, bDeviceLogging);
    }

    protected internal virtual void initOMNEVerse(String sAdminName, String sDmnSrvrAddr, String sLocBrokAddr, String sLoggerAddr, String sDomainName, String sLogType, String sLogFile, String sLogDir, Object oCaller, bool bRecoverable, bool bOpenCnnctrs, bool bUseLexedEnc, bool bDeviceLogging)
    {
        OMPageEnc oPageEnc = null;
        OMEnc oCBCBEnc = null;

        if (!OMPrimal.PRO_bLicensed)
        {
            throw OMErrors.OMcreate(OMErrors.UNLICENSED_APPLICATION, this, "initOMNEVerse");
        }

        if (sAdminName == null || sDmnSrvrAddr == null || sLoggerAddr == null || sDomainName == null || sLocBrokAddr == null)
        {
            throw OMErrors.OMcreate(OMErrors.NULL_POINTER, this, "initOMNEVerse");
        }

        PRO_sLogTimer = "log_timer";
        PRO_sProcTimer = "process_log_timer";
        PRO_sAdminName = sAdminName;
        PRO_sOutputCnnctrName = PRO_sAdminName + "oc";

        PRO_oDeviceMap = Hashtable.Synchronized(new Hashtable());
        PRO_oBroadcastDvMap = Hashtable.Synchronized(new Hashtable());
        PRO_oEncMap = Hashtable.Synchronized(new Hashtable());

        PRO_oDeviceList = ArrayList.Synchronized(new ArrayList());
        PRO_oBroadcastDvList = ArrayList.Synchronized(new ArrayList());
        PRO_oEncList = ArrayList.Synchronized(new ArrayList());
        PRO_oObjectStore = Hashtable.Synchronized(new Hashtable());

        PRO_oStartTime = DateTime.Now;
        PRO_bRecoverable = bRecoverable;

        PRO_oCaller = oCaller;
        PRO_bOkToRun = true;
        PRO_bLogAction = bDeviceLogging;
        PRO_oDeviceLock = new Object();

        OMMisc.OMsetProcName(PRO_sAdminName);
        OMMisc.OMsetEnv("MML_DMN_SRVR_ADDR", sDmnSrvrAddr);
        OMMisc.OMsetEnv("MML_LOC_BROK_ADDR", sLocBrokAddr);
        OMMisc.OMsetEnv("MML_LOGGER_ADDR", sLoggerAddr);
        OMMisc.OMsetEnv("MML_DOMAIN_NAME", sDomainName);
        OMMisc.OMsetEnv("MML_LOG_TYPE", sLogType);

        if (sLogFile != null)
        {
            OMMisc.OMsetEnv("MML_LOG_FILE", sLogFile);
        }

        if (sLogDir != null)
        {
            OMMisc.OMsetEnv("MML_LOG_FILE_DIR", sLogDir);
        }

        OMMisc.OMsetLogger(new OMLogger());

        OMMisc.OMappendVersion("OmneVerse", "15.0.0.0 (.NET)");

        string sUniqueName;

        if ((sUniqueName = OMMisc.OMgetEnv("MML_UNIQUE_NAME")) == null)
        {
            sUniqueName = PRO_sAdminName + "@" + sDomainName;
        }

        OMsetUniqueName(sUniqueName);

        if (bRecoverable)
        {
            try
            {
                PRO_oReaper = new OMReaper(this);
            }
            catch (OMException oEx)
            {
                throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "initOMNEVerse");
            }
        }

        try
        {
            if (bUseLexedEnc)
            {
                oPageEnc = new OMLexedEnc(this, PAGES_ENC_NAME);
            }
            else
            {
                oPageEnc = new OMPageEnc(this, PAGES_ENC_NAME);
            }

            oCBCBEnc = new OMEnc(CALLBACKS_ENC_NAME, OMTags.ENC_CALLBACK);

            oPageEnc.OMaddPackage("com.prideren.omne.pages");
            oCBCBEnc.OMaddPackage("com.prideren.omne.callbacks");

            OMaddPageEnc(oPageEnc);
            OMaddCallbackEnc(oCBCBEnc);

            setHelpList(oPageEnc);
            setCallBackList(oCBCBEnc);

            if (bOpenCnnctrs)
            {
                addAdminCnnctr(PRO_sAdminName);
                addOutputCnnctr(PRO_sOutputCnnctrName);
            }

            addLogTimer(PRO_sLogTimer);
            addProcTimer(PRO_sProcTimer);

            PRO_oCallOut = new OMCallOut(true);
        }
        catch (OMException oEx)
        {
            throw OMErrors.OMappend(oEx, OMErrors.RECOVERABLE_ERROR, this, "initOMNEVerse");
        }
    }

    protected internal virtual void addLogTimer(String sName)
    {
        OMaddTimer(sName, null, LOG_TIMER_FREQUENCY, CALLBACKS_ENC_NAME, LOG_TIMER_CALLBACK, null, null, null);
        OMopenTimer(sName);
        OMenableTimer(sName);
    }

    protected internal virtual void addProcTimer(String sName)
    {
        OMaddTimer(sName, null, PROC_TIMER_FREQUENCY, CALLBACKS_ENC_NAME, PROC_TIMER_CALLBACK, null, null, null);
        OMopenTimer(sName);
        OMenableTimer(sName);
    }

    protected internal virtual void addAdminCnnctr(String sName)
    {
        OMaddConnector(sName, sName, null, CALLBACKS_ENC_NAME, PAGES_ENC_NAME, CONNECTOR_CALLBACK, ADMIN_CALLBACK, "", "", null);
        OMopenConnector(sName);
        OMenableConnector(sName);
    }

    protected internal virtual void addOutputCnnctr(String sName)
    {
        OMaddBroadcastConnector(sName, sName, null, CALLBACKS_ENC_NAME, null, CONNECTOR_CALLBACK, BROADCAST_CALLBACK, "", "", null);
        OMopenConnector(sName);
        OMenableConnector(sName);
    }

    protected OMStdCB createCB(String sEnc, String sCallback, int iType)
    {
        OMStdCB oCallback;

        OMEnc oEnc = OMgetCallbackEnc(sEnc);

        try
        {
            oCallback = (OMStdCB)oEnc.OMgetObject(sCallback);
        }
        catch (OMException oEx)
        {
            oEnc.OMincFailureMeters("no_known_object");
            throw oEx;
        }

        if (oCallback.OMgetType() != iType)
        {
            throw OMErrors.OMcreate(OMErrors.WRONG_OBJECT, this, "createCallback");
        }

        oEnc.OMincSuccessMeters(sCallback);

        oCallback.OMsetController(this);

        return oCallback;
    }

    protected internal virtual void extinguishTimer(OMDeviceInfo oDvInfo)
    {
        OMException oExc = null;
        StringBuilder oBuf = new StringBuilder();
        bool bErr = false;

        if (oDvInfo.OMisDeviceEnabled())
        {
            try
            {
                OMdisableTimer(oDvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
        {
            try
            {
                OMcloseTimer(oDvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        try
        {
            OMremoveTimer(oDvInfo.OMgetDeviceName());
        }
        catch (Exception oEx)
        {
            bErr = true;
            oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
            oBuf.Append(oExc.OMgetErrorText() + "\n\n");
        }
        if (bErr)
        {
            OMMisc.OMlog(oBuf.ToString());
        }

    }

    protected void extinguishQueue(OMDeviceInfo oDvInfo)
    {
        OMException oExc = null;
        StringBuilder oBuf = new StringBuilder();
        bool bErr = false;

        if (oDvInfo.OMisDeviceEnabled())
        {
            try
            {
                OMdisableQueue(oDvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
        {
            try
            {
                OMcloseQueue(oDvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        try
        {
            OMremoveQueue(oDvInfo.OMgetDeviceName());
        }
        catch (Exception oEx)
        {
            bErr = true;
            oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
            oBuf.Append(oExc.OMgetErrorText() + "\n\n");
        }
        if (bErr)
        {
            OMMisc.OMlog(oBuf.ToString());
        }


    }

    protected void extinguishExt(OMDeviceInfo oDvInfo)
    {
        OMException oExc = null;
        StringBuilder oBuf = new StringBuilder();
        bool bErr = false;

        if (oDvInfo.OMisDeviceEnabled())
        {
            try
            {
                OMdisableExt(oDvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
        {
            try
            {
                OMcloseExt(oDvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        try
        {
            OMremoveExt(oDvInfo.OMgetDeviceName());
        }
        catch (Exception oEx)
        {
            bErr = true;
            oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
            oBuf.Append(oExc.OMgetErrorText() + "\n\n");
        }
        if (bErr)
        {
            OMMisc.OMlog(oBuf.ToString());
        }

    }

    protected internal virtual void extinguishConnector(OMDeviceInfo oDvInfo)
    {
        OMException oExc = null;
        StringBuilder oBuf = new StringBuilder();
        bool bErr = false;

        if (oDvInfo.OMisDeviceEnabled())
        {
            try
            {
                OMdisableConnector(oDvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
        {
            try
            {
                OMcloseConnector(oDvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        try
        {
            OMremoveConnector(oDvInfo.OMgetDeviceName());
        }
        catch (Exception oEx)
        {
            bErr = true;
            oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
            oBuf.Append(oExc.OMgetErrorText() + "\n\n");
        }
        if (bErr)
        {
            OMMisc.OMlog(oBuf.ToString());
        }

    }

    protected internal virtual void extinguishClient(OMDeviceInfo oDvInfo)
    {
        OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;
        OMException oExc = null;
        StringBuilder oBuf = new StringBuilder();
        bool bErr = false;

        if (oIODvInfo.OMisInputEnabled())
        {
            try
            {
                OMdisableInput(oIODvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        if (oIODvInfo.OMisOutputEnabled())
        {
            try
            {
                OMdisableOutput(oIODvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
        {
            try
            {
                OMcloseClient(oIODvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        try
        {
            OMremoveClient(oIODvInfo.OMgetDeviceName());
        }
        catch (Exception oEx)
        {
            bErr = true;
            oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
            oBuf.Append(oExc.OMgetErrorText() + "\n\n");
        }

        if (bErr)
        {
            OMMisc.OMlog(oBuf.ToString());
        }
    }

    protected internal virtual void extinguishServer(OMDeviceInfo oDvInfo)
    {
        OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;
        OMException oExc = null;
        StringBuilder oBuf = new StringBuilder();
        bool bErr = false;

        if (oIODvInfo.OMisInputEnabled())
        {
            try
            {
                OMdisableInput(oIODvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        if (oIODvInfo.OMisOutputEnabled())
        {
            try
            {
                OMdisableOutput(oIODvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
        {
            try
            {
                OMcloseServer(oIODvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        try
        {
            OMremoveServer(oIODvInfo.OMgetDeviceName());
        }
        catch (Exception oEx)
        {
            bErr = true;
            oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
            oBuf.Append(oExc.OMgetErrorText() + "\n\n");
        }

        if (bErr)
        {
            OMMisc.OMlog(oBuf.ToString());
        }
    }

    protected internal virtual void extinguishInputFile(OMDeviceInfo oDvInfo)
    {
        OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;
        OMException oExc = null;
        StringBuilder oBuf = new StringBuilder();
        bool bErr = false;

        if (oIODvInfo.OMisInputEnabled())
        {
            try
            {
                OMdisableInput(oIODvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
        {
            try
            {
                OMcloseInputFile(oIODvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        try
        {
            OMremoveInputFile(oIODvInfo.OMgetDeviceName());
        }
        catch (Exception oEx)
        {
            bErr = true;
            oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
            oBuf.Append(oExc.OMgetErrorText() + "\n\n");
        }

        if (bErr)
        {
            OMMisc.OMlog(oBuf.ToString());
        }
    }

    protected internal virtual void extinguishOutputFile(OMDeviceInfo oDvInfo)
    {
        OMIODeviceInfo oIODvInfo = (OMIODeviceInfo)oDvInfo;
        OMException oExc = null;
        StringBuilder oBuf = new StringBuilder();
        bool bErr = false;

        if (oIODvInfo.OMisOutputEnabled())
        {
            try
            {
                OMdisableOutput(oIODvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        if (oDvInfo.OMgetState() != OMTags.DEV_STATE_CLOSED)
        {
            try
            {
                OMcloseOutputFile(oIODvInfo.OMgetDeviceName());
            }
            catch (Exception oEx)
            {
                bErr = true;
                oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
                oBuf.Append(oExc.OMgetErrorText() + "\n\n");
            }
        }

        try
        {
            OMremoveOutputFile(oIODvInfo.OMgetDeviceName());
        }
        catch (Exception oEx)
        {
            bErr = true;
            oExc = new OMException(OMErrors.OM_JAVA_ERROR, oEx.ToString());
            oBuf.Append(oExc.OMgetErrorText() + "\n\n");
        }

        if (bErr)
        {
            OMMisc.OMlog(oBuf.ToString());
        }

    }

    protected internal virtual void notifyClient(OMIODeviceInfo oIODvInfo)
    {
        OMIODevice oIODev = null;

        try
        {
            oIODev = oIODvInfo.OMgetIODevice();

            if (!oIODev.getCloseFlag())
            {
                if (oIODvInfo.OMisInputHandler() || oIODvInfo.OMisOutputHandler())
                {
                    oIODev.setCloseFlag();

                    if (oIODev.OMgetInputStatus().OMisEnabled())
                    {
                        oIODvInfo.OMsetInputRcvry(true);
                    }
                    else
                    {
                        oIODvInfo.OMsetInputRcvry(false);
                    }

                    if (oIODev.OMgetOutputStatus().OMisEnabled())
                    {
                        oIODvInfo.OMsetOutputRcvry(true);
                    }
                    else
                    {
                        oIODvInfo.OMsetOutputRcvry(false);
                    }
                }
            }
        }
        catch (OMException ) { }
    }

    protected internal virtual void setHelpList(OMEnc oEnc)
    {
        oEnc.OMaddPageRef("add_callback_enc");
        oEnc.OMaddPageRef("add_device");
        oEnc.OMaddPageRef("add_enc");
        oEnc.OMaddPageRef("add_lexed_page_enc");
        oEnc.OMaddPageRef("add_package_to_enc");
        oEnc.OMaddPageRef("add_page_enc");
        oEnc.OMaddPageRef("add_page_ref");
        oEnc.OMaddPageRef("add_page_tbl");
        oEnc.OMaddPageRef("change_timer_frequency");
        oEnc.OMaddPageRef("close_device");
        oEnc.OMaddPageRef("collect");
        oEnc.OMaddPageRef("delete_request");
        oEnc.OMaddPageRef("destroy_device");
        oEnc.OMaddPageRef("disable_connector");
        oEnc.OMaddPageRef("disable_external");
        oEnc.OMaddPageRef("disable_input");
        oEnc.OMaddPageRef("disable_input_recovery");
        oEnc.OMaddPageRef("disable_output");
        oEnc.OMaddPageRef("disable_output_recovery");
        oEnc.OMaddPageRef("disable_queue");
        oEnc.OMaddPageRef("disable_timer");
        oEnc.OMaddPageRef("display_buffer_info");
        oEnc.OMaddPageRef("display_callback_list");
        oEnc.OMaddPageRef("display_device_callbacks");
        oEnc.OMaddPageRef("display_device_counts");
        oEnc.OMaddPageRef("display_device_info");
        oEnc.OMaddPageRef("display_device_meters");
        oEnc.OMaddPageRef("display_enc_page_info");
        oEnc.OMaddPageRef("display_enc_page_meters");
        oEnc.OMaddPageRef("display_env");
        oEnc.OMaddPageRef("display_events");
        oEnc.OMaddPageRef("display_expiration_date");
        oEnc.OMaddPageRef("display_external_info");
        oEnc.OMaddPageRef("display_log_info");
        oEnc.OMaddPageRef("display_io_info");
        oEnc.OMaddPageRef("display_io_meters");
        oEnc.OMaddPageRef("display_object_store");
        oEnc.OMaddPageRef("display_memory_info");
        oEnc.OMaddPageRef("display_peer_info");
        oEnc.OMaddPageRef("display_process_info");
        oEnc.OMaddPageRef("display_queue_info");
        oEnc.OMaddPageRef("display_requests");
        oEnc.OMaddPageRef("display_timer_info");
        oEnc.OMaddPageRef("display_version_info");
        oEnc.OMaddPageRef("enable_connector");
        oEnc.OMaddPageRef("enable_external");
        oEnc.OMaddPageRef("enable_input");
        oEnc.OMaddPageRef("enable_input_recovery");
        oEnc.OMaddPageRef("enable_output");
        oEnc.OMaddPageRef("enable_output_recovery");
        oEnc.OMaddPageRef("enable_queue");
        oEnc.OMaddPageRef("enable_timer");
        oEnc.OMaddPageRef("finalize");
        oEnc.OMaddPageRef("flush_cache");
        oEnc.OMaddPageRef("help");
        oEnc.OMaddPageRef("insert_into_broadcast_list");
        oEnc.OMaddPageRef("list_broadcast_devices");
        oEnc.OMaddPageRef("list_devices");
        oEnc.OMaddPageRef("list_enc");
        oEnc.OMaddPageRef("list_threads");
        oEnc.OMaddPageRef("open_async_client");
        oEnc.OMaddPageRef("open_device");
        oEnc.OMaddPageRef("remove_device");
        oEnc.OMaddPageRef("remove_enc");
        oEnc.OMaddPageRef("remove_from_broadcast_list");
        oEnc.OMaddPageRef("remove_package_from_enc");
        oEnc.OMaddPageRef("remove_page_ref");
        oEnc.OMaddPageRef("reopen_log");
        oEnc.OMaddPageRef("reset_device_meters");
        oEnc.OMaddPageRef("reset_io_meters");
        oEnc.OMaddPageRef("send_broadcast_data");
        oEnc.OMaddPageRef("send_device_data");
        oEnc.OMaddPageRef("queue_data");
        oEnc.OMaddPageRef("set_device_aka");
        oEnc.OMaddPageRef("set_device_category");
        oEnc.OMaddPageRef("set_device_enc");
        oEnc.OMaddPageRef("set_device_related_name");
        oEnc.OMaddPageRef("set_env");
        oEnc.OMaddPageRef("set_group_name");
        oEnc.OMaddPageRef("set_unique_name");
        oEnc.OMaddPageRef("set_synch_timeout");
        oEnc.OMaddPageRef("shutdown");
        oEnc.OMaddPageRef("toggle_cacheable");
        oEnc.OMaddPageRef("toggle_logging");
        oEnc.OMaddPageRef("toggle_recovery");
        oEnc.OMaddPageRef("unset_device_aka");
        oEnc.OMaddPageRef("unset_device_category");
        oEnc.OMaddPageRef("unset_device_enc");
        oEnc.OMaddPageRef("unset_device_related_name");
        oEnc.OMaddPageRef("unset_env");
        oEnc.OMaddPageRef("unset_group_name");
    }

    protected void setCallBackList(OMEnc oEnc)
    {
        oEnc.OMaddPageRef("broadcast_stream_callback");
        oEnc.OMaddPageRef("call_collector_callback");
        oEnc.OMaddPageRef(CONNECTOR_CALLBACK);
        oEnc.OMaddPageRef("delay_callback");
        oEnc.OMaddPageRef("busy_callback");
        oEnc.OMaddPageRef("dump_stream_callback");
        oEnc.OMaddPageRef("dump_nm_callback");
        oEnc.OMaddPageRef("finish_open_client_callback");
        oEnc.OMaddPageRef("open_close_error_callback");
        oEnc.OMaddPageRef("finish_open_fail_callback");
        oEnc.OMaddPageRef(LOG_TIMER_CALLBACK);
        oEnc.OMaddPageRef(PROC_TIMER_CALLBACK);
        oEnc.OMaddPageRef("null_pointer_callback");
        oEnc.OMaddPageRef("null_stream_callback");
        oEnc.OMaddPageRef("parse_and_redirect_callback");
        oEnc.OMaddPageRef("print_timer_callback");
        oEnc.OMaddPageRef("redirect_queue_callback");
        oEnc.OMaddPageRef("redirect_stream_callback");
        oEnc.OMaddPageRef("request_handler_callback");
        oEnc.OMaddPageRef(SALVAGER_CALLBACK);
        oEnc.OMaddPageRef(BROADCAST_CALLBACK);
        oEnc.OMaddPageRef("silent_nm_callback");
        oEnc.OMaddPageRef(ADMIN_CALLBACK);
        oEnc.OMaddPageRef("standard_admin_nm_callback");
        oEnc.OMaddPageRef("start_close_client_callback");
        oEnc.OMaddPageRef("tell_tale_callback");
        oEnc.OMaddPageRef("exception_timer_callback");
        oEnc.OMaddPageRef("exception_stream_callback");
        oEnc.OMaddPageRef("exception_nm_callback");
        oEnc.OMaddPageRef("status_callback");
    }

    ~OMNEVerse()
    {
        if (PRO_oDeviceList != null)
        {
            OMshutdown();
        }
    }
}
}
