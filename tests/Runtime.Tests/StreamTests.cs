using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Threading;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
using com.prideren.omne.ose;
using Xunit;

namespace Runtime.Tests
{
    /// <summary>What a watch, timer, event, command or heartbeat listener was called with, in order.</summary>
    class Calls : WatchCb, OMTimerCallback, CmdCb, HeartbeatListener, OMConnectionListener
    {
        public readonly List<string> Got = new List<string>();

        void add(string s) { lock (Got) Got.Add(s); }
        public int Count(string s) { lock (Got) return Got.Count(x => x == s); }

        public void notify(OMNM oNM, int iType, WatchInfo oWatch, object oContext)
        {
            add(iType + (oNM != null && oNM.OMgetFieldCount(13004) > 0 ? " " + oNM.OMgetDataString(13004, 0) : ""));
        }
        public void OMcall(string sDeviceName, object oContext) { add((string)oContext); }
        public void notify(int iCmd, object oContext) { add("cmd " + iCmd); }
        public void quietChannel(long lLastMsgRcvd, OmneChannel oChannel, object oContext) { add("quiet"); }
        public void statusChange(OMConnectionEvent oEvent) { add("event " + oEvent.getType()); }
    }

    /// <summary>A watch callback that removes its own watch.</summary>
    class RemoveSelf : WatchCb
    {
        readonly OmneStreamEngine PRI_oOse;
        public RemoveSelf(OmneStreamEngine oOse) { PRI_oOse = oOse; }
        public void notify(OMNM oNM, int iType, WatchInfo oWatch, object oContext) { PRI_oOse.removeWatch(oWatch); }
    }

    /// <summary>Every notify of a request: whether it came with a reply record and the request was done.</summary>
    class Notes : RqCb
    {
        public readonly List<string> Got = new List<string>();
        public override void notify(OMRequest oRq, OMNM oNM, object oContext)
        {
            lock (Got) Got.Add((oNM == null ? "none" : "reply") + (oRq.OMisDone() ? " done" : ""));
        }
    }

    /// <summary>A service page of the application: answers 20008 = "echo " + its 20008.</summary>
    public class EchoPage : OseStdPage
    {
        public override void OMrunPage(OMNEVerse oVerse, string sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, string sLang)
        {
            OMNM oNM = new OMNM();
            oNM.OMaddData(20008, "echo " + oReadNM.OMgetDataString(20008, 0));
            oWriteMsg.OMappendMsg(oNM.OMwriteMsg());
        }
    }

    /// <summary>The engine's calls for its callers, against the back-office stand-in (stubs/StandIns/Requests.Engine.cs).</summary>
    public class StreamTests : IClassFixture<Engine>
    {
        readonly OmneStreamEngine PRI_oOse;
        public StreamTests(Engine oEngine) { PRI_oOse = oEngine.Ose; }

        static void waitFor(Func<bool> f, string sWhat)
        {
            for (int i = 0; i < 1000 && !f(); i++) Thread.Sleep(10);
            Assert.True(f(), sWhat);
        }

        static string log(string sFile)
        {
            try { return File.ReadAllText(Path.Combine(Environment.GetEnvironmentVariable("TEST_OUT") ?? "tests/out", sFile)); }
            catch (IOException) { return ""; }
        }

        /// <summary>Waits for iTimes lines of the stand-in's log holding all of asFields (id=value, in any order).</summary>
        static void logged(string sFile, int iTimes, params string[] asFields)
        {
            waitFor(() => log(sFile).Split('\n').Count(l => asFields.All(l.Split('\t').Contains)) >= iTimes, string.Join(" ", asFields) + " in " + sFile);
        }

