/*
 * Reports connection details for running client and server socket devices, optionally narrowed by
 * one selector from the request. OMrunPage chooses the selector and walks the device list, and
 * each matching IO device in the running state goes to dumpSpecifiedDeviceInfo. That method skips
 * IO types other than sockets. For sockets it appends the socket kind, the local and peer
 * addresses, and the connect, last read and last write times to the shared buffer, which is
 * returned as a single MNM_CONSOLE_DATA item.
 */
using System;
using System.Collections;
using System.Text;
using com.prideren.omne.om;
 namespace com.prideren.omne.pages
{
public class display_peer_info : OMPage   {   
      public display_peer_info()   {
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

	 int nDisplayBy = -1;
	 bool bFoundDevice = false;
	 bool bMatches = false;
	 bool bStop = false;
	 bool bStopAfterMatch = false;

	 // Non-English requests return without appending any reply.
	 if(sLang.CompareTo("english") != 0)   {
	    return;
         }
	

// find out which parameter we have and which device we'll use as the
// criterion.  We'll display information about any connected client or
// server sockets

	 if(!bFoundDevice)   {
	    // Selector priority is name, aka, group, category; the first non-empty one is used, and
	    // only a name selector ends the walk after its first match.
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
	 // bStop is tested before MoveNext, so the enumerator is not advanced after a name match.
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
				  "display_peer_info");
		}
		// A null field value never compares equal, so devices lacking an aka, group or category
		// are skipped by those selectors.
		if(sOptParam.CompareTo(rsTemp) == 0)   {
		    bMatches = true;
		} else   {
		    bMatches = false;
		}
	    } else   {
		bMatches = true;
	    }


// if we have a match criterion, display only meters for those that meet it.
// otherwise, display meters for ALL peer sockets.

	    if(bMatches)   {
		// The DT_IO check here is what makes the OMIODeviceInfo cast in dumpSpecifiedDeviceInfo
		// hold; a device that is not running is skipped but still counts as a match for stopping.
		if(oDvInfo.OMgetType() == OM.DT_IO &&
		   oDvInfo.OMgetState() == OM.DS_RUNNING)   {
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
      /// Appends one peer block for a socket device, ending with a blank line; OMrunPage passes
      /// only DT_IO devices here.
      /// </summary>
      protected internal virtual void dumpSpecifiedDeviceInfo(OMDeviceInfo oDvInfo,StringBuilder oData)   {
      OMIODeviceInfo oIODevInfo = null;
      OMAddress oAddress = null;
      OMStreamMeters oMeterList = null;
      string rsTemp = null;
      int nIOType = 0;

// we care only about sockets

         oIODevInfo = (OMIODeviceInfo) oDvInfo;
         nIOType = oIODevInfo.OMgetIOType();
	 // File and other IO types return before anything is appended, so they leave no trace in the
	 // report.
	 if(nIOType != OM.IO_CLIENT_SOCKET && nIOType != OM.IO_SERVER_SOCKET)   {
	    return;
	 }
         oData.Append("Device Name : "+oIODevInfo.OMgetDeviceName());
         if((rsTemp = oIODevInfo.OMgetAka()) != null && rsTemp.Length != 0)   {
             oData.Append(" ("+rsTemp+")\n");
         } else   {
             oData.Append("\n");
         }

// ok...are we connected as a client or as a server?

         switch(nIOType)   {
         case OM.IO_CLIENT_SOCKET:
	    oData.Append("                   Io Type : socket client\n");
         break;
         case OM.IO_SERVER_SOCKET:
	    oData.Append("                   Io Type : socket server\n");
         break;
         }

// now print out the peer addresses involved and the status of the connection

	 oAddress = oIODevInfo.OMgetStreamMeters().OMgetLocalAddress();
	 // Each address is printed as host(address):port, using the stream meters' local address here
	 // and the peer address next.
	 oData.Append("             Local Address : "+
		      oAddress.OMgetHost()+"("+
		      oAddress.OMgetAddress()+"):"+
		      oAddress.OMgetPort()+"\n");
	 oAddress = oIODevInfo.OMgetStreamMeters().OMgetPeerAddress();
	 oData.Append("              Peer Address : "+
		      oAddress.OMgetHost()+"("+
		      oAddress.OMgetAddress()+"):"+
		      oAddress.OMgetPort()+"\n");

	 oMeterList = oIODevInfo.OMgetStreamMeters();
	 // Each timestamp is printed as the formatted time, then " on ", then the formatted date, as
	 // supplied by the stream meters.
	 oData.Append("              Connected at : "+
		       oMeterList.OMgetFmtCreationTime()+" on "+
		       oMeterList.OMgetFmtCreationDate()+"\n");
	 oData.Append("                   Read at : "+
		       oMeterList.OMgetFmtLastReadTime()+" on "+
		       oMeterList.OMgetFmtLastReadDate()+"\n");
	 oData.Append("                  Wrote at : "+
		       oMeterList.OMgetFmtLastWriteTime()+" on "+
		       oMeterList.OMgetFmtLastWriteDate()+"\n");

         oData.Append("\n");
      }
   }
}
