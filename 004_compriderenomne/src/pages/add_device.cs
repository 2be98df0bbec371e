/*
 * Handles a request to create a device. It reads the name, type, routine names and optional
 * settings from the incoming OMNM. It checks that the type and the routine name read from field
 * 0x2715 (sclClosRtn) form an allowed pair with their required parameters. It then calls the
 * matching OMadd method on the verse, all of them with the "callbacks_encyclopaedia"
 * encyclopaedia. Afterwards it looks up the new device and sets its group name and category.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    using System;
    
    public class add_device : OMPage
    {
        public add_device()
        {
            this.OMsetHelp("MNM_DEVICE_NAME 1 data MNM_DEVICE_TYPE 1 data MNM_DEVICE_OPEN_ROUTINE_NAME 1 data [MNM_GROUP_NAME 1 data] [MNM_DEVICE_CATEGORY 1 data] [MNM_DEVICE_RELATED_NAME 1 data] [MNM_PHYSICAL_DEVICE_NAME 1 data] [MNM_DEVICE_SERVICE_ROUTINE_NAME 1 data] [MNM_FINISH_OPEN_ROUTINE_NAME 1 data] [MNM_START_CLOSE_ROUTINE_NAME 1 data] [MNM_TM_EXEC_FREQUENCY 1 data] [MNM_DEVICE_RECOVER_FREQUENCY 1 data] \n");
        }

        public override void OMrunPage(OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            OMDeviceInfo info = null;
            string sDeviceName = null;
            string sGroupName = null;
            string sDeviceCat = null;
            string sRelDevice = null;
            string sPhyDevice = null;
            string sDType = null;
            string openRtn = null;
            string serviceRtn = null;
            string finOpenRtn = null;
            string sclClosRtn = null;
            string sFreq = null;
            string sReConnFreq = null;
            // Connector and broadcast connector devices also get this callback encyclopaedia.
            string callBackEncName = "connector_callback";
            string encName = "callbacks_encyclopaedia";
            string client = "open_client";
            string ssl_client = "open_ssl_client";
            string broadcast_client = "open_broadcast_client";
            string connector = "open_connector";
            string broadcast_connector = "open_broadcast_connector";
            string input_file = "open_input_file";
            string output_file = "open_output_file";
            string broadcast_output_file = "open_broadcast_output_file";
            string timer = "open_timer";
            string  queue = "open_queue";
            string external = "open_external";
            // Default of 4000, passed to client devices when no frequency field is sent.
            long num = 0x0fa0L;
            sDeviceName = this.getParam(oReadNM, 0x2710);
            sDType = this.getParam(oReadNM, 0x2711);
            sGroupName = this.getOptParam(oReadNM, 0x2971);
            sDeviceCat = this.getOptParam(oReadNM, 0x278a);
            sPhyDevice = this.getOptParam(oReadNM, 0x2713);
            sRelDevice = this.getOptParam(oReadNM, 0x2737);
            // With no related device given, the device counts as related to itself.
            if (sRelDevice.Length == 0)
            {
                sRelDevice = sDeviceName;
            }
            sclClosRtn = this.getParam(oReadNM, 0x2715);
            openRtn = this.getOptParam(oReadNM, 0x2716);
            serviceRtn = this.getOptParam(oReadNM, 0x2907);
            finOpenRtn = this.getOptParam(oReadNM, 0x2908);
            sFreq = this.getOptParam(oReadNM, 0x5dc0);
            // Reads a second value of the same field. For an external device, the two values
            // become sFreq and sReConnFreq.
            sReConnFreq = this.getOptParam(oReadNM, 0x5dc0, 1);
            // Each device type allows only certain sclClosRtn values, and most require an open
            // routine. A wrong pairing raises error 7, and an unknown type raises error 6.
            if (sDType.CompareTo("timer") == 0)
            {
                if (sclClosRtn.CompareTo(timer) != 0)
                {
                    throw OMErrors.OMcreate(7, this, "add_device");
                }
                if (openRtn == "")
                {
                    throw OMErrors.OMcreate(7, this, "add_device");
                }
                // A timer must send a frequency field. It replaces the value read earlier from
                // 0x5dc0.
                sReConnFreq = this.getParam(oReadNM, 0x271c);
                try
                {
                    // The parsed number is multiplied by 1000, so "2.5" gives 2500. double.Parse
                    // uses the current culture's decimal separator. A non-number, or a result of 0
                    // or below (for example "0.0004", which gives 0), raises error 6.
                    num = (long) (1000.0 * double.Parse(sReConnFreq));
                }
                catch (FormatException)
                {
                    throw OMErrors.OMcreate(6, this, "add_device");
                }
                if (num <= 0L)
                {
                    throw OMErrors.OMcreate(6, this, "add_device");
                }
            }
            else if (sDType.CompareTo("io") == 0)
            {
                // The io kinds are client, ssl and broadcast clients (open routine required,
                // frequency optional), input file and connectors (open routine required), and
                // output files (no extra check).
                if (sclClosRtn.CompareTo(client) != 0 && sclClosRtn.CompareTo(ssl_client) != 0 && sclClosRtn.CompareTo(broadcast_client) != 0)
                {
                    if (sclClosRtn.CompareTo(input_file) == 0)
                    {
                        if (openRtn == "")
                        {
                            throw OMErrors.OMcreate(7, this, "add_device");
                        }
                    }
                    else if (sclClosRtn.CompareTo(connector) != 0 && sclClosRtn.CompareTo(broadcast_connector) != 0)
                    {
                        if (sclClosRtn.CompareTo(output_file) != 0 && sclClosRtn.CompareTo(broadcast_output_file) != 0)
                        {
                            throw OMErrors.OMcreate(7, this, "add_device");
                        }
                    }
                    else if (openRtn == "")
                    {
                        throw OMErrors.OMcreate(7, this, "add_device");
                    }
                }
                else
                {
                    if (openRtn == "")
                    {
                        throw OMErrors.OMcreate(7, this, "add_device");
                    }
                    // For clients, the frequency comes from field 0x2714. When it is absent, the
                    // default of 4000 stays.
                    sFreq = this.getOptParam(oReadNM, 0x2714);
                    if (sFreq.Length > 0)
                    {
                        try
                        {
                            num = (long) (1000.0 * double.Parse(sFreq));
                        }
                        catch (FormatException)
                        {
                            throw OMErrors.OMcreate(6, this, "add_device");
                        }
                        if (num <= 0L)
                        {
                            throw OMErrors.OMcreate(6, this, "add_device");
                        }
                    }
                }
            }
            else if (sDType.CompareTo("queue") == 0)
            {
                if (sclClosRtn.CompareTo(queue) != 0)
                {
                    throw OMErrors.OMcreate(7, this, "add_device");
                }
                if (openRtn == "")
                {
                    throw OMErrors.OMcreate(7, this, "add_device");
                }
            }
            else
            {
                if (sDType.CompareTo("external") != 0)
                {
                    throw OMErrors.OMcreate(6, this, "add_device");
                }
                if (sclClosRtn.CompareTo(external) != 0)
                {
                    throw OMErrors.OMcreate(7, this, "add_device");
                }
                // An external device requires a value in field 0x5dc0.
                if (sFreq == "")
                {
                    throw OMErrors.OMcreate(7, this, "add_device");
                }
            }
            // Dispatch runs on sclClosRtn alone. The checks above have already tied it to the
            // device type.
            if (sclClosRtn.CompareTo(timer) == 0)
            {
                oVerse.OMaddTimer(sDeviceName, sPhyDevice, num, encName, openRtn, serviceRtn, finOpenRtn, null);
            }
            else if (sclClosRtn.CompareTo(connector) == 0)
            {
                oVerse.OMaddConnector(sDeviceName, sRelDevice, sPhyDevice, encName, null, callBackEncName, openRtn, serviceRtn, finOpenRtn, null);
            }
            else if (sclClosRtn.CompareTo(broadcast_connector) == 0)
            {
                oVerse.OMaddBroadcastConnector(sDeviceName, sRelDevice, sPhyDevice, encName, null, callBackEncName, openRtn, serviceRtn, finOpenRtn, null);
            }
            else if (sclClosRtn.CompareTo(client) == 0)
            {
                oVerse.OMaddClient(sDeviceName, sRelDevice, sPhyDevice, null, encName, openRtn, serviceRtn, finOpenRtn, oVerse.OMgetSalvager(), num, null);
            }
            else if (sclClosRtn.CompareTo(ssl_client) == 0)
            {
                // The certificate file for an SSL client comes from the MML_SSL_CLNT_CERT_FILE
                // environment setting.
                oVerse.OMaddSslClient(sDeviceName, sRelDevice, sPhyDevice, OMMisc.OMgetEnv("MML_SSL_CLNT_CERT_FILE"), null, encName, openRtn, serviceRtn, finOpenRtn, null, oVerse.OMgetSalvager(), num, null);
            }
            else if (sclClosRtn.CompareTo(broadcast_client) == 0)
            {
                oVerse.OMaddBroadcastClient(sDeviceName, sRelDevice, sPhyDevice, null, encName, openRtn, serviceRtn, finOpenRtn, oVerse.OMgetSalvager(), num, null);
            }
            else if (sclClosRtn.CompareTo(input_file) == 0)
            {
                oVerse.OMaddInputFile(sDeviceName, sRelDevice, sPhyDevice, null, encName, openRtn, serviceRtn, finOpenRtn, null, null);
            }
            else if (sclClosRtn.CompareTo(output_file) == 0)
            {
                oVerse.OMaddOutputFile(sDeviceName, sRelDevice, sPhyDevice, encName, serviceRtn, finOpenRtn);
            }
            else if (sclClosRtn.CompareTo(broadcast_output_file) == 0)
            {
                oVerse.OMaddBroadcastOutputFile(sDeviceName, sRelDevice, sPhyDevice, encName, serviceRtn, finOpenRtn);
            }
            else if (sclClosRtn.CompareTo(queue) == 0)
            {
                oVerse.OMaddQueue(sDeviceName, sPhyDevice, encName, openRtn, serviceRtn, finOpenRtn, null);
            }
            else
            {
                if (sclClosRtn.CompareTo(external) != 0)
                {
                    throw OMErrors.OMcreate(6, this, "add_device");
                }
                oVerse.OMaddExt(sDeviceName, sPhyDevice, encName, serviceRtn, finOpenRtn, sFreq, sReConnFreq, null);
            }
            // The device must be found through this lookup after it is added; otherwise error 7 is
            // raised and the group and category are not set.
            if ((info = oVerse.OMgetDeviceInState(sDeviceName, 8, 6, false)) == null)
            {
                throw OMErrors.OMcreate(7, this, "add_device");
            }
            info.OMsetGroupName(sGroupName);
            info.OMsetCategory(sDeviceCat);
        }
    }
}
