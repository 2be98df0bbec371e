using System;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Enable channel heartbeat to detect a loss of connection
	/// and attempt to connect again.
	/// <p>
	/// Causes the remote OmneChannel to be sent a connection heartbeat message
	/// to determine if the connection is alive and to re-establish a connection
	/// if it has been lost.  Call this method to automatically enable channel reconnect.
	/// </p>
	/// @omdb enable_channel_heartbeat
	/// @omnm enable_channel_heartbeat Msg#enable_channel_heartbeat:Enable channel heartbeat
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// @omnmparam TM_EXEC_FREQUENCY Req MNM_TM_EXEC_FREQUENCY.  Heartbeat exchange frequency in seconds.
	/// </summary>
    public class enable_channel_heartbeat : OMPage
    {
        /// <summary>
		/// Constructor.
        /// </summary>
        public enable_channel_heartbeat()
        {
            OMsetHelp("MNM_OMNECHANNEL_NAME 1 data MNM_TM_EXEC_FREQUENCY 1 data\n");
        }
        /// <summary>
		/// Execute page.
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
			string sFreq = getParam(oReadNM, OMMsgDef.MNM_TM_EXEC_FREQUENCY);
			oObj = oVerse.OMfetchObject(omneChannelName + ":OmneChannel");
			if(oObj == null)
			{
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "enable_channel_heartbeat");
			}
            try
            {
                oChannel = (OmneChannel) oObj;
			}
            catch (InvalidCastException)
            {
				throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "enable_channel_heartbeat");
			}
			double sec;
			long msec;
			try
			{
				sec = Convert.ToDouble(sFreq);
				msec = (long) (1000 * sec);
			}
            catch (FormatException)
            {
                throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "enable_channel_heartbeat");
            }
            catch (OverflowException)
            {
                throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "enable_channel_heartbeat");
            }
			oChannel.enableHeartbeat(msec);
		}
	}
}
