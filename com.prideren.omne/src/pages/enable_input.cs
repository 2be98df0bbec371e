/*
 * Enables input for the device named by the required MNM_DEVICE_NAME parameter, choosing the verse
 * call by device type. A name the lookup cannot find raises EX_BAD_ARGS, and no reply is appended.
 */
using com.prideren.omne.om;
namespace com.prideren.omne.pages
{
   public class enable_input : OMPage   {   

      public enable_input()   {
	 base.OMsetHelp("MNM_DEVICE_NAME 1 data\n");
      }


      public override void OMrunPage(OMNEVerse oVerse, 
				     string sCurDevice,
                                     OMNM oReadNM, OMMessage oWriteMsg,
                                     string sLang)     {
      string  sDevice;
      OMDeviceInfo dvInfo = null;

         sDevice = getParam(oReadNM,OM.MNM_DEVICE_NAME);
	 if((dvInfo = oVerse.OMgetDeviceInState(sDevice,OM.DS_UNKNOWN,OM.DT_UNKNOWN,false))
	    == null)   {
	    throw OMErrors.OMcreate(OM.EX_BAD_ARGS,this,"enable_input");
	 }
	 // IO devices go to OMenableInput and connectors to OMenableConnector; any other type raises
	 // EX_BAD_DEVICE_TYPE.
	 switch(dvInfo.OMgetType())   {
	 case OM.DT_IO:
            oVerse.OMenableInput(sDevice);
	 break;
	 case OM.DT_CONNECTOR:
            oVerse.OMenableConnector(sDevice);
	 break;
	 default:
	 throw OMErrors.OMcreate(OM.EX_BAD_DEVICE_TYPE,this,"enable_input");
	 }
      }
   }
}
