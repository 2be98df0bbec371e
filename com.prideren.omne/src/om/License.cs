/*
 * Runs one request and reply exchange with a server over TCP, optionally through a proxy, and
 * hands the outcome to threads waiting on a shared License object. A LicSrvr is built with
 * connection details and a LicState that wraps the License. Run evaluates Rsp, which connects,
 * does the proxy handshake if sProxy is set, sends the RU identity message, writes License.ayRq
 * and stores the reply in License.ayRp. signal then either sets the state to 3, records this
 * server and wakes the waiters, or puts the state back to 1. After the proxy handshake, every
 * message is framed by write and read as a four-byte length followed by the payload.
 */
namespace com.prideren.omne.om
{
	using System;
	using System.IO;
	using System.Net;
	using System.Net.Sockets;
	using System.Text;
	
	/// <summary>
	/// Shared by every LicSrvr that holds it through a LicState: ayRq is the payload each one
	/// sends, and ayRp, bDone and sSrvr are written under lock on this object.
	/// </summary>
	internal class License
	{
		internal string sSrvr;
		internal bool bDone;
		internal int iPass;
		
		internal byte[] ayRq;
		internal byte[] ayRp;
		
		internal License()
		{
			sSrvr = null;
			bDone = false;
			iPass = 0;
		}
	}
    /// <summary>
    /// Holds the same connection values that the LicSrvr constructor takes.
    /// </summary>
    internal class LicInfo
    {
        internal string sSrvr;
        internal string sMachine;
        internal string sProxy;

        internal int iPort;
        internal int iProxyPort;
        internal int iAddrType;

        internal LicInfo(string sSrvr, string sMachine, string sProxy, int iPort, int iProxyPort, int iAddrType)
        {
            this.sSrvr = sSrvr;
            this.sMachine = sMachine;
            this.sProxy = sProxy;
            this.iPort = iPort;
            this.iProxyPort = iProxyPort;
            this.iAddrType = iAddrType;
        }
    }
    internal class LicState
    {
        internal int oState;
        internal License oLic;

        /// <summary>
        /// A new state starts at 1, the same value signal(false) sets after a failed exchange.
        /// </summary>
        internal LicState(License oLic)
        {
            oState = 1;
            this.oLic = oLic;
        }
    }
	internal class LicSrvr
	{
		internal string sYear, sMonth, sDate, sCont;
		internal string sSrvr;
		internal string sMachine;
		internal string sProxy;

		internal LicState oState;

		internal int iPort;
		internal int iProxyPort;
        internal int iAddrType;
		
		internal LicSrvr(
		           string sSrvr, 
		           string sMachine, 
		           string sProxy, 
		           int iPort, 
		           int iProxyPort,
		           int iAddrType,
		           LicState oState)
		{
		    this.sSrvr = sSrvr;
		    this.sMachine = sMachine;
		    this.sProxy = sProxy;
		    this.iPort = iPort;
		    this.iProxyPort = iProxyPort;
		    this.iAddrType = iAddrType;
		    this.oState = oState;
		    sYear = null;
		    sMonth = null;
		    sDate = null;
		    sCont = null;
		}
		
		/// <summary>
		/// Any exception from DNS, connect, handshake or I/O is caught and turned into false, and
		/// the finally block closes the socket on every path once it was created, including the
		/// early return-false branches.
		/// </summary>
		protected internal virtual bool Rsp
		{
			get
			{
				Socket oSocket = null;
				try
				{
					
					oSocket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, 
					                    ProtocolType.Tcp);
					// With a proxy set, the TCP connection goes to sProxy:iProxyPort, and
					// sMachine:iPort is only named later in the proxy request header.
					if (sProxy != null)
					{
						// An iAddrType of 3 treats the host as a name and takes the first address
						// the DNS lookup returns; 2 parses it as a literal IP address; any other
						// value fails without sending anything.
						if (iAddrType == 3)
						{
							oSocket.Connect(new IPEndPoint((System.Net.Dns.Resolve(sProxy)).AddressList[0], 
							               iProxyPort));
						}
						else if (iAddrType == 2)
						{
							oSocket.Connect(new IPEndPoint(System.Net.IPAddress.Parse(sProxy), 
							               iProxyPort));
						}
						else return false;
					}
					else
					{
						if (iAddrType == 3)
						{
							 oSocket.Connect(new IPEndPoint((System.Net.Dns.Resolve(sMachine)).AddressList[0], 
							               iPort));
						}
						else if (iAddrType == 2)
						{
							oSocket.Connect(new IPEndPoint(System.Net.IPAddress.Parse(sMachine), 
							               iPort));
						}
						else return false;
					}
					
					// The stream is given ownership of the socket, so closing either one closes
					// the connection.
					Stream oNetStream = new NetworkStream(oSocket, FileAccess.ReadWrite, true);
                    
					// The bool result is not checked here, because connectViaProxy either returns
					// true or throws, and Rsp's catch turns the throw into false.
					if (sProxy != null) connectViaProxy(oNetStream);
					if (!authenticate(oNetStream)) return false;
					
					write(oNetStream, oState.oLic.ayRq);
					
					byte[] ayRead = read(oNetStream);
					if (ayRead == null) return false;
					
					// The reply is stored under the same lock that signal and any waiters use, so
					// readers of ayRp see the finished array.
					lock(oState.oLic)
					{
						oState.oLic.ayRp = ayRead;
					}
				}
				catch(System.Exception)
				{
					return false;
				}
				finally
				{
					if(oSocket != null)
					{
						try
						{
							oSocket.Close();
						}
						catch (Exception)
						{
						}
					}
				}
				return true;
			}
			
		}
		
