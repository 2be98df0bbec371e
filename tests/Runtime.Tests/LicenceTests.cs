using System;
using com.prideren.omne.om;
using Xunit;

namespace Runtime.Tests
{
    public class LicenceTests
    {
        [Fact]
        public void WithNoLicenceServerAnsweringARuntimeObjectThrowsClassInvalid()
        {
            AppDomain oDomain = AppDomain.CreateDomain("unlicensed", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                oDomain.DoCallBack(BuildUnlicensed);
                Assert.Equal(OMErrors.CLASS_INVALID, (int)oDomain.GetData("error"));
            }
            finally { AppDomain.Unload(oDomain); }
        }

        static void BuildUnlicensed()
        {
            // a loopback port where nothing listens
            Environment.SetEnvironmentVariable("MML_LIC_SRVR_ADDR", "127.0.0.1:9");
            Environment.SetEnvironmentVariable("MML_LIC_CONNECT_CYCLES", "1");
            Environment.SetEnvironmentVariable("MML_LIC_READ_TIMEOUT", "1");
            try { new OMNM(); AppDomain.CurrentDomain.SetData("error", -1); }
            catch (OMException oX) { AppDomain.CurrentDomain.SetData("error", oX.OMgetLastError()); }
        }
    }
}
