/*
 * Request page that forces an immediate garbage collection of all generations; it reads no request
 * fields and writes no reply.
 */
namespace com.prideren.omne.pages
{
    using com.prideren.omne.om;
    using System;
    using System.Diagnostics;
    
    public class collect : OMPage
    {
        public collect()
        {
        }

        public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            Process currentProcess = Process.GetCurrentProcess();
            GC.Collect();
        }
    }
}
