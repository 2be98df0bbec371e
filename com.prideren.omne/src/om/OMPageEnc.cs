/*
 * Runs a named page for a device request by looking it up through the base object lookup and
 * calling its OMcallPage. OMrunPage can answer a help request instead; OMrunHelpLessPage skips
 * that check. OMgetPageRef builds a reference entry on the fly, and OMLexedEnc overrides it with a
 * table lookup.
 */
namespace com.prideren.omne.om
{
    public class OMPageEnc : OMEnc
    {
        protected internal OMNEVerse PRO_oController;

        public OMPageEnc(OMNEVerse oController, System.String sName): base(sName, OMConsts.PAGE_ENC)
        {
            PRO_oController = oController;
        }

        public virtual void OMrunPage(System.String sDeviceName, System.String sPage, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
        {
            OMPage oPage = null;
            OMLexRefEntry oEntry = null;
            OMNM oHelpNM;

            if (oReadNM == null || sPage == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMrunPage");
            }
            /* See if they want help instead of data */
            if (oReadNM.OMgetFieldCount(OMConsts.OM_HELP_METHOD) > 0)
            {
                // A help request is any message with at least one OM_HELP_METHOD field; an unknown
                // name throws from OMgetPageRef.
                oEntry = OMgetPageRef(sPage);
                oHelpNM = new OMNM();
                // Help text is appended only for English; for other languages nothing is written
                // and no error is raised.
                if (sLang.CompareTo(OMConsts.ENGLISH) == 0)
                {
                    oHelpNM.OMaddData(OMConsts.OM_HELP_OFFSET, oEntry.OMgetHelp());
                    oWriteMsg.OMappendMsg(oHelpNM.OMwriteMsg());
                }
            }
            else
            {
                /* get the page */
                try
                {
                    oPage = (OMPage) OMgetObject(sPage);
                }
                catch (OMException)
                {
                    // The lookup failure is counted in the failure meters, then replaced by
                    // OM_NO_KNOWN_PAGE, discarding the original exception.
                    OMincFailureMeters("no_known_object");
                    throw OMErrors.OMcreate(OMConsts.OM_NO_KNOWN_PAGE, this, "OMRunPage");
                }
                /* Call the personalized method of the page */
                oPage.OMcallPage(PRO_oController, this, sPage, sDeviceName, oReadNM, oWriteMsg, sLang);
            }
        }

        public virtual void OMrunHelpLessPage(System.String sDeviceName, System.String sPage, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
        {
            OMPage oPage = null;

            if (oReadNM == null || sPage == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMrunPage");
            }
            /* get the page */
            try
            {
                oPage = (OMPage) OMgetObject(sPage);
            }
            catch (OMException)
            {
                OMincFailureMeters("no_known_object");
                throw OMErrors.OMcreate(OMConsts.OM_NO_KNOWN_PAGE, this, "OMRunPage");
            }
            /* Call the personalized method of the page */
            oPage.OMcallPage(PRO_oController, this, sPage, sDeviceName, oReadNM, oWriteMsg, sLang);
        }


        public virtual OMLexRefEntry OMgetPageRef(System.String sLexRef)
        {
            OMLexRefEntry oEntry = null;
            OMPage oPage = null;
            oPage = (OMPage) OMgetObject(sLexRef);
            // Built fresh on each call from the page's runtime type name and help text, with
            // permission level 0 and not fully qualified.
            oEntry = new OMLexRefEntry(sLexRef, oPage.GetType().FullName, oPage.OMgetHelp(), 0, false);
            return oEntry;
        }
    }
}
