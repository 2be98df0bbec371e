using System;
using System.Collections;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class reset_device_meters : OMPage
	{
		public reset_device_meters()
		{
			OMsetHelp("[MNM_DEVICE_NAME 1 data]\n");
		}

		public override void	OMrunPage(OMNEVerse oVerse, String sDeviceName, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Create context variables
			String		sName = "";
			IEnumerator	iter = null;
			OMDeviceInfo	oDvInfo = null;
			OMNM		oSndNM = null;
			bool		bDumpSpecified = false;

			// Return if non-english
			if (sLang.CompareTo("english") != 0)
			{
				return;
			}//if (sLang.CompareTo("english") != 0)

			// If a device is specified, get the device
			if (oReadNM.OMgetFieldCount(DI_DEVICE_NAME) > 0)
			{
				sName = getParam(oReadNM, DI_DEVICE_NAME);
				if ((oDvInfo = oVerse.OMgetDeviceInState(sName,
				OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false)) == null)
	 			{
					throw OMErrors.OMcreate (OM_ERR_DV_NOT_IN_LIST,
					this, "reset_device_meters");
				}//if ((oDvInfo = oVerse.OMgetDEviceInState ...
				bDumpSpecified = true;
			}//if (oReadNM.OMgetFieldCount(DI_DEVICE_NAME) > 0)

			// Reset the device meter info
			if (bDumpSpecified)
			{
				resetSpecifiedDeviceMeters(oDvInfo);
			}//if (bDumpSpecified)
			else
			{
				iter = ((IEnumerable)oVerse.OMgetDeviceList()).GetEnumerator();
				while (iter.MoveNext())
				{
					oDvInfo = (OMDeviceInfo)iter.Current;
					resetSpecifiedDeviceMeters(oDvInfo);
				}//while (iter.MoveNext())
			}//else

			if (sLang.CompareTo("english") == 0)
			{
				// create output nm object
				oSndNM = new OMNM();

				// Add meter reset message to it
				oSndNM.OMaddData(DI_MSG, "Meters have been reset.\n");
				oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
			}//if (sLang.CompareTo("english") == 0)
		} // end of method OMrunPage

		// This method resets the meters of the specifed device
		protected internal virtual void	resetSpecifiedDeviceMeters(
		OMDeviceInfo oDvInfo)
		{
			try
			{
				oDvInfo.OMgetDeviceMeters().OMreset();
			}//try
			catch (NullReferenceException)
			{
				return;
			}//catch (NullReferenceException)

		} // end of resetSpecifiedDeviceMeters

	} // end of class reset_device_meters
}
