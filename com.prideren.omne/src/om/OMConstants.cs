namespace com.prideren.omne.om
{
    /// <summary>
    /// Message, log and address types and the field ids of a log record (OMLogger).
    /// </summary>
    public class OMConstants
    {
        public const int OM_MSG = OMTags.RAW_TYPE;
        public const int OM_LOG_FILE = OMTags.LOG_FILE_TYPE;
        public const int OM_LOG_NET = OMTags.LOG_NET_TYPE;
        public const int OM_ADDR_IP = OMAddress.OM_ADDR_IP_PORT;
        public const int OM_ADDR_DNS = OMAddress.OM_ADDR_HOST_PORT;

        public const int OM_TEXT_MSG = OMFieldIds.MNM_TEXT;
        public const int OM_PROC_NAME = OMFieldIds.MNM_PROCESS_NAME;
        public const int OM_PROC_ID = OMFieldIds.MNM_PROCESS_ID;
        public const int OM_USER_NAME_MSG = OMFieldIds.MNM_USER;
        public const int OM_HOST_MSG = OMFieldIds.MNM_HOSTNAME;
        public const int OM_UTC_TIME = OMFieldIds.MNM_LOG_MSG_GMT;
    }

    /// <summary>Type of the messages OMNM writes.</summary>
    public class OMMessageType
    {
        public const int DEFAULT_MSG = OMConstants.OM_MSG;
    }

    /// <summary>Field ids OMNM reserves.</summary>
    public class OMReservedFields
    {
        public const int DELETED_FIELD = OMTags.OMNM_DELETED_FIELD;
    }
}
