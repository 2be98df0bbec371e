namespace com.prideren.omne.om
{
    /// <summary>
    /// Network layer constants: server authentication flags (OMTags 7/8/9),
    /// port range, client device type and states.
    /// </summary>
    public class OMnlayer
    {
        /// <summary>check the client's name against the server's names</summary>
        public const int OM_AUTH_FLAG = OMTags.AUTHENTICATE_BY_NAME;
        /// <summary>as OM_AUTH_FLAG, also accepting host:port and ip:port of the server</summary>
        public const int OM_AUTH_FLAG_AND_CREDIT = OMTags.AUTHENTICATE_BY_NAME_OR_ADDR;
        /// <summary>no authentication exchange</summary>
        public const int OM_AUTH_FLAG_NO_CREDIT_CHECK = OMTags.DO_NOT_AUTHENTICATE;
        /// <summary>client authentication flag of the SSL client (sends its name, as every client)</summary>
        public const int OM_RELAY_FLAG_PASS_NO_ENTITLEMENT_CHECK = OMTags.AUTHENTICATE;

        public const int OM_MIN_PORT = 0;
        public const int OM_MAX_PORT = 65535;

        public const int OM_OBJ_TYPE_CLIENT = OMMisc.OM_INOUTDEV;
        public const int OM_DEVICE_STATE_READY = OMStatus.DEVICE_OPEN_IN_PROGRESS;
        public const int OM_DEVICE_STATE_CLOSED = OMStatus.DEVICE_CLOSED;
    }

    /// <summary>Client authentication flags of OMClientStream.</summary>
    public class OMConst
    {
        public const int OMAUTH_NICKNAME = OMTags.AUTHENTICATE;
        public const int OMAUTH_NONE = OMTags.DO_NOT_AUTHENTICATE;
    }
}
