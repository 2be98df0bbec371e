/*
 * Sends log text to a logging process over a packet stream and, in log_file mode, also appends it
 * to a local file. The constructor reads its settings from environment variables and always opens
 * the socket with initSocket; in log_file mode it also opens the file with initFile, and each
 * channel receives an "opened" message. OMlog and OMlogNet run under lock(this), refuse calls once
 * closed and count calls in an OMLogMeters. OMclose and the destructor share Finalizer, which
 * sends "closed" messages and releases the socket and file, and PRO_bClosed keeps that shutdown
 * from running twice.
 */
using System;
using System.IO;
using System.Security;
using System.Text;

namespace com.prideren.omne.om {

public class OMLogger:OMPrimal{

	protected internal OMClientPacketStream PRO_oSocket = null;  // Logger Socket

	protected internal OMLogMeters PRO_oMeters = null;  // Meters

	protected internal FileStream PRO_oFile = null;
	
	protected internal String PRO_sAddr = null;  // IP address and port #

	protected internal String PRO_sFile = null;  // Absolute File Name

	/// <summary>
	/// Either OMConstants.OM_LOG_FILE or OM_LOG_NET; the constructor throws for any other
	/// MML_LOG_TYPE.
	/// </summary>
	protected internal int PRO_iType = 0;  // log_net or log_file

	protected internal bool PRO_bClosed = false;  // Closed already?

/**********************************************************************************
 * Constructs
 **********************************************************************************/

	public OMLogger(){
		String sLoggerAddr = OMMisc.OMgetEnv("MML_LOGGER_ADDR");
		String sLogType = OMMisc.OMgetEnv("MML_LOG_TYPE");
		String sLogFile;

		// MML_LOGGER_ADDR and MML_LOG_TYPE must both be set, even for log_file, because the socket
		// is opened in either mode. The type string must equal "log_file" or "log_net" exactly.
		if(sLoggerAddr == null || sLogType == null){
			throw OMErrors.OMcreate(OMError.BAD_LOG, this, "OMLogger");
		}
		else if(sLogType.CompareTo("log_file") == 0){
			PRO_iType = OMConstants.OM_LOG_FILE;
		}
		else if(sLogType.CompareTo("log_net") == 0){
			PRO_iType = OMConstants.OM_LOG_NET;
		}
		else {
			throw OMErrors.OMcreate(OMError.BAD_LOG, this, "OMLogger");
		}
		PRO_oMeters = new OMLogMeters();
		PRO_sFile = null;
		PRO_sAddr = null;

		if(PRO_iType == OMConstants.OM_LOG_NET){
			initSocket(sLoggerAddr);
		}
		else{		
			// could be both log_file and log_net
			initSocket(sLoggerAddr);
		
			//  Log to file as well
			sLogFile = OMMisc.OMgetEnv("MML_LOG_FILE");
			// log_file mode also requires a non-empty MML_LOG_FILE, while MML_LOG_FILE_DIR may be
			// absent.
			if (sLogFile == null || sLogFile.Length == 0)
			{
				throw OMErrors.OMcreate(OMError.BAD_LOG, this, "OMLogger");
			}
			
			initFile(sLogFile, OMMisc.OMgetEnv("MML_LOG_FILE_DIR"));
		}

		PRO_bClosed = false;
	}

/***********************************************************************************
 * Protected or Package-Private methods
 ***********************************************************************************/

	protected internal virtual void sendSocket(OMMessage oMsg){
		PRO_oSocket.OMputMessage(oMsg);
	}

	protected internal virtual void sendFile(String sMsg)
	{
		try
		{
			// Flushing after every write puts each line into the file at once. An IOException from
			// either call is rethrown as OS_WRITE_FAILED.
			PRO_oFile.Write(OMMisc.OMtoBytes(sMsg), 0, sMsg.Length);
			PRO_oFile.Flush();
		}
		catch(IOException)  // The OS could not have written this file
		{
			throw OMErrors.OMcreate(OMError.OS_WRITE_FAILED, this, "OMLogger");
		}
	}