        /// <summary>Sends a request {0:asName, then the id/value pairs of asFields} and waits for its reply.</summary>
        void rq(string[] asName, params string[] asFields)
        {
            OMNM oNM = new OMNM();
            foreach (string s in asName) oNM.OMaddData(0, s);
            for (int i = 0; i < asFields.Length; i += 2) oNM.OMaddData(Convert.ToInt32(asFields[i]), asFields[i + 1]);
            Reply oCb = new Reply();
            OMRequest oRq = PRI_oOse.addRq(oNM, oCb, null);
            Assert.True(oCb.Done.WaitOne(5000), "no reply to " + asName[0]);
            PRI_oOse.removeRq(oRq);
        }

        void push(params string[] asFields) { rq(new[] { "standin_push" }, asFields); }

        [Fact]
        public void AKeyWatchGetsItsImageAndTheUpdatesOfItsKeysWhileEnabled()
        {
            Calls oCb = new Calls();
            push("54294", "w1 key", "13004", "held");
            RqInfo oInfo = PRI_oOse.addRqInfo(new[] { 54294 }, "standin_image");
            WatchInfo oWatch = PRI_oOse.addWatch(oInfo, new[] { "w1 key" }, WatchInfo.WATCH_IMAGE_AND_UPDATES, oCb, null, false, true);
            push("54294", "w1 key", "13004", "new");
            push("54294", "w1 other", "13004", "other");
            Assert.Equal(new[] { "1", "2 new" }, oCb.Got);
            Assert.Equal("held", ((OMNM)oWatch.getRqObj().OMgetRp(0).OMgetRpMsgs()[0]).OMgetDataString(13004, 0));

            PRI_oOse.disableWatch(oWatch);
            push("54294", "w1 key", "13004", "unseen");
            PRI_oOse.enableWatch(oWatch);
            PRI_oOse.refreshImage(oWatch, false);
            push("54294", "w1 key", "13004", "seen");
            Assert.Equal(new[] { "1", "2 new", "1", "2 seen" }, oCb.Got);
            Assert.Equal(3, oWatch.getRqObj().OMgetRp(0).OMgetRpMsgs().Count);

            PRI_oOse.removeWatch(oWatch);
            logged("DD.log", 1, "54294=w1 key", "0=unsubscribe");
            push("54294", "w1 key", "13004", "gone");
            Assert.Equal(4, oCb.Got.Count);
        }

        [Fact]
        public void AFieldWatchGetsThePushesCarryingItsFieldsUntilAllWatchesAreRemoved()
        {
            Calls oCb = new Calls();
            WatchInfo oWatch = PRI_oOse.addWatch(new[] { 13004, 10303 }, new[] { "w2 value", null }, oCb, null, false, 0, true);
            Assert.Equal(new[] { oWatch }, PRI_oOse.findWatch(new[] { 13004, 10303 }, new[] { "w2 value", null }).Cast<WatchInfo>());
            push("13004", "w2 value", "10303", "any");
            push("13004", "w2 value");
            push("13004", "w2 other", "10303", "any");
            Assert.Equal(new[] { "2 w2 value" }, oCb.Got);

            PRI_oOse.removeAllWatches();
            Assert.Empty(PRI_oOse.getWatchList());
            logged("DD.log", 1, "13004=w2 value", "32762=10303", "0=unsubscribe");
            push("13004", "w2 value", "10303", "any");
            Assert.Single(oCb.Got);

            // a watch that removes itself on an update leaves the other watches of the same fields that update
            Calls oFirst = new Calls(), oLast = new Calls();
            foreach (WatchCb oWatchCb in new WatchCb[] { oFirst, new RemoveSelf(PRI_oOse), oLast })
                PRI_oOse.addWatch(new[] { 13004, 10303 }, new[] { "w2 again", null }, oWatchCb, null, false, 0, true);
            push("13004", "w2 again", "10303", "any");
            Assert.Contains("2 w2 again", oFirst.Got);
            Assert.Equal(oFirst.Got, oLast.Got);
            PRI_oOse.removeAllWatches();
        }

