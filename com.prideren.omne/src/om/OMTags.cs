/*
 * Shared constants for the library, collected in one class. They cover option tags, defaults,
 * thread priorities, two-byte handshake sequences, time format codes, setting names and device
 * type strings. Much of the class re-exports values from OMDeviceInfo, OMIODeviceInfo, OMStatus,
 * OMEnc, OMFieldIds and OMErrors under further names, so some values appear under more than one
 * name.
 */
using System;
using System.Threading;
namespace com.prideren.omne.om
{
    /// <summary>
    /// The class is not static, but every member is a constant or a static field, so no instance is
    /// needed.
    /// </summary>
    public class OMTags
    {
        // Public Constants
        public const int INPUT_TAG = 0x0001;
        public const int OUTPUT_TAG = 0x0002;
        /// <summary>
        /// IN_OUT_TAG is INPUT_TAG and OUTPUT_TAG combined bitwise: 0x1 | 0x2 = 0x3.
        /// </summary>
        public const int IN_OUT_TAG = 0x0003;

        /// <summary>
        /// 0x5 shares the 0x1 bit with INPUT_TAG, so a test of that bit alone cannot tell the two
        /// apart.
        /// </summary>
        public const int DO_NOT_COPY = 0x0005;

        /// <summary>
        /// Codes 6 to 18 follow the tag values without overlap; several are re-exported further
        /// down under IO_ names.
        /// </summary>
        public const int AUTHENTICATE = 6;
        public const int AUTHENTICATE_BY_NAME = 7;
        public const int AUTHENTICATE_BY_NAME_OR_ADDR = 8;
        public const int DO_NOT_AUTHENTICATE = 9;
        public const int BLOCKING = 10;
        public const int NON_BLOCKING = 11;
        public const int LOG_FILE_TYPE = 12;
        public const int LOG_NET_TYPE = 13;
        public const int RAW_TYPE = 14;
        public const int OMNM_TYPE = 15;
        public const int ENCODED_TYPE = 16;
        public const int OS_PROTOCOL = 17;
        public const int HTTP_TNL_PROTOCOL = 18;

        /// <summary>
        /// Written as 30 * 1000, which the compiler folds to 30000.
        /// </summary>
        public const int LOCK_WAIT_TIME = 30 * 1000;
        public const int DEFAULT_BUFFER_SIZE = 8192;
        /// <summary>
        /// OMSubscriptions sizes its field table as this plus one, so every field id from 0 to
        /// 65535 has a slot.
        /// </summary>
        public const int OMNM_DELETED_FIELD = 65535;
        public const int PRINT_RADIX = 6;

        /// <summary>
        /// The cycle count is an int, while the delay and timeout are doubles.
        /// </summary>
        public const int DEFAULT_CONNECT_CYCLES = 3;
        public const double DEFAULT_CYCLE_DELAY = 1d;
        public const double DEFAULT_READ_TIMEOUT = 4d;
        public const String PACKAGE_PREFIX = "com.prideren.omne";

        /// <summary>
        /// These are static fields, not const or readonly, so any code can reassign them at run
        /// time.
        /// </summary>
        public static System.Threading.ThreadPriority REAPER_PRIORITY = System.Threading.ThreadPriority.Highest;
        public static System.Threading.ThreadPriority CONNECTOR_PRIORITY = System.Threading.ThreadPriority.Highest;
        public static System.Threading.ThreadPriority CALLOUT_PRIORITY = System.Threading.ThreadPriority.Highest;
        public static System.Threading.ThreadPriority ADMIN_PRIORITY = System.Threading.ThreadPriority.AboveNormal;
        public static System.Threading.ThreadPriority SERVER_PRIORITY = System.Threading.ThreadPriority.Normal;
        public static System.Threading.ThreadPriority DEFAULT_PRIORITY = System.Threading.ThreadPriority.BelowNormal;

