using System;
using System.Collections;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class reset_io_meters : OMPage
	{
		public reset_io_meters()
		{
			OMsetHelp("[MNM_DEVICE_NAME 1 data]\n");
		} // end of reset_io_meters constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sDeviceName, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Create context variables
			String		sName = "";
			IEnumerator	iter = null;
			OMDeviceInfo	oDvInfo = null;
			OMNM		oSndNM = null;
			bool		bDumpSpecified = false;
			int		iDvType = 0;

			// Return if non-english
			if (sLang.CompareTo("english") != 0)
			{
				return;
			}//if (sLang.CompareTo("english") != 0)

			// If a device is specified, get the device object and
			// determine whether it is an Io device
			if (oReadNM.OMgetFieldCount(DI_DEVICE_NAME) > 0)
			{
				sName = getParam(oReadNM, DI_DEVICE_NAME);
				if ((oDvInfo = oVerse.OMgetDeviceInState(sName,
				OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false)) == null)
	 			{
					throw OMErrors.OMcreate (OM_ERR_DV_NOT_IN_LIST,
					this, "reset_io_meters");
				}//if ((oDvInfo = oVerse.OMgetDEviceInState ...
				bDumpSpecified = true;
				iDvType = oDvInfo.OMgetType();

				// If not IO Device
				if (iDvType != DEVICE_TYPE_THREADED_IO)
				{
					throw OMErrors.OMcreate(OM_ERR_BUG,
					this, "display_io_meters");
				}//if (iDvType != DEVICE_TYPE_THREADED_IO)
			}//if (oReadNM.OMgetFieldCount(DI_DEVICE_NAME) > 0)

			// Reset the device meter info
			if (bDumpSpecified)
			{
				resetSpecifiedDeviceMeters((OMIODeviceInfo)oDvInfo);
			}//if (bDumpSpecified)
			else
			{
				iter = ((IEnumerable)oVerse.OMgetDeviceList()).GetEnumerator();
				while (iter.MoveNext())
				{
					oDvInfo = (OMDeviceInfo)iter.Current;
					iDvType = oDvInfo.OMgetType();
					if (iDvType == DEVICE_TYPE_THREADED_IO)
					{
						resetSpecifiedDeviceMeters
						((OMIODeviceInfo)oDvInfo);
					}//if (iDvType == DEVICE_TYPE_THREADED_IO)
				}//while (iter.MoveNext())
			}//else

			if (sLang.CompareTo("english") == 0)
			{
				// create output nm object
				oSndNM = new OMNM();

				// Add meter reset message to it
				oSndNM.OMaddData(DI_MSG, "Io meters have been reset.\n");
				oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
			}//if (sLang.CompareTo("english") == 0)
		} // end of method OMrunPage

		// This method resets the meters of the specifed device
		protected internal virtual void	resetSpecifiedDeviceMeters(
		OMIODeviceInfo oDvInfo)
		{
			try
			{
				oDvInfo.OMgetStreamMeters().OMreset();
			}//try
			catch (NullReferenceException)
			{
				return;
			}//catch (NullReferenceException)

		} // end of resetSpecifiedDeviceMeters

	} // end of class reset_io_meters
}