        [Fact]
        public void AWatchWithoutAnImageTimesOutAndAFlashingWatchFlashesOnAndOff()
        {
            Calls oCb = new Calls();
            WatchInfo oHeld = PRI_oOse.addWatch(PRI_oOse.addRqInfo(new[] { 54294 }, "standin_hold"), new[] { "w3" }, WatchInfo.WATCH_IMAGE, oCb, null, false, 0, true, 50, true);
            waitFor(() => oCb.Count("3") == 1, "time-out");
            PRI_oOse.removeWatch(oHeld);

            WatchInfo oFlash = PRI_oOse.addWatch(PRI_oOse.addRqInfo(new[] { 54294 }, "standin_image"), new[] { "w3 flash" }, WatchInfo.WATCH_UPDATES, oCb, null, true, 50, false, 0, true);
            push("54294", "w3 flash", "13004", "on");
            waitFor(() => oCb.Count("5") == 1, "flash off");
            Assert.Equal(new[] { "3", "2 on", "4 on", "5" }, oCb.Got);
            PRI_oOse.removeWatch(oFlash);
        }

        [Fact]
        public void ARequestIsNotifiedPerRecordWhenNotStoredAgainWhenResentAndWithoutAReplyOnTimeOut()
        {
            push("54294", "r1", "13004", "a");
            push("54294", "r1", "13004", "b");
            OMNM oNM = new OMNM();
            oNM.OMaddData(0, "standin_image");
            oNM.OMaddData(54294, "r1");
            Notes oEach = new Notes();
            OMRequest oRq = PRI_oOse.addRqDontStore(oNM, oEach, null);
            waitFor(() => oEach.Got.Count == 3, "three records");
            Assert.Equal(new[] { "reply", "reply", "reply done" }, oEach.Got);
            PRI_oOse.resendRq(oRq);
            waitFor(() => oEach.Got.Count == 6, "three records again");

            oNM = new OMNM();
            oNM.OMaddData(0, "standin_hold");
            Notes oLate = new Notes();
            PRI_oOse.addRq(oNM, oLate, 50, null);
            waitFor(() => oLate.Got.Count == 1, "time-out");
            Assert.Equal("none", oLate.Got[0]);

            oNM = new OMNM();
            oNM.OMaddData(0, "standin_sleep");
            oNM.OMaddData(0, "100");
            Notes oGone = new Notes();
            PRI_oOse.removeRq(PRI_oOse.addRq(oNM, oGone, null));
            rq(new[] { "standin_sleep", "0" });
            Assert.Empty(oGone.Got);
            PRI_oOse.removeAllRqs();
            Assert.Empty(PRI_oOse.getRqList());
        }

        [Fact]
        public void TimersAndEventsCallBackWithTheirContextAndNotAfterStopOrCancel()
        {
            Calls oCb = new Calls();
            string sTimer = PRI_oOse.addTimer(oCb, 20, "tick");
            PRI_oOse.startTimer(sTimer);
            waitFor(() => oCb.Count("tick") >= 2, "two ticks");
            PRI_oOse.stopTimer(sTimer);
            Thread.Sleep(30);
            int iTicks = oCb.Count("tick");
            PRI_oOse.cancelEvent(PRI_oOse.postEvent(oCb, 20, "cancelled"));
            PRI_oOse.postEvent(oCb, 20, "event");
            waitFor(() => oCb.Count("event") == 1, "the event");
            Thread.Sleep(30);
            PRI_oOse.removeTimer(sTimer);
            Assert.Equal(iTicks, oCb.Count("tick"));
            Assert.Equal(1, oCb.Count("event"));
            Assert.Equal(0, oCb.Count("cancelled"));
        }

