using System;
using System.Text;
using System.Collections;
using com.prideren.omne.om; 										// for OMVERSE, OMPAGE, etc.
using com.prideren.omne.omnechannel;									// for OMNEChannel, etc.
namespace com.prideren.omne.ose
{
	/// <summary>
	/// This class provides the base functionality for all OSE pages.  
	/// </summary>
	/// <remarks>
	/// OSE specific pages should be defined by subclassing this class.
	/// In addition, an OSE page subclass should override
	/// the OMrunPage method in this class
	/// with the desired functionality.
	/// </remarks>
	public class OseStdPage:OMPage
	{
		/// <summary>
		/// Provides this class with constructor equivalent to the
		/// OMPage class.
		/// </summary>
		public OseStdPage():base()
		{
			PRO_oChannel=null;
			PRO_oEngine=null;
		}

		/// <summary>
		/// This internal method assigns the channel object.
		/// This is invoked by OSE to assign the member variable
		/// found within this OSE page subclass.
		/// </summary>
		///
		/// <returns>
		/// No value returned.
		/// </returns>
		///
		/// <param name="oChannel">
		/// This is the Channel object to be assigned.
		/// </param>
		public virtual void setChannel (OmneChannel oChannel)
		{
			PRO_oChannel=oChannel;
		}

		/// <summary>
		/// This internal method assigns the OmneStreamEngine object.
		/// This is invoked by OSE to assign the member variable
		/// found within this OSE page subclass.
		/// </summary>
		///
		/// <returns>
		/// No value returned.
		/// </returns>
		///
		/// <param name="oEngine">
		/// This is the OmneStreamEngine object to be assigned.
		/// </param>
		public virtual void setEngine (OmneStreamEngine oEngine)
		{
			PRO_oEngine=oEngine;
		}

		/// <summary>
		/// This internal method returns the assigned channel object.
		/// </summary>
		///
		/// <returns>
		/// The Channel object to be return to the caller.
		/// This object is a member variable of the OSE page object.
		/// </returns>
		public virtual OmneChannel getChannel ()
		{       
			return PRO_oChannel;
		}

		/// <summary>
		/// This internal method returns the assigned OmneStreamEngine object.
		/// </summary>
		///
		/// <returns>
		/// The OmneStreamEngine object to be return to the caller.
		/// This object is a member variable of the OSE page object.
		/// </returns>
		public virtual OmneStreamEngine getEngine ()
		{       
			return PRO_oEngine;
		}

		#region ProtectedFields
		#region OMObjects_
		/// <summary>
		/// The OmneChannel object.
		/// </summary>
		protected internal OmneChannel PRO_oChannel;

		/// <summary>
		/// The OmneStreamEngine object.
		/// </summary>
		protected internal OmneStreamEngine PRO_oEngine;
		#endregion
		#endregion

		#region OverRides

		/// <summary>
		/// Writes the assigned channel and engine objects to the reply.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
		    OMNM oWriteNM=new OMNM();

			oWriteNM.OMaddData(OMFieldIds.MNM_TEXT,"     OmneChannel : "+getChannel().ToString()+"\n");
			oWriteNM.OMaddData(OMFieldIds.MNM_TEXT,"OmneStreamEngine : "+getEngine().ToString()+"\n");

            oWriteMsg.OMappendMsg(oWriteNM.OMwriteMsg());
		}

