using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class set_device_category : OMPage
	{
		public set_device_category()
		{
			OMsetHelp("[MNM_DEVICE_NAME 1 data] MNM_DEVICE_CATEGORY 1 data\n");
		} // end of set_device_category constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Declare context variables
			String		sDeviceName = "";
			String		sCategory = "";
			OMDeviceInfo	oDvInfo = null;
			OMNM		oSndNM = null;


			// Retrieve and verify the device name in the incoming message 
			sDeviceName = getOptParam(oReadNM, DI_DEVICE_NAME);
			if (sDeviceName.Length == 0)
			{
				sDeviceName = sCurDevice;
			}//if (sDeviceName.Length == 0)

			// Retrieve the category in the incoming message
			sCategory = getParam(oReadNM, OMFieldIds.MNM_DEVICE_CATEGORY);

			if ((oDvInfo = oVerse.OMgetDeviceInState(sDeviceName, 
			OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false)) == null)
			{
				throw OMErrors.OMcreate(OM_ERR_DV_NOT_IN_LIST, this, 
				"set_device_category");
			}//if ((oDvInfo=om.OMgetDeviceInState(sDeviceName,...
			oDvInfo.OMsetCategory(sCategory);

			// For english language, write the confirmation
			if (sLang.CompareTo("english") == 0)
			{
				// Create output nm object
				oSndNM = new OMNM();

				oSndNM.OMaddData(DI_MSG, "The category for " + sDeviceName 
				+ " has been set to " + sCategory + ".\n");
				oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
			}//if (sLang.CompareTo("english") == 0)

		} // end of OMrunPage

	} // end of class set_device_category
}
