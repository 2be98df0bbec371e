/*
 * Builds a console report of I/O meter counters for IO and connector devices, optionally narrowed
 * by one selector taken from the request. OMrunPage picks the selector and walks the verse's
 * device list. It hands each matching IO or connector device to dumpSpecifiedDeviceInfo, which
 * appends that device's text to a shared StringBuilder. The finished text is sent back as a single
 * MNM_CONSOLE_DATA item appended to oWriteMsg, and devices that are not initialized get a
 * placeholder line instead of counters.
 */
using System;
using System.Text;
using System.Collections;
using com.prideren.omne.om;
namespace com.prideren.omne.pages
{
public class display_io_meters : OMPage   {   
      /// <summary>
      /// The help string lists the four optional selectors that OMrunPage checks, in the same order
      /// of priority.
      /// </summary>
      public display_io_meters()   {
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
	 IEnumerator dviter = null;
	 string sOptParam = "";
	 string rsTemp = null;
	 int nDeviceType = 0;

	 int nDisplayBy = -1;
	 bool bFoundDevice = false;
	 bool bMatches = false;
	 bool bStop = false;
	 bool bStopAfterMatch = false;

	 // Any language other than "english" returns at once, so nothing at all is appended to
	 // oWriteMsg.
	 if(sLang.CompareTo("english") != 0)   {
	    return;
         }
	

// figure out which parameters we have and which device we'll use as
// the display selection criterion.  If the user didn't select any
// display criteria, we'll display all IO devices.

	 if(!bFoundDevice)   {
	    // Selectors are tried in the order name, aka, group, category; the first one with
	    // non-empty text wins and the later ones are never read. An empty result from getOptParam
	    // counts as not given.
	    sOptParam = getOptParam(oReadNM,OM.MNM_DEVICE_NAME);
	    if(sOptParam.Length != 0)   {
		nDisplayBy = OM.MNM_DEVICE_NAME;
		// Only a device-name selector stops the walk after its first match; the other selectors
		// can match several devices.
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


// iterate through the device list paying attention only to IO type devices
// and display their information

	 dviter = oVerse.OMgetDeviceList().GetEnumerator();
	 // bStop is tested before MoveNext, so once a name match sets it the enumerator is not
	 // advanced again.
	 while((!bStop) && dviter.MoveNext())   {
	    bMatches = false;
	    oDvInfo = (OMDeviceInfo) dviter.Current;

	    if(bFoundDevice)   {
		// nDisplayBy is set in the same branch as bFoundDevice, so the default case is not reached
		// from the settings above.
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
				  "display_io_meters");
		}
		// string.CompareTo returns non-zero for a null argument, so a device with no aka, group or
		// category never matches a selector on that field.
		if(sOptParam.CompareTo(rsTemp) == 0)   {
		    bMatches = true;
		} else   {
		    bMatches = false;
		}
	    } else   {
		bMatches = true;
	    }


	    if(bMatches)   {
		nDeviceType = oDvInfo.OMgetType();
		// The type filter sits inside the match branch, so with a name selector the walk stops on
		// the first name match even when that device is neither IO nor connector, and nothing is
		// printed for it.
		if(nDeviceType == OM.DT_IO || nDeviceType == OM.DT_CONNECTOR)   {
		    dumpSpecifiedDeviceInfo(oDvInfo,dataBuffer);
		}
		if(bStopAfterMatch)   {
		    bStop = true;
		}
	    }
	 }


// send the new message back

         writeNM.OMaddData(OM.MNM_CONSOLE_DATA,dataBuffer.ToString());
         oWriteMsg.OMappendMsg(writeNM.OMwriteMsg());

      }


