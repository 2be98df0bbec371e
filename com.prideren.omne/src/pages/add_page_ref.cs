/*
 * Request page that adds a page reference, mapping a lex reference to a page routine, in a named
 * encyclopaedia. It first looks the name up as a lexed encyclopaedia. If that lookup fails with
 * BAD_INPUT_ERROR, it looks the name up as a plain page encyclopaedia instead. Lexed
 * encyclopaedias also get the optional help format and the fully-qualified flag, while plain ones
 * get only the reference and the routine.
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
            OMPageEnc oPageEnc = null;
            OMLexedEnc oLexedEnc = null;
            string encName = "";
            string sLexRef = "";
            string sPage = "";
            string helpFmt = "";
            string sIsFullyLexedStr = "";
            bool bLexed = false;
            bool bFullyQualified = false;
            encName = this.getParam(oReadNM, OMFieldIds.MNM_ENC_NAME);
            sLexRef = this.getParam(oReadNM, OMFieldIds.MNM_LEX_REF);
            sPage = this.getParam(oReadNM, OMFieldIds.MNM_PAGE_ROUTINE_NAME);
            helpFmt = this.getOptParam(oReadNM, OMFieldIds.MNM_HELP_FMT);
            sIsFullyLexedStr = this.getOptParam(oReadNM, OMFieldIds.MNM_IS_FULLY_QUALIFIED);
            // The flag accepts exactly "yes", "no" or an empty value, and empty means no. Values
            // such as "Yes" or "true" are BAD_INPUT_ERROR.
            if (sIsFullyLexedStr.CompareTo("yes") == 0)
            {
                bFullyQualified = true;
            }
            else if (sIsFullyLexedStr.CompareTo("no") == 0 || sIsFullyLexedStr.Length == 0)
            {
                bFullyQualified = false;
            }
            else
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_page_ref");
            }
            try
            {
                oLexedEnc = oVerse.OMgetLexedPageEnc(encName);
                bLexed = true;
            }
            catch (OMException exception)
            {
                // Only BAD_INPUT_ERROR is taken to mean the name is not a lexed encyclopaedia. Any
                // other error is rethrown, and if the plain lookup also fails, its error
                // propagates.
                if (exception.OMgetLastError() != OMErrors.BAD_INPUT_ERROR)
                {
                    throw exception;
                }
                oPageEnc = oVerse.OMgetPageEnc(encName);
                bLexed = false;
            }
            if (bLexed)
            {
                oLexedEnc.OMaddPageRef(sLexRef, sPage, helpFmt, 0, bFullyQualified);
            }
            else
            {
                // Plain encyclopaedias get neither the help format nor the flag, although the flag
                // was still checked above.
                oPageEnc.OMaddPageRef(sLexRef, sPage);
            }
        }
    }
}
