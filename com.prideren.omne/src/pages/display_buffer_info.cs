/*
 * Builds a text table of input and output buffer lengths for open IO devices and returns it as the
 * special response. OMrunPage picks one filter field from the message, walks oVerse's device list
 * and hands each matching device to dumpSpecifiedDeviceInfo, which appends rows to the shared
 * StringBuilder. The text is sent only after the walk ends, as one OM_SPECIAL_RESPONSE field.
 */
using System;
using System.Collections;

using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages {


public class  display_buffer_info : com.prideren.omne.om.OMPage {

    public  display_buffer_info()
        {
        OMsetHelp( "[MNM_DEVICE_NAME 1 data] [MNM_DEVICE_AKA 1 data] "
        + "[MNM_GROUP_NAME 1 data] [MNM_DEVICE_CATEGORY 1 data]");
        }



    public  override void OMrunPage( OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg,
           string sLang)
        {
        System.Text.StringBuilder   osData=new System.Text.StringBuilder(8192);
        OMNM                oWriteNM = new OMNM();
        OMDeviceInfo        oDvInfo = null;
        IEnumerator         oDevEnum = null;
        string              sParam = "";
        string              sCmp = null;
        int                 iType = 0;
        int                 iField = -1;
        bool                fFinish = false;
        bool                fFound = false;
        bool                fDone = false;
        bool                fWasDevName = false;

        // Only "english" gets a reply; other languages return with nothing written.
        if (0 != sLang.CompareTo("english")) {
            return;
            }

        // The four optional fields are tried in a fixed order: device name, aka, group, category.
        // The first non-empty one becomes the filter and later ones are ignored. With none given,
        // fFinish stays false and every device matches.
        if (!fFinish) {
            // getOptParam must return an empty string, not null, for a missing field, because
            // Length is read directly.
            sParam = getOptParam( oReadNM, OMFields.MNM_DEVICE_NAME);
            if (sParam.Length != 0) {
                iField = OMFields.MNM_DEVICE_NAME;
                // A device-name filter stops the walk after its first match.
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
                        this, "display_buffer_info");
                    }
                // The match is an exact String.CompareTo. Any string compares greater than null,
                // so a device whose chosen property is null never matches.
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
                if (OMDeviceTypes.OM_DEVTYPE_IO == oDvInfo.OMgetType()) {
                    iType = ((OMIODeviceInfo)oDvInfo).OMgetIOType();
                    // Only IO types 1 and 2 in the open state are shown. Other matches still set
                    // fDone under a name filter, so they can end the walk without output.
                    if (1 == iType ||
                            2 == iType) {
                        if (oDvInfo.OMgetState() ==
                                OMDeviceStates.OM_DEVSTATE_OPEN) {
                            dumpSpecifiedDeviceInfo( (OMIODeviceInfo)oDvInfo, osData);
                            }
                        }
                    }
                if (fWasDevName) {
                    fDone = true;
                    }
                }

            }

        // These two caption lines sit over the number columns and are appended after the device
        // blocks.
        osData.Append(
        "                     bytes              physical\n");
        osData.Append(
        "                    behind                length\n");
        oWriteNM.OMaddData( OMFields.OM_SPECIAL_RESPONSE, osData.ToString());
        oWriteMsg.OMappendMsg( oWriteNM.OMwriteMsg());
        }



    /// <summary>
    /// Appends one block per device: the name, with the aka in parentheses when present, then an
    /// input row and an output row.
    /// </summary>
    protected internal virtual void dumpSpecifiedDeviceInfo( OMIODeviceInfo oDvInfo,
        System.Text.StringBuilder oData)
        {
        OMByteBuffer    oInBuf = null;
        OMByteBuffer    oOutBuf = null;
        string          sTmp = null;
        string          sAka = null;
        int             iSpcs = 0;

        // If either buffer can't be fetched, the OMException ends the method before anything is
        // appended, so the device is left out entirely.
        try {
            oInBuf = oDvInfo.OMgetIODevice().OMgetInputBuffer();
            oOutBuf = oDvInfo.OMgetIODevice().OMgetOutputBuffer();
            }
        catch( OMException )
            {
            return;
            }

        
        oData.Append( oDvInfo.OMgetDeviceName());
        if (null != (sAka = oDvInfo.OMgetAka()) && sAka.Length != 0) {
            oData.Append( " (" + sAka + ")\n");
            }
        else {
            oData.Append( "\n" );
            }

        // Both row labels are 15 characters wide, so the numbers on both rows start in the same
        // column.
        oData.Append( "          input");
        sTmp = System.Convert.ToString(oInBuf.OMgetCurLen());
        // Right-aligns the current length in an 11-character field, ending at column 26 under
        // "bytes": 512 has length 3, so 8 spaces are added. A value that already fills the field
        // gets no padding and pushes the next column right.
        for ( iSpcs = 11; iSpcs > sTmp.Length; --iSpcs) {
            oData.Append( " ");
            }
        oData.Append( sTmp);
        sTmp = System.Convert.ToString(oInBuf.OMgetPhysLen());
        // The physical length is right-aligned in a 22-character field that ends at column 48,
        // under "physical"/"length"; 4096 gets 18 spaces.
        for ( iSpcs = 22; iSpcs > sTmp.Length; --iSpcs) {
            oData.Append( " ");
            }
        oData.Append( sTmp);
        oData.Append( "\n");

        oData.Append( "         output");
        sTmp = System.Convert.ToString(oOutBuf.OMgetCurLen());
        for ( iSpcs = 11; iSpcs > sTmp.Length; --iSpcs) {
            oData.Append( " ");
            }
        oData.Append( sTmp);
        sTmp = System.Convert.ToString(oOutBuf.OMgetPhysLen());
        for ( iSpcs = 22; iSpcs > sTmp.Length; --iSpcs) {
            oData.Append( " ");
            }
        oData.Append( sTmp);
        oData.Append( "\n");
        // The extra newline leaves a blank line between device blocks.
        oData.Append( "\n");
        }


}; // class display_buffer_info
}; // namespace
