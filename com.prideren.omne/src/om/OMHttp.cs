using System;

namespace com.prideren.omne.om
{
    /// <summary>
    /// HTTP headers for a proxy CONNECT (OMClientStream) and for the HTTP
    /// tunnel streams: the tunnel client puts a request header before each
    /// framed message, the tunnel server answers once with a response header.
    /// The check methods take the header text read so far and return true
    /// once it is complete (and, for a response, has code 200).
    /// </summary>
    public class OMHttp
    {
        protected internal const string HDR_END = "\r\n\r\n";

        private string PRI_sCode = null;
        private string PRI_sPeer = null;

        /// <summary>The CONNECT request asking a proxy for host:port.</summary>
        public virtual string OMgetProxyRqHdr(string sHost, int iPort)
        {
            return "CONNECT " + sHost + ":" + iPort + " HTTP/1.0\r\nHost: " + sHost + ":" + iPort + HDR_END;
        }

        /// <summary>Checks a proxy's answer to OMgetProxyRqHdr.</summary>
        public virtual bool OMcheckProxyRp(string sRp)
        {
            return OMcheckRp(sRp);
        }

        /// <summary>Status code of the last checked response, null until its status line is complete.</summary>
        public virtual string OMgetCode()
        {
            return PRI_sCode;
        }

        /// <summary>Sets the "ip:port" of the tunnel peer, used in the request header.</summary>
        public virtual void OMsetPeer(string sPeer)
        {
            PRI_sPeer = sPeer;
        }

        /// <summary>The tunnel request header for a body of iLen bytes.</summary>
        public virtual string OMgetRqHdr(int iLen)
        {
            return "POST http://" + PRI_sPeer + "/ HTTP/1.1\r\nHost: " + PRI_sPeer +
                   "\r\nContent-Type: application/octet-stream\r\nContent-Length: " + iLen + HDR_END;
        }

        /// <summary>The tunnel response header sent once by the server.</summary>
        public virtual string OMgetRpHdr()
        {
            return "HTTP/1.1 200 OK\r\nContent-Type: application/octet-stream" + HDR_END;
        }

        /// <summary>true when sRp is a complete response header with code 200.</summary>
        public virtual bool OMcheckRp(string sRp)
        {
            int iPos = sRp.IndexOf("\r\n");
            PRI_sCode = null;
            if (iPos < 0)
            {
                return false;
            }
            string[] asTok = sRp.Substring(0, iPos).Split(' ');
            PRI_sCode = asTok.Length > 1 ? asTok[1] : "";
            return PRI_sCode == "200" && sRp.IndexOf(HDR_END) >= 0;
        }

        /// <summary>true when sRq is a complete request header.</summary>
        public virtual bool OMcheckRq(string sRq)
        {
            return sRq.IndexOf(HDR_END) >= 0;
        }
    }
}
