namespace com.prideren.omne.om
{
    /// <summary>
    /// Constants of the page encyclopaedias and the IO devices. Error codes are
    /// the OMErrors codes of the same meaning.
    /// </summary>
    public class OMConsts
    {
        public const int PAGE_ENC = OMEnc.PAGE_TYPE;
        public const int DEVICE_IO = OMDeviceInfo.IO_DEVICE;
        public const string ENGLISH = OMTags.DEFAULT_LANGUAGE;
        public const string YES = "yes";
        public const string NO = "no";

        /// <summary>Request field asking a page for its help; the help is answered in OM_HELP_OFFSET.</summary>
        public const int OM_HELP_METHOD = OMFieldIds.MNM_HELP;
        public const int OM_HELP_OFFSET = OMFieldIds.MNM_TEXT;

        /// <summary>Device states an IO device sets when its open starts or fails (OMStatus).</summary>
        public const int IO_OPEN_STATE = OMStatus.DEVICE_OPEN_IN_PROGRESS;
        public const int IO_TERMINATE_STATE = OMStatus.DEVICE_CLOSED;

        public const int OM_NO_KNOWN_PAGE = OMErrors.UNKNOWN_REQUEST;
        public const int OM_NULL_OBJECT = OMErrors.NO_HANDLE_ERROR;
        public const int OM_LEXED_REF_NOT_FOUND = OMErrors.NO_DATA_ERROR;
        public const int OM_INVALID_VALUE = OMErrors.BAD_INPUT_ERROR;
        public const int OM_ILL_FORMED_CONFIG = OMErrors.ALREADY_EXISTS_ERROR;
        public const int OM_NO_ASSOCIATED_DEVICE = OMErrors.NO_HANDLE_ERROR;
        public const int OM_COULD_NOT_INITIALIZE_DEVICE = OMErrors.CREATE_ERROR;
    }
}