	protected internal virtual void initFile(String sFileName, String sDirName)
	{
		if (sFileName == null)
		{
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMLogger");
		}

		if (sDirName == null || sDirName.Length == 0)
		{
			PRO_sFile = sFileName;
		}
		else
		{
			// Joins the directory and file name with a backslash; an empty or missing directory
			// uses the name as given.
			PRO_sFile = sDirName + "\\" + sFileName;
		}

		try
		{
			// FileMode.Append creates the file if it is absent and writes after any existing
			// content.
			PRO_oFile = new FileStream(PRO_sFile, FileMode.Append, FileAccess.Write);
		}
		catch(FileNotFoundException)
		{
			throw OMErrors.OMcreate(OMError.OS_WRITE_FAILED, this, "OMLogger");
		}
		catch(SecurityException)
		{
			throw OMErrors.OMcreate(OMError.DENY_WRITE_ACCESS, this, "OMLogger");
		}
		
		sendFile(createLogMsg(OMMisc.OMgetProcName() + " has been opened."));
	}

	protected internal virtual void initSocket(String sLoggerAddr)
	{
		OMAddress oAddr = null;
		OMNM oNM = null;

		// Resolve the IP address and port number for the Logging process
		String sIPAddr = null;

		oAddr = OMResolver.OMresolveAddrType(sLoggerAddr);

		// An IP address type uses the resolved address and a DNS type uses the host name; any
		// other type is rejected.
		if (oAddr.OMgetType() == OMConstants.OM_ADDR_IP){
			sIPAddr = oAddr.OMgetAddress();
		}
		else if(oAddr.OMgetType() == OMConstants.OM_ADDR_DNS){
			sIPAddr = oAddr.OMgetHost();
		}
		else{
			throw OMErrors.OMcreate(OMError.INVALID_INDEX, this, "OMLogger");
		}

		// Establish a Client Send Channel
		try{
			PRO_oSocket = new OMClientPacketStream(sIPAddr, oAddr.OMgetPort(), "OMlogger");
		}
		catch(OMException){
			throw OMErrors.OMcreate(OMError.CANT_START_LOGGER, this, "OMLogger");
		}

		// Kept as "host:port" for OMdump to show.
		PRO_sAddr = sIPAddr + ":" + oAddr.OMgetPort();

		// Construct and send the first mesage
		oNM = createLogNM((OMMisc.OMgetProcName() + " has been opened."));
		addLogHdr(oNM);
		sendSocket(oNM.OMwriteMsg());
	}

	protected internal virtual String createLogMsg(String sText){
		String sLogMsg = null;

		// Builds one line of the form time host user process[id] : text, ending in a newline. The
		// socket path carries the same fields as separate OMNM entries through addLogHdr.
		sLogMsg = OMMisc.OMgetFmtTime(DateTime.Now, 9) +
             	  " " +
             	  OMMisc.OMgetHostName() +
             	  " " +
			      getUserName() +
			      " " +
        	      OMMisc.OMgetProcName() +
			      "[" +
			      OMMisc.OMgetProcId() +
        	      "] : " +
        	      sText +
        	      "\n";
		return sLogMsg;
	}

	protected internal virtual OMNM createLogNM(String sText){
		OMNM oNM = new OMNM();
		oNM.OMaddData(OMConstants.OM_TEXT_MSG, sText);
		return oNM;
	}

	/// <summary>
	/// Stamps process name, process id, user, host and current time onto the message. OMlogNet
	/// calls it on the caller's own OMNM, so that object is changed.
	/// </summary>
	protected internal virtual void addLogHdr(OMNM oNM){
		oNM.OMaddData(OMConstants.OM_PROC_NAME, OMMisc.OMgetProcName());
		oNM.OMaddData(OMConstants.OM_PROC_ID, OMMisc.OMgetProcId());
		oNM.OMaddData(OMConstants.OM_USER_NAME_MSG, getUserName());
		oNM.OMaddData(OMConstants.OM_HOST_MSG, OMMisc.OMgetHostName());
		oNM.OMaddData(OMConstants.OM_UTC_TIME, OMMisc.OMgetFmtTime(DateTime.Now, 9));
	}

	/// <summary>
	/// Environment.UserName is tried first, and OMMisc.OMgetUserName is used only when that is null
	/// or empty.
	/// </summary>
	protected internal virtual String getUserName(){
		String sUserName = "";
		// First, get the user name of the environment
		sUserName = System.Environment.UserName;
		// if user name is not available, fall back to the login name
		if(sUserName == null || sUserName == ""){	
			sUserName = OMMisc.OMgetUserName();
		}
		return sUserName;
	}

/**********************************************************************************
 * PUBLIC METHODS
 **********************************************************************************/

