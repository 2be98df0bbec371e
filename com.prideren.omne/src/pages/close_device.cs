/*
 * Request page that closes a device by name, choosing the verse's close call from the device's
 * recorded type. The device is looked up in any state and of any type, and an unknown name is
 * NO_DATA_ERROR. I/O devices are further split by I/O type into client, server, input file and
 * output file closes.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    
    public class close_device : OMPage
    {
        public close_device()
        {
            this.OMsetHelp("MNM_DEVICE_NAME 1 data\n");
        }

        public override void OMrunPage(OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            string sDeviceName = "";
            OMDeviceInfo info = null;
            OMIODeviceInfo info2 = null;
            sDeviceName = this.getParam(oReadNM, OMFieldIds.MNM_DEVICE_NAME);
            if ((info = oVerse.OMgetDeviceInState(sDeviceName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false)) == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "close_device");
            }
            // Device types not listed below, and I/O types other than the four shown, return
            // without closing anything and without reporting an error.
            int num = info.OMgetType();
            switch (num)
            {
                case OMDeviceInfo.TIMER_DEVICE:
                    oVerse.OMcloseTimer(sDeviceName);
                    return;

                case OMDeviceInfo.IO_DEVICE:
                    // This cast needs every IO_DEVICE entry to be an OMIODeviceInfo.
                    info2 = (OMIODeviceInfo)info;
                    num = info2.OMgetIOType();
                    switch (num)
                    {
                        case OMIODeviceInfo.CLIENT_TYPE:
                            oVerse.OMcloseClient(sDeviceName);
                            return;

                        case OMIODeviceInfo.SERVER_TYPE:
                            oVerse.OMcloseServer(sDeviceName);
                            return;

                        case OMIODeviceInfo.INPUT_FILE_TYPE:
                            oVerse.OMcloseInputFile(sDeviceName);
                            return;

                        case OMIODeviceInfo.OUTPUT_FILE_TYPE:
                            oVerse.OMcloseOutputFile(sDeviceName);
                            return;
                    }
                    return;

                case OMDeviceInfo.CONNECTOR_DEVICE:
                    oVerse.OMcloseConnector(sDeviceName);
                    return;

                case OMDeviceInfo.QUEUE_DEVICE:
                    oVerse.OMcloseQueue(sDeviceName);
                    return;

                case OMDeviceInfo.EXT_DEVICE:
                    oVerse.OMcloseExt(sDeviceName);
                    return;
            }
        }
    }
}
