using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class remove_page_ref : OMPage
	{
		public remove_page_ref()
		{
			OMsetHelp("MNM_ENC_NAME 1 data MNM_PAGE_ROUTINE_NAME 1 data MNM_LEX_REF 1 data "
			+ "[MNM_HELP_FMT 1 data] [MNM_IS_FULLY_QUALIFIED 1 {yes|no}]\n");
		} // end of remove_page_ref constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Declare context variables
			OMPageEnc		oEnc = null;
			String		sEncName = "";
			String		sPageName = "";

			// Retrieve and verify the incoming message
			sEncName = getParam(oReadNM, DI_ENC_NAME);
			sPageName = getParam(oReadNM, DI_PAGE_RTN_NAME);

			// Get the encyclopaedia page
			oEnc = oVerse.OMgetPageEnc(sEncName);

			// Remove the page
			oEnc.OMremovePageRef(sPageName);
		} // end of OMrunPage

	} // end of class remove_page_ref
}
