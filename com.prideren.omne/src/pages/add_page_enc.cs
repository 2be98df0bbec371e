/*
 * Request page that registers a page encyclopaedia named by the required MNM_ENC_NAME field;
 * add_page_ref falls back to this kind when no lexed one is found. No reply is written.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    
    public class add_page_enc : OMPage
    {
        public add_page_enc()
        {
            this.OMsetHelp("MNM_ENC_NAME 1 data\n");
        }

        public override void OMrunPage(OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            string encName = null;
            encName = this.getParam(oReadNM, OMFieldIds.MNM_ENC_NAME);
            oVerse.OMaddPageEnc(encName);
        }
    }
}