	public virtual void OMlogNet(OMNM oWriteNM)
	{
		lock(this){
			// A closed logger reports NULL_PARAMETERS, the same error as a null message.
			if(oWriteNM == null || PRO_bClosed){
				throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMlogNet");
			}
		
			addLogHdr(oWriteNM);
			sendSocket(oWriteNM.OMwriteMsg());
			PRO_oMeters.OMincLogNetCalls();
		}
	}

	public virtual void OMlog(String sMsg)
	{
		lock(this){

			if (sMsg == null || PRO_bClosed){
				throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMlog");
			}
			// In file mode the text goes only to the file. Otherwise it goes through OMlogNet,
			// which takes the same lock again (Monitor locks are re-entrant) and counts a net
			// call, so one OMlog in net mode raises both meters.
			if (PRO_iType == OMConstants.OM_LOG_FILE){
				sendFile(createLogMsg(sMsg));
			}
			else {
				OMlogNet(createLogNM(sMsg));
			}
			PRO_oMeters.OMincLogCalls();
		}
	}

	public virtual void OMclose(){
		lock(this){
			if (PRO_bClosed){
				throw OMErrors.OMcreate(OMError.LOG_CLOSED, this, "OMclose");
			}
	
			try{
				// Any failure inside Finalizer is ignored, and the logger is marked closed
				// regardless, so a second OMclose throws LOG_CLOSED.
				this.Finalizer();
			}catch(Exception){
			}
			PRO_bClosed = true;
		}
	}

	public virtual OMLogMeters OMgetMeters()
	{
		return PRO_oMeters;
	}

	public virtual void OMresetMeters()
	{
		PRO_oMeters.OMreset();
	}

	public virtual void OMdump()
	{
		StringBuilder buf = new StringBuilder();
		OMdump(buf);
		Console.Out.WriteLine(buf.ToString());
	}

	/// <summary>
	/// Appends the log type, the server address, the file name when one is set, the meter start
	/// date and time, and both call counts; the no-argument OMdump prints the same text to the
	/// console.
	/// </summary>
	public virtual void OMdump(StringBuilder oBuf)
	{
		oBuf.Append("<OMLogger> (" + this.GetHashCode() + ")\n\n");

		switch (PRO_iType) {
		case OMConstants.OM_LOG_FILE:
			oBuf.Append("      Log Type : log_file\n");
			break;
		case OMConstants.OM_LOG_NET:
			oBuf.Append("      Log Type : log_net\n");
			break;
			default:
			oBuf.Append("      Log Type : unknown\n");
			break;
		}

		oBuf.Append("    Log Server : " + PRO_sAddr + "\n");

		if (PRO_sFile != null) {
			oBuf.Append("      Log File : " + PRO_sFile + "\n");
		}

		oBuf.Append("\n");

		oBuf.Append("Log Start Date : " + PRO_oMeters.OMgetFmtCreationDate() + "\n");
		oBuf.Append("Log Start Time : " + PRO_oMeters.OMgetFmtCreationTime() + "\n");
		oBuf.Append("\n");

		String sNum = Convert.ToString(PRO_oMeters.OMgetLogCalls());
		oBuf.Append("     Log calls : " + OMMisc.OMrightAdjust(sNum, 12) + "\n");

		sNum = Convert.ToString(PRO_oMeters.OMgetLogNetCalls());
		oBuf.Append(" Log Net calls : " + OMMisc.OMrightAdjust(sNum, 12) + "\n");
	}
	
/**********************************************************************************
 * DESTRUCTORS
 **********************************************************************************/
	~OMLogger(){
		this.Finalizer();
	}

	protected virtual void Finalizer(){
		if (PRO_bClosed ){
			return;
		}

		// Each step has its own try, so a failure in sending the closed message or closing the
		// socket does not stop the file from being closed.
		try{
			// Send offline message
			OMNM oNM = createLogNM(OMMisc.OMgetProcName() + " has been closed.");
			addLogHdr(oNM);
			sendSocket(oNM.OMwriteMsg());
		}catch(Exception){
		}

		try{
			PRO_oSocket.OMclosePacketStream();
		}catch(Exception){
		}

		try{
			if(PRO_oFile != null){
				try{
					sendFile(createLogMsg(OMMisc.OMgetProcName() + " has been closed."));
				}finally{
					PRO_oFile.Close();
				}
			}
		}catch(ObjectDisposedException){
		}
		catch(Exception){
		}
	}
}

}
