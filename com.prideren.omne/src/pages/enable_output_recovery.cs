using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class enable_output_recovery : OMPage
	{
		public enable_output_recovery()
		{
			OMsetHelp("MNM_DEVICE_NAME 1 data\n");
		}

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Retrieve and verify the device name in the incoming message 
			oVerse.OMenableOutputRecovery(getParam(oReadNM, DI_DEVICE_NAME));

		} // end of method OMrunPage

	} // end of class enable_output_recovery
}