        /// <summary>
        /// Two-byte arrays built from character casts. Neither the fields nor the arrays are
        /// read-only, so any holder can change the shared bytes.
        /// </summary>
        public static byte[] AUTH_REQUEST = new byte[]{(byte) ('R'), (byte) ('U')};
        public static byte[] AUTH_REPLY_YES = new byte[]{(byte) ('I'), (byte) ('M')};
        public static byte[] AUTH_REPLY_NO = new byte[]{(byte) ('N'), (byte) ('O')};

        /// <summary>
        /// The digits in these names are part of the literal, not taken from VERSION_NUMBER, so
        /// changing one leaves the others as they are. The fields are not const and can be
        /// reassigned.
        /// </summary>
        public static String DEFAULT_PROC_NAME = "OmneVerse.NET15.0.0.0_Proc";
        public static String DEFAULT_USER_NAME = "OmneVerse.NET15.0.0.0_User";

        /// <summary>
        /// Time format codes run from 1 to 9 with no gaps.
        /// </summary>
        public const int FMT_TIME_CCYYMMDD_DISPLAY = 1;
        public const int FMT_TIME_CCYYMMDD = 2;
        public const int FMT_TIME_HHMMSS_DISPLAY = 3;
        public const int FMT_TIME_HHMMSS = 4;
        public const int FMT_TIME_CCYYMMDD_GMT = 5;
        public const int FMT_TIME_HHMMSS_GMT = 6;
        public const int FMT_TIME_SECONDS_SINCE_BOE = 7;
        public const int FMT_TIME_FULL_DATE = 8;
        public const int FMT_TIME_FULL_DATE_GMT = 9;

        /// <summary>
        /// Setting names all start with MML_. A constant's text need not match its name:
        /// CNNCT_CYCLES holds "MML_LIC_CONNECT_CYCLES".
        /// </summary>
        public const String LIC_SRVR_ADDR = "MML_LIC_SRVR_ADDR";
        public const String DMN_SRVR_ADDR = "MML_DMN_SRVR_ADDR";
        public const String LOC_BROK_ADDR = "MML_LOC_BROK_ADDR";
        public const String LOGGER_ADDR = "MML_LOGGER_ADDR";
        public const String DOMAIN_NAME = "MML_DOMAIN_NAME";
        public const String UNIQUE_NAME = "MML_UNIQUE_NAME";
        public const String LOG_TYPE = "MML_LOG_TYPE";
        public const String LOG_FILE = "MML_LOG_FILE";
        public const String LOG_FILE_DIR = "MML_LOG_FILE_DIR";
        public const String CNNCT_CYCLES = "MML_LIC_CONNECT_CYCLES";
        public const String CYCLE_DELAY = "MML_LIC_CYCLE_DELAY";
        public const String READ_TIMEOUT = "MML_LIC_READ_TIMEOUT";
        public const String INPUT_BUFFER_SIZE = "MML_INIT_INBUF_SIZE";
        public const String OUTPUT_BUFFER_SIZE = "MML_INIT_OUTBUF_SIZE";
        public const String REP_PROXY_ADDR = "MML_REP_PROXY_ADDR";

        /// <summary>
        /// Kept separately from the digits written into DEFAULT_PROC_NAME and DEFAULT_USER_NAME.
        /// </summary>
        public const String VERSION_NUMBER = "15.0.0.0";

        /// <summary>
        /// The default process id is the string "-1", not an int.
        /// </summary>
        public const String DEFAULT_PROC_ID = "-1";
        public const String DEFAULT_PROCESS_CATEGORY = "OmneVerse.NET";
        public const String DEF_PAGES_ENC = "pages_encyclopaedia";
        public const String DEFAULT_LANGUAGE = "english";
        public const String NO_LANGUAGE = "no_known_language";
        public const String NO_KNOWN_OBJECT = "no_known_object";

