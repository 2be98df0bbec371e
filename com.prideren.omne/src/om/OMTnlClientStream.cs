using System.Net.Sockets;
namespace com.prideren.omne.om
{
	/// <summary> Reference class. Sends an http header during initial connection
	/// before proceeding with a normal OMClientStream connection.
	/// </summary>
	
	public class OMTnlClientStream:OMClientStream
	{
		protected internal const int HTTP_TUNNEL_HEADER_MAX_LEN = 4096;
		protected internal const int HTTP_TUNNEL_HEADER_MIN_LEN = 18;
		protected internal const int HTTP_TYPE_SERVER = 1;
		protected internal const int HTTP_TYPE_CLIENT = 2;
		protected internal OMByteBuffer PRO_oBuffer;
		internal OMHttp PRO_oHttpHdr;
		protected internal byte[] PRO_ayHttpTnlHeader;
		protected internal bool PRO_bFirst;
		public OMTnlClientStream(System.Net.Sockets.Socket oSock, string sName):base(oSock, sName)
		{
		}
		public OMTnlClientStream(System.Net.Sockets.Socket oSock, string sName, string sAuthName, int iAuthFlag):base(oSock, sName, sAuthName, iAuthFlag)
		{
		}
		public OMTnlClientStream(string sHostName, int iPort, string sName):base(sHostName, iPort, sName)
		{
		}
		public OMTnlClientStream(string sHostName, int iPort, string sName, string sAuthName, int iAuthFlag):base(sHostName, iPort, null, 0, sName, sAuthName, iAuthFlag)
		{
		}
		/// <summary> Redefine wrapMessage of the OMClientStream class by prepend a
		/// HTTP header to the message that is being sent across the
		/// link.
		/// </summary>
		/// <param name="oMsg">OMMessage Reference to the message being wrapped.
		/// 
		/// </param>
		/// <returns> wrapped message.
		/// </returns>
		/// <exception cref="OMException">int  _OM_SEQUENCE_ERROR<p>
		/// Warning!! State problem in OMClientStream!<p>
		/// Link not open! <p><br></exception>
		/// <exception cref="OMException">int  _OM_TUNNEL_WRAP<p>
		/// Error wrapping HTTP tunnel!!<p><br></exception>
		protected internal override OMByteBuffer wrapMessage(OMMessage oMsg)
		{
			OMByteBuffer oWrapMsg = null;
			OMByteBuffer oTmpBuf = null;
			string sHttpHeader = null;
			if (PRO_bFirst)
			{
				PRO_oHttpHdr.OMsetPeer(PRO_oMeters.OMgetPeerAddress().OMgetAddress() + ":" + PRO_oMeters.OMgetPeerAddress().OMgetPort());
			}
			oTmpBuf = base.wrapMessage(oMsg);
			sHttpHeader = PRO_oHttpHdr.OMgetRqHdr(oTmpBuf.OMgetCurLen());
			oWrapMsg = new OMByteBuffer();
			oWrapMsg.OMappend(sHttpHeader);
			oWrapMsg.OMappend(oTmpBuf);
			return oWrapMsg;
		}
		
		protected internal override OMByteBuffer unwrapMessage()
		{
			bool yFound = false;
			PRO_oBuffer.OMreset();
			if (PRO_bFirst)
			{
				for (int i = 1; i < PRO_ayHeader.Length; i++)
				{
					if (!OMreadBuffered(PRO_ayHeader, 1))
					{
						return null;
					}
					PRO_oBuffer.OMappend(PRO_ayHeader, 1);
					if (PRO_oHttpHdr.OMcheckRp(PRO_oBuffer.OMgetDataString()))
					{
						yFound = true;
						break;
					}
				}
				PRO_bFirst = false;
			}
			else
			{
				yFound = true;
			}
			if (yFound)
			{
				return base.unwrapMessage();
			}
			throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "unwrapMessage");
		}
		
		protected internal override void  initClientStream(System.Net.Sockets.Socket oSock, string sName, string sAuthName, int iAuthFlag)
		{
			PRO_ayHeader = new byte[HTTP_TUNNEL_HEADER_MAX_LEN];
			PRO_oBuffer = new OMByteBuffer(HTTP_TUNNEL_HEADER_MAX_LEN);
			PRO_oHttpHdr = new OMHttp();
			PRO_bFirst = true;
			base.initClientStream(oSock, sName, sAuthName, iAuthFlag);
		}
	}
}
