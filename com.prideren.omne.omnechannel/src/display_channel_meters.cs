/*
 * Looks up an OmneChannel in the verse by name, reads its meter counters and formats them as a
 * fixed text report. The lookup, the two error checks and the output step follow the same pattern
 * as the other channel pages. Each counter becomes one line: a label padded with leading spaces so
 * the colons line up, then the value passed through OMMisc.OMrightAdjust with width 12. Received
 * counters come first, then sent counters in the same order. The report is returned as a single
 * data item appended to the output message.
 */
using System;
using System.Text;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Meters used to information on an OmneChannel.
	/// <p>
	/// Create a display of the namev meters.  This shows
	/// allways accumulate.
	/// </p>
	/// @omdb display_channel_meters
	/// @omnm display_channel_meters Msg#display_channel_meters:Display channel meters
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// </summary>
    public class display_channel_meters : OMPage
    {
        /// <summary>
		/// Constructor.
        /// </summary>
        public display_channel_meters()
        {
            // Registers the help text naming the one parameter this page reads,
            // MNM_OMNECHANNEL_NAME.
            OMsetHelp("MNM_OMNECHANNEL_NAME 1 data\n");
        }
        /// <summary>
		/// Displays information about channel.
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
			// Channels are stored in the verse under their name plus the suffix ":OmneChannel", so
			// a channel named east is fetched as east:OmneChannel.
			oObj = oVerse.OMfetchObject(omneChannelName + ":OmneChannel");
			// A missing object raises OM_NOVOBJ before any output is built, so the caller gets an
			// error and no partial report.
			if(oObj == null)
			{
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "display_channel_meters");
			}
            // If the key holds an object of another type, the explicit cast throws
            // InvalidCastException, which is reported as OM_INDMD.
            try
            {
                oChannel = (OmneChannel)oObj;
			}
            catch (InvalidCastException)
            {
				throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "display_channel_meters");
			}

			// All figures below are read from this one meters object, each through its own getter.
			OmneChannelMeters meters = oChannel.getMeters();
			OMNM oOn = new OMNM();
			StringBuilder sb = new StringBuilder();
			string s1;
			string s2;

			// Every block repeats the same three steps: convert the counter to a string,
			// right-adjust it to 12 columns, and append it after its padded label.
			s1 = Convert.ToString(meters.OMgetLogicalReads());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("          Buffers received : " + s2 + "\n");

			s1 = Convert.ToString(meters.getMsgsRcvd());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("         Messages received : " + s2 + "\n");

			s1 = Convert.ToString(meters.OMgetBytesRecv());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("            Bytes received : " + s2 + "\n");

			// Blank lines split the received section into groups: buffers, messages and bytes;
			// requests, implicit requests and responses; else and empty messages; largest sizes.
			sb.Append("\n");
			s1 = Convert.ToString(meters.getRqsRcvd());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("         Requests received : " + s2 + "\n");

			s1 = Convert.ToString(meters.getImplicitRqsRcvd());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("Implicit requests received : " + s2 + "\n");

			s1 = Convert.ToString(meters.getRpsRcvd());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("        Responses received : " + s2 + "\n");
    
			sb.Append("\n");
			s1 = Convert.ToString(meters.getElseRcvd());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("    Else messages received : " + s2 + "\n");

			s1 = Convert.ToString(meters.getEmptyRcvd());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("   Empty messages received : " + s2 + "\n");

			sb.Append("\n");
			s1 = Convert.ToString(meters.OMgetLargestLogicalRcvd());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("   Largest buffer received : " + s2 + "\n");

			s1 = Convert.ToString(meters.getLargestMsgRcvd());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("  Largest message received : " + s2 + "\n");

			// The sent section uses the same groups and the same order as the received section, so
			// matching counters can be compared line by line.
			sb.Append("\n");
			s1 = Convert.ToString(meters.OMgetLogicalWrites());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("              Buffers sent : " + s2 + "\n");
        
			s1 = Convert.ToString(meters.getMsgsSent());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("             Messages sent : " + s2 + "\n");

			s1 = Convert.ToString(meters.OMgetBytesSent());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("                Bytes sent : " + s2 + "\n");

			sb.Append("\n");
			s1 = Convert.ToString(meters.getRqsSent());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("             Requests sent : " + s2 + "\n");

			s1 = Convert.ToString(meters.getImplicitRqsSent());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("    Implicit Requests sent : " + s2 + "\n");

			s1 = Convert.ToString(meters.getRpsSent());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("            Responses sent : " + s2 + "\n");

			sb.Append("\n");
			s1 = Convert.ToString(meters.getElseSent());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("        Else messages sent : " + s2 + "\n");

			s1 = Convert.ToString(meters.getEmptySent());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("       Empty messages sent : " + s2 + "\n");

			sb.Append("\n");
			s1 = Convert.ToString(meters.OMgetLargestLogicalSent());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("       Largest buffer sent : " + s2 + "\n");

			s1 = Convert.ToString(meters.getLargestMsgSent());
			s2 = OMMisc.OMrightAdjust(s1, 12);
			sb.Append("      Largest message sent : " + s2 + "\n");

			sb.Append("\n");
			// The whole report is stored as one MNM_OMLIST value in a new OMNM and appended to
			// oWriteMsg once.
			oOn.OMaddData(OMMsgDef.MNM_OMLIST, sb.ToString());

			oWriteMsg.OMappendMsg(oOn.OMwriteMsg());
		}
	}
}
