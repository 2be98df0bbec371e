/*
 * Produces a labelled description of each matching device: name, aka, type and state, then fields
 * that depend on the type, and finally category and group. OMrunPage picks one filter field, walks
 * oVerse's device list and calls dumpSpecifiedDeviceInfo on each match. Every block lands in one
 * StringBuilder, which is returned as a single OM_SPECIAL_RESPONSE field. dumpSpecifiedDeviceInfo
 * casts the device info and its callback to the classes for the device's type, so the type switch
 * decides which casts run.
 */
using System;
using System.Collections;

using com.prideren.omne;
using com.prideren.omne.om;


namespace com.prideren.omne.pages {


public class display_device_info : com.prideren.omne.om.OMPage {

    public  display_device_info()
        {
        OMsetHelp( "[MNM_DEVICE_NAME 1 data] [MNM_DEVICE_AKA 1 data] "
        + "[MNM_GROUP_NAME 1 data] [MNM_DEVICE_CATEGORY 1 data]");
        }


    public  override void OMrunPage( OMNEVerse oVerse, string sDeviceName,
            OMNM oReadNM, OMMessage oWriteMsg,
           string sLang)
        {
        System.Text.StringBuilder     osData=new System.Text.StringBuilder(8192);
        OMNM                    oWriteNM = new OMNM();
        string                  sParam = "";
        string                  sCmp = null;
        OMDeviceInfo            oDvInfo = null;
        IEnumerator             oDevEnum = null;
        int                     iField = -1;
        bool                    fFinish = false;
        bool                    fFound = false;
        bool                    fDone = false;
        bool                    fWasDevName = false;

        // Requests in any language but "english" get no reply.
        if (0 != sLang.CompareTo("english")) {
            return;
            }

        // The optional fields are tried in the order device name, aka, group, category; the first
        // non-empty one is the filter and later ones are ignored. With none given, fFinish stays
        // false and every device is described.
        if (!fFinish) {
            sParam = getOptParam( oReadNM, OMFields.MNM_DEVICE_NAME);
            if (sParam.Length != 0) {
                iField = OMFields.MNM_DEVICE_NAME;
                // Only a device-name filter ends the walk at the first match; aka, group and
                // category may match several devices.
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

        // Blocks come out in the order oVerse's device list enumerates.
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
                        this, "display_device_info");
                    }
                // Exact String.CompareTo match. A device whose chosen property is null never
                // matches, because any string compares greater than null.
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
                // Each match is described, whatever its type or state.
                dumpSpecifiedDeviceInfo( oDvInfo, osData); 
                if (fWasDevName) {
                    fDone = true;
                    }
                }

            }

