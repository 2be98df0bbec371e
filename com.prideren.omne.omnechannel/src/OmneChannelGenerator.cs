/*
 * Holds process-wide default settings for new channels and builds OmneChannel instances from them.
 * Each setter overwrites one static field. Each createOmneChannel call passes the current values
 * of all of them into the OmneChannel constructor, so a later change affects only channels created
 * afterwards. The certificate file default is read from the environment when the class is first
 * used, and setCertFile can replace it.
 */
using System;
using com.prideren.omne.om;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.omnechannel {
public class OmneChannelGenerator{
	  internal  static  bool PRI_bQueued = true;
	  internal  static  bool PRI_bSecure = false;
	  internal  static  string PRI_sCertFile = null;
	  internal  static  string PRI_sNmCB = null;
	  internal  static  string PRI_sFnshOpnCB = null;
	  internal  static  string PRI_sStrtClsCB = null;
	  internal  static  string PRI_sProxyAddr = null;
	  internal  static  int PRI_iFlowControlType = OmneChannel.NO_FLOW_CONTROL;
	  /// <summary>
	  /// Default passed to every new channel as its memory threshold; under throttled flow control
	  /// the queue callback compares a channel's threshold with bytes queued minus bytes consumed.
	  /// </summary>
	  internal  static  long PRI_lMemThreshold = 134217728L;
	  internal  static  OMNEVerse PRI_oVerse = null;
	  internal  static  Object PRI_oContext = null;
	  internal  static  OMStdNmCB PRI_oNmCB = null;
	/// <summary>
	/// Reads MML_SSL_CLNT_CERT_FILE once, before the class is first used; if OMgetEnv throws
	/// OMException the default stays null unless setCertFile supplies one.
	/// </summary>
	static OmneChannelGenerator() {
		try {
			 PRI_sCertFile  =  OMMisc.OMgetEnv("MML_SSL_CLNT_CERT_FILE");
		}
		catch (OMException e) {
			PRI_sCertFile = null;
		}
	}
	public static OmneChannel createOmneChannel( string sChannel) {
		// Passes null as the device, unlike the two-argument overload; every other argument is the
		// current static default.
		return  new  OmneChannel( sChannel,
									  null ,
									  PRI_sProxyAddr,
									  PRI_oNmCB,
									  PRI_sNmCB,
									  PRI_sFnshOpnCB,
									  PRI_sStrtClsCB,
									  PRI_bQueued,
									  PRI_bSecure,
									  PRI_sCertFile,
									  PRI_iFlowControlType,
									  PRI_lMemThreshold,
									  PRI_oVerse,
									  PRI_oContext ) ;
	}
	public static OmneChannel createOmneChannel( string sChannel , string sDevice) {
		// Same as the one-argument form, but the caller chooses the device name.
		return  new  OmneChannel(sChannel,
									  sDevice,
									  PRI_sProxyAddr,
									  PRI_oNmCB,
									  PRI_sNmCB,
									  PRI_sFnshOpnCB,
									  PRI_sStrtClsCB,
									  PRI_bQueued,
									  PRI_bSecure,
									  PRI_sCertFile,
									  PRI_iFlowControlType,
									  PRI_lMemThreshold,
									  PRI_oVerse,
									  PRI_oContext ) ;
	}
	public static void  setQueued( bool bQueued) {
		PRI_bQueued = bQueued;
	}
	public static bool getQueued() {
		return PRI_bQueued;
	}
	public static void  setSecure( bool bSecure) {
		PRI_bSecure = bSecure;
	}
	public static bool getSecure() {
		return PRI_bSecure;
	}
	public static void  setCertFile( string sCertFile) {
		PRI_sCertFile = sCertFile;
	}
	public static string getCertFile() {
		return PRI_sCertFile;
	}
	public static void  setServiceCB( string sNmCB) {
		PRI_sNmCB = sNmCB;
	}
	public static string getServiceCB() {
		return PRI_sNmCB;
	}
	public static void  setServiceCBObj( OMStdNmCB oNmCB) {
		PRI_oNmCB = oNmCB;
	}
	public static OMStdNmCB getServiceCBObj() {
		return PRI_oNmCB;
	}
	public static void  setFinishOpenCB( string sFnshOpnCB) {
		PRI_sFnshOpnCB = sFnshOpnCB;
	}
	public static string getFinishOpenCB() {
		return PRI_sFnshOpnCB;
	}
	public static void  setStartCloseCB( string sStrtClsCB) {
		PRI_sStrtClsCB = sStrtClsCB;
	}
	public static string getStartCloseCB() {
		return PRI_sStrtClsCB;
	}
	public static void  setProxyAddr( string sProxyAddr) {
		PRI_sProxyAddr = sProxyAddr;
	}
	public static string getProxyAddr() {
		return PRI_sProxyAddr;
	}
	public static void  setOmneVerse( OMNEVerse oVerse) {
		PRI_oVerse = oVerse;
	}
	public static OMNEVerse getOmneVerse() {
		return PRI_oVerse;
	}
	public static void  setContext( Object oContext) {
		PRI_oContext = oContext;
	}
	public static Object getContext() {
		return PRI_oContext;
	}
	/// <summary>
	/// Stored as given and handed to new channels; the stream and queue callbacks compare a
	/// channel's flow control with OmneChannel.THROTTLED_FLOW_CONTROL.
	/// </summary>
	public static void  setFlowControl( int iFlowControlType) {
		PRI_iFlowControlType = iFlowControlType;
	}
	public static int getFlowControl() {
		return PRI_iFlowControlType;
	}
	public static void  setQueueThreshold( long lThreshold) {
		PRI_lMemThreshold = lThreshold;
	}
	public static long getQueueThreshold() {
		return PRI_lMemThreshold;
	}
}
} // end namespace com.prideren.omne.omnechannel
