using System;
using System.Net;

namespace com.prideren.omne.om
{
    /// <summary>
    /// A network address as parsed by OMResolver or taken from a socket:
    /// host name, dotted IP, port, name, domain and address type.
    /// </summary>
    public class OMAddress
    {
        /// <summary>a device name in the local domain ("name")</summary>
        public const int OM_ADDR_LOCAL = 0;
        /// <summary>a device name in another domain ("name@domain")</summary>
        public const int OM_ADDR_REMOTE = 1;
        /// <summary>"ip:port" (OMConstants.OM_ADDR_IP)</summary>
        public const int OM_ADDR_IP_PORT = 2;
        /// <summary>"host:port" (OMConstants.OM_ADDR_DNS)</summary>
        public const int OM_ADDR_HOST_PORT = 3;

        private string PRI_sHost = null;
        private string PRI_sAddress = null;
        private int PRI_iPort = 0;
        private IPAddress PRI_oInetAddr = null;
        private string PRI_sName = null;
        private string PRI_sDomain = null;
        private int PRI_iType = OM_ADDR_LOCAL;

        public OMAddress()
        {
        }

        public OMAddress(OMAddress oAddr)
        {
            PRI_sHost = oAddr.PRI_sHost;
            PRI_sAddress = oAddr.PRI_sAddress;
            PRI_iPort = oAddr.PRI_iPort;
            PRI_oInetAddr = oAddr.PRI_oInetAddr;
            PRI_sName = oAddr.PRI_sName;
            PRI_sDomain = oAddr.PRI_sDomain;
            PRI_iType = oAddr.PRI_iType;
        }

        /// <summary>The address of a socket end: host name, dotted IP, port.</summary>
        public OMAddress(string sHost, string sAddress, int iPort, IPAddress oInetAddr)
        {
            PRI_sHost = sHost;
            PRI_sAddress = sAddress;
            PRI_iPort = iPort;
            PRI_oInetAddr = oInetAddr;
            PRI_iType = OM_ADDR_IP_PORT;
        }

        public virtual string OMgetHost() { return PRI_sHost; }
        public virtual void OMsetHost(string sHost) { PRI_sHost = sHost; }

        /// <summary>The dotted IP address, null when not known.</summary>
        public virtual string OMgetAddress() { return PRI_sAddress; }
        public virtual void OMsetAddress(string sAddress) { PRI_sAddress = sAddress; }

        public virtual int OMgetPort() { return PRI_iPort; }
        public virtual void OMsetPort(int iPort) { PRI_iPort = iPort; }

        public virtual string OMgetName() { return PRI_sName; }
        public virtual void OMsetName(string sName) { PRI_sName = sName; }

        public virtual string OMgetDomain() { return PRI_sDomain; }
        public virtual void OMsetDomain(string sDomain) { PRI_sDomain = sDomain; }

        /// <summary>One of OM_ADDR_LOCAL, OM_ADDR_REMOTE, OM_ADDR_IP_PORT, OM_ADDR_HOST_PORT.</summary>
        public virtual int OMgetType() { return PRI_iType; }
        public virtual void OMsetType(int iType) { PRI_iType = iType; }
    }
}
