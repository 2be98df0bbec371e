using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class send_device_data : OMPage
	{
		public send_device_data()
		{
			OMsetHelp("MNM_DEVICE_NAME 1 data MNM_TEXT 1 data\n");
		} // end of send_device_data constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Create context variables
			String		sDeviceName = "";
			String		sData = null;

			// Retrieve the device name in the incoming message 
			sDeviceName = getParam(oReadNM, DI_DEVICE_NAME);

			// Retrieve the text parameter 
			sData = getParam(oReadNM, DI_MSG);

			// Get the device
			if(oVerse.OMgetDeviceInState(sDeviceName, OMTags.DEV_STATE_OPEN,
			OMTags.DEV_IO, false) == null)
			{
				throw OMErrors.OMcreate(OM_ERR_PQ_NOT_ACTIVE,
				this, "send_device_data");
			}//if(OMgetDeviceInState(sDeviceName,...

			// Send the message 
			oVerse.OMsendMessage(sDeviceName,
			new OMMessage(OMMisc.OMtoBytes(sData)));

		} // end of method OMrunPage

	} // end of class send_device_data
}