		/// <summary>
		/// Must run after the License's ayRq has been filled, because Rsp sends it as is.
		/// </summary>
		public void  Run()
		{
			if (Rsp)
				signal(true);
			else
				signal(false);
		}
		
		/// <summary>
		/// Sends the proxy request header unframed, then reads until PrivHttp says the reply is
		/// complete, growing the buffer 512 bytes at a time.
		/// </summary>
		protected internal virtual bool connectViaProxy(Stream oStream)
		{
			byte[] ayRb = new byte[512];
			int iReadTotal = 0;
			int iBufLen = 512;
			PrivHttp oHttp = new PrivHttp();
			StringBuilder oBuf = new StringBuilder();
			string sRawHdr = oHttp.OMgetProxyRqHdr(sMachine, iPort);
			
			int[] aiReadTotal = new int[]{iReadTotal};
			int[] aiBufLen = new int[]{iBufLen};
			// Each char is cast to one byte, so only the low eight bits of each character are
			// sent.
			byte[] ayCh = new byte[sRawHdr.Length];
			for (int i = 0; i < sRawHdr.Length; ++i)
			{
				ayCh[i] = (byte) (sRawHdr[i]);
			}
			writeRaw(oStream, ayCh);
		
			byte[] ayInBuf;
			do
			{
				// Example: once 512 bytes have arrived without a complete reply, a 1024-byte
				// buffer replaces the old one, the first 512 bytes are copied over, and reading
				// resumes at offset 512.
				if (aiReadTotal[0] == aiBufLen[0])
				{
					ayInBuf = new byte[ayRb.Length + 512];

                    for(int i = 0; i < aiReadTotal[0]; i ++)
                        ayInBuf[i] = ayRb[i];
					
					aiBufLen[0] += 512;
					ayRb = ayInBuf;
				}
				// A return of zero means the proxy closed the connection before a complete reply
				// arrived, which is raised as an IOException.
				int iReadLen = oStream.Read(ayRb, aiReadTotal[0], aiBufLen[0] - aiReadTotal[0]);
				if (iReadLen <= 0)
					throw new System.IO.IOException();
				aiReadTotal[0] += iReadLen;
				
				// The whole received text is checked again on each pass, so a reply that arrives
				// split across several reads is still recognised.
				string sRb = OMMisc.OMtoString(ayRb, 0, aiReadTotal[0]);
				if (oHttp.OMcheckProxyRp(sRb))
					return true;
				else
				{
					// An incomplete reply whose status code is already known and is not "200"
					// fails at once; a null code means more data is needed.
					string sCode = oHttp.OMgetCode();
					if (sCode != null && sCode.CompareTo("200") != 0)
						throw new System.IO.IOException();
				}
			}
			while (true);
		}
  
