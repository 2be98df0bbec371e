using System;
using System.Collections;
using System.Text;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class list_devices : OMPage
	{
		public list_devices()
		{
		}

		public override void	OMrunPage(OMNEVerse oVerse, String sDeviceName, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Create context variables
			OMDeviceInfo	oDevice = null;
			IEnumerator	iter = null;
			StringBuilder	sbData = new StringBuilder();
			OMNM		oSndNM = new OMNM();

			iter = ((IEnumerable)oVerse.OMgetDeviceList()).GetEnumerator();
			while (iter.MoveNext())
			{
				oDevice = (OMDeviceInfo)iter.Current;
				sbData.Append(oDevice.OMgetDeviceName() + "\n");
			}//loop

			// Add the data to be sent to the generic client
			oSndNM.OMaddData(DI_MSG, sbData.ToString());

			// Enqueue the output message
			oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());

		} // end of method OMrunPage
	} // end of class list_devices
}
