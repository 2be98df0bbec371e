// Stand-in for the generic admin client, not the product's code: sends one page request to a runtime's
// admin connector and prints the reply. Written from the callers in this tree (OMResolver's mrv_lb
// request, the RU/IM handshake of OMMisc.OMcreateAuthRequest, standard_admin_callback's reply); uses
// none of the project's classes.
// Usage: mono AdminClient.exe <broker host:port | App.config> <admin name> <page> [id=value ...]
// The request is {0: page, 32765: english, id: value ...}; the reply's text fields (20008) are printed,
// then its ok field (32766): "ok", or "error <code>: <description>" (exit code 1); exit code 2 when
// the name is unknown, the connector refuses, or the reply does not end within 30 s of silence.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Sockets;
using System.Xml;

namespace StandIns
{
    static class AdminClient
    {
        static int Main(string[] args)
        {
            try { return Run(args); }
            catch (Exception e) { Console.Error.WriteLine(e.Message); return 2; }
        }

        static int Run(string[] args)
        {
            string sBroker = args[0];
            if (sBroker.EndsWith(".config"))
            {
                var oCfg = new XmlDocument();
                oCfg.Load(sBroker);
                sBroker = ((XmlElement)oCfg.SelectSingleNode("//appSettings/add[@key='MML_LOC_BROK_ADDR']")).GetAttribute("value");
            }
            // resolve the admin name at the broker (OM_NM_TYPE 32001, VALUE 32002, OMSERVER_NAME 32003, DESTINATION 32004)
            Nm oRp = Ask(Connect(sBroker), new Nm().Add(32001, "mrv_lb").Add(32003, args[1]))[0];
            if (oRp.Get(32002) != "") throw new Exception(oRp.Get(32002));

            NetworkStream s = Connect(oRp.Get(32004));
            byte[] ayName = Nm.Bytes(args[1]);
            Wire.Write(s, new byte[] { (byte)'R', (byte)'U', (byte)(ayName.Length >> 8), (byte)ayName.Length }.Concat(ayName).ToArray());
            if (Nm.Text(Wire.Read(s), 0, 2) != "IM") throw new Exception("refused by " + args[1]);

            var oRq = new Nm().Add(0, args[2]);
            if (!args.Skip(3).Any(a => a.StartsWith("32765="))) oRq.Add(32765, "english");
            foreach (string a in args.Skip(3))
                oRq.Add(int.Parse(a.Substring(0, a.IndexOf('='))), a.Substring(a.IndexOf('=') + 1));
            for (var l = Ask(s, oRq); ; l = Read(s))
                foreach (Nm nm in l)
                {
                    foreach (var f in nm.F.Where(f => f.Key == 20008)) Console.Write(Nm.Text(f.Value, 0, f.Value.Length));
                    var ok = nm.F.Where(f => f.Key == 32766).Select(f => Nm.Text(f.Value, 0, f.Value.Length)).ToList();
                    if (ok.Count == 0) continue;
                    Console.WriteLine(ok.Count == 1 ? "ok" : "error " + ok[0] + ": " + ok[1]);
                    return ok.Count == 1 ? 0 : 1;
                }
        }

        static NetworkStream Connect(string sAddr)
        {
            int i = sAddr.LastIndexOf(':');
            return new TcpClient(sAddr.Substring(0, i), int.Parse(sAddr.Substring(i + 1))) { ReceiveTimeout = 30000 }.GetStream();
        }

        static List<Nm> Ask(NetworkStream s, Nm oRq)
        {
            Wire.Write(s, oRq.Encode());
            return Read(s);
        }

        static List<Nm> Read(NetworkStream s)
        {
            byte[] ay = Wire.Read(s);
            if (ay == null) throw new Exception("connection closed before the reply ended");
            return Nm.Decode(ay, 0, ay.Length);
        }
    }
}
