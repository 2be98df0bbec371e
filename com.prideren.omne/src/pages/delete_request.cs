/*
 * Removes one queued request, identified by request name and integer key, from a device's request
 * list. The device is looked up in any state and type, and removal happens only when its service
 * callback is a request_handler_callback. A special response is then written: it explains the
 * problem when the callback is of another class, and is empty otherwise.
 */
using System;

using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages {
public class delete_request : com.prideren.omne.om.OMPage {

    public  delete_request()
        {
        OMsetHelp( 
            "MNM_DEVICE_NAME 1 data "
            + "MNM_REQUEST 1 data "
            + "    MNM_REQUEST_KEY 1 data\n");
        }


    public  override void OMrunPage( OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg,
           string sLang)
        {
        System.Text.StringBuilder   osData=new System.Text.StringBuilder(8192);
        OMNM                        oWriteNM = new OMNM();
        string                      sDevName;
        string                      sRequest;
        string                      sKey;
        OMDeviceInfo                oInfo = null;
        OMCallback                  oCB;
        OMList                      oRqList;
        com.prideren.omne.callbacks.request_handler_callback       oRqHand = null;

        // Any language other than "english" returns at once with nothing written.
        if (0 != sLang.CompareTo("english")) {
            return;
        }

        sDevName = getParam( oReadNM, OMFields.MNM_DEVICE_NAME);
        sRequest = getParam( oReadNM, 0, 1);
        sKey = getParam( oReadNM, OMFields.MNM_REQUEST_KEY);

        oInfo = oVerse.OMgetDeviceInState( sDevName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);
        if (null == oInfo) {
            throw OMErrors.OMcreate( OMErrors.OM_ERR_NO_DEVICE, this, "delete_request" );
            }
        oCB = oInfo.OMgetCallback();
        // A device with no callback skips removal but still gets the empty response below.
        if (null != oCB) {
            try {
                // The explicit cast throws InvalidCastException for other callback classes; the
                // catch records the message and leaves oRqHand null, so no removal follows.
                oRqHand = (com.prideren.omne.callbacks.request_handler_callback)oCB;
                }
            catch( InvalidCastException )
                { 
                osData.Append(
               "The device " + sDevName
               + " does not have a service routine that handles "
               + "request queueing.\n");
                }
            if (null != oRqHand) {
                oRqList = oRqHand.OMgetRqList();
                // A handler without a list ends the page with no response at all.
                if (null == oRqList) {
                    return;
                    }
                // The key is parsed as a decimal int; a non-numeric key makes int.Parse throw
                // before any response is written.
                oRqList.OMremove( sRequest, int.Parse(sKey));
                }
            }


        oWriteNM.OMaddData( OMFields.OM_SPECIAL_RESPONSE, osData.ToString());
        oWriteMsg.OMappendMsg( oWriteNM.OMwriteMsg());

        }



}; // class delete_request
}; // namespace
