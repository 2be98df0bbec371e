using System;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.omnechannel {
public class omnechannel_metrics_timer_callback: OMStdTimerCB{
	protected OmneChannelMeters PRO_oPrevMeters;
	protected  DateTime PRO_oLastTick;
	protected  bool PRO_bFirstTime;
	public omnechannel_metrics_timer_callback() {
		 this.PRO_oPrevMeters = new  OmneChannelMeters();
		 this.PRO_bFirstTime= true;
	}
	public override void  OMcall( string sDeviceName , Object oContext) {
		 OmneChannel oChannel  =  (OmneChannel) oContext ;
		 DateTime oCurTick ;
		 long lCurTickMillies;
		 double lElapsed ;
		 double lRate ;
		if(this.PRO_bFirstTime ) {
			oCurTick = DateTime.Now;
			this.PRO_bFirstTime = false;
			lElapsed = oChannel.PRO_oMeters.OMelapsedSinceCreation();
			this.PRO_oLastTick = DateTime.Now;
		}
		else {
			oCurTick = DateTime.Now;
			lElapsed = oCurTick.Subtract(this.PRO_oLastTick ).TotalMilliseconds / 1000.0;
		}
		if(lElapsed == 0.0 ) {
			lElapsed = 0.00000001;
		}
		 OMNM oMsg = new  OMNM() ;
		 OMNM oNmFmt = new  OMNM() ;
		oMsg.OMaddData(30003, oChannel.PRO_oVerse.OMgetUniqueName());
		oNmFmt.OMaddData(30003, oChannel.PRO_oVerse.OMgetUniqueName());
		oMsg.OMaddData(23000, oChannel.PRO_sChannel);
		oNmFmt.OMaddData(23000, oChannel.PRO_sChannel);
		oMsg.OMaddData(10123, OMMisc.OMgetProcCategory());
		oNmFmt.OMaddData(10123, OMMisc.OMgetProcCategory());
		oMsg.OMaddData(31227, OMMisc.OMfmtDbl(lElapsed, 2));
		oNmFmt.OMaddData(31227, OMMisc.OMfmtDbl(lElapsed, 2));
		 DateTime oOrig ;
		oOrig=new DateTime(1970, 1, 1, 0, 0, 0);
		lCurTickMillies = (long)(this.PRO_oLastTick.ToUniversalTime().Subtract(oOrig).TotalMilliseconds / 1000.0);
		oMsg.OMaddData(31222, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(31222, Convert.ToString(lCurTickMillies));
		try {
			lCurTickMillies = oChannel.getPendingInput();
		}
		catch (OMException e) {
			lCurTickMillies = 0L;
		}
		oMsg.OMaddData(31210, Convert.ToString(lCurTickMillies));
		try {
			lCurTickMillies = oChannel.getPendingOutput();
		}
		catch (OMException e) {
			lCurTickMillies = 0L;
		}
		oMsg.OMaddData(31211, Convert.ToString(lCurTickMillies));
		// l reads/sec
		lCurTickMillies = oChannel.PRO_oMeters.OMgetLogicalReads() - this.PRO_oPrevMeters.OMgetLogicalReads();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60113, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60213, OMMisc.OMfmtDbl(lRate, 2));
		// msgs/sec
		lCurTickMillies = oChannel.PRO_oMeters.getMsgsRcvd() - this.PRO_oPrevMeters.getMsgsRcvd();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60100, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60200, OMMisc.OMfmtDbl(lRate, 2));
		// bytes recvd /sec
		lCurTickMillies = oChannel.PRO_oMeters.OMgetBytesRecv() - this.PRO_oPrevMeters.OMgetBytesRecv();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60114, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60214, OMMisc.OMfmtDbl(lRate, 2));
		// rq recvd /sec
		lCurTickMillies = oChannel.PRO_oMeters.getRqsRcvd() - this.PRO_oPrevMeters.getRqsRcvd();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60104, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60204, OMMisc.OMfmtDbl(lRate, 2));
		// implicit rq recvd /sec
		lCurTickMillies = oChannel.PRO_oMeters.getImplicitRqsRcvd() - this.PRO_oPrevMeters.getImplicitRqsRcvd();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60107, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60207, OMMisc.OMfmtDbl(lRate, 2));
		// rp recvd /sec
		lCurTickMillies = oChannel.PRO_oMeters.getRpsRcvd() - this.PRO_oPrevMeters.getRpsRcvd();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60101, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60201, OMMisc.OMfmtDbl(lRate, 2));
		// else recvd /sec
		lCurTickMillies = oChannel.PRO_oMeters.getElseRcvd() - this.PRO_oPrevMeters.getElseRcvd();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60108, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60208, OMMisc.OMfmtDbl(lRate, 2));
		// empty rcvd /sec
		lCurTickMillies = oChannel.PRO_oMeters.getEmptyRcvd() - this.PRO_oPrevMeters.getEmptyRcvd();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60119, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60217, OMMisc.OMfmtDbl(lRate, 2));
		// l writes /sec
		lCurTickMillies = oChannel.PRO_oMeters.OMgetLogicalWrites() - this.PRO_oPrevMeters.OMgetLogicalWrites();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60300, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60400, OMMisc.OMfmtDbl(lRate, 2));
		// msgs sent /sec
		lCurTickMillies = oChannel.PRO_oMeters.getMsgsSent() - this.PRO_oPrevMeters.getMsgsSent();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60301, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60401, OMMisc.OMfmtDbl(lRate, 2));
		// bytes sent /sec
		lCurTickMillies = oChannel.PRO_oMeters.OMgetBytesSent() - this.PRO_oPrevMeters.OMgetBytesSent();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60314, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60412, OMMisc.OMfmtDbl(lRate, 2));
		// rqs sent /sec
		lCurTickMillies = oChannel.PRO_oMeters.getRqsSent() - this.PRO_oPrevMeters.getRqsSent();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60311, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60409, OMMisc.OMfmtDbl(lRate, 2));
		// implicit rqs sent /sec
		lCurTickMillies = oChannel.PRO_oMeters.getImplicitRqsSent() - this.PRO_oPrevMeters.getImplicitRqsSent();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60122, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60415, OMMisc.OMfmtDbl(lRate, 2));
		// rps sent /sec
		lCurTickMillies = oChannel.PRO_oMeters.getRpsSent() - this.PRO_oPrevMeters.getRpsSent();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60308, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60406, OMMisc.OMfmtDbl(lRate, 2));
		// else sent /sec
		lCurTickMillies = oChannel.PRO_oMeters.getElseSent() - this.PRO_oPrevMeters.getElseSent();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60316, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60414, OMMisc.OMfmtDbl(lRate, 2));
		// empty sent /sec
		lCurTickMillies = oChannel.PRO_oMeters.getEmptySent() - this.PRO_oPrevMeters.getEmptySent();
		lRate = (double) lCurTickMillies / lElapsed;
		oMsg.OMaddData(60315, Convert.ToString(lCurTickMillies));
		oNmFmt.OMaddData(60413, OMMisc.OMfmtDbl(lRate, 2));
		OMMisc.OMlogNet(oMsg);
		OMMisc.OMlogNet(oNmFmt);
		this.PRO_oPrevMeters = new  OmneChannelMeters(oChannel.PRO_oMeters);
		this.PRO_oLastTick = oCurTick;
	}
}
} // end namespace com.prideren.omne.omnechannel
