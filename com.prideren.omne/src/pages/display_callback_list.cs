/*
 * Lists encyclopaedias with their subscriber counts and page names as one special response. If the
 * message names an encyclopaedia, only that one is shown; otherwise every entry in oVerse's
 * encyclopaedia list is passed to dumpSpecifiedEncInfo.
 */
using System;
using System.Collections;

using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages {

public class display_callback_list : com.prideren.omne.om.OMPage 
{

  public display_callback_list()
  {
  }


  public override void OMrunPage( OMNEVerse oVerse, 
                                  string sDeviceName,
                                  OMNM oReadNM, 
                                  OMMessage oWriteMsg,
				  string sLang)
    {
    System.Text.StringBuilder     osData=new System.Text.StringBuilder(8192);
    OMNM                oWriteNM = new OMNM();
    string              sName="";
    OMEnc               oEnc = null;
    IEnumerator         oEncEnum = null;
    bool                fSpec = false;


    if (0 != sLang.CompareTo("english")) {
        return;
        }

    if (oReadNM.OMgetFieldCount(OMFields.MNM_ENCYCLOPAEDIA) > 0 ) {
        // looking for a specific encyclopaedia
        sName = getParam( oReadNM, OMFields.MNM_ENCYCLOPAEDIA);
        // An unknown name throws OM_ERR_NO_DEVICE before any text is built.
        if ((oEnc = oVerse.OMgetEnc( sName)) == null) {
            throw OMErrors.OMcreate( OMErrors.OM_ERR_NO_DEVICE, this, 
                    "help");
            }
        fSpec = true;
        }

    if (fSpec) {
        dumpSpecifiedEncInfo( oEnc, osData); 
        }
    else  {
        oEncEnum = oVerse.OMgetEncList().GetEnumerator();
        while ( oEncEnum.MoveNext()) {
            oEnc = (OMEnc)oEncEnum.Current;
            dumpSpecifiedEncInfo( oEnc, osData); 
            // The blank line is appended for every list entry, including those
            // dumpSpecifiedEncInfo skips, so a skipped entry still leaves an empty line.
            osData.Append("\n") ; 
            }
        }
    oWriteNM.OMaddData( OMFields.OM_SPECIAL_RESPONSE, osData.ToString());
    oWriteMsg.OMappendMsg( oWriteNM.OMwriteMsg()) ;
    }



  protected internal virtual void dumpSpecifiedEncInfo( OMEnc oEnc, System.Text.StringBuilder oData)
    {
    System.Collections.IEnumerator      oEnum;

    // Entries of any other OMEnc type produce no text at all.
    if (oEnc.OMgetType() != OMEncTypes.OM_ENC_TYPE_ENCYCLOPAEDIA) {
        return;
        }

    oData.Append(
        " Encyclopaedia Name : " + oEnc.OMgetName() + "\n");
    oData.Append(
	"        Subscribers : " + oEnc.OMgetRefCount() + "\n");
    oData.Append("\n");
    // A null page list is allowed and leaves the block with no page lines; each page name is
    // indented 14 spaces.
    if (null != (oEnum = oEnc.OMgetPageList())) {
        while( oEnum.MoveNext()) {
            oData.Append(
            "              " + (String)(oEnum.Current) + "\n");
            }
        }
    }
}
}
