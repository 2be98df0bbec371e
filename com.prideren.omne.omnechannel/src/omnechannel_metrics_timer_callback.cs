/*
 * Timer callback that reports a channel's traffic for each interval between ticks. Each tick works
 * out the elapsed seconds and subtracts the counters saved at the previous tick from the channel's
 * current meters. It logs two records, one with raw counts and input/output backlogs and one with
 * per-second rates, then copies the current meters as the next baseline. The baseline and last
 * tick time belong to this callback instance, not to the channel.
 */
using System;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.omnechannel {
public class omnechannel_metrics_timer_callback: OMStdTimerCB{
	/// <summary>
	/// Snapshot of the channel meters taken at the end of the previous tick; every reported count
	/// is the current value minus this snapshot.
	/// </summary>
	protected OmneChannelMeters PRO_oPrevMeters;
	/// <summary>
	/// Time of the previous tick, reported as the reset time in whole seconds since the Unix epoch.
	/// </summary>
	protected  DateTime PRO_oLastTick;
	protected  bool PRO_bFirstTime;
	public omnechannel_metrics_timer_callback() {
		 this.PRO_oPrevMeters = new  OmneChannelMeters();
		 this.PRO_bFirstTime= true;
	}
	public override void  OMcall( string sDeviceName , Object oContext) {
		 OmneChannel oChannel  =  (OmneChannel) oContext ;
		 DateTime oCurTick ;
		 long lValue;
		 double dElapsed ;
		 double dRate ;
		// On the first tick the elapsed value comes from the meters' time since creation, and the
		// last tick is set to now, so this tick reports the current time as the reset time.
		if(this.PRO_bFirstTime ) {
			oCurTick = DateTime.Now;
			this.PRO_bFirstTime = false;
			dElapsed = oChannel.PRO_oMeters.OMelapsedSinceCreation();
			this.PRO_oLastTick = DateTime.Now;
		}
		else {
			oCurTick = DateTime.Now;
			// Later ticks use wall-clock seconds since the previous tick, so 2500 ms gives 2.5.
			dElapsed = oCurTick.Subtract(this.PRO_oLastTick ).TotalMilliseconds / 1000.0;
		}
		// A zero interval is replaced by a tiny positive value so that the rate divisions below
		// stay finite.
		if(dElapsed == 0.0 ) {
			dElapsed = 0.00000001;
		}
		 // oMsg collects raw interval counts and buffer backlogs, and oNmFmt collects the matching
		 // per-second rates; both start with the same identifying fields.
		 OMNM oMsg = new  OMNM() ;
		 OMNM oNmFmt = new  OMNM() ;
		oMsg.OMaddData(OMFieldIds.MNM_UNIQUE_NAME, oChannel.PRO_oVerse.OMgetUniqueName());
		oNmFmt.OMaddData(OMFieldIds.MNM_UNIQUE_NAME, oChannel.PRO_oVerse.OMgetUniqueName());
		oMsg.OMaddData(OMFieldIds.MNM_OMNECHANNEL_NAME, oChannel.PRO_sChannel);
		oNmFmt.OMaddData(OMFieldIds.MNM_OMNECHANNEL_NAME, oChannel.PRO_sChannel);
		oMsg.OMaddData(OMFieldIds.MNM_PROCESS_CATEGORY, OMMisc.OMgetProcCategory());
		oNmFmt.OMaddData(OMFieldIds.MNM_PROCESS_CATEGORY, OMMisc.OMgetProcCategory());
		oMsg.OMaddData(OMFieldIds.MNM_SECONDS_ELAPSED_SINCE_LAST_RESET, OMMisc.OMfmtDbl(dElapsed, 2));
		oNmFmt.OMaddData(OMFieldIds.MNM_SECONDS_ELAPSED_SINCE_LAST_RESET, OMMisc.OMfmtDbl(dElapsed, 2));
		 DateTime oOrig ;
		oOrig=new DateTime(1970, 1, 1, 0, 0, 0);
		// Converts the last tick to UTC, subtracts the epoch and truncates to whole seconds
		// through the long cast.
		lValue = (long)(this.PRO_oLastTick.ToUniversalTime().Subtract(oOrig).TotalMilliseconds / 1000.0);
		oMsg.OMaddData(OMFieldIds.MNM_RESET_TIME_SECS_SINCE_BOE, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_RESET_TIME_SECS_SINCE_BOE, Convert.ToString(lValue));
		try {
			// If a backlog query throws OMException, 0 is reported instead; the backlogs go only
			// into the raw record.
			lValue = oChannel.getPendingInput();
		}
		catch (OMException e) {
			lValue = 0L;
		}
		oMsg.OMaddData(OMFieldIds.MNM_INPUT_BUFFER_BYTES_BEHIND, Convert.ToString(lValue));
		try {
			lValue = oChannel.getPendingOutput();
		}
		catch (OMException e) {
			lValue = 0L;
		}
		oMsg.OMaddData(OMFieldIds.MNM_OUTPUT_BUFFER_BYTES_BEHIND, Convert.ToString(lValue));
		// l reads/sec
		lValue = oChannel.PRO_oMeters.OMgetLogicalReads() - this.PRO_oPrevMeters.OMgetLogicalReads();
		// lValue is promoted to double for the division, so the rate keeps its fraction.
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_BUFFERS_RECEIVED, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_BUFFERS_RECEIVED_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// msgs/sec
		lValue = oChannel.PRO_oMeters.getMsgsRcvd() - this.PRO_oPrevMeters.getMsgsRcvd();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_MESSAGES_RECEIVED, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_MESSAGES_RECEIVED_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// bytes recvd /sec
		lValue = oChannel.PRO_oMeters.OMgetBytesRecv() - this.PRO_oPrevMeters.OMgetBytesRecv();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_BYTES_RECEIVED, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_BYTES_RECEIVED_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// rq recvd /sec
		lValue = oChannel.PRO_oMeters.getRqsRcvd() - this.PRO_oPrevMeters.getRqsRcvd();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_REQUESTS_RECEIVED, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_REQUESTS_RECEIVED_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// implicit rq recvd /sec
		lValue = oChannel.PRO_oMeters.getImplicitRqsRcvd() - this.PRO_oPrevMeters.getImplicitRqsRcvd();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_IMPLICIT_REQUESTS_RECEIVED, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_IMPLICIT_REQUESTS_RECEIVED_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// rp recvd /sec
		lValue = oChannel.PRO_oMeters.getRpsRcvd() - this.PRO_oPrevMeters.getRpsRcvd();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_RESPONSES_RECEIVED, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_RESPONSES_RECEIVED_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// else recvd /sec
		lValue = oChannel.PRO_oMeters.getElseRcvd() - this.PRO_oPrevMeters.getElseRcvd();
		dRate = lValue / dElapsed;
		// These two fields are added by numeric id rather than through OMFieldIds names.
		oMsg.OMaddData(60108, Convert.ToString(lValue));
		oNmFmt.OMaddData(60208, OMMisc.OMfmtDbl(dRate, 2));
		// empty rcvd /sec
		lValue = oChannel.PRO_oMeters.getEmptyRcvd() - this.PRO_oPrevMeters.getEmptyRcvd();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_EMPTY_MESSAGES_RECEIVED, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_EMPTY_MESSAGES_RECEIVED_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// l writes /sec
		lValue = oChannel.PRO_oMeters.OMgetLogicalWrites() - this.PRO_oPrevMeters.OMgetLogicalWrites();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_BUFFERS_SENT, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_BUFFERS_SENT_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// msgs sent /sec
		lValue = oChannel.PRO_oMeters.getMsgsSent() - this.PRO_oPrevMeters.getMsgsSent();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_MESSAGES_SENT, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_MESSAGES_SENT_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// bytes sent /sec
		lValue = oChannel.PRO_oMeters.OMgetBytesSent() - this.PRO_oPrevMeters.OMgetBytesSent();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_BYTES_SENT, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_BYTES_SENT_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// rqs sent /sec
		lValue = oChannel.PRO_oMeters.getRqsSent() - this.PRO_oPrevMeters.getRqsSent();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_REQUESTS_SENT, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_REQUESTS_SENT_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// implicit rqs sent /sec
		lValue = oChannel.PRO_oMeters.getImplicitRqsSent() - this.PRO_oPrevMeters.getImplicitRqsSent();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_IMPLICIT_REQUESTS_SENT, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_IMPLICIT_REQUESTS_SENT_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// rps sent /sec
		lValue = oChannel.PRO_oMeters.getRpsSent() - this.PRO_oPrevMeters.getRpsSent();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_RESPONSES_SENT, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_RESPONSES_SENT_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// else sent /sec
		lValue = oChannel.PRO_oMeters.getElseSent() - this.PRO_oPrevMeters.getElseSent();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(60316, Convert.ToString(lValue));
		oNmFmt.OMaddData(60414, OMMisc.OMfmtDbl(dRate, 2));
		// empty sent /sec
		lValue = oChannel.PRO_oMeters.getEmptySent() - this.PRO_oPrevMeters.getEmptySent();
		dRate = lValue / dElapsed;
		oMsg.OMaddData(OMFieldIds.MNM_EMPTY_MESSAGES_SENT, Convert.ToString(lValue));
		oNmFmt.OMaddData(OMFieldIds.MNM_EMPTY_MESSAGES_SENT_PER_SEC, OMMisc.OMfmtDbl(dRate, 2));
		// Both records are logged before the snapshot and tick are advanced.
		OMMisc.OMlogNet(oMsg);
		OMMisc.OMlogNet(oNmFmt);
		// Copies the current meters as the new baseline and records this tick, so the next report
		// covers only the interval that follows.
		this.PRO_oPrevMeters = new  OmneChannelMeters(oChannel.PRO_oMeters);
		this.PRO_oLastTick = oCurTick;
	}
}
} // end namespace com.prideren.omne.omnechannel
