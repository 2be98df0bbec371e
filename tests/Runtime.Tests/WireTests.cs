using System.Net;
using System.Net.Sockets;
using System.Threading;
using com.prideren.omne.om;
using Xunit;

namespace Runtime.Tests
{
    public class WireTests
    {
        public WireTests() { Licensed.Enable(); }

        [Fact]
        public void NamedMessageWrittenAndReadBackKeepsFieldsValuesAndOrder()
        {
            OMNM oOut = new OMNM();
            oOut.OMaddData(31003, "U1");
            oOut.OMaddField(32766);
            oOut.OMaddData(100, "a");
            oOut.OMaddData(100, "b");
            OMNM oIn = new OMNM(oOut.OMwriteMsg());
            Assert.Equal("U1", oIn.OMgetDataString(31003, 0));
            Assert.Equal(1, oIn.OMgetFieldCount(32766));
            Assert.Equal("", oIn.OMgetDataString(32766, 0) ?? "");
            Assert.Equal(2, oIn.OMgetFieldCount(100));
            Assert.Equal("a", oIn.OMgetDataString(100, 0));
            Assert.Equal("b", oIn.OMgetDataString(100, 1));
        }

        [Fact]
        public void FrameSplitAcrossReadsIsReassembled()
        {
            TcpListener oListener = new TcpListener(IPAddress.Loopback, 0);
            oListener.Start();
            int iPort = ((IPEndPoint)oListener.LocalEndpoint).Port;
            OMNM oNM = new OMNM();
            oNM.OMaddData(0, "om_login_uploader");
            OMByteBuffer oBody = oNM.OMwriteBuf();
            int iLen = oBody.OMgetCurLen();
            byte[] ayFrame = new byte[4 + iLen];
            ayFrame[0] = (byte)(iLen >> 24); ayFrame[1] = (byte)(iLen >> 16);
            ayFrame[2] = (byte)(iLen >> 8); ayFrame[3] = (byte)iLen;
            System.Array.Copy(oBody.OMgetData(), 0, ayFrame, 4, iLen);
            Thread oServer = new Thread(() =>
            {
                Socket oSock = oListener.AcceptSocket();
                oSock.NoDelay = true;
                oSock.Send(ayFrame, 0, 3, SocketFlags.None);
                Thread.Sleep(200);
                oSock.Send(ayFrame, 3, ayFrame.Length - 3, SocketFlags.None);
            });
            oServer.Start();
            OMClientStream oStream = new OMClientStream("127.0.0.1", iPort, "split");
            OMNM oRead = new OMNM(oStream.OMgetMessage());
            Assert.Equal("om_login_uploader", oRead.OMgetDataString(0, 0));
            oServer.Join();
            oListener.Stop();
        }
    }
}
