/*
 * Lists the pending requests of one named device whose callback is a request_handler_callback.
 * OMrunPage resolves the device, casts its callback, and walks the request list from the first
 * item to the last. For each request it appends the name, a repeat counter and its OMdump text,
 * and the result goes back as one MNM_CONSOLE_DATA item. When the device has no callback at all,
 * nothing is appended to oWriteMsg.
 */
using System;
using System.Text;
using com.prideren.omne.om;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.pages
{
   public class display_requests : OMPage   {   
      public display_requests()   {
	     base.OMsetHelp("MNM_DEVICE_NAME 1 data\n");
      }


      public override void OMrunPage(OMNEVerse oVerse, 
				     string sDeviceName,
				     OMNM oReadNM, OMMessage oWriteMsg,
				     string sLang)     {
	 StringBuilder dataBuffer = new StringBuilder(8192);
	 OMNM writeNM = new OMNM();
	 string sPrevRequest = "";
	 string devName = null;
	 OMDeviceInfo oDvInfo = null;
	 OMCallback cb = null;
	 OMRequest omrq = null;
	 request_handler_callback rqCb = null;
	 OMList lstRqueue = null;
	 int n_ctr = 0;
	
	

	 if(sLang.CompareTo("english") != 0)   {
	    return;
         }
	

// if the device name doesn't exist, this page will throw an exception

	 devName = getParam(oReadNM,OM.MNM_DEVICE_NAME);
	 // The device name is a required parameter; a name the lookup cannot find in any state or type
	 // is reported as EX_BAD_ARGS.
	 oDvInfo = oVerse.OMgetDeviceInState(devName,OM.DS_UNKNOWN,OM.DT_UNKNOWN,false);
	 if(oDvInfo == null)   {
	    throw OMErrors.OMcreate(OM.EX_BAD_ARGS,this,"display_requests");
	 }


// if the device has a callback and the device is one that can have requests,
// we'll print the requests. Otherwise, something is wrong.

         if((cb = oDvInfo.OMgetCallback()) != null)
         {   try {
                   // A callback of another type leaves rqCb null after the note is appended, and
                   // the early return below sends just that note.
                   rqCb = (request_handler_callback) cb;
   	       } catch(InvalidCastException) {
                   dataBuffer.Append("The device "+devName+" does not have a service routine that handles request queueing.\n");
              }
	      // If the callback has the right type but no request list, the reply carries an empty
	      // string.
	      if(rqCb == null || ((lstRqueue = rqCb.OMgetRqList()) == null))   {
	           writeNM.OMaddData(OM.MNM_CONSOLE_DATA,dataBuffer.ToString());
                   oWriteMsg.OMappendMsg(writeNM.OMwriteMsg());
	        return;
	      }

              omrq = (OMRequest) lstRqueue.OMgetFirstItem();
              while(omrq != null)
              {   if(omrq.OMgetRequest().CompareTo(sPrevRequest) == 0)   {
                          n_ctr++;
                  } else {
			  sPrevRequest = omrq.OMgetRequest();   
                          n_ctr = 0;
	          }
                  dataBuffer.Append("       Request : "+omrq.OMgetRequest()+" (" + n_ctr+ ")\n");
	          omrq.OMdump(true,dataBuffer);
                  dataBuffer.Append("\n");
                  omrq = (OMRequest) lstRqueue.OMgetNextItem();
              }   
	      writeNM.OMaddData(OM.MNM_CONSOLE_DATA,dataBuffer.ToString());
              oWriteMsg.OMappendMsg(writeNM.OMwriteMsg());
         } 
      }
   }

}
