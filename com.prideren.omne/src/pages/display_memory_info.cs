/*
 * Reports memory figures for the running process: the managed heap size from the garbage
 * collector, then virtual memory, working set and peak working set from the current Process
 * object. All four values are in bytes and right-adjusted to 12 characters, and the text goes back
 * as one MNM_CONSOLE_DATA item.
 */
using System;
using System.Diagnostics;
using System.Text;
using com.prideren.omne.om;
namespace com.prideren.omne.pages
{
   public class display_memory_info : OMPage   {   
      public display_memory_info()   {
      }

#pragma warning disable 219
      public override void OMrunPage(OMNEVerse oVerse, 
				     string sDeviceName,
                                     OMNM oReadNM, OMMessage oWriteMsg,
                                     string sLang)     {
	 OMNM writeNM = new OMNM();
	 Process selfProc = null;
         StringBuilder bfData = new StringBuilder();

	 try   {
	    selfProc = Process.GetCurrentProcess();

// returned memory sizes are in bytes

	    string rsResult = System.GC.GetTotalMemory(false).ToString();
            // The heap figure comes from GC.GetTotalMemory(false), which reads the current size
            // without forcing a collection first.
            bfData.Append("Total Allocated GC Memory : ");
            bfData.Append(OMMisc.OMrightAdjust(rsResult,12));
	    bfData.Append("\n");

	    rsResult = selfProc.VirtualMemorySize.ToString();
            bfData.Append("      Virtual Memory Size : ");
            bfData.Append(OMMisc.OMrightAdjust(rsResult,12));
	    bfData.Append("\n");

	    rsResult =  selfProc.WorkingSet.ToString();
            bfData.Append("         Working Set Size : ");
            bfData.Append(OMMisc.OMrightAdjust(rsResult,12));
	    bfData.Append("\n");

	    rsResult =  selfProc.PeakWorkingSet.ToString();
            bfData.Append("    Peak Working Set Size : ");
            bfData.Append(OMMisc.OMrightAdjust(rsResult,12));
	    bfData.Append("\n");

	 } catch(Exception e)   {
	    // Any failure while querying is rethrown as EX_EXECUTION_ERROR carrying the original
	    // exception text, and no reply is appended.
	    throw OMErrors.OMcreate(OM.EX_EXECUTION_ERROR,this,
				    "display_memory_info : "+e);
	 }

	 writeNM.OMaddData(OM.MNM_CONSOLE_DATA,bfData.ToString());
         oWriteMsg.OMappendMsg(writeNM.OMwriteMsg());
      }
#pragma warning restore 219
   }
}
