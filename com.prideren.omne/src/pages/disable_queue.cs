/*
 * Disables the queue named by MNM_DEVICE_NAME through OMdisableQueue on oVerse; the page checks
 * nothing itself and appends nothing to oWriteMsg.
 */
using com.prideren.omne;
using com.prideren.omne.om;


namespace com.prideren.omne.pages {
public class disable_queue : com.prideren.omne.om.OMPage {

    public  disable_queue()
        {
        OMsetHelp( "MNM_DEVICE_NAME 1 data\n");
        }



    public  override void  OMrunPage( OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg,
           string sLang)
        {
        string sName;

        sName = getParam( oReadNM, OMFields.MNM_DEVICE_NAME );
        oVerse.OMdisableQueue( sName );
        return;
        }

}; // class disable_queue
}; // namespace
