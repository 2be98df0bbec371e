using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
    // Holders used only by the pages. Kept out of com.prideren.omne.om, where VB
    // (case-insensitive) would take OM for the namespace om (001 writes om.OMNM)
    // and OMFIELD, OMENC, OMDEVICE for OMField, OMEnc, OMDevice.

    /// <summary>
    /// Field ids, device types and states, IO types, error codes and time formats of the pages.
    /// </summary>
    public class OM
    {
        public const int MNM_DEVICE_NAME = OMFieldIds.MNM_DEVICE_NAME;
        public const int MNM_DEVICE_AKA = OMFieldIds.MNM_DEVICE_AKA;
        public const int MNM_DEVICE_CATEGORY = OMFieldIds.MNM_DEVICE_CATEGORY;
        public const int MNM_GROUP_NAME = OMFieldIds.MNM_GROUP_NAME;
        public const int MNM_CONSOLE_DATA = OMFieldIds.MNM_TEXT;

        public const int DT_TIMER = OMDeviceInfo.TIMER_DEVICE;
        public const int DT_IO = OMDeviceInfo.IO_DEVICE;
        public const int DT_CONNECTOR = OMDeviceInfo.CONNECTOR_DEVICE;
        public const int DT_QUEUE = OMDeviceInfo.QUEUE_DEVICE;
        public const int DT_UNKNOWN = OMDeviceInfo.ANY_DEVICE;

        public const int DS_NOT_INITIALIZED = OMStatus.DEVICE_CLOSED;
        public const int DS_RUNNING = OMStatus.DEVICE_OPEN;
        public const int DS_UNKNOWN = OMStatus.DEVICE_STATE_ANY;

        public const int IO_CLIENT_SOCKET = OMIODeviceInfo.CLIENT_TYPE;
        public const int IO_SERVER_SOCKET = OMIODeviceInfo.SERVER_TYPE;
        public const int IO_INPUT_FILE = OMIODeviceInfo.INPUT_FILE_TYPE;
        public const int IO_OUTPUT_FILE = OMIODeviceInfo.OUTPUT_FILE_TYPE;

        public const int EX_BAD_ARGS = OMErrors.BAD_INPUT_ERROR;
        public const int EX_BAD_DEVICE_TYPE = OMErrors.BAD_INPUT_ERROR;
        public const int EX_EXECUTION_ERROR = OMErrors.RUNTIME_ERROR;

        public const int NM_FMT_DATE = OMTags.FMT_TIME_CCYYMMDD_DISPLAY;
        public const int NM_FMT_TIME = OMTags.FMT_TIME_HHMMSS_DISPLAY;
    }

    /// <summary>Field ids read and written by the pages (OMFieldIds); ALPHA_DATA is the reply text.</summary>
    public class OMFIELD
    {
        public const int DEVICE_NAME = OMFieldIds.MNM_DEVICE_NAME;
        public const int DEVNAME_AKA = OMFieldIds.MNM_DEVICE_AKA;
        public const int CATEGORY = OMFieldIds.MNM_DEVICE_CATEGORY;
        public const int GROUP_NAME = OMFieldIds.MNM_GROUP_NAME;
        public const int ENC_NAME = OMFieldIds.MNM_ENC_NAME;
        public const int ENV_VAR = OMFieldIds.MNM_ENVIRONMENT_VARIABLE;
        public const int ALPHA_DATA = OMFieldIds.MNM_TEXT;
    }

    /// <summary>Encyclopaedia types (OMEnc).</summary>
    public class OMENC
    {
        public const int page_enc = OMEnc.PAGE_TYPE;
        public const int callback_enc = OMEnc.CALLBACK_TYPE;
    }

    /// <summary>
    /// Device types (OMDeviceInfo) and the states (OMStatus) in which a device has
    /// no stream yet: closed, or opening.
    /// </summary>
    public class OMDEVICE
    {
        public const int io_info = OMDeviceInfo.IO_DEVICE;
        public const int connector_info = OMDeviceInfo.CONNECTOR_DEVICE;
        public const int external_info = OMDeviceInfo.EXT_DEVICE;
        public const int unregistered_state = OMStatus.DEVICE_CLOSED;
        public const int disabled_state = OMStatus.DEVICE_OPEN_IN_PROGRESS;
    }
}
