using System;
using System.Collections;
using System.Threading;

namespace com.prideren.omne.om
{
/// <summary>
/// Polls the license servers periodically (thread "license_monitor",
/// started by OMPrimal.engageTimer) and keeps the license state and
/// expiry date of OMPrimal up to date.<br>
/// </summary>
internal class LicTimer
{
    private ArrayList PRI_oServers;
    private License PRI_oLic;
    private int PRI_iCnnctCycles;
    private long PRI_lReadTimeOut;
    private long PRI_lCycleDelay;

    /// <summary>
    /// oServers holds LicInfo entries; times are in milliseconds.<br>
    /// </summary>
    internal LicTimer(ArrayList oServers, License oLic, int iCnnctCycles,
                      long lReadTimeOut, long lCycleDelay)
    {
        PRI_oServers = oServers;
        PRI_oLic = oLic;
        PRI_iCnnctCycles = iCnnctCycles;
        PRI_lReadTimeOut = lReadTimeOut;
        PRI_lCycleDelay = lCycleDelay;
    }

    /// <summary>
    /// Every cycle delay ask the servers again, as the static constructor
    /// of OMPrimal does: no license reply marks OMPrimal unlicensed.<br>
    /// </summary>
    public void Run()
    {
        while (true)
        {
            Thread.Sleep((int) PRI_lCycleDelay);
            OMPrimal.PRO_bLicensed = OMPrimal.askLicSrvr(PRI_oServers, PRI_oLic, PRI_iCnnctCycles,
                                                         PRI_lReadTimeOut, PRI_lCycleDelay);
            if (OMPrimal.PRO_bLicensed)
                OMPrimal.checkIfExpired();
        }
    }
}
}
