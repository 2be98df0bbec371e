/*
 * Runs the admin client under mono as a separate process against the engine's admin connector and
 * checks what it prints. The broker address comes from MML_LOC_BROK_ADDR, the admin name is
 * runtime_tests, and each page argument follows. Each test asserts on the captured output with the
 * exit code appended.
 */
using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using com.prideren.omne.om;
using Xunit;

namespace Runtime.Tests
{
    /// <summary>Pages sent by the generic admin client (stubs/AdminClient) to the engine's admin connector.</summary>
    public class AdminTests : IClassFixture<Engine>
    {
        /// <summary>
        /// Taking the fixture makes xUnit share one Engine instance across this class's tests; the
        /// parameter itself is not used.
        /// </summary>
        public AdminTests(Engine oEngine) { }

        /// <summary>Runs the client against admin name runtime_tests; its output, then its exit code.</summary>
        static string admin(params string[] asPage)
        {
            var oInfo = new ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/AdminClient/bin/Debug/net48/AdminClient.exe")
                + " " + OMMisc.OMgetEnv("MML_LOC_BROK_ADDR") + " runtime_tests " + string.Join(" ", asPage))
            { UseShellExecute = false, RedirectStandardOutput = true };
            using (Process p = Process.Start(oInfo))
            {
                // Reading all output before WaitForExit keeps the child from blocking on a full
                // pipe.
                string sOut = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                // No separator is added, so "ok\n0" means the output ended with "ok\n" and the
                // exit code was 0.
                return sOut + p.ExitCode;
            }
        }

        [Fact]
        public void ASetPageChangesWhatItsDisplayPageShows()
        {
            Assert.EndsWith("ok\n0", admin("set_env", "31100=ADMIN_TESTS_VAR", "31101=one_value"));
            Assert.Contains("ADMIN_TESTS_VAR one_value\n", admin("display_env", "31100=ADMIN_TESTS_VAR"));
        }

        [Fact]
        public void AnUnknownPageOrAMissingFieldGetsTheErrorReply()
        {
            // Error replies end with exit code 1.
            Assert.EndsWith("error 14: unknown request\n1", admin("no_such_page"));
            Assert.EndsWith("error 7: no data\n1", admin("disable_timer"));
        }

        [Fact]
        public void AChannelPageShowsTheEnginesChannel()
        {
            string s = admin("display_channel_info", "23000=ose_channel");
            Assert.Contains("State : open\n", s);
            Assert.Contains(ConfigurationManager.AppSettings["DD"] + " <= current", s);
        }

        [Fact]
        public void AnEnginePageShowsTheRunningEngine()
        {
            Assert.Contains("StreamEngine State : running\n", admin("display_streamengine_info", "23001=ose_channel"));
        }
    }
}
