/*
 * Listens for TCP connections under a name. initConnector starts a TcpListener on the address from
 * OMMisc.OMgetIPAddress, records the bound local address in the meters and registers name, address
 * and port with the resolver. OMgetServer and OMgetTnlServer accept one socket per call and wrap
 * it in a server stream named after the connector plus a running counter. OMcloseConnector raises
 * the close flag before stopping the listener, so an accept that then fails returns null instead
 * of an error, and it removes the name from the resolver.
 */
using System;
using System.Net;
using System.Net.Sockets;

namespace com.prideren.omne.om
{

	public class OMConnector : OMPrimal
	{
		protected internal string PRO_sName;
		protected internal TcpListener PRO_oConnector;
		protected internal OMConnectorMeters PRO_oMeters;
		protected internal OMResolver PRO_oResolver;
		protected internal IPAddress PRO_oInetAddr;
		/// <summary>
		/// Number of sockets accepted so far; each accept takes the next number, even when the
		/// stream then fails to build.
		/// </summary>
		protected internal int PRO_iCounter;
		/// <summary>
		/// Set by OMcloseConnector so that accept failures after a close count as normal shutdown.
		/// </summary>
		protected internal bool PRO_bCloseFlag;

		public OMConnector(string sName)
		{
			// Port 0 lets the system pick a free port; initConnector reads back the bound port and
			// registers that one.
			initConnector(sName, 0);
		}

		public OMConnector(string sName, int iPort)
		{
			initConnector(sName, iPort);
		}

		public virtual OMServerStream OMgetServer(int iAuthFlag)
		{
			Socket oSockClient;
			OMServerStream oServer;
			string sObjName = null;
			string[] aoAlias = null;
			int iAuth = iAuthFlag;
			// Only auth flags 7, 8 and 9 are accepted; any other value raises BAD_INPUT_ERROR
			// before a socket is accepted.
			if (iAuth == 7 || iAuth == 8 || iAuth == 9)
			{
				//non exception ok
			}
			else 
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetServer");
			}

			try
			{
				oSockClient = PRO_oConnector.AcceptSocket();
			}
			catch (InvalidOperationException)
			{
				// After OMcloseConnector this failure is expected and the caller gets null;
				// otherwise it becomes IO_ERROR.
				if (!PRO_bCloseFlag)
				{
					throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMgetServer");
				}
				return null;
			}
			try
			{
				System.GC.KeepAlive(oSockClient);
			}
			catch (SocketException)
			{
				try
				{
					oSockClient.Shutdown(SocketShutdown.Both);
					oSockClient.Close();
				}
				catch (SocketException)
				{
				}
				catch (ObjectDisposedException)
				{
				}
				throw OMErrors.OMcreate(OMErrors.OS_ERROR, this, "OMgetServer");
			}

			// With name svc and counter 2 the stream is named svc:2, with aliases svc and svc@
			// followed by the MML_DOMAIN_NAME environment value.
			sObjName = PRO_sName + ":" + PRO_iCounter;
			aoAlias = new string[2];
			aoAlias[0] = PRO_sName;
			aoAlias[1] = PRO_sName + "@" + OMMisc.OMgetEnv("MML_DOMAIN_NAME");
			PRO_iCounter++;

			try
			{
				 oServer = new OMServerStream(oSockClient, aoAlias, sObjName, iAuthFlag);
			}
			catch (OMException e)
			{
				// No stream owns the accepted socket, so it is shut down and closed here; errors
				// from that are ignored so the original exception is the one reported.
				try
				{
					oSockClient.Shutdown(SocketShutdown.Both);
					oSockClient.Close();
				}
				catch (SocketException)
				{
				}
				catch (ObjectDisposedException)
				{
				}
				throw OMErrors.OMappend(e, OMErrors.UNSPECIFIED_ERROR, this, "OMgetServer");
			}

			return oServer;
		}

		public virtual OMTnlServerStream OMgetTnlServer(int iAuthFlag)
		{
			Socket oSockClient;
			OMTnlServerStream oTnlServer;
			string sObjName = null;
			string[] aoAlias = null;
			int iAuth = iAuthFlag;
			if (iAuth == 7 || iAuth == 8 || iAuth == 9)
			{
				//non exception ok
			}
			else 
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMServerStream");
			}

			try
			{
				 oSockClient = PRO_oConnector.AcceptSocket();
			}
			catch (InvalidOperationException)
			{
				if (!PRO_bCloseFlag)
				{
					throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMServerStream");
				}
				return null;
			}

