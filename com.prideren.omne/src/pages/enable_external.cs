/*
 * Passes the required MNM_DEVICE_NAME parameter to the verse's OMenableExt and appends no reply;
 * the help text names that one parameter.
 */
using com.prideren.omne.om;
namespace com.prideren.omne.pages
{
   public class enable_external : OMPage   {   
      public enable_external()   {
	  base.OMsetHelp("MNM_DEVICE_NAME 1 data\n");
      }


      public override void OMrunPage(OMNEVerse oVerse, 
				     string sCurDevice,
                                     OMNM oReadNM, OMMessage oWriteMsg,
                                     string sLang)     {

	 oVerse.OMenableExt(getParam(oReadNM,OM.MNM_DEVICE_NAME));
      }
   }
}