        protected internal virtual bool authenticate(Stream oStream)
        {
            // call omnessrvr RU, also send identifying name
            string sRq = "RU";

            // server's response is IM
            string sRp = "IM";
    
            // identifying name
            string rqname = "license_checker";

            // build the request byte chain
            int rqlen = sRq.Length + 2 + rqname.Length;
            // Example: the request is 2 + 2 + 15 = 19 bytes: "RU" at 0–1, the name length at 2–3
            // and the fifteen name bytes at 4–18. This sizing needs the short to convert to
            // exactly two bytes.
            byte[] rq = new byte[rqlen];
            int rqoff = 0;
            rqoff = append(rq, OMMisc.OMtoBytes(sRq), rqoff, sRq.Length);
            byte[] ll = OMMisc.OMconvertShortToBytes((short)(rqname.Length));
            rqoff = append(rq, ll, rqoff, ll.Length);
            rqoff = append(rq, OMMisc.OMtoBytes(rqname), rqoff, rqname.Length);

            // send RU identity message to server
            write(oStream, rq);

            // get answer; check if omnesrvr knows us
            byte[] answer = read(oStream);
            // The reply must be exactly the two bytes of sRp; any other length, or a closed
            // stream, means the server did not accept this client.
            if (answer == null || answer.Length != 2) return false;
            for(int i = 0; i < answer.Length; i++)
            {
                if (answer[i] != (byte)sRp[i]) return false;
            }
            return true;
        }
        
        /// <summary>
        /// Copies iLen bytes into ayTo at iOffSet and returns the next free offset so that calls
        /// can be chained. The caller must size ayTo for all the pieces.
        /// </summary>
        protected internal virtual int append(byte[] ayTo, byte[] ayFrom, int iOffSet, int iLen)
        {
            for (int i = 0; i < iLen; i++) ayTo[iOffSet + i] = ayFrom[i];
            return iOffSet + iLen;
        }
        
        /// <summary>
        /// Example: a 5-byte payload goes out as one 9-byte write: a 4-byte length of 5, then the
        /// payload.
        /// </summary>
        protected internal virtual void write(Stream oOut, byte[] ayIn)
        {
            byte[] ayOut = new byte[4 + ayIn.Length];
            
            int iOffSet = 0;
            byte[] ayLen = OMMisc.OMconvertIntToBytes(ayIn.Length);
            iOffSet = append(ayOut, ayLen, iOffSet, ayLen.Length);
            iOffSet = append(ayOut, ayIn, iOffSet, ayIn.Length);
            oOut.Write(ayOut, 0, ayOut.Length);
        }
        
        protected void writeRaw(Stream oOut, byte[] ayIn)
        {
            oOut.Write(ayIn, 0, ayIn.Length);
        }
        
        /// <summary>
        /// Reverses write: takes the 4-byte length, then exactly that many body bytes. Returns null
        /// if the stream ends before either part is complete.
        /// </summary>
        protected internal virtual byte[] read(Stream oIn)
        {
            int l;
            int iOffSet = 0;
            byte[] ayLen = new byte[4];
            // Read may return fewer than four bytes, so the loop continues from iOffSet until the
            // whole prefix is in.
            while (iOffSet < 4)
            {
                l = oIn.Read(ayLen, iOffSet, 4 - iOffSet);
                if (l == 0) return null;
                iOffSet += l;
            }

            int iLen = OMMisc.OMconvertBytesToInt(ayLen);
            // A zero or negative length is rejected before any body buffer is made.
            if (iLen <= 0)
                throw new OMException();
            
            // collect the body as it arrives rather than sizing it from the prefix
            byte[] ayChunk = new byte[Math.Min(iLen, 8192)];
            // Example: for a 20000-byte body, the chunk is 8192 bytes and three reads of 8192,
            // 8192 and 3616 bytes fill the result, more passes if a read returns less.
            MemoryStream oBody = new MemoryStream(ayChunk.Length);
            int iRemaining = iLen;
            while (iRemaining > 0)
            {
                l = oIn.Read(ayChunk, 0, Math.Min(iRemaining, ayChunk.Length));
                if (l == 0) return null;
                oBody.Write(ayChunk, 0, l);
                iRemaining -= l;
            }
            return oBody.ToArray();
        }


	    /// <summary>
	    /// On success, oState.oState is set outside the lock; then bDone and sSrvr are set under
	    /// the License monitor, and PulseAll wakes every thread waiting on it.
	    /// </summary>
	    protected internal virtual void signal(bool bRun)
	    {

	    	if(bRun)
	    	{
	    		oState.oState = 3;
	            lock(oState.oLic)
	            {
	                oState.oLic.bDone = bRun;
	                oState.oLic.sSrvr = this.sSrvr;
	                System.Threading.Monitor.PulseAll(oState.oLic);
	            }
	    	}
	    	else
	    	{
	    		oState.oState = 1;
	    	}
	    }
	}
}
