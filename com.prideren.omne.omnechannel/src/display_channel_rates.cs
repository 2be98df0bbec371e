/*
 * Reports per-second rates for a named OmneChannel. The channel is looked up in the verse by name,
 * and its elapsed time and counters are read from the channel's PRO_oMeters. Each counter is
 * divided by the elapsed seconds and formatted, and the lines are built in one StringBuilder. The
 * reset time shown in the header comes from getMeters() instead. The finished text goes back as a
 * single list item in the output message.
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
		/// Stands in for an elapsed time of zero, because dividing a double by zero gives Infinity
		/// or NaN. For example, 5 messages with zero elapsed time show as 5 / 1e-08 = 500000000.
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
			// Objects are keyed by name plus a type suffix, so channel "main" is fetched as
			// "main:OmneChannel".
			oObj = oVerse.OMfetchObject(omneChannelName + ":OmneChannel");
			// A missing channel raises OM_NOVOBJ before any meter is read.
			if(oObj == null)
			{
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "display_channel_rates");
			}
            // An object stored under the key that is not an OmneChannel raises OM_INDMD instead of
            // a raw cast exception.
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

			// This value is the single denominator for every rate below, so all rates cover the
			// same interval since the last meter reset.
			double dElapsedSecs = oChannel.PRO_oMeters.OMelapsedSinceReset();
			if(dElapsedSecs == 0)
				dElapsedSecs = SEED_DEFAULT;		// sec

			// The reset time is formatted twice with different format codes, and s1 is printed
			// before s2 in the header.
			DateTime ts = meters.OMgetResetTime();
			s2 = OMMisc.OMgetFmtTime(ts, 1);
			s1 = OMMisc.OMgetFmtTime(ts, 3);
			sb.Append("             Rates start time : " + s1 + " " + s2 + " (" + OMMisc.OMfmtDbl(dElapsedSecs,2) + " seconds ago)\n\n");

			// Every rate follows the same steps: divide the count by elapsed seconds, format it
			// with precision argument 2, then pad it to width 12 so the columns line up. For
			// example, 1200 buffers over 60 seconds gives 20.
			d1 = oChannel.PRO_oMeters.OMgetLogicalReads() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("             Buffers read/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.getMsgsRcvd() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("            Messages read/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.OMgetBytesRecv() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("               Bytes read/sec : " + s4 + "\n\n");

			d1 = oChannel.PRO_oMeters.getRqsRcvd() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("            Requests read/sec : " + s4 + "\n");
			d1 = oChannel.PRO_oMeters.getImplicitRqsRcvd() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("   Implicit requests read/sec : " + s4 + "\n");
			d1 = oChannel.PRO_oMeters.getRpsRcvd() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("           Responses read/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.getElseRcvd() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			// A blank line goes before the data message rate to set it apart from the request and
			// response rates above.
			sb.Append("\n");
			sb.Append("       Data messages read/sec : " + s4 + "\n");
					       
			d1 = oChannel.PRO_oMeters.getEmptyRcvd() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("      Empty messages read/sec : " + s4 + "\n\n");

			d1 = oChannel.PRO_oMeters.OMgetLogicalWrites() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("          Buffers written/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.getMsgsSent() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("         Messages written/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.OMgetBytesSent() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("            Bytes written/sec : " + s4 + "\n\n");

			d1 = oChannel.PRO_oMeters.getRqsSent() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("         Requests written/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.getImplicitRqsSent() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("Implicit requests written/sec : " + s4 + "\n");

			d1 = oChannel.PRO_oMeters.getRpsSent() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("        Responses written/sec : " + s4 + "\n\n");

			d1 = oChannel.PRO_oMeters.getElseSent() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("    Data messages written/sec : " + s4 + "\n");
			       
			d1 = oChannel.PRO_oMeters.getEmptySent() / dElapsedSecs;
			s3 = OMMisc.OMfmtDbl(d1,2);
			s4 = OMMisc.OMrightAdjust(s3, 12);
			sb.Append("   Empty messages written/sec : " + s4 + "\n");
			// The whole report travels as one MNM_OMLIST value in a new OMNM, so the caller
			// receives one message rather than a message per rate.
			oOn.OMaddData(OMMsgDef.MNM_OMLIST, sb.ToString());
			oWriteMsg.OMappendMsg(oOn.OMwriteMsg());
		}
	}
}
