namespace com.prideren.omne.om
{
    /// <summary>Field ids read and written by the pages (OMFieldIds); OM_SPECIAL_RESPONSE is the reply text.</summary>
    public class OMFields
    {
        public const int MNM_DEVICE_NAME = OMFieldIds.MNM_DEVICE_NAME;
        public const int MNM_DEVICE_AKA = OMFieldIds.MNM_DEVICE_AKA;
        public const int MNM_DEVICE_CATEGORY = OMFieldIds.MNM_DEVICE_CATEGORY;
        public const int MNM_GROUP_NAME = OMFieldIds.MNM_GROUP_NAME;
        public const int MNM_ENCYCLOPAEDIA = OMFieldIds.MNM_ENC_NAME;
        public const int MNM_REQUEST_KEY = OMFieldIds.MNM_REQUEST_KEY;
        public const int OM_SPECIAL_RESPONSE = OMFieldIds.MNM_TEXT;
    }
}
