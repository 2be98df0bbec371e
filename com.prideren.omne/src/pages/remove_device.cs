using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class remove_device : OMPage
	{
		public remove_device()
		{
			OMsetHelp("MNM_DEVICE_NAME 1 data\n");
		}

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Declare context variables
			String			sDeviceName = "";
			OMDeviceInfo		oDvInfo = null;
			OMIODeviceInfo		oIODvInfo = null;


			// Retrieve and verify the device name in the incoming message 
			sDeviceName = getParam(oReadNM, DI_DEVICE_NAME);
			if ((oDvInfo = oVerse.OMgetDeviceInState(sDeviceName, 
			OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false)) == null)
			{
				throw OMErrors.OMcreate(OM_ERR_DV_NOT_IN_LIST, this, 
				"remove_device");
			}//if ((oDvInfo=oVerse...

			// Handle differently by device type
			switch (oDvInfo.OMgetType())
			{
				// Remove a timer
				case DEVICE_TYPE_TIMER:
				{
					oVerse.OMremoveTimer (sDeviceName);
					break;
				}//case DEVICE_TYPE_TIMER:

				// remove a port queue
				case DEVICE_TYPE_PORT_QUEUE:
				{
					oVerse.OMremoveQueue (sDeviceName);
					break;
				}//case DEVICE_TYPE_PORT_QUEUE:

				// remove an external device
				case DEVICE_TYPE_EXTERNAL:
				{
					oVerse.OMremoveExt (sDeviceName);
					break;
				}//case DEVICE_TYPE_EXTERNAL:

				// remove an physical io device
				case DEVICE_TYPE_THREADED_IO:
				{
					// Cast the object type to IO DEVICE INFO
					oIODvInfo = ((OMIODeviceInfo)oDvInfo);

					// Handle differently based on IO type
					switch (oIODvInfo.OMgetIOType())
					{
						// Remove a client thru Connector Plug-in
						case DEVICE_IO_TYPE_TCP_CLIENT:
						{
							oVerse.OMremoveClient(sDeviceName);
							break;
						}//case DEVICE_IO_TYPE_TCP_CLIENT:

						// Remove a server thru Connector Plug-in
						case DEVICE_IO_TYPE_TCP_SERVER:
						{
							oVerse.OMremoveServer(sDeviceName);
							break;
						}//case DEVICE_IO_TYPE_TCP_SERVER:

						// Remove an input file
						case DEVICE_IO_TYPE_INPUT_FILE:
						{
							oVerse.OMremoveInputFile (sDeviceName);
							break;
						}//case DEVICE_IO_TYPE_INPUT_FILE:
		
						// Remove an output file
						case DEVICE_IO_TYPE_OUTPUT_FILE:
						{
							oVerse.OMremoveOutputFile (sDeviceName);
							break;
						}//case DEVICE_IO_TYPE_OUTPUT_FILE:
		
						default:
						{
							break;
						}//default
					}//switch (oIODvInfo.OMgetIOType())
					break;
				}//	case DEVICE_TYPE_THREADED_IO:

				// remove a connector
				case DEVICE_TYPE_CONNECTOR:
				{
					oVerse.OMremoveConnector (sDeviceName);
					break;
				}//	case DEVICE_TYPE_CONNECTOR:
			}//switch (oDvInfo.OMgetType())

		} // end of method OMrunPage
	} // end of class remove_device
}
