/*
 * Wraps an OMServerStream connection in HTTP framing. On each read, unwrapMessage takes bytes one
 * at a time into PRO_oBuffer until OMHttp recognizes a request header, then hands the rest to the
 * base stream. It returns null if the stream ends and throws BAD_INPUT_ERROR if no header is
 * recognized. On writes, wrapMessage prefixes the first reply with a response header from OMHttp
 * and later replies with nothing. initServerStream creates these buffers and sets PRO_bFirst
 * before the base initialization runs.
 */
using System.Net.Sockets;
namespace com.prideren.omne.om
{
	/// <summary> Server stream that expects an http header on the first message
	/// and answers with an http header before proceeding with a normal
	/// OMServerStream connection.
	/// </summary>
	
	public class OMTnlServerStream:OMServerStream
	{
		protected internal const int HTTP_TUNNEL_HEADER_MAX_LEN = 4096;
		protected internal const int HTTP_TYPE_SERVER = 1;
		protected internal const int HTTP_TYPE_CLIENT = 2;
		protected internal OMByteBuffer PRO_oBuffer;
		internal OMHttp PRO_oHttpHdr;
		protected internal byte[] PRO_ayHttpTnlHeader;
		protected internal bool PRO_bFirst;
		public OMTnlServerStream(System.Net.Sockets.Socket oSock, string sName):base(oSock, sName)
		{
		}
		public OMTnlServerStream(System.Net.Sockets.Socket oSock, string[] asAuthNames, string sName, int iAuthFlag):base(oSock, asAuthNames, sName, iAuthFlag)
		{
		}
		protected internal override OMByteBuffer wrapMessage(OMMessage oMsg)
		{
			OMByteBuffer oWrapMsg = null;
			OMByteBuffer oTmpBuf = null;
			string sHttpHeader = null;
			if (PRO_bFirst)
			{
				sHttpHeader = PRO_oHttpHdr.OMgetRpHdr();
				PRO_bFirst = false;
			}
			else
			{
				sHttpHeader = "";
			}
			oTmpBuf = base.wrapMessage(oMsg);
			oWrapMsg = new OMByteBuffer();
			oWrapMsg.OMappend(sHttpHeader);
			oWrapMsg.OMappend(oTmpBuf);
			return oWrapMsg;
		}

		protected internal override OMByteBuffer unwrapMessage()
		{
			bool yFound = false;
			// The header is searched anew for every message, not only the first.
			PRO_oBuffer.OMreset();
			// Starting at 1 caps the scan at HTTP_TUNNEL_HEADER_MAX_LEN - 1 = 4095 bytes; each
			// pass reads a single byte through PRO_ayHeader.
			for (int i = 1; i < PRO_ayHeader.Length; i++)
			{
				if (!OMreadBuffered(PRO_ayHeader, 1))
				{
					return null;
				}
				PRO_oBuffer.OMappend(PRO_ayHeader, 1);
				if (PRO_oHttpHdr.OMcheckRq(PRO_oBuffer.OMgetDataString()))
				{
					yFound = true;
					break;
				}
			}
			if (yFound)
			{
				return base.unwrapMessage();
			}
			throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "unwrapMessage");
		}
		
		protected internal override void  initServerStream(System.Net.Sockets.Socket oSock, string[] asAuthNames, string sName, int iAuthFlag)
		{
            
			PRO_ayHeader = new byte[HTTP_TUNNEL_HEADER_MAX_LEN];
			PRO_oBuffer = new OMByteBuffer(HTTP_TUNNEL_HEADER_MAX_LEN);
			PRO_bFirst = true;
			PRO_oHttpHdr = new OMHttp();
			base.initServerStream(oSock, asAuthNames, sName, iAuthFlag);
		}
	}
}
