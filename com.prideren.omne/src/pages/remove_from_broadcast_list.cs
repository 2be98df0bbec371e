using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class remove_from_broadcast_list : OMPage
	{
		public remove_from_broadcast_list()
		{
			OMsetHelp("MNM_DEVICE_NAME 1 data\n");
		} // end of remove_from_broadcast_list constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Retrieve and verify the device name in the incoming message 
			oVerse.OMremoveFromBroadcastList(getParam(oReadNM, 
			DI_DEVICE_NAME));

		} // end of method OMrunPage

	} // end of class remove_from_broadcast_list
}
