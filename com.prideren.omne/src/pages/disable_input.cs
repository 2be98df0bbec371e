/*
 * Stops input for a named device and chooses the call by device type: IO devices get
 * OMdisableInput and connectors get OMdisableConnector. An unknown name throws the no-device
 * error, and any other type throws invalid argument.
 */
using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages {
public class disable_input : com.prideren.omne.om.OMPage {

    public  disable_input()
        {
        OMsetHelp( "MNM_DEVICE_NAME 1 data\n");
        }


    public  override void OMrunPage( OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg,
           string sLang)
        {
        string      sDevName;
        OMDeviceInfo oInfo;

        sDevName = getParam( oReadNM, OMFields.MNM_DEVICE_NAME );
        // The lookup accepts any state and type; the switch below is what rejects unsupported
        // types.
        oInfo = oVerse.OMgetDeviceInState( sDevName, OMTags.DEV_STATE_IN_ANY_STATE, 
            OMTags.DEV_TYPE_IN_ANY_TYPE, false);
        if (null == oInfo) {
            throw OMErrors.OMcreate( OMErrors.OM_ERR_NO_DEVICE, this, "enable_input");
            }
        switch (oInfo.OMgetType()) {
        case OMDeviceTypes.OM_DEVTYPE_IO:
            oVerse.OMdisableInput(sDevName);
            break;
        case OMDeviceTypes.OM_DEVTYPE_CONNECT:
            oVerse.OMdisableConnector(sDevName);
            break;
        default:
            throw OMErrors.OMcreate( OMErrors.OM_ERR_INVALID_ARGUMENT, this, "enable_input");
            }
        } // end of OMrunPage()

}; // class disable_input
}; // namespace
