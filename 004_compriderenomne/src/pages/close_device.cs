/*
 * Closes a named device by calling the verse's close method for its kind. The kind comes from the
 * device info's type and, for io devices, from the io subtype.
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
            sDeviceName = this.getParam(oReadNM, 0x2710);
            // A device that this lookup cannot find raises error 7.
            if ((info = oVerse.OMgetDeviceInState(sDeviceName, 8, 6, false)) == null)
            {
                throw OMErrors.OMcreate(7, this, "close_device");
            }
            // Type 1 is a timer, 2 is io, 3 a connector, 4 a queue and 5 an external device. Any
            // other type, or an io subtype outside 1 to 4, returns without closing anything.
            int num = info.OMgetType();
            switch (num)
            {
                case 1:
                    oVerse.OMcloseTimer(sDeviceName);
                    return;

                case 2:
                    info2 = (OMIODeviceInfo)info;
                    num = info2.OMgetIOType();
                    switch (num)
                    {
                        case 1:
                            oVerse.OMcloseClient(sDeviceName);
                            return;

                        case 2:
                            oVerse.OMcloseServer(sDeviceName);
                            return;

                        case 3:
                            oVerse.OMcloseInputFile(sDeviceName);
                            return;

                        case 4:
                            oVerse.OMcloseOutputFile(sDeviceName);
                            return;
                    }
                    return;

                case 3:
                    oVerse.OMcloseConnector(sDeviceName);
                    return;

                case 4:
                    oVerse.OMcloseQueue(sDeviceName);
                    return;

                case 5:
                    oVerse.OMcloseExt(sDeviceName);
                    return;
            }
        }
    }
}
