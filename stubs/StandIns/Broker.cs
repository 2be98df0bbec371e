// Stand-in for the local broker (MML_LOC_BROK_ADDR) and the domain server (MML_DMN_SRVR_ADDR) that the
// runtime's OMResolver asks: NM records in u32BE frames, no RU handshake (OMResolver.cs sendUpdateReq,
// sendDeleteReq, sendResolveReq, sendDomainReq and the parse*Resp replies). Names live in memory only.
using System.Collections.Generic;
using System.IO;

namespace StandIns
{
    static class Broker
    {
        // Field ids of the broker dialogue: the values of OMNM.OM_NM_TYPE, OM_NM_VALUE,
        // OM_NM_OMSERVER_NAME, OM_NM_DESTINATION and OM_NM_DOMAIN in com.prideren.omne/src/om/OMNM.cs.
        const int TYPE = 32001, VALUE = 32002, NAME = 32003, DEST = 32004, DOMAIN = 32005;

        /// <summary>The local broker's own address, the one broker mrv_show_tree names for any domain.</summary>
        public static string Address;

        static readonly Dictionary<string, string> Names = new Dictionary<string, string>();

        /// <summary>
        /// Answers each request with one NM: mrv_lb_set_info registers a name's address, mrv_lb_delete
        /// removes it, mrv_lb resolves it (a non-empty VALUE refuses an unknown name), mrv_show_tree
        /// answers {DESTINATION: broker} then {VALUE: ""}. An empty VALUE ends each answer.
        /// </summary>
        public static void Serve(Stream s, string sLog)
        {
            for (byte[] ay; (ay = Wire.Read(s)) != null; )
                foreach (Nm rq in Nm.Decode(ay, 0, ay.Length))
                {
                    string sType = rq.Get(TYPE), sName = rq.Get(NAME) ?? "", sDest;
                    var rp = new Nm();
                    lock (Names)
                        switch (sType)
                        {
                            case "mrv_lb_set_info":
                                Names[sName] = rq.Get(DEST);
                                rp.Add(VALUE, "");
                                break;
                            case "mrv_lb_delete":
                                Names.Remove(sName);
                                rp.Add(VALUE, "");
                                break;
                            case "mrv_lb":
                                if (Names.TryGetValue(sName, out sDest))
                                    rp.Add(NAME, sName).Add(DEST, sDest).Add(VALUE, "");
                                else
                                    rp.Add(VALUE, "unknown name " + sName);
                                break;
                            case "mrv_show_tree":
                                Wire.Write(s, new Nm().Add(DEST, Address).Encode());
                                rp.Add(VALUE, "");
                                break;
                            default:
                                rp.Add(VALUE, "unknown request " + sType);
                                break;
                        }
                    Program.Log(sLog, rq + "\t->\t" + rp);
                    Wire.Write(s, rp.Encode());
                }
        }
    }
}
