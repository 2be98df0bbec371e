/*
 * Returns the string from OMMisc.OMgetVersion as the console reply: it is copied into a
 * StringBuilder, set as the MNM_CONSOLE_DATA item of a new OMNM, and appended to oWriteMsg.
 */
using System.Text;
using com.prideren.omne.om;
namespace com.prideren.omne.pages
{
   public class display_version_info : OMPage   {   
      public display_version_info()   {
      }


      public override void OMrunPage(OMNEVerse oVerse, 
				     string sDeviceName,
                                     OMNM oReadNM, OMMessage oWriteMsg,
                                     string sLang)     {
	 OMNM writeNM = new OMNM();
     StringBuilder strb = new StringBuilder();
	 
	 strb.Append( OMMisc.OMgetVersion());
	 writeNM.OMaddData(OM.MNM_CONSOLE_DATA, strb.ToString() );
         oWriteMsg.OMappendMsg(writeNM.OMwriteMsg());
      }
   }
}
