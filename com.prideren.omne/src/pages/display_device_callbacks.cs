/*
 * Reports the class names of each matching device's callbacks, plus its salvager. OMrunPage
 * selects one filter field, walks oVerse's device list and calls dumpSpecifiedDeviceInfo for each
 * match, which appends a block to the shared StringBuilder. The finished text goes back as one
 * OM_SPECIAL_RESPONSE field.
 */
using System;
using System.Collections;

using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages {

public class  display_device_callbacks : com.prideren.omne.om.OMPage {

    public display_device_callbacks() 
        {
        OMsetHelp( "[MNM_DEVICE_NAME 1 data] [MNM_DEVICE_AKA 1 data] "
        + "[MNM_GROUP_NAME 1 data] [MNM_DEVICE_CATEGORY 1 data]");
        }


    public  override void OMrunPage( OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg,
           string sLang)
        {
        System.Text.StringBuilder   osData=new System.Text.StringBuilder(8192);
        OMNM                        oWriteNM = new OMNM();
        string                      sParam = "";
        string                      sCmp = null;
        OMDeviceInfo                oDvInfo = null;
        IEnumerator                 oDevEnum = null;
        int                         iField = -1;
        bool                        fFinish = false;
        bool                        fFound = false;
        bool                        fDone = false;
        bool                        fWasDevName = false;

        // Requests in a language other than "english" return with no reply.
        if (0 != sLang.CompareTo("english")) {
            return;
            }

        // The first non-empty field, in the order device name, aka, group, category, becomes the
        // filter; if none is present, every device is listed.
        if (!fFinish) {
            sParam = getOptParam( oReadNM, OMFields.MNM_DEVICE_NAME);
            if (sParam.Length != 0) {
                iField = OMFields.MNM_DEVICE_NAME;
                // A device-name filter ends the walk after its first match; the other filters can
                // match many devices.
                fWasDevName = true;
                fFinish = true;
                }
            }

        if (!fFinish) {
            sParam = getOptParam( oReadNM, OMFields.MNM_DEVICE_AKA );
            if (sParam.Length != 0) {
                iField = OMFields.MNM_DEVICE_AKA;
                fWasDevName = false;
                fFinish = true;
                }
            }

        if (!fFinish) {
            sParam = getOptParam( oReadNM, OMFields.MNM_GROUP_NAME );
            if (sParam.Length != 0) {
                iField = OMFields.MNM_GROUP_NAME;
                fWasDevName = false;
                fFinish = true;
                }
            }

        if (!fFinish) {
            sParam = getOptParam( oReadNM, OMFields.MNM_DEVICE_CATEGORY );
            if (sParam.Length != 0) {
                iField = OMFields.MNM_DEVICE_CATEGORY;
                fWasDevName = false;
                fFinish = true;
                }
            }

        oDevEnum = oVerse.OMgetDeviceList().GetEnumerator();
        while (!fDone && oDevEnum.MoveNext()) {
            oDvInfo = (OMDeviceInfo)oDevEnum.Current;

            if (fFinish) {
                switch (iField) {
                case OMFields.MNM_DEVICE_NAME:
                    sCmp = oDvInfo.OMgetDeviceName();
                    break;
                case OMFields.MNM_DEVICE_AKA:
                    sCmp = oDvInfo.OMgetAka();
                    break;
                case OMFields.MNM_GROUP_NAME:
                    sCmp = oDvInfo.OMgetGroupName();
                    break;
                case OMFields.MNM_DEVICE_CATEGORY:
                    sCmp = oDvInfo.OMgetCategory();
                    break;
                default:
                    throw OMErrors.OMcreate( OMErrors.OM_ERR_NO_DEVICE, 
                        this, "display_device_callbacks");
                    }
                // Exact, case-sensitive String.CompareTo. A device whose chosen property is null
                // never matches, since any string compares greater than null.
                if (0 == sParam.CompareTo(sCmp)) {
                    fFound = true;
                    }
                else {
                    fFound = false;
                    }
                }
            else {
                fFound = true;
                }

            if (fFound) {
                // Every match is dumped, whatever its type or state.
                dumpSpecifiedDeviceInfo( oDvInfo, osData); 
                if (fWasDevName) {
                    fDone = true;
                    }
                }

            }

        oWriteNM.OMaddData( OMFields.OM_SPECIAL_RESPONSE, 
                    osData.ToString());
        oWriteMsg.OMappendMsg( oWriteNM.OMwriteMsg());
        }



    /// <summary>
    /// Writes the name line, then five labelled lines. A missing callback or salvager shows as an
    /// empty value rather than being skipped, so every block has the same shape.
    /// </summary>
    protected internal virtual void dumpSpecifiedDeviceInfo( OMDeviceInfo oDvInfo,
        System.Text.StringBuilder oData)
        {
        OMCallback              oCB = null;
        String                  sAka = null;
        String                  sSvc = "";
        String                  sSc = "";
        String                  sFo = "";
        String                  sEn = "";
        String                  sSalv = "";


        oData.Append( " Device name : " + oDvInfo.OMgetDeviceName());
        // A non-empty aka goes in parentheses on the name line; otherwise the line just ends.
        if (null != (sAka = oDvInfo.OMgetAka()) && sAka.Length != 0) {
            oData.Append( " (" + sAka + ")\n");
            }
        else {
            oData.Append( "\n" );
            }

        if (null != (oCB = oDvInfo.OMgetCallback())) {
            // GetType().FullName gives the runtime class of the callback object, including its
            // namespace, not the declared OMCallback type.
            sSvc = oCB.GetType().FullName; 
            }
        if (null != (oCB = oDvInfo.OMgetStartClose())) {
            sSc = oCB.GetType().FullName; 
            }
        if (null != (oCB = oDvInfo.OMgetFinishOpen())) {
            sFo = oCB.GetType().FullName; 
            }
        if (null != (oCB = oDvInfo.OMgetEndNotifier())) {
            sEn = oCB.GetType().FullName; 
            }

        // The salvager is already a string, so it is printed as is instead of through a type name.
        if (null == (sSalv = oDvInfo.OMgetSalvager())) {
            sSalv = "";
            }


        // The printed order is service, start close, finish open, salvager, end notifier, which
        // differs from the order the values are fetched above. Labels are padded so the colons
        // line up.
        oData.Append(
           "             Service Callback : " + sSvc + "\n");
        oData.Append(
           "         Start Close Callback : " + sSc + "\n");
        oData.Append(
           "         Finish Open Callback : " + sFo + "\n");
        oData.Append(
           "            Salvager Callback : " + sSalv + "\n");
        oData.Append(
           "        End Notifier Callback : " + sEn + "\n");
        oData.Append("\n");
        }

}; // class display_device_callbacks
}; // namespace
