using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class flush_cache : OMPage
	{
		public flush_cache()
		{
		} // end of flush_cache constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Retrieve and verify the encyclopaedia name in the 
			// incoming message
			String	sEncName = getParam(oReadNM, DI_ENC_NAME);
			OMEnc	 oEnc = oVerse.OMgetEnc(sEncName);
			oEnc.OMflushCache();
		} // end of method OMrunPage

	} // end of class flush_cache
}
