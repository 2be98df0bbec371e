using System;
using System.Collections;
using System.Globalization;
using System.Threading;

namespace com.prideren.omne.om
{
public partial class OMPrimal
{
    /// <summary>
    /// Contact the license servers of MML_LIC_SRVR_ADDR.<br>
    /// The entries are separated by PRO_oLicSeparator; an entry is
    /// host:port or ip:port, optionally followed by ",proxy:port".<br>
    /// MML_LIC_CONNECT_CYCLES, MML_LIC_CYCLE_DELAY and
    /// MML_LIC_READ_TIMEOUT (seconds) tune the contact.<br>
    /// Returns true only on a license reply carrying the expiry date.<br>
    /// </summary>
    internal static bool contactLicSrvr()
    {
        ArrayList oList = new ArrayList();
        string sList = OMMisc.OMgetEnv(OMTags.LIC_SRVR_ADDR);

        if (sList != null)
        {
            foreach (string sEntry in sList.Split(PRO_oLicSeparator[0]))
            {
                try
                {
                    string[] asAddr = sEntry.Split(',');
                    OMAddress oSrvr = licAddr(asAddr[0]);
                    OMAddress oProxy = asAddr.Length > 1 ? licAddr(asAddr[1]) : null;
                    OMAddress oConnect = oProxy != null ? oProxy : oSrvr;

                    oList.Add(new LicInfo(sEntry, licHost(oSrvr),
                              oProxy != null ? licHost(oProxy) : null,
                              oSrvr.OMgetPort(), oProxy != null ? oProxy.OMgetPort() : 0,
                              oConnect.OMgetType() == OMAddress.OM_ADDR_IP_PORT ? 2 : 3));
                }
                catch (Exception)
                {
                    // not an address; skip the entry
                }
            }
        }
        return askLicSrvr(oList, PRO_oLicense,
                          (int) licEnv(OMTags.CNNCT_CYCLES, OMTags.DEFAULT_CONNECT_CYCLES),
                          (long) (licEnv(OMTags.READ_TIMEOUT, OMTags.DEFAULT_READ_TIMEOUT) * 1000),
                          (long) (licEnv(OMTags.CYCLE_DELAY, OMTags.DEFAULT_CYCLE_DELAY) * 1000));
    }


    /// <summary>
    /// Ask the license servers (a list of LicInfo) for the license.<br>
    /// -Each cycle runs one LicSrvr thread per server and waits up to
    ///  lReadTimeOut ms for the first reply; cycles are lCycleDelay ms apart.<br>
    /// -A reply is parsed as a named message; its expiry fields set the
    ///  expiry date.<br>
    /// Returns false when no server answers or the reply has no expiry date.<br>
    /// </summary>
    internal static bool askLicSrvr(ArrayList oList, License oLic, int iCnnctCycles,
                                    long lReadTimeOut, long lCycleDelay)
    {
        try
        {
            OMNM oRq = new OMNM();
            oRq.OMaddData(OMFieldIds.MNM_REQUEST, "license_check");
            oRq.OMaddData(OMFieldIds.MNM_PROCESS_NAME, OMMisc.OMgetProcName());
            oRq.OMaddData(OMFieldIds.MNM_USER, OMMisc.OMgetUserName());
            OMByteBuffer oBuf = oRq.OMwriteBuf();
            byte[] ayRq = new byte[oBuf.OMgetCurLen()];
            Array.Copy(oBuf.OMgetData(), ayRq, ayRq.Length);

            LicSrvr[] aoSrvr = new LicSrvr[oList.Count];
            for (int iCycle = 0; iCycle < iCnnctCycles && aoSrvr.Length > 0; iCycle++)
            {
                if (iCycle > 0)
                    Thread.Sleep((int) lCycleDelay);

                LicState oState = new LicState(oLic);
                oState.oState = STATE_IN_PROGRESS;
                lock (oLic)
                {
                    oLic.bDone = false;
                    oLic.ayRq = ayRq;
                    for (int i = 0; i < aoSrvr.Length; i++)
                    {
                        LicInfo oInfo = (LicInfo) oList[i];
                        aoSrvr[i] = new LicSrvr(oInfo.sSrvr, oInfo.sMachine, oInfo.sProxy,
                                                oInfo.iPort, oInfo.iProxyPort, oInfo.iAddrType, oState);
                        Thread oThread = new Thread(new ThreadStart(aoSrvr[i].Run));
                        oThread.IsBackground = true;
                        oThread.Start();
                    }
                    Monitor.Wait(oLic, (int) lReadTimeOut);
                    if (!oLic.bDone)
                        continue;

                    OMNM oRp = new OMNM(new OMByteBuffer(oLic.ayRp));
                    foreach (LicSrvr oSrvr in aoSrvr)
                    {
                        if (oSrvr.sSrvr != oLic.sSrvr)
                            continue;
                        oSrvr.sYear = oRp.OMgetDataString(OMFieldIds.MNM_EXPIRY_YEAR, 0);
                        oSrvr.sMonth = oRp.OMgetDataString(OMFieldIds.MNM_EXPIRY_MONTH, 0);
                        oSrvr.sDate = oRp.OMgetDataString(OMFieldIds.MNM_EXPIRY_DATE, 0);
                        oSrvr.sCont = oRp.OMgetDataString(OMFieldIds.MNM_CONTINUE_FLAG, 0);
                        DateTime oExp = new DateTime(Int32.Parse(oSrvr.sYear),
                                                     Int32.Parse(oSrvr.sMonth), Int32.Parse(oSrvr.sDate));
                        PRO_iExpYear = oExp.Year;
                        PRO_iExpMonth = oExp.Month;
                        PRO_iExpDate = oExp.Day;
                        PRO_oExpDate = oExp;
                        return true;
                    }
                    return false;
                }
            }
        }
        catch (Exception)
        {
            // a refused or unreadable reply
        }
        return false;
    }


    /// <summary>
    /// Parse one host:port or ip:port address of MML_LIC_SRVR_ADDR.<br>
    /// </summary>
    private static OMAddress licAddr(string sAddr)
    {
        OMAddress oAddr = OMResolver.OMresolveAddrType(sAddr.Trim());
        if (oAddr.OMgetType() != OMAddress.OM_ADDR_IP_PORT && oAddr.OMgetType() != OMAddress.OM_ADDR_HOST_PORT)
            throw OMErrors.OMcreate(6, "OMPrimal", "contactLicSrvr");
        return oAddr;
    }


    /// <summary>
    /// Return the ip of an address, or its host when it has no ip.<br>
    /// </summary>
    private static string licHost(OMAddress oAddr)
    {
        return oAddr.OMgetAddress() != null ? oAddr.OMgetAddress() : oAddr.OMgetHost();
    }


    /// <summary>
    /// Return a positive number of seconds (or cycles) from the environment,
    /// dDefault when unset or invalid.<br>
    /// </summary>
    private static double licEnv(string sName, double dDefault)
    {
        double dValue;
        string sValue = OMMisc.OMgetEnv(sName);
        if (sValue != null && Double.TryParse(sValue, NumberStyles.Float, CultureInfo.InvariantCulture, out dValue) && dValue > 0)
            return dValue;
        return dDefault;
    }
}
}
