/*
 * Request page that registers a callback encyclopaedia with the verse, named by the single
 * required MNM_ENC_NAME field from its help text.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    
    public class add_callback_enc : OMPage
    {
        public add_callback_enc()
        {
            this.OMsetHelp("MNM_ENC_NAME 1 data\n");
        }

        public override void OMrunPage(OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            oVerse.OMaddCallbackEnc(this.getParam(oReadNM, OMFieldIds.MNM_ENC_NAME));
        }
    }
}
