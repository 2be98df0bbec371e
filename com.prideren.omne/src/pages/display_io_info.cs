using System;
using System.Text;
using System.Collections;
using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages
{

	//This class is used to handle the following lexicon-based commands:
	//"display io info".
	public class display_io_info : OMPage
	{
		public display_io_info()
		{
			OMsetHelp("[MNM_DEVICE_NAME 1 data] [MNM_DEVICE_AKA 1 data] [MNM_GROUP_NAME 1 data] [MNM_DEVICE_CATEGORY 1 data]");
		}
		
		public override void  OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			StringBuilder msg = new StringBuilder(8192);
			OMNM resultNM = new OMNM();
			OMDeviceInfo devInfo = null;
			System.Collections.IEnumerator events = null;
			System.String val = "";
			System.String sSearchedFor = null;
			int devType = 0;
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
							throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_io_info");
						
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
				
				//If the device is an io device or a connector, display information
				//about the device.
				
				if (bMatched)
				{
					//We need to display this info.
					devType = devInfo.OMgetType();
					if (devType == OMDEVICE.connector_info || devType == OMDEVICE.io_info)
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
		
		//This method is used to dump data from a specified io device or connector.
		protected internal virtual void  dumpSpecifiedDeviceInfo(OMDeviceInfo oDvInfo, StringBuilder oData)
		{
			int devType = 0;
			int ioType = 0;
			int devState = 0;
			OMConnectorInfo connectorInfo = null;
			OMIODeviceInfo ioDevInfo = null;
			OMStatus eInStatus = null;
			OMStatus eOutStatus = null;
			OMAddress localAddress = null;
			OMAddress peerAddress = null;
			System.String strEnableState = null;
			System.String strOutputState = null;
			System.String strRecvryInputState = null;
			System.String strRecvryOutputState = null;
			System.String strIOType = null;
			System.String shortVal = null;
			
			//Gather up the values we will use for information.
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
			devType = oDvInfo.OMgetType();
			devState = oDvInfo.OMgetState();
			
			//Do the correct conversion by type.
			switch (devType)
			{
				
				case OMDEVICE.io_info: 
					ioDevInfo = (OMIODeviceInfo) oDvInfo;
					ioType = ioDevInfo.OMgetIOType();
					if (ioDevInfo.OMgetInputRcvry())
					{
						strRecvryInputState = "enabled";
					}
					else
					{
						strRecvryInputState = "disabled";
					}
					if (ioDevInfo.OMgetOutputRcvry())
					{
						strRecvryOutputState = "enabled";
					}
					else
					{
						strRecvryOutputState = "disabled";
					}
					if (devState == OMDEVICE.unregistered_state || devState == OMDEVICE.disabled_state)
					{
						strIOType = "";
					}
					else
					{
						switch (ioType)
						{
							
							case OMIOTYPE.socket_client_io: 
								strIOType = "socket client";
								localAddress = ioDevInfo.OMgetStreamMeters().OMgetLocalAddress();
								peerAddress = ioDevInfo.OMgetStreamMeters().OMgetPeerAddress();
								eInStatus = ioDevInfo.OMgetInputStatus();
								eOutStatus = ioDevInfo.OMgetOutputStatus();
								break;
							
							case OMIOTYPE.socket_server_io: 
								strIOType = "socket server";
								localAddress = ioDevInfo.OMgetStreamMeters().OMgetLocalAddress();
								peerAddress = ioDevInfo.OMgetStreamMeters().OMgetPeerAddress();
								eInStatus = ioDevInfo.OMgetInputStatus();
								eOutStatus = ioDevInfo.OMgetOutputStatus();
								break;
							
							case OMIOTYPE.input_file_io: 
								strIOType = "input file";
								eInStatus = ioDevInfo.OMgetInputStatus();
								break;
							
							case OMIOTYPE.output_file_io: 
								strIOType = "output file";
								eOutStatus = ioDevInfo.OMgetOutputStatus();
								break;
							}
					}
					break;
				
				case OMDEVICE.connector_info: 
					connectorInfo = (OMConnectorInfo) oDvInfo;
					if (connectorInfo.OMgetEnableStateRcvry())
					{
						strRecvryInputState = "enabled";
					}
					else
					{
						strRecvryInputState = "disabled";
					}
					strRecvryOutputState = "disabled";
					if (devState == OMDEVICE.unregistered_state || devState == OMDEVICE.disabled_state)
					{
						strIOType = "";
					}
					else
					{
						strIOType = "socket connector";
						localAddress = ((OMConnectorMeters) connectorInfo.OMgetDeviceMeters()).OMgetLocalAddress();
						eInStatus = connectorInfo.OMgetStatus();
					}
					break;
				}
			
			oData.Append("               Io Type : " + strIOType + "\n");
			if (localAddress != null)
			{
				oData.Append("         Local Address : " + localAddress.OMgetHost() + "(" + localAddress.OMgetAddress() + "):" + localAddress.OMgetPort() + "\n");
			}
			else
			{
				oData.Append("         Local Address :\n");
			}
			if (peerAddress != null)
			{
				oData.Append("          Peer Address : " + peerAddress.OMgetHost() + "(" + peerAddress.OMgetAddress() + "):" + peerAddress.OMgetPort() + "\n");
			}
			else
			{
				oData.Append("          Peer Address :\n");
			}
			if (eInStatus != null)
			{
				if (eInStatus.OMisEnabled())
				{
					strEnableState = "enabled";
				}
				else
				{
					strEnableState = "disabled";
				}
			}
			else
			{
				strEnableState = "disabled";
			}
			if (eOutStatus != null)
			{
				if (eOutStatus.OMisEnabled())
				{
					strOutputState = "enabled";
				}
				else
				{
					strOutputState = "disabled";
				}
			}
			else
			{
				strOutputState = "disabled";
			}
			oData.Append("           Input State : " + strEnableState + "\n");
			oData.Append("          Output State : " + strOutputState + "\n");
			oData.Append("  Recovery Input State : " + strRecvryInputState + "\n");
			oData.Append(" Recovery Output State : " + strRecvryOutputState + "\n");
			oData.Append("         Blocking Mode : n/a\n");
			oData.Append("     Execution Quantum : n/a\n");
			oData.Append("\n");
		}
	}
}
