using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class open_async_client : OMPage
	{
		public open_async_client()
		{
			OMsetHelp("MNM_DEVICE_NAME 1 data\n");
		}

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Retrieve and verify the device name in the incoming message 
			oVerse.OMopenClientAsync(getParam(oReadNM, DI_DEVICE_NAME));
		}

	} // end of class open_async_client
}
