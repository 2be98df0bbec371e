using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class remove_package_from_enc : OMPage
	{
		public remove_package_from_enc()
		{
			OMsetHelp("MNM_ENC_NAME 1 data MNM_PACKAGE 1 data\n");
		}

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Declare context variables
			String		sEncName = "";
			String		sPackageName = "";
			OMPageEnc		oEnc = null;

			// Retrieve and verify the incoming message 
			sEncName = getParam(oReadNM, DI_ENC_NAME);
			sPackageName = getParam(oReadNM, DI_PACKAGE);

			// Get the encyclopaedia
			oEnc = oVerse.OMgetPageEnc(sEncName);
			
			// Remove the package
			oEnc.OMremovePackage(sPackageName);

		} // end of method OMrunPage

	} // end of class remove_package_from_enc
}
