using System;
using System.Text;
using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages
{

	//This class is used to handle the following lexicon-based commands:
	//"display device meters".
	public class display_device_meters : OMPage
	{
		public display_device_meters()
		{
			OMsetHelp("[MNM_DEVICE_NAME 1 data] [MNM_DEVICE_AKA 1 data] [MNM_GROUP_NAME 1 data] [MNM_DEVICE_CATEGORY 1 data]");
		}
		
		public override void  OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			StringBuilder msg = new StringBuilder(8192);
			OMNM resultNM = new OMNM();
			System.String val = "";
			System.String sSearchedFor = null;
			OMDeviceInfo devInfo = null;
			System.Collections.IEnumerator events = null;
			int iSelectedTag = - 1;
			bool bFound = false;
			bool bMatched = false;
			bool bExactlyOne = false;
			bool bAddYes = false;
			
			//If the language is not english, ignore requests.
			if (sLang.CompareTo("english") != 0)
				return ;
			
			//Are they looking for a device name?
			if (!bFound)
			{
				val = getOptParam(oReadNM, OMFIELD.DEVICE_NAME);
				if (val.Length != 0)
				{
					iSelectedTag = OMFIELD.DEVICE_NAME;
					bExactlyOne = true;
					bFound = true;
				}
			}
			
			//Are they looking for an AKA?
			if (!bFound)
			{
				val = getOptParam(oReadNM, OMFIELD.DEVNAME_AKA);
				if (val.Length != 0)
				{
					iSelectedTag = OMFIELD.DEVNAME_AKA;
					bExactlyOne = false;
					bFound = true;
				}
			}
			
			//Are they looking for a group name?
			if (!bFound)
			{
				val = getOptParam(oReadNM, OMFIELD.GROUP_NAME);
				if (val.Length != 0)
				{
					iSelectedTag = OMFIELD.GROUP_NAME;
					bExactlyOne = false;
					bFound = true;
				}
			}
			
			//Are they looking for a category?
			if (!bFound)
			{
				val = getOptParam(oReadNM, OMFIELD.CATEGORY);
				if (val.Length != 0)
				{
					iSelectedTag = OMFIELD.CATEGORY;
					bExactlyOne = false;
					bFound = true;
				}
			}
			
			//Go thru the list of devices.
			events = oVerse.OMgetDeviceList().GetEnumerator();
			while (!bAddYes && events.MoveNext())
			{
				//Get the OMDeviceInfo for this device.
				devInfo = (OMDeviceInfo) events.Current;
				
				//Done so far?  If only one requested, make sure we match it.
				if (bFound)
				{
					//Get the search key from this device.
					switch (iSelectedTag)
					{
						
						case OMFIELD.DEVICE_NAME: 
							sSearchedFor = devInfo.OMgetDeviceName();
							break;
						
						case OMFIELD.DEVNAME_AKA: 
							sSearchedFor = devInfo.OMgetAka();
							break;
						
						case OMFIELD.GROUP_NAME: 
							sSearchedFor = devInfo.OMgetGroupName();
							break;
						
						case OMFIELD.CATEGORY: 
							sSearchedFor = devInfo.OMgetCategory();
							break;
						
						default: 
							throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_device_meters");
						
					}
					
					//Compare the search key to the sought key.
					if (val.CompareTo(sSearchedFor) == 0)
					{
						//This is a full-fledged member of the match set.
						bMatched = true;
					}
					else
					{
						bMatched = false;
					}
				}
				else
				{
					//No criteria, so automatic match.
					bMatched = true;
				}
				
				if (bMatched)
				{
					//We need to display this info.
					dumpSpecifiedDeviceInfo(devInfo, msg);
					
					//Exactly one requested and we found it?  Quit.
					if (bExactlyOne)
					{
						bAddYes = true;
					}
				}
			}
			
			//Put the data in the nm.
			resultNM.OMaddData(OMFIELD.ALPHA_DATA, msg.ToString());
			oWriteMsg.OMappendMsg(resultNM.OMwriteMsg());
		}
		
		//This method is used to dump the meters of a specified device.
		protected internal virtual void  dumpSpecifiedDeviceInfo(OMDeviceInfo oDvInfo, StringBuilder oData)
		{
			OMDeviceMeters oMetObj = null;
			System.String shortVal = null;
			int unSrvcRoutines = 0;
			int srvcRoutines = 0;
			
			//Gather up the values we will use for information.
			if ((oMetObj = oDvInfo.OMgetDeviceMeters()) != null)
			{
				srvcRoutines = (int) oMetObj.OMgetSrvcCount();
				unSrvcRoutines = (int) oMetObj.OMgetUnsrvcCount();
			}
			
			
			//Build the message.
			oData.Append(" Device name : " + oDvInfo.OMgetDeviceName());
			shortVal = oDvInfo.OMgetAka();
			if (shortVal != null && shortVal.Length != 0)
			{
				oData.Append(" (" + shortVal + ")\n");
			}
			else
			{
				oData.Append("\n");
			}
			oData.Append("                Service Routine : " + srvcRoutines + "\n");
			oData.Append("              Unservice Routine : " + unSrvcRoutines + "\n");
			oData.Append("\n");
		}
	}
}
