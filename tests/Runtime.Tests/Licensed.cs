using System.Configuration;
using System.Reflection;
using com.prideren.omne.om;

namespace Runtime.Tests
{
    /// <summary>Tests begin behind the licence check: this sets the runtime's licensed flag.</summary>
    static class Licensed
    {
        public static void Enable()
        {
            typeof(OMPrimal).GetField("PRO_bLicensed", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, true);
        }

        /// <summary>Licensed, with the runtime's settings taken from the uploader's App.config, as its Starter does.</summary>
        public static void WithSettings()
        {
            Enable();
            foreach (string sKey in new[] { "MML_LOC_BROK_ADDR", "MML_DMN_SRVR_ADDR", "MML_LOGGER_ADDR", "MML_DOMAIN_NAME", "MML_LOG_TYPE", "USER" })
                OMMisc.OMsetEnv(sKey, ConfigurationManager.AppSettings[sKey]);
        }
    }
}
