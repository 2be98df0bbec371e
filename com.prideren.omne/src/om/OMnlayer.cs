namespace com.prideren.omne.om
{
    /// <summary>
    /// Network layer constants: authentication flags of the server and the SSL client,
    /// port range, client device type and states.
    /// </summary>
    public class OMnlayer
    {
        /// <summary>check the client's name against the server's names</summary>
        public const int OM_AUTH_FLAG = OMTags.AUTHENTICATE_BY_NAME;
        /// <summary>client authentication flag of the SSL client (sends its name, as every client)</summary>
        public const int OM_RELAY_FLAG_PASS_NO_ENTITLEMENT_CHECK = OMTags.AUTHENTICATE;

        public const int OM_MIN_PORT = 0;
        public const int OM_MAX_PORT = 65535;

        public const int OM_OBJ_TYPE_CLIENT = OMMisc.OM_INOUTDEV;
        public const int OM_DEVICE_STATE_CLOSED = OMStatus.DEVICE_CLOSED;
    }

    /// <summary>Client authentication flags of OMClientStream.</summary>
    public class OMConst
    {
        public const int OMAUTH_NICKNAME = OMTags.AUTHENTICATE;
        public const int OMAUTH_NONE = OMTags.DO_NOT_AUTHENTICATE;
    }
}