        /// <summary>
        /// These lower-case texts are independent literals; nothing here ties them to the numeric
        /// DEV_ codes below.
        /// </summary>
        public const String LOG_FILE_TYPE_STRING = "log_file";
        public const String LOG_NET_TYPE_STRING = "log_net";// Hide from end users
        public const String TIMER_STRING = "timer";// Hide from end users
        public const String QUEUE_STRING = "queue";// Hide from end users
        public const String EXT_STRING = "external"; // Hide from end users
        public const String CONNECTOR_STRING = "connector";// Hide from end users
        public const String BROADCAST_CONNECTOR_STRING = "broadcast_connector";// Hide from end users
        public const String IO_STRING = "io"; // Hide from end users
        public const String CLIENT_STRING = "client"; // Hide from end users
        public const String SERVER_STRING = "server"; // Hide from end users
        public const String INPUT_FILE_STRING = "input_file"; // Hide from end users
        public const String OUTPUT_FILE_STRING = "output_file"; // Hide from end users
        public const String BROADCAST_CLIENT_STRING = "broadcast_client"; // Hide from end users
        public const String BROADCAST_SERVER_STRING = "broadcast_server"; // Hide from end users
        public const String BROADCAST_OUTPUT_FILE_STRING = "broadcast_output_file"; // Hide from end users

        // Device types (OMDeviceInfo) and IO sub-types (OMIODeviceInfo)
        public const int DEV_TIMER = OMDeviceInfo.TIMER_DEVICE;
        /// <summary>
        /// Values come from OMDeviceInfo and OMIODeviceInfo. C# copies const values into each
        /// compiled referencing assembly, so such an assembly keeps the old values until it is
        /// rebuilt.
        /// </summary>
        public const int DEV_IO = OMDeviceInfo.IO_DEVICE;
        public const int DEV_CONNECTOR = OMDeviceInfo.CONNECTOR_DEVICE;
        public const int DEV_QUEUE = OMDeviceInfo.QUEUE_DEVICE;
        public const int DEV_EXTERNAL = OMDeviceInfo.EXT_DEVICE;
        public const int DEV_TYPE_IN_ANY_TYPE = OMDeviceInfo.ANY_DEVICE;
        public const int DEV_IO_CLIENT = OMIODeviceInfo.CLIENT_TYPE;
        public const int DEV_IO_SERVER = OMIODeviceInfo.SERVER_TYPE;
        public const int DEV_IO_INPUT_FILE = OMIODeviceInfo.INPUT_FILE_TYPE;
        public const int DEV_IO_OUTPUT_FILE = OMIODeviceInfo.OUTPUT_FILE_TYPE;

        // Device states (OMStatus). Enabled is a flag, not a state: ENABLED is the
        // finish-open state (I/O enabled for the finish-open callback), ENABLE_CLOSING
        // the start-close state (output enabled for the start-close callback).
        public const int DEV_STATE_CLOSED = OMStatus.DEVICE_CLOSED;
        /// <summary>
        /// Both "enabled" names refer to in-progress states of OMStatus rather than to separate
        /// enabled states.
        /// </summary>
        public const int DEV_STATE_ENABLED = OMStatus.DEVICE_FINISH_OPEN_IN_PROGRESS;
        public const int DEV_STATE_OPEN = OMStatus.DEVICE_OPEN;
        /// <summary>
        /// DEV_STATE_DISABLED equals DEV_STATE_OPEN, so the two cannot be told apart at run time
        /// and cannot both be case labels in one switch.
        /// </summary>
        public const int DEV_STATE_DISABLED = OMStatus.DEVICE_OPEN;
        public const int DEV_STATE_ENABLE_CLOSING = OMStatus.DEVICE_START_CLOSE_IN_PROGRESS;
        public const int DEV_STATE_CLOSING = OMStatus.DEVICE_CLOSE_IN_PROGRESS;
        public const int DEV_STATE_IN_ANY_STATE = OMStatus.DEVICE_STATE_ANY;

