using System;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class set_device_related_name : OMPage
	{
		public set_device_related_name()
		{
			OMsetHelp("MNM_DEVICE_NAME 1 data MNM_DEVICE_RELATED_NAME 1 data\n");
		} // end of set_device_related_name constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Declare context variables
			String		sDeviceName = "";
			String		sRelatedName = "";
			OMDeviceInfo	oDvInfo = null;

			// Retrieve and verify the device name in the incoming message 
			sDeviceName = getParam(oReadNM, DI_DEVICE_NAME);

			// Retrieve the related device name in the incoming message
			sRelatedName = getParam(oReadNM, DI_RELATED_DEVICE_NAME); 

			if ((oDvInfo = oVerse.OMgetDeviceInState(sDeviceName, 
			OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false)) == null)
			{
				throw OMErrors.OMcreate(OM_ERR_DV_NOT_IN_LIST, this, 
				"set_device_related_name");
			}//if ((oDvInfo=om.OMgetDeviceInState(sDeviceName,...
			oDvInfo.OMsetRelatedDevice(sRelatedName);

		} // end of OMrunPage

	} // end of class set_device_related_name
}