			 sObjName = PRO_sName + ":" + PRO_iCounter;
			 aoAlias = new string[2];
			aoAlias[0] = PRO_sName;
			aoAlias[1] = PRO_sName + "@" + OMMisc.OMgetEnv("MML_DOMAIN_NAME");
			PRO_iCounter++;

			try
			{
				oTnlServer = new OMTnlServerStream(oSockClient, aoAlias, sObjName, iAuthFlag);
			}
			catch (OMException e)
			{
				try
				{
					oSockClient.Shutdown(SocketShutdown.Both);
					oSockClient.Close();
				}
				catch (SocketException)
				{
				}
				catch (ObjectDisposedException)
				{
				}
				throw OMErrors.OMappend(e, OMErrors.UNSPECIFIED_ERROR, this, "OMgetServer");
			}
			return oTnlServer;
		}

		public virtual OMConnectorMeters OMgetMeters()
		{
			return PRO_oMeters;
		}

		public virtual void OMresetMeters()
		{
			PRO_oMeters.OMreset();
		}

		public virtual void OMcloseConnector()
		{
			try
			{
				PRO_bCloseFlag = true;
				OMcloseRawConnector();
				// A new resolver instance removes the name that initConnector registered.
				PRO_oResolver = new OMResolver();
				PRO_oResolver.OMdeleteFromMLB(PRO_sName);
			}
			catch (OMException e)
			{
				throw OMErrors.OMappend(e, OMErrors.UNSPECIFIED_ERROR, this, "OMcloseConnector");
			}

		}

		public virtual void OMcloseRawConnector()
		{
			// The null check and the clearing of the field after Stop make repeated calls,
			// including the one from the finalizer, do nothing.
			if (PRO_oConnector != null)
			{
				try
				{
					PRO_oConnector.Stop();
					PRO_oConnector = null;
				}
				catch (SocketException)
				{
					throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMcloseRawConnector");
				}
			}
		}

		~OMConnector()
		{
			OMcloseRawConnector();
		}

		protected internal virtual void initConnector(string sName, int iChosenPort)
		{
			string sHostname = null;
			string sHostaddr = null;
			int iHostport = 0;

			PRO_iCounter = 0;
			PRO_sName = sName;
			PRO_oMeters = new OMConnectorMeters();
			PRO_bCloseFlag = false;

			try
			{
				PRO_oResolver = new OMResolver();
			}
			catch (OMException e)
			{
				throw OMErrors.OMappend(e, OMErrors.CREATE_ERROR, this, "initConnector");
			}

			//open socket connection to receive client connection request(s)
			try
			{
				// Start binds the port; a bind failure becomes IO_ERROR before anything is
				// registered.
				PRO_oConnector = new TcpListener(OMMisc.OMgetIPAddress(), iChosenPort);
				PRO_oConnector.Start();
			}
			catch (SocketException)
			{
				throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "initConnector");
			}

			//create local address objects
			try
			{
                // The host name comes from a reverse DNS lookup of the bound address; any failure
                // here, not only OMException, stops the listener and raises UNSPECIFIED_ERROR.
                PRO_oInetAddr = IPAddress.Parse(((IPEndPoint)(PRO_oConnector.LocalEndpoint)).Address.ToString());
				sHostname = Dns.GetHostByAddress(PRO_oInetAddr).HostName;
				sHostaddr = ((IPEndPoint)(PRO_oConnector.LocalEndpoint)).Address.ToString();
				iHostport = ((IPEndPoint)(PRO_oConnector.LocalEndpoint)).Port;
				PRO_oMeters.OMsetLocalAddress(new OMAddress(sHostname, sHostaddr, iHostport, PRO_oInetAddr));
			}
			catch (OMException)
			{
				OMcloseRawConnector();
				throw OMErrors.OMcreate(OMErrors.UNSPECIFIED_ERROR, this, "initConnector");
			}
			catch (System.Exception)
			{
				OMcloseRawConnector();
				throw OMErrors.OMcreate(OMErrors.UNSPECIFIED_ERROR, this, "initConnector");
			}

			//register connection name and address with the resolver
			try
			{
				// Registration comes last and uses the bound port; if it fails the listener is
				// stopped so no unregistered port stays open.
				PRO_oResolver.OMupdateMLB(PRO_sName, sHostaddr, iHostport);
			}
			catch (OMException e)
			{
				OMcloseRawConnector();
				throw OMErrors.OMappend(e, OMErrors.UNSPECIFIED_ERROR, this, "initConnector");
			}
		}
	}

}