        // connector_callback: looks the connector up in any state, then wants it open
        public const int MASK_CONNECTOR = OMStatus.DEVICE_STATE_ANY;
        /// <summary>
        /// Same value as DEV_STATE_OPEN and DEV_STATE_DISABLED.
        /// </summary>
        public const int STATE_OPENSERVERNEW = OMStatus.DEVICE_OPEN;

        // Callback types (OMStdCB.OMgetType)
        public const int TIMER_CALLBACK = 1;
        public const int STREAM_CALLBACK = 2;
        public const int CONNECTOR_CALLBACK = 3;
        public const int NM_CALLBACK = 4;
        public const int OPENCLOSE_CALLBACK = 5;
        /// <summary>
        /// The CALLBACK_ names repeat the values of the _CALLBACK names above; NM_CALLBACK, 4, has
        /// no such alias.
        /// </summary>
        public const int CALLBACK_TIMER = TIMER_CALLBACK;
        public const int CALLBACK_STREAM = STREAM_CALLBACK;
        public const int CALLBACK_CONNECTOR = CONNECTOR_CALLBACK;
        public const int CALLBACK_OPEN_CLOSE = OPENCLOSE_CALLBACK;

        // Encyclopaedia types (OMEnc)
        public const int ENC_CALLBACK = OMEnc.CALLBACK_TYPE;
        /// <summary>
        /// Re-exports OMEnc's type codes so callers can use them through OMTags.
        /// </summary>
        public const int ENC_STD_PAGE = OMEnc.PAGE_TYPE;

        // Protocol of the plain stream
        public const int IO_PROTOCOL_TCPNODELAY = OS_PROTOCOL;
        /// <summary>
        /// IO_PROTOCOL_TCPNODELAY is 17, the two blocking modes are 10 and 11, and FILE_INPUT and
        /// FILE_OUTPUT are 1 and 2, all reusing codes above.
        /// </summary>
        public const int IO_BLOCKING_MODE = BLOCKING;
        public const int IO_NON_BLOCKING_MODE = NON_BLOCKING;
        public const int FILE_INPUT = INPUT_TAG;
        public const int FILE_OUTPUT = OUTPUT_TAG;

        /// <summary>Semaphore value a device thread reaches when its open is done (OMRendezvous).</summary>
        public const int OPEN_OPEN_SIGNAL = 1;
        /// <summary>Permission level of the built-in page references (OMLexedEnc 0-16).</summary>
        public const int PAGE_REFERENCE_LEVEL = 0;
        /// <summary>Field read by the exception callbacks ("kill").</summary>
        public const int OM_CLS_INDEX = OMFieldIds.MNM_INDEX_FIELD;

        // Error codes (OMErrors)
        public const int m_BadParamsMsg = OMErrors.BAD_INPUT_ERROR;
        /// <summary>
        /// Despite the Msg names, these hold integer error codes from OMErrors, not message text.
        /// OMSubscriptions.OMadd raises the duplicate code for an existing field set in unique
        /// mode.
        /// </summary>
        public const int m_DuplicateObjectMsg = OMErrors.ALREADY_EXISTS_ERROR;
        public const int m_FatalIOErrorMsg = OMErrors.IO_ERROR;
        public const int m_InvalidMessageMsg = OMErrors.BAD_RESPONSE_ERROR;
        public const int m_MessageTooLargeMsg = OMErrors.MSG_TOO_BIG_ERROR;
        /// <summary>
        /// The code OMSubscriptions raises when a field array or message argument is null.
        /// </summary>
        public const int m_NullObjectMsg = OMErrors.NO_HANDLE_ERROR;
        /// <summary>
        /// The code OMSubscriptions.OMremove raises when no subscription has the given fields.
        /// </summary>
        public const int m_ReceivedTooLittleMsg = OMErrors.NO_DATA_ERROR;
    }
}
