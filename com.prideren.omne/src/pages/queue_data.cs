/*
 * Takes a device name and text from the request and queues the text, converted to bytes, as a
 * message for that device, raising an error when the device is not found in the required state.
 */
using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class queue_data : OMPage
	{
		public queue_data()
		{
			OMsetHelp("MNM_DEVICE_NAME 1 data MNM_TEXT 1 data\n");
		}

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			String		sDeviceName = "";
			String		sData = "";
			OMDeviceInfo	oDevice = null;

			// Get params from incoming message
			sDeviceName = getParam(oReadNM, DI_DEVICE_NAME);
			sData = getParam(oReadNM, DI_MSG);

			// Get the device 
			if ((oDevice = oVerse.OMgetDeviceInState (sDeviceName, 
				5, 2, false)) == null)
	        	{
			        // A null lookup stops the page here, so nothing is queued.
			        throw OMErrors.OMcreate(OM_ERR_PQ_NOT_ACTIVE, this, 
	            		"queue_data");
	        	}//if ((oDevice = om.OMgetDeviceInState ...


			oVerse.OMqueueMessage(sDeviceName,
			new OMMessage(OMMisc.OMtoBytes(sData)));
		}

	} // end of class queue_data
}
