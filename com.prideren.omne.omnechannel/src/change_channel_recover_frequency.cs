using System;
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// OmneChannel recovery frequency
	/// <p>
	/// Determines how often recovery processes run.  These only
	/// run when a former connection to the remote OmneChannel is reconnected.
	/// Valid values are [0,maxint] where 0 is an abnormal value
	/// used at runtime when ClearCloseMessages() is called.
	/// </p>
	/// @omdb change_channel_recover_frequency
	/// @omnm change_channel_recover_frequency Msg#change_channel_recover_frequency:Change the channel recovery frequency
	/// @omnmparam OMNECHANNEL_NAME Req MNM_OMNECHANNEL_NAME.  Name the omnechannel object.
	/// @omnmparam TM_EXEC_FREQUENCY Req MNM_TM_EXEC_FREQUENCY.  Frequency in seconds.
	/// </summary>
    public class change_channel_recover_frequency : OMPage
    {
        /// <summary>
        ///  Constructor.
        /// </summary>
        public change_channel_recover_frequency()
        {
            OMsetHelp("MNM_OMNECHANNEL_NAME 1 data MNM_TM_EXEC_FREQUENCY 1 data\n");
        }
        /// <summary>
        /// Execute page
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
				throw OMErrors.OMcreate(OMMsgDef.OM_NOVOBJ, this, "change_channel_recover_frequency");
			}
            try
            {
                oChannel = (OmneChannel) oObj;
			}
            catch (InvalidCastException)
            {
				throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "change_channel_recover_frequency");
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
				throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "change_channel_recover_frequency");
			}
            catch (OverflowException)
            {
                throw OMErrors.OMcreate(OMMsgDef.OM_INDMD, this, "change_channel_recover_frequency");
            }
			oChannel.setRecoverFreq(msec);
		}
	}
}
