// Stand-in for the back-office server behind the uploader's DD and DD2 settings. It speaks the runtime's
// wire protocol as read from the callers in this tree: the RU/IM handshake (OMMisc.OMcreateAuthRequest,
// OMverifyAuthResponse; any name is accepted), u32BE frames holding NM records, and replies in the form
// the engine matches (OMRequest.OMconsume, ose_stream_callback). Every NM received is logged.
using System;
using System.Collections.Generic;
using System.IO;

namespace StandIns
{
    static partial class BackOffice
    {
        /// <summary>
        /// A handler's answer: data NMs sent before the final one, fields added to the final NM,
        /// and an error (Code null = success, else the integer code and its text).
        /// </summary>
        public class Reply
        {
            public List<Nm> Data = new List<Nm>();
            public Nm Final = new Nm();
            public string Code, Text;
        }

        /// <summary>Handlers by request name (field 0); a request without one gets Default.</summary>
        public static readonly Dictionary<string, Func<Nm, Reply>> Handlers = new Dictionary<string, Func<Nm, Reply>>();

        static readonly Func<Nm, Reply> Default = rq => new Reply();

        /// <summary>Taken without a reply: the connect-time device info, services, watches, close.</summary>
        static readonly string[] Silent = { "set_device_aka", "set_device_category", "set_io_device_remote_info",
                                            "register", "subscribe", "unsubscribe", "destroy_device" };

        /// <summary>users.txt by user name: password, user type, broker id, broker code, upload roles,
        /// row limits, products, categories, firm id.</summary>
        public static readonly Dictionary<string, string[]> Users = new Dictionary<string, string[]>();

        public static void LoadUsers(string sPath)
        {
            foreach (string sLine in File.ReadAllLines(sPath))
            {
                string[] a = sLine.Split('\t');
                if (sLine.Length > 0 && !sLine.StartsWith("#"))
                    Users[a[0]] = a;
            }
        }

        public static void Serve(Stream s, string sLog)
        {
            byte[] ay = Wire.Read(s);
            bool bOk = ay != null && ay.Length >= 4 && ay[0] == 'R' && ay[1] == 'U';
            Program.Log(sLog, (bOk ? "connected " + Nm.Text(ay, 4, ay.Length - 4) : "refused a connection without RU"));
            Wire.Write(s, Nm.Bytes(bOk ? "IM" : "NO"));
            if (!bOk) return;

            while ((ay = Wire.Read(s)) != null)
                foreach (Nm rq in Nm.Decode(ay, 0, ay.Length))
                {
                    string sName = rq.Get(0);
                    Program.Log(sLog, sName + "\t" + rq);
                    if (Engine(s, rq)) continue;
                    // 32767 marks a response of the client, not a request
                    if (string.IsNullOrEmpty(sName) || rq.Get(32767) != null || Array.IndexOf(Silent, sName) >= 0)
                        continue;
                    Func<Nm, Reply> h;
                    Reply rp = (Handlers.TryGetValue(sName, out h) ? h : Default)(rq);
                    foreach (Nm d in rp.Data)
                        Wire.Write(s, Answer(rq, sName, d).Encode());
                    Nm oEnd = Answer(rq, sName, rp.Final);
                    // 32766 last: one empty value = success; [code, text] = error
                    if (rp.Code == null) oEnd.Add(32766, "");
                    else oEnd.Add(32766, rp.Code).Add(32766, rp.Text);
                    Wire.Write(s, oEnd.Encode());
                }
        }

        /// <summary>
        /// One reply NM: 32767 = request name, the data fields, then every 32760 value of the request in
        /// order with nothing after them (the client keys on the last one and checks its own index),
        /// then the request's 32747 values.
        /// </summary>
        static Nm Answer(Nm rq, string sName, Nm oData)
        {
            Nm n = new Nm().Add(32767, sName);
            n.F.AddRange(oData.F);
            n.F.AddRange(rq.F.FindAll(f => f.Key == 32760));
            n.F.AddRange(rq.F.FindAll(f => f.Key == 32747));
            return n;
        }
    }
}
