// Stand-in for the back office's side of the stream engine's calls (003 OmneStreamEngine), written from
// WatchInfo (buildUpdatesRq/buildCancelUpdatesRq/buildImageRq) and ose_stream_callback:
// - subscriptions: each subscribe request keeps its key fields (id = value; 32762 = the id of a field
//   wanted with any value) for its connection; unsubscribe drops the same one;
// - records: a pushed record is held and sent to every subscription whose key fields it carries, as an
//   NM without 0 and 32767 (the update form OMhandleElse matches); standin_image answers an image
//   request with one data NM per held record carrying the request's key fields.
// Control requests a test sends through an engine (names the uploader never uses):
//   {0:standin_push, fields}          holds the fields as a record and pushes it
//   {0:[standin_call, page], fields}  sends the client the request {0:page, fields} on this connection
//   {0:[standin_sleep, ms]}           answers after ms; the connection is quiet meanwhile
//   {0:standin_hold, ...}             is never answered
//   {0:[standin_listen, host:port]}   serves the back office there too (log <port>.log)
//   {0:[standin_drop, host:port]}     ends its connections and refuses new ones until the next listen
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace StandIns
{
    static partial class BackOffice
    {
        /// <summary>Subscriptions: a connection and the fields of its subscribe request other than 0.</summary>
        static readonly List<KeyValuePair<Stream, Nm>> Subs = new List<KeyValuePair<Stream, Nm>>();

        static readonly List<Nm> Held = new List<Nm>();

        /// <summary>Addresses of standin_listen, each with its connections; null while dropped.</summary>
        static readonly Dictionary<string, List<TcpClient>> Listeners = new Dictionary<string, List<TcpClient>>();

        static string Txt(byte[] ay)
        {
            return Nm.Text(ay, 0, ay.Length);
        }

        /// <summary>The second value of field 0: the argument of a control request.</summary>
        static string Arg(Nm rq)
        {
            var l = rq.F.FindAll(f => f.Key == 0);
            return l.Count > 1 ? Txt(l[1].Value) : null;
        }

        /// <summary>rq's fields but 0 and the reserved ids 32000-32767 (marks, 32747, 32762...), plus those of iKeep.</summary>
        static Nm Fields(Nm rq, int iKeep)
        {
            var n = new Nm();
            n.F.AddRange(rq.F.FindAll(f => f.Key == iKeep || f.Key != 0 && (f.Key < 32000 || f.Key > 32767)));
            return n;
        }

        /// <summary>Whether record n carries every key field of k (32762 = that field with any value).</summary>
        static bool Carries(Nm n, Nm k)
        {
            return k.F.TrueForAll(x => n.F.Exists(f => x.Key == 32762 ? f.Key.ToString() == Txt(x.Value)
                                                                     : f.Key == x.Key && Txt(f.Value) == Txt(x.Value)));
        }

        /// <summary>Called by Serve for every NM read from s; true when it takes no reply.</summary>
        static bool Engine(Stream s, Nm rq)
        {
            string sName = rq.Get(0);
            lock (Subs)
            {
                Nm k = Fields(rq, 32762);
                if (sName == "subscribe")
                    Subs.Add(new KeyValuePair<Stream, Nm>(s, k));
                else if (sName == "unsubscribe")
                    Subs.Remove(Subs.Find(b => b.Key == s && b.Value.ToString() == k.ToString()));
            }
            if (sName == "standin_push")
                Push(Fields(rq, -1));
            else if (sName == "standin_call")
            {
                Nm n = new Nm().Add(0, Arg(rq));
                n.F.AddRange(Fields(rq, -1).F);
                Wire.Write(s, n.Encode());
            }
            return sName == "standin_hold";
        }

        /// <summary>Holds a record and sends it to every subscription whose key fields it carries.</summary>
        static void Push(Nm n)
        {
            lock (Subs)
            {
                Held.Add(n);
                foreach (var b in Subs.ToArray())
                    if (Carries(n, b.Value))
                        try { Wire.Write(b.Key, n.Encode()); }
                        catch (Exception) { Subs.Remove(b); }
            }
        }

        /// <summary>Answers an image request: one data NM per held record carrying the request's key fields.</summary>
        static Reply Image(Nm rq)
        {
            var rp = new Reply();
            Nm k = Fields(rq, -1);
            lock (Subs) rp.Data.AddRange(Held.FindAll(n => Carries(n, k)));
            return rp;
        }

        static void AddEngine()
        {
            Handlers["standin_image"] = Image;
            Handlers["standin_sleep"] = rq =>
            {
                Thread.Sleep(int.Parse(Arg(rq)));
                return new Reply();
            };
            Handlers["standin_listen"] = rq =>
            {
                lock (Listeners)
                {
                    if (!Listeners.ContainsKey(Arg(rq))) Listen(Arg(rq));
                    Listeners[Arg(rq)] = new List<TcpClient>();
                }
                return new Reply();
            };
            Handlers["standin_drop"] = rq =>
            {
                List<TcpClient> c;
                lock (Listeners)
                {
                    c = Listeners[Arg(rq)];
                    Listeners[Arg(rq)] = null;
                }
                // shutdown, not close: it ends a connection at once even while its thread is reading
                foreach (TcpClient t in c)
                    try { t.Client.Shutdown(SocketShutdown.Both); }
                    catch (Exception) { }
                return new Reply();
            };
        }

        /// <summary>
        /// Serves the back office on a (host:port) for good, logging to [port].log: a stopped listener may keep
        /// its port, so while sAddr is dropped the listener closes what it accepts.
        /// </summary>
        static void Listen(string sAddr)
        {
            int i = sAddr.LastIndexOf(':');
            var l = new TcpListener(IPAddress.Parse(sAddr.Substring(0, i)), int.Parse(sAddr.Substring(i + 1)));
            l.Start();
            Background(() =>
            {
                for (;;)
                {
                    TcpClient t = l.AcceptTcpClient();
                    List<TcpClient> c;
                    lock (Listeners)
                        if ((c = Listeners[sAddr]) != null) c.Add(t);
                    if (c == null) t.Close();
                    else Background(() => { using (t) Serve(t.GetStream(), sAddr.Substring(i + 1) + ".log"); });
                }
            });
        }

        /// <summary>Runs f on a background thread; its end by a closed socket is taken quietly.</summary>
        static void Background(ThreadStart f)
        {
            new Thread(() => { try { f(); } catch (Exception) { } }) { IsBackground = true }.Start();
        }
    }
}
