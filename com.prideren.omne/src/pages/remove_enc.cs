using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class remove_enc : OMPage
	{
		public remove_enc()
		{
			OMsetHelp("MNM_ENC_NAME 1 data\n");
		} // end of remove_enc constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Declare context variables
			String		sEncName = "";
			OMEnc		oEnc = null;
			OMNM		oSndNM = null;
			
			// Retrieve and verify the encyclopaedia name 
			sEncName = getParam(oReadNM, DI_ENC_NAME);
			oEnc = oVerse.OMgetEnc(sEncName);
			if (oEnc.OMgetRefCount() > 0)
			{
				throw OMErrors.OMcreate(OM_ERR_ENC_REFERENCED, this, 
				"remove_enc");
			}//if (oEnc.OMgetRefCount() > 0)

			// OK. Go ahead and remove it 
			oVerse.OMremoveEnc(sEncName);

			// For english language, write the confirmation
			if (sLang.CompareTo("english") == 0)
			{
				// Create output nm object
				oSndNM = new OMNM();

				// Add encyclopaedia removal message to it
				oSndNM.OMaddData(DI_MSG, "Encyclopaedia " + sEncName 
				+ " has been removed.\n");
				oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
			}//if (sLang.CompareTo("english") == 0)

		} // end of OMrunPage

	} // end of class remove_enc
}
