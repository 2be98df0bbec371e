using System;

using com.prideren.omne.om;
using com.prideren.omne.callbacks;

namespace com.prideren.omne.pages
{
	public class set_device_enc : OMPage
	{
		public set_device_enc()
		{
			OMsetHelp("MNM_DEVICE_NAME 1 data MNM_ENC_NAME 1 data\n");
		} // end of set_device_enc constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sCurDevice, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Declare context variables
			String		sEncName = "";
			String		sDeviceName = "";
			OMPageEnc		oEnc = null;
			OMDeviceInfo	oDvInfo = null;
			OMStdCB		oStdCB = null;
			OMStdCnnctrCB	oCnnctrCB = null;
			OMNM		oSndNM = null;

			// Retrieve and verify the encyclopaedia name 
			sEncName = getParam(oReadNM, DI_ENC_NAME);

			// Retrieve and verify the device name in the incoming message 
			sDeviceName = getParam(oReadNM, DI_DEVICE_NAME);
			if ((oDvInfo = oVerse.OMgetDeviceInState(sDeviceName, 
			OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false)) == null)
			{
				throw OMErrors.OMcreate(OM_ERR_DV_NOT_IN_LIST, this, "set_device_enc");
			}//if ((oDvInfo=oVerse.OMgetDeviceInState(sDeviceName...

			// Get the encyclopaedia
			if ((oEnc = oVerse.OMgetPageEncRef(sEncName)) == null)
			{
				throw OMErrors.OMcreate(OM_ERR_ENC_NOT_IN_LIST, this, "set_device_enc");
			}//if ((oEnc = oVerse.OMgetPageEncRef(sEncName)) == null)
			
			switch (oDvInfo.OMgetType())
			{
				case DEVICE_TYPE_THREADED_IO:
				case DEVICE_TYPE_TIMER:
				case DEVICE_TYPE_PORT_QUEUE:
				{
					oStdCB = ((OMStdCB)oDvInfo.OMgetCallback());

					// If there was an exisitng page ref, remove old ref
					if (oStdCB.OMgetPageEnc() != null)
					{
						oVerse.OMputEncRef(
						(OMEnc)oStdCB.OMgetPageEnc());
					}//if (oStdCB.OMgetPageEnc() != null)

					// Set new ref
					oStdCB.OMsetPageEnc(oEnc);
					break;
				}//case DEVICE_TYPE_THREADED_IO / TIMER / PORT_QUEUE
				case DEVICE_TYPE_CONNECTOR:
				{
					oCnnctrCB =((OMStdCnnctrCB)oDvInfo.OMgetCallback());
					oVerse.OMputEncRef((OMEnc)oEnc);
					oCnnctrCB.OMunsetStreamEnc();
					oCnnctrCB.OMsetStreamEnc(sEncName);
					break;
				}//case DEVICE_TYPE_CONNECTOR:
				default:
				{
					throw OMErrors.OMcreate(OM_ERR_BUG, this, 
					"set_device_enc");
				}//default:
			}//switch (oDvInfo.OMgetType())

			if (sLang.CompareTo("english") == 0)
			{
				// Create output nm object
				oSndNM = new OMNM();

				oSndNM.OMaddData(DI_MSG, "Encyclopaedia " + sEncName 
				+ " has been referenced by device " + sDeviceName 
				+ ".\n");
				oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
			}//if (sLang.CompareTo("english") == 0)

		} // end of OMrunPage

	} // end of class set_device_enc
}
