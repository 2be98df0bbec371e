/*
 * Request page that adds the table named by MNM_TBL_NAME to the lexed page encyclopaedia named by
 * MNM_ENC_NAME. An InvalidCastException during the lookup is reported as BAD_INPUT_ERROR; any
 * other error from the lookup propagates unchanged, and the table is added only after a successful
 * lookup.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    using System;
    
    public class add_page_tbl : OMPage
    {
        public add_page_tbl()
        {
            this.OMsetHelp("MNM_ENC_NAME 1 data MNM_TBL_NAME 1 data\n");
        }

        public override void OMrunPage(OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            OMLexedEnc oLexedEnc;
            string encName = this.getParam(oReadNM, OMFieldIds.MNM_ENC_NAME);
            string tblName = this.getParam(oReadNM, OMFieldIds.MNM_TBL_NAME);
            try
            {
                oLexedEnc = oVerse.OMgetLexedPageEnc(encName);
            }
            catch (InvalidCastException)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_page_tbl");
            }
            oLexedEnc.OMaddPageTbl(tblName);
        }
    }
}
