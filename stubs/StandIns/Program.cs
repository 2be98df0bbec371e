// Stand-in servers for the uploader's runtime on this machine, which has none of the real hosts:
// licence server, local broker, domain server, network logger and the back office behind DD and DD2.
// Written from the callers in this tree; uses none of the project's classes.
// Usage: mono StandIns.exe <uploader App.config> [output folder, default stubs/StandIns/out]
// It listens on the loopback addresses of the config's MML_LIC_SRVR_ADDR, MML_LOC_BROK_ADDR,
// MML_DMN_SRVR_ADDR, MML_LOGGER_ADDR (UDP), DD and DD2, prints "ready", and runs until killed.
// This file also holds the two smallest stand-ins: the licence server and the network logger.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Xml;

namespace StandIns
{
    static class Program
    {
        static string Out;

        static void Main(string[] args)
        {
            var oCfg = new XmlDocument();
            oCfg.Load(args[0]);
            Func<string, string> get = k =>
                ((XmlElement)oCfg.SelectSingleNode("//appSettings/add[@key='" + k + "']")).GetAttribute("value");
            Out = args.Length > 1 ? args[1] : "stubs/StandIns/out";
            Directory.CreateDirectory(Out);
            BackOffice.LoadUsers(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "users.txt"));
            Broker.Address = get("MML_LOC_BROK_ADDR");

            Listen(get("MML_LIC_SRVR_ADDR"), Licence);
            Listen(Broker.Address, s => Broker.Serve(s, "broker.log"));
            Listen(get("MML_DMN_SRVR_ADDR"), s => Broker.Serve(s, "domain.log"));
            Listen(get("DD"), s => BackOffice.Serve(s, "DD.log"));
            Listen(get("DD2"), s => BackOffice.Serve(s, "DD2.log"));
            NetLogger(get("MML_LOGGER_ADDR"));
            Console.WriteLine("ready");
            Thread.Sleep(Timeout.Infinite);
        }

        /// <summary>Appends one time-stamped line to a log file of the output folder.</summary>
        public static void Log(string sFile, string sLine)
        {
            lock (typeof(Program))
                File.AppendAllText(Path.Combine(Out, sFile), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + "\t" + sLine + "\n");
        }

        static IPEndPoint EndPoint(string sAddr)
        {
            int i = sAddr.LastIndexOf(':');
            IPAddress oIp;
            if (!IPAddress.TryParse(sAddr.Substring(0, i), out oIp))
                oIp = Array.Find(Dns.GetHostAddresses(sAddr.Substring(0, i)), a => a.AddressFamily == AddressFamily.InterNetwork);
            return new IPEndPoint(oIp, int.Parse(sAddr.Substring(i + 1)));
        }

        /// <summary>Listens on host:port and serves each connection on its own thread.</summary>
        static void Listen(string sAddr, Action<Stream> serve)
        {
            var oListener = new TcpListener(EndPoint(sAddr));
            oListener.Start();
            Run(() =>
            {
                for (;;)
                {
                    TcpClient c = oListener.AcceptTcpClient();
                    Run(() =>
                    {
                        try { using (c) serve(c.GetStream()); }
                        catch (Exception) { }
                    });
                }
            });
        }

        static void Run(ThreadStart f)
        {
            new Thread(f) { IsBackground = true }.Start();
        }

        /// <summary>
        /// Licence server stand-in: it ALWAYS refuses. It answers the RU handshake with "NO" and closes,
        /// so the runtime's licence check (OMPrimal, License.cs LicSrvr) never gets a licence from it.
        /// </summary>
        static void Licence(Stream s)
        {
            byte[] ay = Wire.Read(s);
            Log("licence.log", "refused " + (ay == null || ay.Length < 4 ? "" : Nm.Text(ay, 4, ay.Length - 4)));
            Wire.Write(s, new byte[] { (byte)'N', (byte)'O' });
        }

        /// <summary>
        /// Network logger stand-in (UDP): each datagram is u32BE length + NM (OMPacketStream, OMLogger);
        /// each NM is appended to netlog.log as id=value fields.
        /// </summary>
        static void NetLogger(string sAddr)
        {
            var oUdp = new UdpClient(EndPoint(sAddr));
            Run(() =>
            {
                for (;;)
                {
                    IPEndPoint oFrom = null;
                    byte[] ay = oUdp.Receive(ref oFrom);
                    try
                    {
                        foreach (Nm nm in Nm.Decode(ay, 4, 4 + (int)Nm.Int(ay, 0, 4)))
                            Log("netlog.log", nm.ToString());
                    }
                    catch (Exception) { Log("netlog.log", "unreadable datagram of " + ay.Length + " bytes"); }
                }
            });
        }
    }
}