		#endregion

	}
  	/// <summary>
	/// This implements the custom page command "disable_all_watches"
	/// which disables all watches
	/// in the OmneStreamEngine process indicated.
	/// <p>
	/// This command requires the following parameters:
	/// one data packet for MNM_OMNESTREAMENGINE_NAME
	/// </p>
	/// </summary>
	public class disable_all_watches:OMPage
	{
		/// <summary>
		/// Default constructor.
		/// </summary>
		public disable_all_watches():base()
		{
		}

		/// <summary>
		/// Performs the command.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
			OmneStreamEngine oEngine;
			String sEngineName=getParam(oReadNM, OMFieldIds.MNM_OMNESTREAMENGINE_NAME);										    //Read engine name
			IList lWatchList;

			//getting the StreamEngine
			Object oObj = oVerse.OMfetchObject(sEngineName + ":OmneStreamEngine");
			if (oObj == null)
				throw (OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "disable_all_watches"));

			try {
				oEngine = (OmneStreamEngine) oObj;
			} catch (InvalidCastException oE) {
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "disable_all_watches");
			}

			//disabling all watches
			lWatchList=oEngine.getWatchList();
			for (int i = 0; i < lWatchList.Count; i++) 
			{
				((WatchInfo) lWatchList[i]).disable();
			}

		}
	}





	/// <summary>
	/// This implements the custom page command "disable_quiet_mode"
	/// which turns off quiet mode
	/// in the OmneStreamEngine assigned to this page.
	/// </summary>
	public class disable_quiet_mode : OseStdPage
	{
		/// <summary>
		/// Default constructor.
		/// </summary>
		public disable_quiet_mode():base()
		{
		}

		/// <summary>
		/// Performs the command.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
		   	OmneStreamEngine oEngine=getEngine();
			oEngine.PRO_bQuietMode=false;

			if(oEngine.PRO_oCmdCb!=null)
			{
				try {
					oEngine.PRO_oCmdCb.notify(OmneStreamEngine.DISABLE_QUIET_MODE,null);
				} catch (Exception e2) { }
			}
		}

	}

	
	/// <summary>
	/// This implements the custom page command "disable_watch"
	/// which stops receiving watch updates.
	/// <p>
	/// This command requires the following parameters:
	/// one data packet for MNM_OMNESTREAMENGINE_NAME
	/// and one item for MNM_INDEX_FIELD.
	/// </p>
	/// </summary>
	public class disable_watch:OMPage
	{
		/// <summary>
		/// Default constructor.
		/// </summary>
		public disable_watch():base()
		{
			OMsetHelp("MNM_OMNESTREAMENGINE_NAME 1 data MNM_INDEX_FIELD 1 data + \n");
		}
		
		/// <summary>
		/// Performs the command.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
			OmneStreamEngine oEngine;
			String sEngineName=getParam(oReadNM, OMFieldIds.MNM_OMNESTREAMENGINE_NAME);												//Read engine name
			String sIndex;
			Int32 iIndex;
			IList lWatchList;

			// Try to get OmneStreamEngine
			Object oObj = oVerse.OMfetchObject(sEngineName + ":OmneStreamEngine");
			if (oObj == null)
				throw (OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "disable_watch"));
			
			try {
				oEngine = (OmneStreamEngine) oObj;
			} catch (InvalidCastException oE) {
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "disable_watch");
			}

			//convert the index string to type int
			sIndex=getParam(oReadNM, OMFieldIds.MNM_INDEX_FIELD);
			try {
				iIndex = Convert.ToInt32(sIndex);
			}
			catch (FormatException oFe) {
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "disable_watch");
			}

			//get list of watches, check to see if index is valid
			lWatchList = oEngine.getWatchList();
			if (iIndex < 0 || iIndex >= lWatchList.Count)
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "disable_watch");
			
			//Now disable the watch
			oEngine.disableWatch((WatchInfo)lWatchList[iIndex]);
		}
	}


	/// <summary>
	/// This implements the custom page command "display_callout_info"
	/// which provides a minimal system dump of various callout info
	/// of the OmneStreamEngine process indicated.
	/// <p>
	/// This command requires the following parameters:
	/// one data packet for MNM_OMNESTREAMENGINE_NAME.
	/// </p>
	/// </summary>
	public class display_callout_info:OMPage
	{
		/// <summary>
		/// Default constructor.
		/// </summary>
		public display_callout_info():base()
		{
		}

		/// <summary>
		/// Performs the command.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
		  OmneStreamEngine oEngine;
		  String sEngineName=getParam(oReadNM, OMFieldIds.MNM_OMNESTREAMENGINE_NAME);								//Read engine name
		  OMNM oWriteNM;
		  StringBuilder sb;

			// Try to get OmneStreamEngine
			Object oObj = oVerse.OMfetchObject(sEngineName + ":OmneStreamEngine");
			
			if (oObj == null)
				throw (OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_callout_info"));


			try {
				oEngine = (OmneStreamEngine) oObj;
			} catch (InvalidCastException oE) {
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "display_callout_info");
			}

			//making new messages to write callout info
			oWriteNM= new OMNM();
			sb=new StringBuilder();
			//do callout info dump
			oEngine.PRO_oCallOut.OMdump(sb);
			oWriteNM.OMaddData(OMFieldIds.MNM_TEXT, sb.ToString());
			oWriteMsg.OMappendMsg(oWriteNM.OMwriteMsg());
		}
	}

	/// <summary>
	/// This implements the custom page command "display_request_info"
	/// which provides a system dump of various engine info
	/// of the OmneStreamEngine process indicated.
	/// <p>
	/// This command requires the following parameters:
	/// one data packet for MNM_OMNESTREAMENGINE_NAME.
	/// </p>
	/// <p>
	/// Optionally, it can accept one data packet with the value "all".
	/// </p>
	/// </summary>
	public class display_request_info:OMPage
	{
		/// <summary>
		/// Default constructor.
		/// </summary>
		public display_request_info():base()
		{
		}

		/// <summary>
		/// Performs the command.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
			OmneStreamEngine oEngine;
			String sEngineName=getParam(oReadNM, OMFieldIds.MNM_OMNESTREAMENGINE_NAME);				//Read engine name
			String sAll;
			Boolean bAll=false;
			OMNM oWriteNM;
			OMRequest oRequest;
			IList lRqList;
			StringBuilder sb;

			// Try to get OmneStreamEngine
			Object oObj = oVerse.OMfetchObject(sEngineName + ":OmneStreamEngine");
			if (oObj == null)
				throw (OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_request_info"));

			try {
				oEngine = (OmneStreamEngine) oObj;
			} catch (InvalidCastException oE) {
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "display_request_info");
			}

			sAll=getOptParam(oReadNM, 20001);
			if (sAll != "") {
				if (sAll.CompareTo("all") != 0)
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "display_request_info");
				bAll = true;
			}
			lRqList = oEngine.getRqList();

			//loop through all requests in the list
			for (int i = 0; i < lRqList.Count; i++) {
				oRequest = (OMRequest) lRqList[i];
				oWriteNM = new OMNM();
				sb= new StringBuilder();
				oRequest.OMdump(bAll,sb);
				oWriteNM.OMaddData(OMFieldIds.MNM_TEXT, sb.ToString());
				oWriteMsg.OMappendMsg(oWriteNM.OMwriteMsg());
			}
		}
	}

	/// <summary>
	/// This implements the OSE command "display_request_key_info"
	/// which provides a minimal system dump of various RqInfo
	/// found in the OmneStreamEngine process indicated.
	/// <p>
	/// This command requires the following parameters:
	/// one data packet for MNM_OMNESTREAMENGINE_NAME.
	/// </p>
	/// </summary>
	public class display_request_key_info:OMPage
	{
		/// <summary>
		/// Default constructor.
		/// </summary>
		public display_request_key_info():base()
		{
		}

		/// <summary>
		/// Performs the command.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
			OmneStreamEngine oEngine;
			String sEngineName=getParam(oReadNM, OMFieldIds.MNM_OMNESTREAMENGINE_NAME);			//Read engine name
			OMNM oWriteNM;
			RqInfo oRqInfo;
			IList lRqInfoList;
			StringBuilder sb;

			// Try to get OmneStreamEngine
			Object oObj = oVerse.OMfetchObject(sEngineName + ":OmneStreamEngine");
			
			if (oObj == null)
				throw (OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_request_key_info"));

			try {
				oEngine = (OmneStreamEngine) oObj;
			} catch (InvalidCastException oE) {
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "display_request_key_info");
			}
			lRqInfoList = oEngine.getRqInfoList();

			//loop through each RqKey
			for (int i = 0; i < lRqInfoList.Count; i++) {
				oRqInfo = (RqInfo) lRqInfoList[i];
				oWriteNM = new OMNM();  
				sb = new StringBuilder();
				oRqInfo.OMdump(sb);
				oWriteNM.OMaddData(OMFieldIds.MNM_TEXT,sb.ToString());
				oWriteMsg.OMappendMsg(oWriteNM.OMwriteMsg());
			}
		}
	}
	/// <summary>
	/// This implements the custom page command
	/// "display_streamengine_info"
	/// which provides a system dump of various engine info
	/// of the OmneStreamEngine process indicated.
	/// <p>
	/// This command requires the following parameters:
	/// one data packet for MNM_OMNESTREAMENGINE_NAME.
	/// </p>
	/// </summary>
	public class display_streamengine_info:OMPage
	{
		/// <summary>
		/// Default constructor.
		/// </summary>
		public display_streamengine_info():base()
		{
		}

		/// <summary>
		/// Performs the command.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
			OmneStreamEngine oEngine;
			String sEngineName=getParam(oReadNM, OMFieldIds.MNM_OMNESTREAMENGINE_NAME);							//Read engine name
			OMNM oWriteNM;

			String sEngineState;
			String sChannelState;
			String sRv;
			Int32 iRc;
			StringBuilder sb;

			// Try to get OmneStreamEngine
			Object oObj = oVerse.OMfetchObject(sEngineName + ":OmneStreamEngine");
			if (oObj == null)
				throw (OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_streamengine_info"));
			
			try {
				oEngine = (OmneStreamEngine) oObj;
			} catch (InvalidCastException oE) {
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "display_streamengine_info");
			}

			//making new messages to write engine info
			oWriteNM= new OMNM();
			sb=new StringBuilder();

			//getting info about the stream engine state
			if (!oEngine.PRO_bStarted && !oEngine.PRO_bStopped)
				sEngineState = "initialized";
			else if (oEngine.PRO_bStarted && !oEngine.PRO_bStopped)
				sEngineState = "running";
			else if (oEngine.PRO_bStopped)
				sEngineState = "stopped";
			else
				sEngineState = "unknown";

			//getting info about the stream engine channel's state
			iRc=oEngine.getConnectionStatus();
			switch (iRc) {
				case OmneChannel.OPEN:
					sChannelState = "open";
					break;
				case OmneChannel.IN_RECOVERY:
					sChannelState = "in recovery";
					break;
				case OmneChannel.CLOSED:
					sChannelState = "closed";
					break;
				default:
					sChannelState = "unknown";
					break;
			}

			//append stream engine state, selected mode,  quiet mode, channel state, and hot spare group to message. 
			sb.Append("                   Name : " + oEngine.PRO_sName + "\n");
			sb.Append("                 Device : " + oEngine.PRO_sDevice + "\n");
			sb.Append("     StreamEngine State : " + sEngineState + "\n");
			sb.Append("          Channel State : " + sChannelState + "\n");
			if (oEngine.PRO_oSubs.OMgetSingleMode())
				sb.Append("      Single Match Mode : enabled\n");
			else
				sb.Append("      Single Match Mode : disabled\n");
			if (oEngine.inQuietMode() == true)
				sb.Append("             Quiet Mode : enabled\n");
			else
				sb.Append("             Quiet Mode : disabled\n");
			if (oEngine.PRO_sHotSpareGrp == null)
				sb.Append("        Hot Spare Group :\n");
			else
				sb.Append("        Hot Spare Group : " + oEngine.PRO_sHotSpareGrp + "\n");
			sb.Append("\n");

			//Information relating to all the watches that have been added to/removed from engine.
			sRv=Convert.ToString(oEngine.PRO_lWatchesAdded);
			sb.Append("        Watches Added : " + OMMisc.OMrightAdjust(sRv, 12) + "\n");
			sRv=Convert.ToString(oEngine.PRO_lWatchesRemoved);
			sb.Append("      Watches Removed : " + OMMisc.OMrightAdjust(sRv, 12) + "\n");
			sRv=Convert.ToString(oEngine.PRO_oWatches.Count);
			sb.Append("      Current Watches : " + OMMisc.OMrightAdjust(sRv, 12) + "\n");

			//information relating to all the requests added/removed from the stream engine
			sb.Append("\n");
			sRv=Convert.ToString(oEngine.PRO_lRequestsAdded);
			sb.Append("       Requests Added : " + OMMisc.OMrightAdjust(sRv, 12) + "\n");
			sRv=Convert.ToString(oEngine.PRO_lRequestsRemoved);
			sb.Append("     Requests Removed : " + OMMisc.OMrightAdjust(sRv, 12) + "\n");
			sRv=Convert.ToString(oEngine.PRO_oOtherRqs.Count);
			sb.Append("     Current Requests : " + OMMisc.OMrightAdjust(sRv, 12) + "\n");

			//relating requests to services.
			sb.Append("\n");
			sRv=Convert.ToString(oEngine.PRO_lSvcsRegistered);
			sb.Append("  Requests Registered : " + OMMisc.OMrightAdjust(sRv, 12) + "\n");
			sRv=Convert.ToString(oEngine.PRO_lSvcsUnregistered);
			sb.Append("Requests Unregistered : " + OMMisc.OMrightAdjust(sRv, 12) + "\n");

			//write the message to be returned
			oWriteNM.OMaddData(OMFieldIds.MNM_TEXT, sb.ToString());
			oWriteMsg.OMappendMsg(oWriteNM.OMwriteMsg());
		}
	}

	/// <summary>
	/// This provides a system dump of various watch
	/// information of the OmneStreamEngine process indicated.
	/// <p>
	/// This command requires the following parameters:
	/// one data packet for MNM_OMNESTREAMENGINE_NAME.
	/// </p>
	/// <p>
	/// Optionally, it can accept one data packet with the value "all".
	/// </p>
	/// </summary>
	public class display_watch_info:OMPage
	{
		/// <summary>
		/// Default constructor.
		/// </summary>
		public display_watch_info():base()
		{
		}

		/// <summary>
		/// Performs the command.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
			OmneStreamEngine oEngine;
			String sEngineName=getParam(oReadNM, OMFieldIds.MNM_OMNESTREAMENGINE_NAME);					//Read engine name
			String sAll;
			Boolean bAll=false;
			OMNM oWriteNM;
			WatchInfo oWatch;
			IList lWatchList;
			StringBuilder sb;

			// Try to get OmneStreamEngine
			Object oObj = oVerse.OMfetchObject(sEngineName + ":OmneStreamEngine");
			if (oObj == null)
				throw (OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_watch_info"));
			
			try {
				oEngine = (OmneStreamEngine) oObj;
			} catch (InvalidCastException oE) {
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "display_watch_info");
			}

			sAll=getOptParam(oReadNM, 20001);
			if (sAll != "") {
				if (sAll.CompareTo("all") != 0)
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "display_watch_info");
				bAll = true;
			}

			lWatchList=oEngine.getWatchList();
			for (int i = 0; i < lWatchList.Count; i++) {
				oWatch = (WatchInfo) lWatchList[i];
				oWriteNM = new OMNM();
				sb = new StringBuilder();
				sb.Append("Watch #"+i+"\n");
				oWatch.dump(sb,bAll);
				oWriteNM.OMaddData(OMFieldIds.MNM_TEXT,sb.ToString());
				oWriteMsg.OMappendMsg(oWriteNM.OMwriteMsg());
			}
		}
	}

	/// <summary>
	/// This implements the custom page command "enable_all_watches"
	/// which enables all watches
	/// in the OmneStreamEngine process indicated.
	/// <p>
	/// This command requires the following parameters:
	/// one data packet for MNM_OMNESTREAMENGINE_NAME
	/// </p>
	/// </summary>
	public class enable_all_watches:OMPage
	{
		/// <summary>
		/// Default constructor.
		/// </summary>
		public enable_all_watches():base()
		{
		}

		/// <summary>
		/// Performs the command.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
			OmneStreamEngine oEngine;
			String sEngineName=getParam(oReadNM, OMFieldIds.MNM_OMNESTREAMENGINE_NAME);													//Read engine name
			IList lWatchList;
			
			// Try to get OmneStreamEngine
			Object oObj = oVerse.OMfetchObject(sEngineName + ":OmneStreamEngine");
			if (oObj == null)
				throw (OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "enable_all_watches"));
			
			try {
				oEngine = (OmneStreamEngine) oObj;
			} catch (InvalidCastException oE) {
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "enable_all_watches");
			}
			lWatchList=oEngine.getWatchList();

			//enabling all watches 
			for (int i = 0; i < lWatchList.Count; i++) {
				((WatchInfo) lWatchList[i]).enable();
			}
		}
	}

	/// <summary>
	/// This implements the custom page command "enable_quiet_mode"
	/// which turns on quiet mode
	/// in the OmneStreamEngine assigned to this page.
	/// </summary>
	public class enable_quiet_mode : OseStdPage
	{
		/// <summary>
		/// Default constructor.
		/// </summary>
		public enable_quiet_mode() : base()
		{
		}

		/// <summary>
		/// Performs the command.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
		   	OmneStreamEngine oEngine=getEngine();
			oEngine.PRO_bQuietMode=true;

			if(oEngine.PRO_oCmdCb!=null)
			{
				try {
					oEngine.PRO_oCmdCb.notify(OmneStreamEngine.ENABLE_QUIET_MODE,null);
				} catch (Exception e2) { }
			}
		}
	}

	/// <summary>
	/// This implements the custom page command "enable_watch"
	/// which resumes receiving watch updates.
	/// <p>
	/// This command requires the following parameters:
	/// one data packet for MNM_OMNESTREAMENGINE_NAME
	/// and one item for MNM_INDEX_FIELD.
	/// </p>
	/// </summary>
	public class enable_watch:OMPage
	{
		/// <summary>
		/// Default constructor.
		/// </summary>
		public enable_watch():base()
		{
			OMsetHelp("MNM_OMNESTREAMENGINE_NAME 1 data MNM_INDEX_FIELD 1 data + \n");
		}

		/// <summary>
		/// Performs the command.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
		{
			OmneStreamEngine oEngine;
			String sEngineName=getParam(oReadNM, OMFieldIds.MNM_OMNESTREAMENGINE_NAME);						//Read engine name
			String sIndex;
			Int32 iIndex;
			IList lWatchList;

			// Try to get OmneStreamEngine
			Object oObj = oVerse.OMfetchObject(sEngineName + ":OmneStreamEngine");
			if (oObj == null)
				throw (OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "enable_watch"));

			try {
				oEngine = (OmneStreamEngine) oObj;
			} catch (InvalidCastException oE) {
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "enable_watch");
			}

			//convert the index string to type int
			sIndex=getParam(oReadNM, OMFieldIds.MNM_INDEX_FIELD);
			try {
				iIndex = Convert.ToInt32(sIndex);
			}
			catch (FormatException oFe) {
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "enable_watch");
			}

			lWatchList = oEngine.getWatchList();
			if (iIndex < 0 || iIndex >= lWatchList.Count)
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "enable_watch");

			//Now enable the watch
			oEngine.enableWatch((WatchInfo)lWatchList[iIndex]);
		}
	}
}
