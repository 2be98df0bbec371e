/*
 * Request page that adds a device as add_device does, but takes its encyclopaedias and routines
 * from the request instead of fixed names. It chooses the add call by device type and, for io
 * devices, by MNM_IO_TYPE. The first MNM_ENC_NAME is the callback encyclopaedia and the second is
 * passed alongside it. The first and second MNM_DEVICE_SERVICE_ROUTINE_NAME values are the service
 * and admin routines. All checks throw before anything is added, and a second pass over the same
 * type strings then makes exactly one add call. Frequencies are parsed as whole numbers and are
 * not scaled.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    using System;
    
    public class add_device_int : OMPage
    {
        public add_device_int()
        {
        }

        public override void OMrunPage(OMNEVerse oVerse, string sCurDevice, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            string sDeviceName = "";
            string sPhyDevice = "";
            string sRelDevice = "";
            string sDType = "";
            string sServiceRtn = "";
            string sDIODevType = "";
            string sFreq = "";
            string sEncName = "";
            string sCbkEnc = "";
            string sAdminRtn = "";
            string sFinOpenRtn = "";
            string sStartCloseRtn = "";
            // The default 4000 is kept by clients without a recover frequency; only timer and
            // client calls pass num on.
            long num = 0x0fa0L;
            sDeviceName = this.getParam(oReadNM, OMFieldIds.MNM_DEVICE_NAME);
            sDType = this.getParam(oReadNM, OMFieldIds.MNM_DEVICE_TYPE);
            sRelDevice = this.getOptParam(oReadNM, OMFieldIds.MNM_DEVICE_RELATED_NAME);
            sPhyDevice = this.getOptParam(oReadNM, OMFieldIds.MNM_PHYSICAL_DEVICE_NAME);
            if (sPhyDevice.Length == 0)
            {
                sPhyDevice = sDeviceName;
            }
            sServiceRtn = this.getOptParam(oReadNM, OMFieldIds.MNM_DEVICE_SERVICE_ROUTINE_NAME);
            sAdminRtn = this.getOptParam(oReadNM, OMFieldIds.MNM_DEVICE_SERVICE_ROUTINE_NAME, 1);
            sFinOpenRtn = this.getOptParam(oReadNM, OMFieldIds.MNM_FINISH_OPEN_ROUTINE_NAME);
            sStartCloseRtn = this.getOptParam(oReadNM, OMFieldIds.MNM_START_CLOSE_ROUTINE_NAME);
            sCbkEnc = this.getOptParam(oReadNM, OMFieldIds.MNM_ENC_NAME);
            sEncName = this.getOptParam(oReadNM, OMFieldIds.MNM_ENC_NAME, 1);
            if (sDType.CompareTo("timer") == 0)
            {
                // Timers need a callback encyclopaedia and a positive whole-number frequency. "5"
                // gives 5, "0" or "-1" give BAD_INPUT_ERROR, and "2.5" makes long.Parse throw a
                // FormatException, which this page does not catch.
                if (sCbkEnc.Length == 0)
                {
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device_int");
                }
                sFreq = this.getParam(oReadNM, OMFieldIds.MNM_TM_EXEC_FREQUENCY);
                if ((num = long.Parse(sFreq)) <= 0L)
                {
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_device_int");
                }
            }
            else if (sDType.CompareTo("connector") == 0 || sDType.CompareTo("broadcast_connector") == 0)
            {
                // The service routine, the admin routine and the callback encyclopaedia must all
                // be non-empty, for either connector kind.
                if (sServiceRtn == "" || sAdminRtn == "" || sCbkEnc == "")
                {
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device_int");
                }
            }
            else
            {
                if (sDType.CompareTo("io") != 0)
                {
                    throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_device_int");
                }
                // The io subtype is required. An unknown subtype gets past these checks and is
                // rejected by the dispatch below with BAD_INPUT_ERROR.
                sDIODevType = this.getParam(oReadNM, OMFieldIds.MNM_IO_TYPE);
                if (sDIODevType.CompareTo("client") != 0 && sDIODevType.CompareTo("broadcast_client") != 0)
                {
                    if (sDIODevType.CompareTo("input_file") != 0)
                    {
                        if (sDIODevType.CompareTo("output_file") == 0 || sDIODevType.CompareTo("broadcast_output_file") == 0)
                        {
                            // An output file may leave out the callback encyclopaedia only when it
                            // gives neither a finish-open nor a start-close routine.
                            if (sCbkEnc == "" && (sFinOpenRtn != "" || sStartCloseRtn != ""))
                            {
                                throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device_int");
                            }
                        }
                    }
                    else if (sServiceRtn == "" || sCbkEnc == "")
                    {
                        throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device_int");
                    }
                }
                else
                {
                    if (sCbkEnc == "" || sServiceRtn == "")
                    {
                        throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "add_device_int");
                    }
                    // Checking the field count first means getParam is called only when a recover
                    // frequency is present; otherwise num stays 4000.
                    if (oReadNM.OMgetFieldCount(OMFieldIds.MNM_DEVICE_RECOVER_FREQUENCY) > 0)
                    {
                        sFreq = this.getParam(oReadNM, OMFieldIds.MNM_DEVICE_RECOVER_FREQUENCY);
                        if ((num = long.Parse(sFreq)) <= 0L)
                        {
                            throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_device_int");
                        }
                    }
                }
            }
            if (sDType.CompareTo("timer") == 0)
            {
                oVerse.OMaddTimer(sDeviceName, sRelDevice, num, sCbkEnc, sServiceRtn, sFinOpenRtn, sStartCloseRtn, null);
            }
            else if (sDType.CompareTo("connector") == 0)
            {
                oVerse.OMaddConnector(sDeviceName, sPhyDevice, sRelDevice, sCbkEnc, sEncName, sServiceRtn, sAdminRtn, sFinOpenRtn, sStartCloseRtn, null);
            }
            else if (sDType.CompareTo("broadcast_connector") == 0)
            {
                oVerse.OMaddBroadcastConnector(sDeviceName, sPhyDevice, sRelDevice, sCbkEnc, sEncName, sServiceRtn, sAdminRtn, sFinOpenRtn, sStartCloseRtn, null);
            }
            else if (sDType.CompareTo("io") == 0)
            {
                // Clients and input files get both encyclopaedias, while output files get only the
                // callback one.
                if (sDIODevType.CompareTo("client") == 0)
                {
                    oVerse.OMaddClient(sDeviceName, sPhyDevice, sRelDevice, sEncName, sCbkEnc, sServiceRtn, sFinOpenRtn, sStartCloseRtn, oVerse.OMgetSalvager(), num, null);
                }
                else if (sDIODevType.CompareTo("broadcast_client") == 0)
                {
                    oVerse.OMaddBroadcastClient(sDeviceName, sPhyDevice, sRelDevice, sEncName, sCbkEnc, sServiceRtn, sFinOpenRtn, sStartCloseRtn, oVerse.OMgetSalvager(), num, null);
                }
                else if (sDIODevType.CompareTo("input_file") == 0)
                {
                    oVerse.OMaddInputFile(sDeviceName, sPhyDevice, sRelDevice, sEncName, sCbkEnc, sServiceRtn, sFinOpenRtn, sStartCloseRtn, null, null);
                }
                else if (sDIODevType.CompareTo("output_file") == 0)
                {
                    oVerse.OMaddOutputFile(sDeviceName, sPhyDevice, sRelDevice, sCbkEnc, sFinOpenRtn, sStartCloseRtn);
                }
                else
                {
                    // An io subtype such as "server" gets past the checks above and ends here with
                    // BAD_INPUT_ERROR before anything is added.
                    if (sDIODevType.CompareTo("broadcast_output_file") != 0)
                    {
                        throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_device_int");
                    }
                    oVerse.OMaddBroadcastOutputFile(sDeviceName, sPhyDevice, sRelDevice, sCbkEnc, sFinOpenRtn, sStartCloseRtn);
                }
            }
            else
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "add_device_int");
            }
        }
    }
}
