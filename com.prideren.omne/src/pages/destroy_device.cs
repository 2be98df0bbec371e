/*
 * Shuts down and removes a server device named in the message. The device must exist and be an IO
 * device whose IO type is server; otherwise an error is thrown before anything changes.
 */
using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages {
public class destroy_device : com.prideren.omne.om.OMPage {

    public  destroy_device()
        {
        OMsetHelp( "MNM_DEVICE_NAME 1 data\n");
        }


    public  override void OMrunPage( OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg,
           string sLang)
        {
        string                  sDevName;
        OMDeviceInfo            oInfo;

        sDevName = getParam( oReadNM, OMFields.MNM_DEVICE_NAME);


        oInfo = oVerse.OMgetDeviceInState( sDevName, 
            OMTags.DEV_STATE_IN_ANY_STATE, 
            OMTags.DEV_TYPE_IN_ANY_TYPE, false);
        if (null == oInfo) {
            throw OMErrors.OMcreate( OMErrors.OM_ERR_NO_DEVICE, this, "destroy_device" );
            }

        // Checked before the cast in the next test, so only IO device info is ever cast to
        // OMIODeviceInfo.
        if (OMDeviceTypes.OM_DEVTYPE_IO != oInfo.OMgetType()) {
            throw OMErrors.OMcreate( OMErrors.OM_ERR_INVALID_ARGUMENT, this, "destroy_device" );
            }
        if (OMIODeviceInfo.OM_DEVTYPE_SERVER != 
                ((OMIODeviceInfo)oInfo).OMgetIOType()) {
            throw OMErrors.OMcreate( OMErrors.OM_ERR_INVALID_ARGUMENT, this, "destroy_device" );
            }

        // Input and output are disabled first, then the server is closed and finally removed from
        // oVerse.
        oVerse.OMdisableInput(sDevName);
        oVerse.OMdisableOutput(sDevName);
        oVerse.OMcloseServer(sDevName);
        oVerse.OMremoveServer(sDevName);
        }



}; // class destroy_device
}; // namespace
