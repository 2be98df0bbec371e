/*
 * Reports an OmneChannel's traffic as per-second rates over the time since its meters were last
 * reset. It uses the same name lookup and the same OM_NOVOBJ and OM_INDMD checks as the other
 * channel pages. It then reads the elapsed seconds from the channel's PRO_oMeters and prints the
 * reset time taken from getMeters(). Each counter is divided by the elapsed time, and the quotient
 * is formatted to two decimals in a column of width 12. The text is returned as one MNM_OMLIST
 * item appended to oWriteMsg.
 */
using System;
using System.Text;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Rates of an OmneChannel.
	/// <p>
	/// Create a display of omnecommand rates derived from the interval activity.
	/// </p>
	/// @omdb display_channel_rates
	/// @omnm display_channel_rates Msg#display_channel_rates:Display channel rates
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// </summary>
    public class display_channel_rates : OMPage
    {
		/// <summary>
		/// Divisor used when no time has elapsed since the reset, so the divisions below never
		/// divide by zero. With it, any nonzero counter shows as a very large rate: for example, 3
		/// messages give 300000000 per second.
		/// </summary>
		private const double SEED_DEFAULT = 1e-08;

        /// <summary>
		/// Constructor.
        /// </summary>
        public display_channel_rates()
        {
            OMsetHelp("MNM_OMNECHANNEL_NAME 1 data\n");
        }
        /// <summary>
		/// Displays information about the rates of a channel.
        /// </summary>
        /// <param name="oVerse">A reference to an OMNEVerse.</param>
        /// <param name="sDeviceName">Name of device client is connected on.</param>
        /// <param name="oReadNM">Input network message.</param>
        /// <param name="oWriteMsg">Output messages.</param>
        /// <param name="sLang">Language.</param> 
        public override void OMrunPage(OMNEVerse oVerse, String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, String sLang)
        {
			OmneChannel oChannel;
			object oObj;
			string omneChannelName = getParam(oReadNM, OMMsgDef.MNM_OMNECHANNEL_NAME);
			oObj = oVerse.OMfetchObject(omneChannelName + ":OmneChannel");
			if(oObj == null)
			{
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "display_channel_rates");
			}
            try
            {
                oChannel = (OmneChannel)oObj;
			}
            catch (InvalidCastException)
            {
				throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "display_channel_rates");
			}
			
			OmneChannelMeters meters = oChannel.getMeters();
			OMNM oOn = new OMNM();
			StringBuilder sb = new StringBuilder();
			string s1;
			string s2;
			string s3;
			string s4;
			double d1;

			// The elapsed seconds since the last reset are the single divisor for every rate in
			// the report. Only a value of exactly 0 is replaced; any other value is used as it is.
			double seed = oChannel.PRO_oMeters.OMelapsedSinceReset();
			if(seed == 0)
				seed = SEED_DEFAULT;		// sec

			// The start time comes from getMeters().OMgetResetTime(), while the counters and the
			// elapsed time come from PRO_oMeters. Two formatted parts of ts are printed with s1
			// before s2, followed by the elapsed seconds to two decimals.
			DateTime ts = meters.OMgetResetTime();
			s2 = OMMisc.OMgetFmtTime(ts, 1);
			s1 = OMMisc.OMgetFmtTime(ts, 3);
			sb.Append("             Rates start time : " + s1 + " " + s2 + " (" + OMMisc.OMfmtDbl(seed,2) + " seconds ago)\n\n");

			// Each rate is counter / seed. For example, 500 buffers read over 250 seconds gives 2,
			// which is then formatted by OMfmtDbl with 2 and right-adjusted to width 12.
			d1 = oChannel.PRO_oMeters.OMgetLogicalReads() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("             Buffers read/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.getMsgsRcvd() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("            Messages read/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.OMgetBytesRecv() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("               Bytes read/sec : " + s4 + "\n\n");

			// Request, implicit request and response rates form their own group; the bytes row
			// above ends with two newlines to separate it.
			d1 = oChannel.PRO_oMeters.getRqsRcvd() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("            Requests read/sec : " + s4 + "\n");
			d1 = oChannel.PRO_oMeters.getImplicitRqsRcvd() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("   Implicit requests read/sec : " + s4 + "\n");
			d1 = oChannel.PRO_oMeters.getRpsRcvd() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("           Responses read/sec : " + s4 + "\n");

			// The getElseRcvd counter is labelled "Data messages" here, and the extra newline is
			// appended after the rate is computed but before the row, so it opens the data and
			// empty group.
			d1 = oChannel.PRO_oMeters.getElseRcvd() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("\n");
			sb.Append("       Data messages read/sec : " + s4 + "\n");
					       
			d1 = oChannel.PRO_oMeters.getEmptyRcvd() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("      Empty messages read/sec : " + s4 + "\n\n");

			// The written section repeats the read section's counters in the same order, using the
			// Sent getters in place of the received ones.
			d1 = oChannel.PRO_oMeters.OMgetLogicalWrites() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("          Buffers written/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.getMsgsSent() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("         Messages written/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.OMgetBytesSent() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("            Bytes written/sec : " + s4 + "\n\n");

			d1 = oChannel.PRO_oMeters.getRqsSent() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("         Requests written/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.getImplicitRqsSent() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("Implicit requests written/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.getRpsSent() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("        Responses written/sec : " + s4 + "\n\n");

			d1 = oChannel.PRO_oMeters.getElseSent() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("    Data messages written/sec : " + s4 + "\n");
			       
			d1 = oChannel.PRO_oMeters.getEmptySent() / seed;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("   Empty messages written/sec : " + s4 + "\n");
			// The whole report is one string in one MNM_OMLIST item, so the receiver gets every
			// rate as a single block of text.
			oOn.OMaddData(OMMsgDef.MNM_OMLIST, sb.ToString());
			oWriteMsg.OMappendMsg(oOn.OMwriteMsg());
		}
	}
}
