/*
 * Reports the state and execution frequency of timer devices, optionally narrowed by one selector
 * from the request. OMrunPage picks the selector and walks the device list. It passes each
 * matching DT_TIMER device to dumpSpecifiedDeviceInfo, which appends to the shared buffer returned
 * as one MNM_CONSOLE_DATA item.
 */
using System;
using System.Text;
using System.Collections;
using com.prideren.omne.om;
namespace com.prideren.omne.pages
{
public class display_timer_info : OMPage   {   
      public display_timer_info()   {
            base.OMsetHelp("[MNM_DEVICE_NAME 1 data] [MNM_DEVICE_AKA 1 data] " +
			   "[MNM_GROUP_NAME 1 data] [MNM_DEVICE_CATEGORY 1 data]");
      }


      public override void OMrunPage(OMNEVerse oVerse, 
				     string sDeviceName,
				     OMNM oReadNM, OMMessage oWriteMsg,
				     string sLang)     {
	 StringBuilder dataBuffer = new StringBuilder(8192);
	 OMNM writeNM = new OMNM();
	 OMDeviceInfo oDvInfo = null;
	 string sOptParam = "";
	 string rsTemp = null;
	 IEnumerator dviter = null;

	 int nDisplayBy = -1;
	 bool bFoundDevice = false;
	 bool bMatches = false;
	 bool bStop = false;
	 bool bStopAfterMatch = false;
	
	 // Non-English requests return with no reply appended.
	 if(sLang.CompareTo("english") != 0)   {
	    return;
         }
	

// find out which parameter we have and which device we'll use as the
// criterion.

	 if(!bFoundDevice)   {
	    // Selectors are tried as name, aka, group, category, and only the first non-empty one is
	    // used; only a name selector ends the walk after its first match.
	    sOptParam = getOptParam(oReadNM,OM.MNM_DEVICE_NAME);
	    if(sOptParam.Length != 0)   {
		nDisplayBy = OM.MNM_DEVICE_NAME;
		bStopAfterMatch = true;
		bFoundDevice = true;
	    }
	 }


	 if(!bFoundDevice)   {
	    sOptParam = getOptParam(oReadNM,OM.MNM_DEVICE_AKA);
	    if(sOptParam.Length != 0)   {
		nDisplayBy = OM.MNM_DEVICE_AKA;
		bStopAfterMatch = false;
		bFoundDevice = true;
	    }
	 }
	 if(!bFoundDevice)   {
	    sOptParam = getOptParam(oReadNM,OM.MNM_GROUP_NAME);
	    if(sOptParam.Length != 0)   {
		nDisplayBy = OM.MNM_GROUP_NAME;
		bStopAfterMatch = false;
		bFoundDevice = true;
	    }
	 }
	 if(!bFoundDevice)   {
	    sOptParam = getOptParam(oReadNM,OM.MNM_DEVICE_CATEGORY);
	    if(sOptParam.Length != 0)   {
		nDisplayBy = OM.MNM_DEVICE_CATEGORY;
		bStopAfterMatch = false;
		bFoundDevice = true;
	    }
         }


	 dviter = oVerse.OMgetDeviceList().GetEnumerator();
	 // bStop is tested before MoveNext, so iteration ends at once after a name match.
	 while((!bStop) && dviter.MoveNext())   {
	    bMatches = false;
	    oDvInfo = (OMDeviceInfo) dviter.Current;
	    if(bFoundDevice)   {
		switch(nDisplayBy)   {
		    case OM.MNM_DEVICE_NAME:
			rsTemp = oDvInfo.OMgetDeviceName();
			break;
		    case OM.MNM_DEVICE_AKA:
			rsTemp = oDvInfo.OMgetAka();
			break;
		    case OM.MNM_GROUP_NAME:
			rsTemp = oDvInfo.OMgetGroupName();
			break;
		    case OM.MNM_DEVICE_CATEGORY:
			rsTemp = oDvInfo.OMgetCategory();
			break;
		    default:
			throw OMErrors.OMcreate(OM.EX_BAD_ARGS,this,
				  "display_timer_info");
		}
		// A null field never compares equal, so devices lacking the chosen field are skipped.
		if(sOptParam.CompareTo(rsTemp) == 0)
		{   bMatches = true;
		} else   { 
		    bMatches = false;
		}
	    } else {
		bMatches = true;
	    }

	  
            // With a name selector the walk stops at the first name match even if that device is
            // not a timer, which leaves the report empty.
            if(bMatches)
            {   if(oDvInfo.OMgetType() == OM.DT_TIMER)
                {   dumpSpecifiedDeviceInfo(oDvInfo,dataBuffer);
		}
	        if(bStopAfterMatch) {
		    bStop = true;
   	        }
	    }
	 }
	 writeNM.OMaddData(OM.MNM_CONSOLE_DATA,dataBuffer.ToString());

         oWriteMsg.OMappendMsg(writeNM.OMwriteMsg());

      }


      /// <summary>
      /// Appends a timer block: the name, an enabled or disabled state, the frequency, and a blank
      /// line. The cast relies on the caller passing only DT_TIMER devices.
      /// </summary>
      protected internal virtual void dumpSpecifiedDeviceInfo(OMDeviceInfo oDvInfo,StringBuilder oData)   {
      OMTimerDeviceInfo oTDevInfo = null;
      OMStatus oStatus = null;
      long exec_freq = 0;

// put the info in a StringBuffer that gets sent back at the end

         oData.Append(" Device name : "+oDvInfo.OMgetDeviceName()+"\n");
         oTDevInfo = (OMTimerDeviceInfo) oDvInfo;
	 oStatus = oTDevInfo.OMgetStatus();
	 exec_freq = oTDevInfo.OMgetFrequency();
	 // A null status is shown as disabled, the same as a status that is not enabled.
	 if(oStatus != null)   {
	    if(oStatus.OMisEnabled())   {
		oData.Append("                   State : enabled\n");
	    } else {
		oData.Append("                   State : disabled\n");
	    }
	 } else   {
		 oData.Append("                   State : disabled\n");
	 }

	 // Dividing by 1000.0 keeps the fraction, so a frequency of 2500 becomes 2.5 instead of the 2
	 // that integer division would give; the result is passed to OMfmtDbl with 6.
	 oData.Append("     Execution Frequency : "+OMMisc.OMfmtDbl(exec_freq/1000.0,6)+"\n");
         oData.Append("\n");
      }

   }
}
