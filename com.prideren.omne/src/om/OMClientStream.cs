using System;
using System.Net;

namespace com.prideren.omne.om
{

	// --------------------
	// CLASS : OMClientStream
	// --------------------

	/// <summary>
	/// * This class <code>OMClientStream</code> is a specific member of the family 
	/// * of classes in package com.prideren.omne.om that abstracts 
	/// * a transport, in the communication sense of the word. An <code>OMClientStream</code>
	/// * is a full duplex network transport specifically designed to communicate
	/// * with a server. <code>OMClientStream</code> establishes and manages
	/// * a network connection to the server and abstracts the transport of data and 
	/// * permits safe movement of essential data between the server and client. 
	/// * It distills down essential requirements of message exchange with ease.
	/// * 
	/// * @version 11.0
	/// 
	/// </summary>

	public class OMClientStream : OMStream
	{

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// * 
		/// * @param oSock - socket to be used for this OMClientStream instance
		/// * @param sName - name to be used for this OMClientStream instance
		/// </summary>
		///
		public OMClientStream(System.Net.Sockets.Socket oSock, System.String sName)
		{

			if (oSock == null || sName == null)
			{
				throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "OMClientStream");
			}

			initClientStream(oSock, sName, null, OMConst.OMAUTH_NONE);

		} // Constructor OMClientStream

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// * 
		/// * @param oSock - socket to be used for this OMClientStream instance
		/// * @param sName - name to be used for this OMClientStream instance
		/// * @param sAuthName - authorization name for this OMClientStream instance
		/// * @param iAuthFlag - flag indicating authorization type for this OMClientStream instance
		/// </summary>
		///
		public OMClientStream(System.Net.Sockets.Socket oSock, System.String sName, System.String sAuthName, int iAuthFlag)
		{

			if (oSock == null || sName == null)
			{
				throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "OMClientStream");
			}

			switch (iAuthFlag)
			{

				case OMConst.OMAUTH_NICKNAME:

					if (sAuthName == null)
					{
						throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "OMClientStream");
					}

					initClientStream(oSock, sName, sAuthName, iAuthFlag);

					break;

				case OMConst.OMAUTH_NONE:

					initClientStream(oSock, sName, sAuthName, iAuthFlag);

					break;

				default:

					throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMClientStream");

			} // switch

		} // Constructor OMClientStream

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// * 
		/// * @param sHostName - hostname to be used for this OMClientStream instance
		/// * @param iPort - port number to use for this OMClientStream instance
		/// * @param sName - name to be used for this OMClientStream instance
		/// </summary>
		///
		public OMClientStream(System.String sHostName, int iPort, System.String sName)
		{

			if (sHostName == null || sName == null)
			{
				throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "OMClientStream");
			}

			if (iPort < 0 || iPort > 65535)
			{
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMClientStream");
			}

			initClientStream(sHostName, iPort, null, 0, sName, null, OMConst.OMAUTH_NONE);

		} // Constructor OMClientStream

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// * 
		/// * @param sHostName - hostname to be used for this OMClientStream instance
		/// * @param iPort - port number to use for this OMClientStream instance
		/// * @param sProxyHost - proxy hostname to be used for this OMClientStream instance
		/// * @param iProxyPort - port number to use for this OMClientStream instance
		/// * @param sName - name to be used for this OMClientStream instance
		/// * @param sAuthName - authorization name for this OMClientStream instance
		/// * @param iAuthFlag - flag indicating authorization type for this OMClientStream instance
		/// </summary>
		///
		public OMClientStream(System.String sHostName, int iPort, System.String sProxyHost, int iProxyPort, System.String sName, System.String sAuthName, int iAuthFlag)
		{

			if (sHostName == null || sName == null)
			{
				throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "OMClientStream");
			}

			if (iPort < 0 || iPort > 65535)
			{
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMClientStream");
			}

			if (sProxyHost != null)
			{

				if (iProxyPort < 0 || iProxyPort > 65535)
				{
					throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMClientStream");
				}

			} // proxy address is not null

			switch (iAuthFlag)
			{

				case OMConst.OMAUTH_NICKNAME:

					if (sAuthName == null)
					{
						throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "OMClientStream");
					}

					initClientStream(sHostName, iPort, sProxyHost, iProxyPort, sName, sAuthName, iAuthFlag);

					break;

				case OMConst.OMAUTH_NONE:

					initClientStream(sHostName, iPort, sProxyHost, iProxyPort, sName, sAuthName, iAuthFlag);

					break;

				default:

					throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMClientStream");

			} // switch

		} // Constructor OMClientStream

		/// <summary>
		/// **
		/// * Closes stream of this OMClientStream instance <p>
		/// * 			
		/// * 
		/// * @param none 
		/// </summary>
		///
		public override void OMcloseStream()
		{

			try
			{

				if (PRO_oSocket != null)
				{
					PRO_oSocket.Close();
					PRO_oSocket = null;
				} // socket is not null

			} // try
			catch (System.Net.Sockets.SocketException)
			 {

				throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMcloseStream");
			 } // close failed
			catch (System.ObjectDisposedException)
			 {

				throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMcloseStream");
			 } // close failed

		} // OMcloseStream method

		/// <summary>
		/// **
		/// * Enables/disables read on this OMClientStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// </summary>
		///
		public virtual void OMstopInput()
		{

			try
			{

				if (PRO_oSocket != null)
				{
					PRO_oSocket.Shutdown(System.Net.Sockets.SocketShutdown.Receive);
				} // socket is not null

			} // try
			catch (System.Net.Sockets.SocketException)
			 {

				throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMstopInput");
			 } // read shutdown failed
			catch (System.ObjectDisposedException)
			 {

				throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMstopInput");
			 } // read shutdown failed

		} // OMstopInput method

		/// <summary>
		/// **
		/// * Enables/disables write on this OMClientStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// </summary>
		///
		public virtual void OMstopOutput()
		{

			try
			{

				if (PRO_oSocket != null)
				{
					PRO_oSocket.Shutdown(System.Net.Sockets.SocketShutdown.Send);
				} // socket is not null

			} // try
			catch (System.Net.Sockets.SocketException)
			 {

				throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMstopOutput");
			 } // write shutdown failed
			catch (System.ObjectDisposedException)
			 {

				throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMstopOutput");
			 } // write shutdown failed

		} // OMstopOutput method

		/// <summary>
		/// **
		/// * Initializes this OMClientStream instance <p>
		/// * 			
		/// * 
		/// * @param sHostName - hostname to be used
		/// * @param iPort - port number to use
		/// * @param sProxyHost - proxy host to use
		/// * @param iProxyPort - port number to use
		/// * @param sName - name for this OMClientStream instance
		/// * @param sAuthName - authorization name for this OMClientStream instance
		/// * @param iAuthFlag - authorization flag for this OMClientStream instance
		/// </summary>
		///
		protected internal virtual void initClientStream(System.String sHostName, int iPort, System.String sProxyHost, int iProxyPort, System.String sName, System.String sAuthName, int iAuthFlag)
		{

			System.Net.IPAddress oHostIPAddr;
			IPEndPoint oEndPoint = null;

			try
			{

				PRO_oSocket = new System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp);

				if (sProxyHost != null)
				{
					oHostIPAddr = Dns.Resolve(sProxyHost).AddressList[0];
					oEndPoint = new IPEndPoint(oHostIPAddr, iProxyPort);
					PRO_oSocket.Connect(oEndPoint);
					connectProxy(sHostName, iPort);
				}
				else
				{
					oHostIPAddr = Dns.Resolve(sHostName).AddressList[0];
					oEndPoint = new IPEndPoint(oHostIPAddr, iPort);
					PRO_oSocket.Connect(oEndPoint);
				} // no proxy
				// We are no longer connecting via a string, therefore the exceptions change
				// so the client knows it happens on connect not at a later time
			}
			catch (System.Net.Sockets.SocketException)
			{
				extinguish();
				throw OMErrors.OMcreate(OMError.OM_GIVEUP_CONNECT, this, "initClientStream");
			}
			catch (System.ArgumentNullException)
			{
				extinguish();
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "initClientStream");
			}
			catch (System.ObjectDisposedException)
			{
				extinguish();
				throw OMErrors.OMcreate(OMError.OM_GIVEUP_CONNECT, this, "initClientStream");
			}
			catch (System.IO.IOException)
			{
				extinguish();
				throw OMErrors.OMcreate(OMError.OM_GIVEUP_CONNECT, this, "initClientStream");
			}
			catch (System.Security.SecurityException)
			{
				extinguish();
				throw OMErrors.OMcreate(OMError.OM_NETWORK_SECURITY, this, "initClientStream");


			}

			initClientStream(PRO_oSocket, sName, sAuthName, iAuthFlag);

		} // initClientStream method

		/// <summary>
		/// **
		/// * Initializes this OMClientStream instance <p>
		/// * 			
		/// * 
		/// * @param oSock - socket to be used
		/// * @param sName - name for this OMClientStream instance
		/// * @param sAuthName - authorization name for this OMClientStream instance
		/// * @param iAuthFlag - authorization flag for this OMClientStream instance 
		/// </summary>
		///
		protected internal virtual void initClientStream(System.Net.Sockets.Socket oSock, System.String sName, System.String sAuthName, int iAuthFlag)
		{

			System.Net.Sockets.NetworkStream oNetStream = null;


			try
			{

				PRO_oSocket = oSock;
				oNetStream = new System.Net.Sockets.NetworkStream(PRO_oSocket);
				OMsetName(sName);

				initOMRawStream(new System.IO.StreamReader(oNetStream), new System.IO.StreamWriter(oNetStream));

				// Setting local and peer addresses
				setAddresses((IPEndPoint)PRO_oSocket.LocalEndPoint, (IPEndPoint)PRO_oSocket.RemoteEndPoint);

				if (iAuthFlag == OMConst.OMAUTH_NICKNAME)
				{

					OMputMessage(OMMisc.OMcreateAuthRequest(sAuthName));

					if (!OMMisc.OMverifyAuthResponse(OMgetMessage()))
					{
						throw OMErrors.OMcreate(OMError.OM_AUTH_FAILED, this, "initClientStream");
					}

				} // AuthFlag is OMAUTH_NICK

			} // try
			catch (System.ArgumentException)
			{
				extinguish();
				throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "initClientStream");

			}
			catch (System.IO.IOException)
			{
				extinguish();
				throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "initClientStream");

			}
			catch (OMException oex)
			{
				extinguish();
				throw oex;

			}

		} // initClientStream method

		////////////////////////////////////////////////////////////////////////////
		// Group: HTTP Proxy Connect methods
		////////////////////////////////////////////////////////////////////////////
		protected void connectProxy(System.String sHost, int iPort)
		{

			OMHttp oHttp = new OMHttp();
			OMByteBuffer oBuf = new OMByteBuffer(128);
			System.IO.Stream oNetStream;
			System.String sQuery = oHttp.OMgetProxyRqHdr(sHost, iPort);
			System.String sData, sCode;
			int iCurLen, iPhyLen, iReadRes;

			oNetStream = new System.Net.Sockets.NetworkStream(PRO_oSocket);

			byte[] queryBytes = new byte[sQuery.Length];
			for (int j = 0, jn = sQuery.Length; j < jn; j++)
			{
				queryBytes[j] = (byte)sQuery[j];
			}
			oNetStream.Write(queryBytes, 0, queryBytes.Length);

			do
			{

				iCurLen = oBuf.OMgetCurLen();
				iPhyLen = oBuf.OMgetPhysLen();

				if (iCurLen == iPhyLen)
				{
					oBuf.OMgrow(128);
					iPhyLen = oBuf.OMgetPhysLen();
				}

				iReadRes = oNetStream.Read(oBuf.OMgetData(), iCurLen, iPhyLen - iCurLen);

				if (iReadRes <= 0)
				{
					throw new System.IO.IOException();
				}

				oBuf.OMsetCurLen(iCurLen + iReadRes);

				sData = oBuf.OMgetDataString();

				if (oHttp.OMcheckProxyRp(sData))
				{
					return ;
				}

				sCode = oHttp.OMgetCode();

			} while (sCode == null || sCode.CompareTo("200") == 0);

			throw new System.IO.IOException();

		} // connectProxy method


		// ------------------
		// instance variables
		// ------------------
		protected internal System.Net.Sockets.Socket PRO_oSocket;

		/// <summary>
		/// **
		/// * Destructor <p>
		/// * 
		/// *
		/// </summary>
		///
		~OMClientStream()
		{

			extinguish();

		} // destructor

		/// <summary>
		/// **
		/// * Destroys internals of this OMClientStream instance <p>
		/// * 
		/// *
		/// </summary>
		///
		protected internal virtual void extinguish()
		{
			try
			{
				OMcloseStream();
			}
			catch (System.Exception)
			{
			}
		} // extinguish method
	} // OMClientStream

} // com.prideren.omne.om
