/*
 * Reports the state and the message and byte counters of queue devices, optionally narrowed by one
 * selector from the request. OMrunPage picks the selector and walks the verse's device list. It
 * passes each matching DT_QUEUE device to dumpSpecifiedDeviceInfo, which appends to the shared
 * buffer. The buffer is returned as one MNM_CONSOLE_DATA item appended to oWriteMsg.
 */
using System;
using System.Text;
using System.Collections;
using com.prideren.omne.om;
namespace com.prideren.omne.pages
{
public class display_queue_info : OMPage   {   
      public display_queue_info()   {
            base.OMsetHelp("[MNM_DEVICE_NAME 1 data] [MNM_DEVICE_AKA 1 data] " +
			   "[MNM_GROUP_NAME 1 data] [MNM_DEVICE_CATEGORY 1 data]");
      }


      public override void OMrunPage(OMNEVerse oVerse, 
				     string sDeviceName,
				     OMNM oReadNM, OMMessage oWriteMsg,
				     string sLang)     {
	 StringBuilder dataBuffer = new StringBuilder(8192);
	 OMNM writeNM = new OMNM();
	 string sOptParam = "";
	 string rsTemp = null;
	 OMDeviceInfo oDvInfo = null;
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
	    // Selectors are tried as name, aka, group, category; the first with non-empty text sets
	    // nDisplayBy, and the later ones are not read.
	    sOptParam = getOptParam(oReadNM,OM.MNM_DEVICE_NAME);
	    if(sOptParam.Length != 0)   {
		nDisplayBy = OM.MNM_DEVICE_NAME;
		// Only a name selector stops the walk after the first match; the others may select many
		// queues.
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


// now, iterate through the device list and only display information about
// the queue devices.

	 dviter = oVerse.OMgetDeviceList().GetEnumerator();
	 // bStop is checked before MoveNext, so a name match ends iteration without advancing.
	 while((!bStop) && dviter.MoveNext())   {
	    bMatches = false;
	    oDvInfo = (OMDeviceInfo) dviter.Current;

// if the user used a parameter, check whether we've got a match for it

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
				  "display_queue_info");
		}
		// A null field compares as unequal, so devices with no value for the chosen field never
		// match.
		if(sOptParam.CompareTo(rsTemp) == 0)
		{   bMatches = true;
		} else   { 
		    bMatches = false;
		}
	    } else {
		bMatches = true;
	    }

            // With a name selector the walk stops at the first name match even if that device is
            // not a queue, so nothing is printed for it.
            if(bMatches)
            {   if(oDvInfo.OMgetType() == OM.DT_QUEUE)   {
                    dumpSpecifiedDeviceInfo(oDvInfo,dataBuffer);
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
      /// Appends one queue block: the name, an enabled or disabled state, the counters when meters
      /// exist, then a blank line. The cast relies on the caller passing only DT_QUEUE devices.
      /// </summary>
      protected internal virtual void dumpSpecifiedDeviceInfo(OMDeviceInfo oDvInfo,StringBuilder oData)   {
      OMQueueDeviceInfo oQDevInfo = null;
      OMQueueMeters oMeterList = null;
      OMStatus oStatus = null;

// put the info in a StringBuffer that gets sent back at the end

         oData.Append(" Device name : "+oDvInfo.OMgetDeviceName()+"\n");
         oQDevInfo = (OMQueueDeviceInfo) oDvInfo;
	 oStatus = oQDevInfo.OMgetStatus();
	 // A missing status object is reported as disabled, the same as a status whose OMisEnabled is
	 // false.
	 if(oStatus != null)   {
	    if(oStatus.OMisEnabled())   {
		oData.Append("                   State : enabled\n");
	    } else {
		oData.Append("                   State : disabled\n");
	    }
	 } else   {
		 oData.Append("                   State : disabled\n");
	 }

	 oMeterList = oQDevInfo.OMgetQueueMeters();

	 // Without meters, only the name and state lines appear for the device.
	 if(oMeterList != null)   {
            oData.Append("   Total messages queued : ");
            String rsResult = System.Convert.ToString( 
					  oMeterList.OMgetQueued());
            oData.Append(OMMisc.OMrightAdjust(rsResult,12));
            oData.Append("\n");

            oData.Append(" Total messages consumed : ");
            rsResult = System.Convert.ToString( oMeterList.OMgetConsumed());
            oData.Append(OMMisc.OMrightAdjust(rsResult,12));
            oData.Append("\n");

            oData.Append("       Messages in queue : ");
            // The backlog is derived rather than read: for example, 120 queued and 95 consumed
            // prints 25 messages in queue.
            rsResult = System.Convert.ToString(oMeterList.OMgetQueued() -
					       oMeterList.OMgetConsumed());
            oData.Append(OMMisc.OMrightAdjust(rsResult,12));
            oData.Append("\n");
            // The extra newline separates the message counts from the byte counts.
            oData.Append("\n");

            oData.Append("      Total bytes queued : ");
            rsResult = System.Convert.ToString( 
					 oMeterList.OMgetBytesQueued());
            oData.Append(OMMisc.OMrightAdjust(rsResult,12));
            oData.Append("\n");

            oData.Append("    Total bytes consumed : ");
            rsResult = System.Convert.ToString( 
					 oMeterList.OMgetBytesConsumed());
            oData.Append( OMMisc.OMrightAdjust(rsResult,12));
            oData.Append("\n");

            oData.Append("          Bytes in queue : ");
            // Bytes in queue are derived the same way, e.g. 4096 bytes queued minus 1024 consumed
            // prints 3072.
            rsResult = System.Convert.ToString( 
					 oMeterList.OMgetBytesQueued() -
					 oMeterList.OMgetBytesConsumed());
            oData.Append( OMMisc.OMrightAdjust(rsResult,12));
            oData.Append("\n");
	 }

         oData.Append("\n");
      }
   }
}
