namespace com.prideren.omne.om
{
    /// <summary>Device types (OMDeviceInfo).</summary>
    public class OMDeviceTypes
    {
        public const int OM_DEVTYPE_TIMER = OMDeviceInfo.TIMER_DEVICE;
        public const int OM_DEVTYPE_IO = OMDeviceInfo.IO_DEVICE;
        public const int OM_DEVTYPE_CONNECT = OMDeviceInfo.CONNECTOR_DEVICE;
        public const int OM_DEVTYPE_QUEUE = OMDeviceInfo.QUEUE_DEVICE;
        public const int OM_DEVTYPE_EXTERNAL = OMDeviceInfo.EXT_DEVICE;
    }

    /// <summary>Device states (OMStatus).</summary>
    public class OMDeviceStates
    {
        public const int OM_DEVSTATE_CLOSED = OMStatus.DEVICE_CLOSED;
        public const int OM_DEVSTATE_OPENPENDING = OMStatus.DEVICE_OPEN_IN_PROGRESS;
        public const int OM_DEVSTATE_FINISHOPENING = OMStatus.DEVICE_FINISH_OPEN_IN_PROGRESS;
        public const int OM_DEVSTATE_OPEN = OMStatus.DEVICE_OPEN;
        public const int OM_DEVSTATE_STARTCLOSING = OMStatus.DEVICE_START_CLOSE_IN_PROGRESS;
        public const int OM_DEVSTATE_CLOSEPENDING = OMStatus.DEVICE_CLOSE_IN_PROGRESS;
    }

    /// <summary>IO device sub-types (OMIODeviceInfo).</summary>
    public class OMIOTYPE
    {
        public const int socket_client_io = OMIODeviceInfo.CLIENT_TYPE;
        public const int socket_server_io = OMIODeviceInfo.SERVER_TYPE;
        public const int input_file_io = OMIODeviceInfo.INPUT_FILE_TYPE;
        public const int output_file_io = OMIODeviceInfo.OUTPUT_FILE_TYPE;
    }
}
