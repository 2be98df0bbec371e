/*
 * Request page that checks and registers a new device of one of four types: timer, io, queue or
 * external. It reads the request fields and checks that the open routine name fits the device
 * type. It also checks that every routine or frequency that type needs is present. It then picks
 * the matching OMadd call on the verse by open routine name alone. Every device added here is
 * bound to the fixed callbacks_encyclopaedia. The device is then looked up again so its group and
 * category can be set, so registration must happen before that lookup.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    using System;
    
    public class add_device : OMPage
    {
        public add_device()
        {
            // Required fields come first; bracketed fields are optional and are read with
            // getOptParam below, where an empty result is treated as absent.
            this.OMsetHelp("MNM_DEVICE_NAME 1 data MNM_DEVICE_TYPE 1 data MNM_DEVICE_OPEN_ROUTINE_NAME 1 data [MNM_GROUP_NAME 1 data] [MNM_DEVICE_CATEGORY 1 data] [MNM_DEVICE_RELATED_NAME 1 data] [MNM_PHYSICAL_DEVICE_NAME 1 data] [MNM_DEVICE_SERVICE_ROUTINE_NAME 1 data] [MNM_FINISH_OPEN_ROUTINE_NAME 1 data] [MNM_START_CLOSE_ROUTINE_NAME 1 data] [MNM_TM_EXEC_FREQUENCY 1 data] [MNM_DEVICE_RECOVER_FREQUENCY 1 data] \n");
        }

        public override void OMrunPage(OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            OMDeviceInfo info = null;
            string sDeviceName = null;
            string sGroupName = null;
            string sDeviceCat = null;
            string sPhyDevice = null;
            string sRelDevice = null;
            string sDType = null;
            string sServiceRtn = null;
            string sFinOpenRtn = null;
            string sStartCloseRtn = null;
            string sOpenRtn = null;
            string sFreq = null;
            string sReConnFreq = null;
            // The connector calls below pass this fixed routine name in the argument position that
            // add_device_int fills with the request's service routine; the request's service
            // routine moves one position later.
            string sCnnctrCallback = "connector_callback";
            // Every device added by this page gets this encyclopaedia for its callbacks, whatever
            // the request says.
            string encName = "callbacks_encyclopaedia";
            // These open routine names are the only ones accepted; both the checks and the final
            // dispatch compare against them.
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
            // The default 4000 is kept by clients that give no recover frequency; timers always
            // overwrite it, and file, connector, queue and external devices never pass it on.
            long num = 0x0fa0L;
            sDeviceName = this.getParam(oReadNM, OMFieldIds.MNM_DEVICE_NAME);
            sDType = this.getParam(oReadNM, OMFieldIds.MNM_DEVICE_TYPE);
            sGroupName = this.getOptParam(oReadNM, OMFieldIds.MNM_GROUP_NAME);
            sDeviceCat = this.getOptParam(oReadNM, OMFieldIds.MNM_DEVICE_CATEGORY);
            sRelDevice = this.getOptParam(oReadNM, OMFieldIds.MNM_DEVICE_RELATED_NAME);
            sPhyDevice = this.getOptParam(oReadNM, OMFieldIds.MNM_PHYSICAL_DEVICE_NAME);
            // An empty physical name falls back to the logical device name, so a request naming
            // only "dev1" gets physical name "dev1".
            if (sPhyDevice.Length == 0)
            {
                sPhyDevice = sDeviceName;
            }
            sOpenRtn = this.getParam(oReadNM, OMFieldIds.MNM_DEVICE_OPEN_ROUTINE_NAME);
            sServiceRtn = this.getOptParam(oReadNM, OMFieldIds.MNM_DEVICE_SERVICE_ROUTINE_NAME);
            sFinOpenRtn = this.getOptParam(oReadNM, OMFieldIds.MNM_FINISH_OPEN_ROUTINE_NAME);
            sStartCloseRtn = this.getOptParam(oReadNM, OMFieldIds.MNM_START_CLOSE_ROUTINE_NAME);
            // These are the first and second MNM_GENERIC_PARAMETER values. External devices pass
            // both to OMaddExt, while the timer and client branches overwrite one of them with
            // their own frequency field.
            sFreq = this.getOptParam(oReadNM, OMFieldIds.MNM_GENERIC_PARAMETER);
            sReConnFreq = this.getOptParam(oReadNM, OMFieldIds.MNM_GENERIC_PARAMETER, 1);
            // Each branch pairs a device type with the open routines it allows. An open routine
            // that doesn't fit is NO_DATA_ERROR, and an unknown device type is BAD_INPUT_ERROR.
            if (sDType.CompareTo("timer") == 0)
            {
                if (sOpenRtn.CompareTo(timer) != 0)
                {
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device");
                }
                // A timer cannot be added without a service routine.
                if (sServiceRtn == "")
                {
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device");
                }
                // Timers must give an execution frequency, which is multiplied by 1000 and
                // truncated. "2.5" gives 2500, while "0.0004" gives 0.4, which truncates to 0 and
                // is rejected by the check below.
                sReConnFreq = this.getParam(oReadNM, OMFieldIds.MNM_TM_EXEC_FREQUENCY);
                try
                {
                    num = (long) (1000.0 * double.Parse(sReConnFreq));
                }
                catch (FormatException)
                {
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_device");
                }
                if (num <= 0L)
                {
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_device");
                }
            }
            else if (sDType.CompareTo("io") == 0)
            {
                // Client, ssl client and broadcast client routines go to the else branch. Input
                // files and both connector kinds need a service routine, output files don't, and
                // any other routine is NO_DATA_ERROR.
                if (sOpenRtn.CompareTo(client) != 0 && sOpenRtn.CompareTo(ssl_client) != 0 && sOpenRtn.CompareTo(broadcast_client) != 0)
                {
                    if (sOpenRtn.CompareTo(input_file) == 0)
                    {
                        if (sServiceRtn == "")
                        {
                            throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device");
                        }
                    }
                    else if (sOpenRtn.CompareTo(connector) != 0 && sOpenRtn.CompareTo(broadcast_connector) != 0)
                    {
                        if (sOpenRtn.CompareTo(output_file) != 0 && sOpenRtn.CompareTo(broadcast_output_file) != 0)
                        {
                            throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device");
                        }
                    }
                    else if (sServiceRtn == "")
                    {
                        throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device");
                    }
                }
                else
                {
                    if (sServiceRtn == "")
                    {
                        throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device");
                    }
                    // The recovery frequency is optional for clients. When present, its scaled
                    // value replaces the 4000 default, and a result of zero or below is rejected.
                    sFreq = this.getOptParam(oReadNM, OMFieldIds.MNM_DEVICE_RECOVER_FREQUENCY);
                    if (sFreq.Length > 0)
                    {
                        try
                        {
                            num = (long) (1000.0 * double.Parse(sFreq));
                        }
                        catch (FormatException)
                        {
                            throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_device");
                        }
                        if (num <= 0L)
                        {
                            throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_device");
                        }
                    }
                }
            }
            else if (sDType.CompareTo("queue") == 0)
            {
                // Queues accept only open_queue and must name a service routine.
                if (sOpenRtn.CompareTo(queue) != 0)
                {
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device");
                }
                if (sServiceRtn == "")
                {
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device");
                }
            }
            else
            {
                if (sDType.CompareTo("external") != 0)
                {
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_device");
                }
                if (sOpenRtn.CompareTo(external) != 0)
                {
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device");
                }
                // External devices need the first MNM_GENERIC_PARAMETER, which is passed on to
                // OMaddExt together with the second.
                if (sFreq == "")
                {
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device");
                }
            }
            // Because of the checks above, the open routine named here always belongs to the
            // stated device type, so only one add call runs.
            if (sOpenRtn.CompareTo(timer) == 0)
            {
                oVerse.OMaddTimer(sDeviceName, sRelDevice, num, encName, sServiceRtn, sFinOpenRtn, sStartCloseRtn, null);
            }
            else if (sOpenRtn.CompareTo(connector) == 0)
            {
                oVerse.OMaddConnector(sDeviceName, sPhyDevice, sRelDevice, encName, null, sCnnctrCallback, sServiceRtn, sFinOpenRtn, sStartCloseRtn, null);
            }
            else if (sOpenRtn.CompareTo(broadcast_connector) == 0)
            {
                oVerse.OMaddBroadcastConnector(sDeviceName, sPhyDevice, sRelDevice, encName, null, sCnnctrCallback, sServiceRtn, sFinOpenRtn, sStartCloseRtn, null);
            }
            else if (sOpenRtn.CompareTo(client) == 0)
            {
                // Clients receive the verse's salvager and num, which is either the checked
                // recovery value or the 4000 default.
                oVerse.OMaddClient(sDeviceName, sPhyDevice, sRelDevice, null, encName, sServiceRtn, sFinOpenRtn, sStartCloseRtn, oVerse.OMgetSalvager(), num, null);
            }
            else if (sOpenRtn.CompareTo(ssl_client) == 0)
            {
                // The SSL client's certificate file comes from the MML_SSL_CLNT_CERT_FILE
                // environment variable, read when the device is added.
                oVerse.OMaddSslClient(sDeviceName, sPhyDevice, sRelDevice, OMMisc.OMgetEnv("MML_SSL_CLNT_CERT_FILE"), null, encName, sServiceRtn, sFinOpenRtn, sStartCloseRtn, null, oVerse.OMgetSalvager(), num, null);
            }
            else if (sOpenRtn.CompareTo(broadcast_client) == 0)
            {
                oVerse.OMaddBroadcastClient(sDeviceName, sPhyDevice, sRelDevice, null, encName, sServiceRtn, sFinOpenRtn, sStartCloseRtn, oVerse.OMgetSalvager(), num, null);
            }
            else if (sOpenRtn.CompareTo(input_file) == 0)
            {
                oVerse.OMaddInputFile(sDeviceName, sPhyDevice, sRelDevice, null, encName, sServiceRtn, sFinOpenRtn, sStartCloseRtn, null, null);
            }
            else if (sOpenRtn.CompareTo(output_file) == 0)
            {
                // Output files take no service routine, which is why the checks above don't ask
                // for one.
                oVerse.OMaddOutputFile(sDeviceName, sPhyDevice, sRelDevice, encName, sFinOpenRtn, sStartCloseRtn);
            }
            else if (sOpenRtn.CompareTo(broadcast_output_file) == 0)
            {
                oVerse.OMaddBroadcastOutputFile(sDeviceName, sPhyDevice, sRelDevice, encName, sFinOpenRtn, sStartCloseRtn);
            }
            else if (sOpenRtn.CompareTo(queue) == 0)
            {
                oVerse.OMaddQueue(sDeviceName, sRelDevice, encName, sServiceRtn, sFinOpenRtn, sStartCloseRtn, null);
            }
            else
            {
                // After the checks above, only open_external reaches this point.
                if (sOpenRtn.CompareTo(external) != 0)
                {
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_device");
                }
                oVerse.OMaddExt(sDeviceName, sRelDevice, encName, sFinOpenRtn, sStartCloseRtn, sFreq, sReConnFreq, null);
            }
            // Reads back the device just added, in any state and of any type. A null result is
            // NO_DATA_ERROR; otherwise the group name and category are set from the possibly empty
            // optional fields.
            if ((info = oVerse.OMgetDeviceInState(sDeviceName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false)) == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device");
            }
            info.OMsetGroupName(sGroupName);
            info.OMsetCategory(sDeviceCat);
        }
    }
}
