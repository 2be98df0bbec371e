using System.Configuration;
using System.Linq;
using System.Threading;
using com.prideren.omne.om;
using com.prideren.omne.ose;
using Xunit;

namespace Runtime.Tests
{
    /// <summary>One engine against the back-office stand-in, shared by the tests of this class.</summary>
    public class Engine : OMConnectionListener, System.IDisposable
    {
        public readonly OmneStreamEngine Ose;
        public readonly ManualResetEvent Opened = new ManualResetEvent(false);

        public Engine()
        {
            Licensed.WithSettings();
            Ose = new OmneStreamEngine("runtime_tests", ConfigurationManager.AppSettings["DD"]);
            Ose.setConnectionListener(this);
            Ose.start();
            Assert.True(Opened.WaitOne(10000), "the engine did not connect");
        }

        /// <summary>Stops the engine: one left running keeps the test runner from exiting.</summary>
        public void Dispose() { Ose.stop(); }

        public void statusChange(OMConnectionEvent oEvent)
        {
            if (oEvent.getType() == OMConnectionEvent.OM_CONNECTION_OPENED) Opened.Set();
        }
    }

    class Reply : RqCb
    {
        public OMRequest Rq;
        public readonly ManualResetEvent Done = new ManualResetEvent(false);
        public override void notify(OMRequest oRq, OMNM oNM, object oContext) { Rq = oRq; Done.Set(); }
    }

    class Watch : WatchCb
    {
        public void notify(OMNM oNM, int iType, WatchInfo oWatch, object oContext) { }
    }

    public class EngineTests : IClassFixture<Engine>
    {
        readonly OmneStreamEngine PRI_oOse;
        public EngineTests(Engine oEngine) { PRI_oOse = oEngine.Ose; }

        OMResponse login(string sUser, string sPwd)
        {
            OMNM oNM = new OMNM(new OMRequest("om_login_uploader").OMgetRqMsg());
            oNM.OMaddData(31003, sUser);
            oNM.OMaddData(30004, sPwd);
            Reply oCb = new Reply();
            PRI_oOse.addRq(oNM, oCb, null);
            Assert.True(oCb.Done.WaitOne(10000), "no reply");
            return oCb.Rq.OMgetRp(0);
        }

        [Fact]
        public void ARequestsReplyReachesNotifyWithItsFields()
        {
            OMResponse oRp = login("ADMIN1", "admin1");
            Assert.Equal(0, oRp.OMgetRpCode());
            Assert.Equal("ADMIN", oRp.OMgetRpCodeMsg().OMgetDataString(54036, 0));
        }

        [Fact]
        public void AnErrorReplyGivesItsCodeAndText()
        {
            OMResponse oRp = login("ADMIN1", "wrong");
            Assert.Equal(1, oRp.OMgetRpCode());
            Assert.Equal("invalid user name or password", oRp.OMgetRpCodeDesc());
        }

        [Fact]
        public void AWatchOnAKeyTemplateIsFoundWithItsKeysOnly()
        {
            RqInfo oInfo = PRI_oOse.addRqInfo(new[] { 54294 }, "Rq_Maker_Checker");
            WatchInfo oWatch = PRI_oOse.addWatch(oInfo, new[] { "uploader pending" }, WatchInfo.WATCH_UPDATES, new Watch(), null, false, true);
            Assert.Contains(oWatch, PRI_oOse.findWatch(oInfo, new[] { "uploader pending" }, WatchInfo.WATCH_UPDATES).Cast<WatchInfo>());
            Assert.Empty(PRI_oOse.findWatch(oInfo, new[] { "uploader authenticated" }, WatchInfo.WATCH_UPDATES));
        }

        [Fact]
        public void ANameRegisteredAtTheBrokerResolvesAndAnUnknownOneIsRefused()
        {
            OMResolver oResolver = new OMResolver();
            Assert.NotNull(oResolver.OMresolveAddr("runtime_tests"));
            Assert.Throws<OMException>(() => oResolver.OMresolveAddr("no_such_name"));
        }

        [Fact]
        public void AnEngineOrVerseRefusedForItsSettingsIsFinalizedWithoutEndingTheProcess()
        {
            Assert.ThrowsAny<System.Exception>(() => new OmneStreamEngine("runtime_tests", ""));
            Assert.ThrowsAny<System.Exception>(() => new OMNEVerse("runtime_tests", null, null, null, null, null, null, null, null, false, false, false));
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
        }
    }
}
