/*
 * Request page that adds the package named by MNM_PACKAGE to an existing encyclopaedia, looked up
 * on the verse by MNM_ENC_NAME. Both fields are required, and no reply text is written.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    
    public class add_package_to_enc : OMPage
    {
        public add_package_to_enc()
        {
            this.OMsetHelp("MNM_ENC_NAME 1 data MNM_PACKAGE 1 data\n");
        }

        public override void OMrunPage(OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            string encName = this.getParam(oReadNM, OMFieldIds.MNM_ENC_NAME);
            string sPackage = this.getParam(oReadNM, OMFieldIds.MNM_PACKAGE);
            oVerse.OMgetEnc(encName).OMaddPackage(sPackage);
        }
    }
}
