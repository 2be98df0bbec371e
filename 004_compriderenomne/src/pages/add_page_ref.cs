/*
 * Adds a page reference, made of a page routine name and its reference text, to a named
 * encyclopaedia. It first tries the encyclopaedia as a lexed one, which also takes the help format
 * and the fully-qualified flag. If that lookup fails with error 6, it falls back to a plain page
 * encyclopaedia, which takes only the name and text.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    using System;
    
    public class add_page_ref : OMPage
    {
        public add_page_ref()
        {
            this.OMsetHelp("MNM_ENC_NAME 1 data MNM_PAGE_ROUTINE_NAME 1 data MNM_LEX_REF 1 data [MNM_HELP_FMT 1 data] [MNM_IS_FULLY_QUALIFIED 1 {yes|no}]\n");
        }

        public override void OMrunPage(OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            OMPageEnc encParent = null;
            OMLexedEnc enc2 = null;
            string encName = "";
            string pgName = "";
            string text = "";
            string helpFmt = "";
            string sIsFullyLexedStr = "";
            bool flag = false;
            bool sIsFullyLexedPage = false;
            encName = this.getParam(oReadNM, 0x271d);
            pgName = this.getParam(oReadNM, 0x2720);
            text = this.getParam(oReadNM, 0x2721);
            helpFmt = this.getOptParam(oReadNM, 0x2722);
            sIsFullyLexedStr = this.getOptParam(oReadNM, 0xa412);
            // The comparison is case-sensitive. Only "yes", "no" or an absent field are accepted,
            // and anything else, such as "Yes", raises error 6 before any lookup.
            if (sIsFullyLexedStr.CompareTo("yes") == 0)
            {
                sIsFullyLexedPage = true;
            }
            else if (sIsFullyLexedStr.CompareTo("no") == 0 || sIsFullyLexedStr.Length == 0)
            {
                sIsFullyLexedPage = false;
            }
            else
            {
                throw OMErrors.OMcreate(6, this, "add_page_ref");
            }
            try
            {
                enc2 = oVerse.OMgetLexedPageEnc(encName);
                flag = true;
            }
            catch (OMException exception)
            {
                // Error 6 from the lexed lookup is taken to mean the name belongs to a plain page
                // encyclopaedia. Any other OM error is rethrown.
                if (exception.OMgetLastError() != 6)
                {
                    throw exception;
                }
                encParent = oVerse.OMgetPageEnc(encName);
                flag = false;
            }
            if (flag)
            {
                enc2.OMaddPageRef(pgName, text, helpFmt, 0, sIsFullyLexedPage);
            }
            else
            {
                // A plain encyclopaedia gets no help format or flag, so those fields are checked
                // but have no effect here.
                encParent.OMaddPageRef(pgName, text);
            }
        }
    }
}
