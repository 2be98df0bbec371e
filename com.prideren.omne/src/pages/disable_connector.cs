/*
 * Disables the connector named by MNM_DEVICE_NAME through oVerse; no device lookup or type check
 * happens here and no response is written.
 */
using com.prideren.omne;
using com.prideren.omne.om;


namespace com.prideren.omne.pages {
public class disable_connector : com.prideren.omne.om.OMPage {

    public  disable_connector()
        {
        }

    public  override void OMrunPage( OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg,
           string sLang)
        {
        string sDevName;

        sDevName = getParam( oReadNM, OMFields.MNM_DEVICE_NAME );
        oVerse.OMdisableConnector( sDevName );
        }

}; // class disable_connector
}; // namespace