        oWriteNM.OMaddData( OMFields.OM_SPECIAL_RESPONSE, osData.ToString());
        oWriteMsg.OMappendMsg( oWriteNM.OMwriteMsg());
        }



    /// <summary>
    /// Labels are right-aligned so every colon falls in the same column. Null text properties print
    /// as empty values rather than being left out.
    /// </summary>
    protected internal virtual void dumpSpecifiedDeviceInfo( OMDeviceInfo oDvInfo,
        System.Text.StringBuilder oData)
        {
        int                         iType;
        long                        lRcvFreq = 0;
        OMTimerDeviceInfo           oTmInfo;
        OMQueueDeviceInfo           oQueInfo;
        OMConnectorInfo             oCnInfo;
        OMIODeviceInfo              oIOInfo;
        com.prideren.omne.callbacks.OMStdCB                oSCB;
        com.prideren.omne.callbacks.OMStdCnnctrCB          oCCB;
        OMPageEnc                   oEnc;
        String                      sEnc=null;
        String                      sRel=null;
        String                      sPhys=null;
        String                      sAka=null;
        String                      sGrp=null;
        String                      sCat=null;
        
        oData.Append( " Device name : " + oDvInfo.OMgetDeviceName() + "\n");
        // The Aka line is always printed, empty when the device has none.
        if (null == (sAka = oDvInfo.OMgetAka())) {
            sAka = "";
            }
        oData.Append( 
                "                   Aka : " + sAka + "\n");
        // The related and physical names, group and category are turned from null into empty here,
        // so the type switch can print them without null checks.
        if (null == (sRel = oDvInfo.OMgetRelatedDevice())) {
            sRel = "";
            }
        if (null == (sPhys = oDvInfo.OMgetPhysicalName())) {
            sPhys = "";
            }
        if (null == (sGrp = oDvInfo.OMgetGroupName())) {
            sGrp = "";
            }
        if (null == (sCat = oDvInfo.OMgetCategory())) {
            sCat = "";
            }
        // IO devices and connectors both print as io. A type outside these five cases prints no
        // Type line and, in the later switch, no type-specific lines either.
        switch( (iType = oDvInfo.OMgetType())) {
        case OMDeviceTypes.OM_DEVTYPE_TIMER:
            oData.Append( "                  Type : timer\n");
            break;
        case OMDeviceTypes.OM_DEVTYPE_QUEUE:
            oData.Append( "                  Type : queue\n");
            break;
        case OMDeviceTypes.OM_DEVTYPE_EXTERNAL:
            oData.Append( "                  Type : external\n");
            break;
        case OMDeviceTypes.OM_DEVTYPE_IO:
        case OMDeviceTypes.OM_DEVTYPE_CONNECT:
            oData.Append( "                  Type : io\n");
            break;
            }
        // Two internal states map to each pending label: finishing-open and open-pending show as
        // open pending, and close-pending and start-closing as close pending. Any other state
        // prints no State line.
        switch( oDvInfo.OMgetState()) {
        case OMDeviceStates.OM_DEVSTATE_CLOSED:
            oData.Append(
                    "                 State : closed\n");
            break;
        case OMDeviceStates.OM_DEVSTATE_FINISHOPENING:
        case OMDeviceStates.OM_DEVSTATE_OPENPENDING:
            oData.Append(
                    "                 State : open pending\n");
            break;
        case OMDeviceStates.OM_DEVSTATE_OPEN:
            oData.Append(
                    "                 State : open\n");
            break;
        case OMDeviceStates.OM_DEVSTATE_CLOSEPENDING:
        case OMDeviceStates.OM_DEVSTATE_STARTCLOSING:
            oData.Append(
                    "                 State : close pending\n");
            break;
            }

        switch (iType) {
        case OMDeviceTypes.OM_DEVTYPE_QUEUE:
            oQueInfo = (OMQueueDeviceInfo)oDvInfo;
            // The Encyclopaedia line appears only when the device has a callback; if there is a
            // callback but no page encyclopaedia, the line is printed empty.
            oSCB = (com.prideren.omne.callbacks.OMStdCB)oQueInfo.OMgetCallback();
            if (null != oSCB) {
                oEnc = oSCB.OMgetPageEnc();
                if (null != oEnc) {
                    sEnc = oEnc.OMgetName();
                    }
                else {
                    sEnc = "";
                    }
                oData.Append(
        "         Encyclopaedia : " + sEnc + "\n");
                }
            oData.Append(
        "        Related Device : " + sRel + "\n");
            oData.Append(
        "       Physical Device : " + sPhys + "\n");
            break;
        case OMDeviceTypes.OM_DEVTYPE_TIMER:
            oTmInfo = (OMTimerDeviceInfo)oDvInfo;
            oSCB = (com.prideren.omne.callbacks.OMStdCB)oTmInfo.OMgetCallback();
            if (null != oSCB) {
                oEnc = oSCB.OMgetPageEnc();
                if (null != oEnc) {
                    sEnc = oEnc.OMgetName();
                    }
                else {
                    sEnc = "";
                    }
                oData.Append(
            "         Encyclopaedia : " + sEnc + "\n");
                }
            oData.Append(
            "        Related Device : " + sRel + "\n");
            oData.Append(
            "       Physical Device : " + sPhys + "\n");
            // Timers always print a fixed 0.000000 recover frequency; only IO devices read a
            // stored value.
            oData.Append(
            "     Recover Frequency : 0.000000\n");
            break;
        case OMDeviceTypes.OM_DEVTYPE_IO:
            oIOInfo = (OMIODeviceInfo)oDvInfo;
            oSCB = (com.prideren.omne.callbacks.OMStdCB)oIOInfo.OMgetCallback();
            // The recover frequency is read even without a callback, so IO devices always get that
            // line.
            lRcvFreq = oIOInfo.OMgetRecoverFrequency();
            if (null != oSCB) {
                oEnc = oSCB.OMgetPageEnc();
                if (null != oEnc) {
                    sEnc = oEnc.OMgetName();
                    }
                else {
                    sEnc = "";
                    }
                oData.Append(
        "         Encyclopaedia : " + sEnc + "\n");
                }
            oData.Append(
        "        Related Device : " + sRel + "\n");
            oData.Append(
        "       Physical Device : " + sPhys + "\n");
            // The stored long is divided by 1000.0 before formatting: 2500 becomes 2.5, which
            // OMMisc.OMfmtDbl formats with 6 as its second argument.
            oData.Append(
        "     Recover Frequency : " 
            + OMMisc.OMfmtDbl( (double)lRcvFreq / 1000.0, 6) + "\n");
            break;
        case OMDeviceTypes.OM_DEVTYPE_CONNECT:
            oCnInfo = (OMConnectorInfo)oDvInfo;
            // Connectors take the encyclopaedia name from the stream enc of their OMStdCnnctrCB
            // callback rather than from a page enc, and always print the Encyclopaedia line.
            oCCB = (com.prideren.omne.callbacks.OMStdCnnctrCB)oCnInfo.OMgetCallback();
            if (null == (sEnc = oCCB.OMgetStreamEnc())) {
                sEnc = "";
                }
            oData.Append(
        "         Encyclopaedia : " + sEnc + "\n");
            oData.Append(
        "        Related Device : " + sRel + "\n");
            oData.Append(
        "       Physical Device : " + sPhys + "\n");
            oData.Append(
        "     Recover Frequency : 0.000000\n");
            break;
        case OMDeviceTypes.OM_DEVTYPE_EXTERNAL:
            // External devices show only the related and physical device names, with no
            // encyclopaedia or recover frequency line.
            oData.Append(
        "        Related Device : " + sRel + "\n");
            oData.Append(
        "       Physical Device : " + sPhys + "\n");
            break;
        }
        // Category and group close every block whatever the type, followed by a blank separator
        // line.
        oData.Append("              Category : " + sCat + "\n");
        oData.Append("            Group Name : " + sGrp + "\n");
        oData.Append("\n");
        }

}; // class display_device_info
}; // namespace
