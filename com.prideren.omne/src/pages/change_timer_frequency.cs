/*
 * Request page that changes how often a named timer device runs. The new frequency is multiplied
 * by 1000, truncated and checked. It is then stored on the timer's device info and, when a live
 * timer device object exists, passed to that device too.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    using System;
    
    public class change_timer_frequency : OMPage
    {
        public change_timer_frequency()
        {
            this.OMsetHelp("MNM_DEVICE_NAME 1 data MNM_TM_EXEC_FREQUENCY 1 data\n");
        }

        public override void OMrunPage(OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            string sDeviceName = "";
            string sFreq = "";
            OMDeviceInfo info = null;
            OMTimerDeviceInfo info2 = null;
            OMTimerDevice device = null;
            long num = 0L;
            sDeviceName = this.getParam(oReadNM, OMFieldIds.MNM_DEVICE_NAME);
            sFreq = this.getParam(oReadNM, OMFieldIds.MNM_TM_EXEC_FREQUENCY);
            try
            {
                // For example, "1.5" becomes 1500, while "0.0005" truncates to 0; zero and
                // negative results are rejected below, as is text that double.Parse cannot read.
                num = (long) (1000.0 * double.Parse(sFreq));
            }
            catch (FormatException)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "change_timer_frequency");
            }
            if (num <= 0L)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "change_timer_frequency");
            }
            // The lookup asks for DEV_TIMER in any state, and a null result is NO_DATA_ERROR.
            if ((info = oVerse.OMgetDeviceInState(sDeviceName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TIMER, false)) == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "change_timer_frequency");
            }
            info2 = (OMTimerDeviceInfo) info;
            // The stored frequency is updated before the closed check, so a closed timer keeps the
            // new value even though the request then fails with NO_HANDLE_ERROR.
            info2.OMsetFrequency(num);
            if (info2.OMgetState() == OMStatus.DEVICE_CLOSED)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "change_timer_frequency");
            }
            // Only an open timer that has a device object gets its running frequency changed.
            if ((device = (OMTimerDevice) info2.OMgetDevice()) != null)
            {
                device.OMsetTimerFreq(num);
            }
        }
    }
}
