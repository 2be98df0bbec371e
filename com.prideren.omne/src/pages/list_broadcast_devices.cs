/*
 * Builds one reply listing the names of the devices in the verse's broadcast list and appends it
 * to the outgoing message; an empty list still sends a reply, just with no data fields added.
 */
using System;
using System.Collections;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class list_broadcast_devices : OMPage
	{
		
		public list_broadcast_devices()
		{
		}

		public override void	OMrunPage(OMNEVerse oVerse, String sDeviceName, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			IEnumerator	iter = null;
			OMDeviceInfo	oDvInfo = null;
			OMNM		oSndNM = new OMNM();

			iter = ((IEnumerable)oVerse.OMgetBroadcastDvList()).GetEnumerator();
			while (iter.MoveNext())
			{
				oDvInfo = (OMDeviceInfo)iter.Current;
				// English callers get each name as its own DI_MSG line ending in a newline; other
				// languages get bare DI_DEVICE_NAME fields instead.
				if (sLang.CompareTo("english") == 0)
				{
					oSndNM.OMaddData(DI_MSG, 
					oDvInfo.OMgetDeviceName() + "\n");
				}//if (sLang.CompareTo("english") == 0
				else
				{
					oSndNM.OMaddData(DI_DEVICE_NAME, oDvInfo.OMgetDeviceName());
				}//else
			}//while (iter.MoveNext())

			// Enqueue the output message
			oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());

		} // end of method OMrunPage
	} // end of class list_broadcast_devices
}
