/*
 * Request page that registers a lexed page encyclopaedia named by MNM_ENC_NAME. It makes the same
 * verse call as add_enc and differs only in its English confirmation, which starts with "(Lexed)";
 * any other language gets no reply text.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    using System;
    
    public class add_lexed_page_enc : OMPage
    {
        public add_lexed_page_enc()
        {
            this.OMsetHelp("MNM_ENC_NAME 1 data\n");
        }

        public override void OMrunPage(OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            string encName = null;
            OMNM onm = null;
            encName = this.getParam(oReadNM, OMFieldIds.MNM_ENC_NAME);
            oVerse.OMaddLexedPageEnc(encName);
            if (sLang.CompareTo("english") == 0)
            {
                onm = new OMNM();
                onm.OMaddData(OMFieldIds.MNM_TEXT, "(Lexed) Encyclopaedia " + encName + " has been added.\n");
                oWriteMsg.OMappendMsg(onm.OMwriteMsg());
            }
        }
    }
}