      /// <summary>
      /// Appends one device block to oData: a name line with the aka in parentheses when present,
      /// then either seven right-adjusted counters or an undefined line, then a blank line.
      /// </summary>
      protected internal virtual void dumpSpecifiedDeviceInfo(OMDeviceInfo oDvInfo,StringBuilder oData)   {
      int nIoType = 0;
      int nIoState = 0;
      int nDeviceType = 0;
      OMIODeviceInfo  oIoDvInfo = null;
      OMStreamMeters  oStreamMeters = null;
      string rsTemp = null;
      string sTemp = null;
	 long bytesSent = 0;
	 long bytesRecvd = 0;
	 long logSends = 0;
	 long logRecvs = 0;
	 long physSends = 0;
	 long physRecvs = 0;
	 long flushes = 0;

// put the info in a stringbuffer that gets returned at the end

         oData.Append(" Device name : "+oDvInfo.OMgetDeviceName());
         // The assignment inside the condition keeps the aka for the append below; a null or empty
         // aka just ends the name line.
         if((rsTemp = oDvInfo.OMgetAka()) != null && rsTemp.Length != 0)   {
            oData.Append(" ("+rsTemp+")\n");
         } else   {
            oData.Append("\n");
         }

         nDeviceType = oDvInfo.OMgetType();
         nIoState = oDvInfo.OMgetState();

	 // Only DT_IO devices are cast to OMIODeviceInfo; a connector falls through with no stream
	 // meters, so its counters all print as 0 unless it is not initialized.
	 switch(nDeviceType)   {
	 case OM.DT_IO:
	    oIoDvInfo = (OMIODeviceInfo) oDvInfo;
	    nIoType = oIoDvInfo.OMgetIOType();
	    // Meters are read only for file and socket IO types in an initialized state; any other IO
	    // type keeps every counter at 0.
	    if(nIoState != OM.DS_NOT_INITIALIZED)   {
	       switch(nIoType)   {
	       case OM.IO_OUTPUT_FILE:
	       case OM.IO_INPUT_FILE:
	       case OM.IO_CLIENT_SOCKET:
	       case OM.IO_SERVER_SOCKET:
		  oStreamMeters = oIoDvInfo.OMgetStreamMeters();
		  break;
	       }
	    }
	 break;
	 case OM.DT_CONNECTOR:
	 break;
	 }


	 if(oStreamMeters != null)   {
	    bytesRecvd = oStreamMeters.OMgetBytesRecv();
	    logRecvs = oStreamMeters.OMgetLogicalReads();
	    physRecvs = oStreamMeters.OMgetPhysicalReads();
	    bytesSent = oStreamMeters.OMgetBytesSent();
	    logSends = oStreamMeters.OMgetLogicalWrites();
	    physSends = oStreamMeters.OMgetPhysicalWrites();
	 }

	 if(nIoState == OM.DS_NOT_INITIALIZED)   {
            oData.Append("      currently undefined\n");
	 } else   {
            oData.Append("                Flushes :");
            sTemp = System.Convert.ToString( flushes);
            // Each value is right-adjusted in a 12-character field so the labels and numbers line
            // up in columns.
            oData.Append(OMMisc.OMrightAdjust(sTemp,12));
            oData.Append("\n");

            oData.Append("             Bytes Read :");
            sTemp = System.Convert.ToString( bytesRecvd);
            oData.Append(OMMisc.OMrightAdjust(sTemp,12));
            oData.Append("\n");

            oData.Append("          Logical Reads :");
            sTemp= System.Convert.ToString( logRecvs);
            oData.Append(OMMisc.OMrightAdjust(sTemp,12));
            oData.Append("\n");

            oData.Append("         Physical Reads :");
            sTemp = System.Convert.ToString( physRecvs);
            oData.Append(OMMisc.OMrightAdjust(sTemp,12));
            oData.Append("\n");

            oData.Append("          Bytes Written :");
            sTemp = System.Convert.ToString( bytesSent);
            oData.Append(OMMisc.OMrightAdjust(sTemp,12));
            oData.Append("\n");

            oData.Append("         Logical Writes :");
            sTemp = System.Convert.ToString( logSends);
            oData.Append(OMMisc.OMrightAdjust(sTemp,12));
            oData.Append("\n");

            oData.Append("        Physical Writes :");
            sTemp = System.Convert.ToString( physSends);
            oData.Append(OMMisc.OMrightAdjust(sTemp,12));
            oData.Append("\n");
         }

         oData.Append("\n");
      }

   }
}
