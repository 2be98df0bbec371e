/*
 * Reports the identity and status of the running process: process name, the verse's unique name,
 * category, machine name, start date and time, OS process id, and the reaper and logging flags.
 * Each field is one labelled line. The text is wrapped in a new OMNM and appended to oWriteMsg as
 * MNM_CONSOLE_DATA.
 */
using System.Diagnostics;
using System.Text;
using com.prideren.omne.om;
namespace com.prideren.omne.pages
{
   public class display_process_info : OMPage   {   
      public display_process_info()   {
      }


      public override void OMrunPage(OMNEVerse oVerse, 
				     string sDeviceName,
                                     OMNM oReadNM, OMMessage oWriteMsg,
                                     string sLang)     {
	 Process currProc = Process.GetCurrentProcess();
	 OMNM oReadMsg = new OMNM();
         StringBuilder bfData = new StringBuilder();

         bfData.Append("    Process Name : "+OMMisc.OMgetProcName()+"\n");
         bfData.Append("     Unique Name : "+oVerse.OMgetUniqueName()+"\n");
         bfData.Append("        Category : "+OMMisc.OMgetProcCategory()+"\n");
         bfData.Append("    Machine Name : "+OMMisc.OMgetHostName()+"\n");
         // The same start time is formatted twice, once with NM_FMT_DATE and once with
         // NM_FMT_TIME, to give separate lines.
         bfData.Append("      Start Date : "+
		       OMMisc.OMgetFmtTime(oVerse.OMgetStartTime(), 
					   OM.NM_FMT_DATE)+"\n");
         bfData.Append("      Start Time : "+
		       OMMisc.OMgetFmtTime(oVerse.OMgetStartTime(), 
					   OM.NM_FMT_TIME)+"\n");
         bfData.Append("      Process ID : "+currProc.Id+"\n");
         // The boolean flags print in their default string form, True or False.
         bfData.Append("  Reaper Enabled : "+oVerse.OMgetRecoverableFlag()+"\n");
         bfData.Append(" Logging Enabled : "+oVerse.OMloggingEnabled()+"\n");

	 oReadMsg.OMaddData(OM.MNM_CONSOLE_DATA,bfData.ToString());

         oWriteMsg.OMappendMsg(oReadMsg.OMwriteMsg());
      }
   }
}
