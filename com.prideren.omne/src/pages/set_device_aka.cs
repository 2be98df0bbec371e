using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class set_device_aka : OMPage
	{
		public set_device_aka()
		{
			OMsetHelp("[MNM_DEVICE_NAME 1 data] MNM_DEVICE_AKA 1 data\n");
		} // end of set_device_aka constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Declare context variables
			String		sDeviceName = "";
			String		sDeviceAka = "";
			OMDeviceInfo	oDvInfo = null;
			OMNM		oSndNM = null;


			// Retrieve and verify the device name in the incoming message 
			sDeviceName = getOptParam(oReadNM, DI_DEVICE_NAME);
			if (sDeviceName.Length == 0)
			{
				sDeviceName = sCurDevice;
			}//if (sDeviceName.Length == 0)

			// Retrieve the device aka in the incoming message
			sDeviceAka = getParam(oReadNM, DI_DEVICE_AKA);

			if ((oDvInfo = oVerse.OMgetDeviceInState(sDeviceName, 
			OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false)) == null)
			{
				throw OMErrors.OMcreate(OM_ERR_DV_NOT_IN_LIST, this, 
				"set_device_aka");
			}//if ((oDvInfo=om.OMgetDeviceInState(sDeviceName,...
			oDvInfo.OMsetAka(sDeviceAka);

			// For english language, write the confirmation
			if (sLang.CompareTo("english") == 0)
			{
				// Create output nm object
				oSndNM = new OMNM();

				oSndNM.OMaddData(DI_MSG, "The aka for " + sDeviceName 
				+ " has been set to " + sDeviceAka + ".\n");
				oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
			}//if (sLang.CompareTo("english") == 0)

		} // end of OMrunPage

	} // end of class set_device_aka
}