        [Fact]
        public void ARegisteredServiceAndTheQuietModePagesRunWhenTheServerCallsThem()
        {
            Calls oCb = new Calls();
            PRI_oOse.setCmdListener(oCb);
            PRI_oOse.registerSrvc("standin_echo", "Runtime.Tests.EchoPage", 1);
            logged("DD.log", 1, "0=register", "0=standin_echo", "10025=1");
            rq(new[] { "standin_call", "standin_echo" }, "20008", "hello");
            logged("DD.log", 1, "20008=echo hello", "32767=standin_echo");
            logged("DD.log", 1, "32767=standin_echo", "32766=");
            PRI_oOse.unregisterSrvc("standin_echo");
            logged("DD.log", 1, "0=unregister", "0=standin_echo");

            rq(new[] { "standin_call", "enable_quiet_mode" });
            Assert.True(PRI_oOse.inQuietMode());
            rq(new[] { "standin_call", "disable_quiet_mode" });
            Assert.False(PRI_oOse.inQuietMode());
            Assert.Equal(new[] { "cmd 1", "cmd 2" }, oCb.Got);
        }

        [Fact]
        public void HotSpareRegistrationsReachTheServer()
        {
            PRI_oOse.registerHotSpare("spare group");
            PRI_oOse.unregisterHotSpare();
            logged("DD.log", 1, "0=add_hot_spare", "32756=spare group");
            logged("DD.log", 1, "0=remove_hot_spare", "32756=spare group");
        }

        [Fact]
        public void TheHeartbeatAsksTheServerAndReportsAQuietChannel()
        {
            Calls oCb = new Calls();
            PRI_oOse.enableHeartbeat(oCb, 200);
            try
            {
                logged("DD.log", 1, "0=are_you_there");
                lock (oCb.Got) oCb.Got.Clear();
                Thread.Sleep(250);
                Assert.Empty(oCb.Got);
                rq(new[] { "standin_sleep", "500" });
                Assert.Contains("quiet", oCb.Got);
            }
            finally { PRI_oOse.disableHeartbeat(); }
        }

        [Fact]
        public void MessagesAndRawMessagesReachTheServer()
        {
            OMNM oNM = new OMNM();
            oNM.OMaddData(20008, "plain message");
            PRI_oOse.sendMsg(oNM);
            oNM = new OMNM();
            oNM.OMaddData(20008, "raw message");
            PRI_oOse.sendRawMsg(oNM.OMwriteMsg());
            logged("DD.log", 1, "20008=plain message");
            logged("DD.log", 1, "20008=raw message");
        }

        [Fact]
        public void WhenTheServerDropsTheChannelReconnectsOrFailsOverAndSendsItsWatchesAgain()
        {
            const string sAddr = "127.0.0.1:47021";
            rq(new[] { "standin_listen", sAddr });
            Calls oCb = new Calls();
            OmneStreamEngine oOse = new OmneStreamEngine("runtime_recovery", sAddr);
            oOse.setConnectionListener(oCb);
            oOse.start();
            try
            {
                waitFor(() => oCb.Count("event 2") == 1, "opened");
                oOse.getOmneChannel().setRecoverFreq(50);
                oOse.addWatch(oOse.addRqInfo(new[] { 54294 }, "standin_image"), new[] { "r9" }, WatchInfo.WATCH_UPDATES, oCb, null, false, true);
                oOse.registerSrvc("standin_echo", "Runtime.Tests.EchoPage", 1);
                string sTimer = oOse.addTimer(oCb, 1000, "tick");
                logged("47021.log", 1, "0=register", "0=standin_echo");

                rq(new[] { "standin_drop", sAddr });
                waitFor(() => oCb.Count("event 4") == 1, "broken");
                oOse.removeTimer(sTimer);
                Assert.Equal(OmneChannel.IN_RECOVERY, oOse.getConnectionStatus());
                rq(new[] { "standin_listen", sAddr });
                waitFor(() => oCb.Count("event 2") == 2, "opened again");
                logged("47021.log", 2, "54294=r9", "0=subscribe");
                logged("47021.log", 2, "0=register", "0=standin_echo");

                oOse.addDevice(ConfigurationManager.AppSettings["DD2"]);
                rq(new[] { "standin_drop", sAddr });
                waitFor(() => oCb.Count("event 2") == 3, "opened on the second server");
                logged("DD2.log", 1, "54294=r9", "0=subscribe");
            }
            finally { oOse.stop(); }
        }
    }
}
