using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class open_device : OMPage
	{
		public open_device()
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
				"open_device");
			}//if ((oDvInfo=oVerse...

			// Handle differently by device type
			switch (oDvInfo.OMgetType())
			{
				// Open a timer
				case DEVICE_TYPE_TIMER:
				{
					oVerse.OMopenTimer (sDeviceName);
					break;
				}//case DEVICE_TYPE_TIMER:

				// Open a port queue
				case DEVICE_TYPE_PORT_QUEUE:
				{
					oVerse.OMopenQueue (sDeviceName);
					break;
				}//case DEVICE_TYPE_PORT_QUEUE:

				// Open an external device
				case DEVICE_TYPE_EXTERNAL:
				{
					oVerse.OMopenExt (sDeviceName);
					break;
				}//case DEVICE_TYPE_EXTERNAL:

				// Open an physical io device
				case DEVICE_TYPE_THREADED_IO:
				{
					// Cast the object type to IO DEVICE INFO
					oIODvInfo = ((OMIODeviceInfo)oDvInfo);

					// Handle differently based on IO type
					switch (oIODvInfo.OMgetIOType())
					{
						// Open a client thru Connector Plug-in
						case DEVICE_IO_TYPE_TCP_CLIENT:
						{
							if (oIODvInfo is OMSslDeviceInfo)
							{
								oVerse.OMopenSslClient (sDeviceName);
							}//if (oIODvInfo is OMSslDeviceInfo)
							else
							{
								oVerse.OMopenClient (sDeviceName);
							}//else
							break;
						}//case DEVICE_IO_TYPE_TCP_CLIENT:

						// Open an input file
						case DEVICE_IO_TYPE_INPUT_FILE:
						{
							oVerse.OMopenInputFile (sDeviceName);
							break;
						}//case DEVICE_IO_TYPE_INPUT_FILE:
		
						// Open an output file
						case DEVICE_IO_TYPE_OUTPUT_FILE:
						{
							oVerse.OMopenOutputFile (sDeviceName);
							break;
						}//case DEVICE_IO_TYPE_OUTPUT_FILE:
		
						default:
						{
							break;
						}//default
					}//switch (oIODvInfo.OMgetIOType())
					break;
				}//	case DEVICE_TYPE_THREADED_IO:

				// Open a connector
				case DEVICE_TYPE_CONNECTOR:
				{
					oVerse.OMopenConnector (sDeviceName);
					break;
				}//	case DEVICE_TYPE_CONNECTOR:
			}//switch (oDvInfo.OMgetType())
		} // end of method OMrunPage

	} // end of class open_device
}
