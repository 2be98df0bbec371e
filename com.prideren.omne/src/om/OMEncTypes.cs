namespace com.prideren.omne.om
{
    /// <summary>Type of the encyclopaedias listed by display_callback_list (OMEnc).</summary>
    public class OMEncTypes
    {
        public const int OM_ENC_TYPE_ENCYCLOPAEDIA = OMEnc.CALLBACK_TYPE;
    }

    /// <summary>Time formats of OMMisc.OMgetFmtTime (OMTags.FMT_TIME_*).</summary>
    public class OMFMT
    {
        public const int expiration_date_display = OMTags.FMT_TIME_CCYYMMDD_DISPLAY;
    }
}
