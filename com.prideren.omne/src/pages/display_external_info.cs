using System;
using System.Text;
using System.Collections;
using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages
{

	//This class is used to handle the following lexicon-based commands:
	//"display external info".
	public class display_external_info : OMPage
	{
		public display_external_info()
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
							throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_external_info");
						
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
				
				//If the device type is external, display information
				//about the device.
				
				if (bMatched)
				{
					//We need to display this info if it's an external device.
					OMDeviceInfo dev = (OMDeviceInfo) devInfo;
					if (dev.OMgetType() == OMDEVICE.external_info)
					{
						dumpSpecifiedDeviceInfo(devInfo, msg);
					}
					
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
		
		//This method is used to dump data from a specified external device.
		protected internal virtual void  dumpSpecifiedDeviceInfo(OMDeviceInfo oDvInfo, StringBuilder oData)
		{
			OMExtDeviceInfo extdevInfo = null;
			OMStatus eStatus = null;
			System.String strExtObject = null;
			System.String strExtParam = null;
			
			//Gather up the values we will use for information.
			oData.Append(" Device name : " + oDvInfo.OMgetDeviceName() + "\n");
			extdevInfo = (OMExtDeviceInfo) oDvInfo;
			eStatus = extdevInfo.OMgetStatus();
			if (eStatus != null)
			{
				if (eStatus.OMisEnabled())
				{
					oData.Append("                   State : enabled\n");
				}
				else
				{
					oData.Append("                   State : disabled\n");
				}
			}
			else
			{
				oData.Append("                   State : disabled\n");
			}
			strExtObject = extdevInfo.OMgetExtObject();
			strExtParam = extdevInfo.OMgetExtParam();
			if (strExtObject != null)
			{
				oData.Append("         External Device : " + strExtObject + "\n");
			}
			else
			{
				oData.Append("         External Device :\n");
			}
			if (strExtParam != null)
			{
				oData.Append("        Device Parameter : " + strExtParam + "\n");
			}
			else
			{
				oData.Append("        Device Parameter :\n");
			}
			oData.Append("\n");
		}
	}
}
