using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class send_broadcast_data : OMPage
	{
		public send_broadcast_data()
		{
			OMsetHelp("MNM_TEXT 1 data\n");
		} // end of send_broadcast_data constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Create context variables
			String		sData = null;

			// Retrieve the text parameter 
			sData = getParam(oReadNM, DI_MSG);

			oVerse.OMsendBroadcastMessage(new OMMessage(OMMisc.OMtoBytes(sData)));

		} // end of method OMrunPage

	} // end of class send_broadcast_data
}
