/*
 * Returns the logger's dump as the console reply: OMdump fills a fresh StringBuilder, whose text
 * is sent back as one MNM_CONSOLE_DATA item appended to oWriteMsg. No language check is done here.
 */
using System.Text;
using com.prideren.omne.om;
namespace com.prideren.omne.pages
{
   public class display_log_info : OMPage   {   
      public display_log_info()   {
      }


      public override void OMrunPage(OMNEVerse oVerse, 
				     string sDeviceName,
                                     OMNM oReadNM, OMMessage oWriteMsg,
                                     string sLang)     {
	 OMNM writeNM = new OMNM();
         StringBuilder oData = new StringBuilder();

         OMMisc.OMgetLogger().OMdump(oData);

	 writeNM.OMaddData(OM.MNM_CONSOLE_DATA,oData.ToString());
         oWriteMsg.OMappendMsg(writeNM.OMwriteMsg());
      }
   }
}
