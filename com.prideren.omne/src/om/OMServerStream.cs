using System;
using System.Net;
using System.Net.Sockets;

namespace com.prideren.omne.om
{
	public class OMServerStream : OMStream
	{
		protected internal Socket PRO_oSocket;

		/******** Constructors ********/

		/**
		 * OMServerStream that accepts the connection without checking the
		 * client's authentication.
		 * 
		 * @return void
		 * @param oSock The socket defining the connection.
		 */
		public OMServerStream (Socket oSock, String sName)
		{
			if (oSock == null)
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMServerStream");

			this.initServerStream(oSock, null, sName, OMTags.DO_NOT_AUTHENTICATE);

			return;
		}

	
		/**
		 * OMServerStream the communication portion of the server side, takes the socket on which
		 * a request was made by an OMclient, authenticates it, sends and authentication response
		 * sets up the stream.
		 * 
		 * @param oSock The socket defining the connection.
		 * @param vAuthNames Should contain a list of authorization names that will be compared to
		 * the client's authorization.  If the client's authorization command does not match any
		 * names on the list the client will be disconnected.  If the client's authorization name
		 * is OMclient.OM_VAR_NULL_AUTH_NAMES then this class assumes it is connecting to the appropriate
		 * server and will send it's authorization names in the authorization response.
		 * @param iAuthFlag
		 * @exception OMException Invalid Sock, Invalid authNames.
		 */
		public OMServerStream(Socket oSock, String[] asAuthNames, 
			String sName, int iAuthFlag)
		{
			if (sName == null)
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMServerStream");
			
			switch (iAuthFlag)
			{
				case OMnlayer.OM_AUTH_FLAG: // Normal Auth Check
				case OMTags.AUTHENTICATE_BY_NAME_OR_ADDR: // And RelayServerDevice, so we can't be the catchall, return the address.
					if (asAuthNames == null || asAuthNames.Length == 0)
						throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMServerStream");
					break;
				case OMTags.DO_NOT_AUTHENTICATE: // the catch-all, don't look at the authentication.
					initServerStream(oSock, asAuthNames, sName, iAuthFlag);
					return;
				default:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMServerStream");
			}

			initServerStream(oSock, asAuthNames, sName, iAuthFlag);

			return;
		}

		/**
		 * Closes the socket PRO_oSocket and nulls it out.
		 */
		public override void OMcloseStream()
		{
            try
            {
                if (PRO_oSocket != null)
                {
                    PRO_oSocket.Close();
                    PRO_oSocket = null;
                }
            }
            catch (System.IO.IOException e)
            {
                throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMcloseStream");
            }
		}

		 /**
		 * Checks the authentication method and exchanges the credit/authentication.
		 * 
		 * @param oSock The socket defining the connection.
		 * @param vAuthNames Should contain a list of authorization names that will be compared to
		 * the client's authorization.  If the client's authorization command does not match any
		 * names on the list the client will be disconnected.  If the client's authorization name
		 * is OMclient.OM_VAR_NULL_AUTH_NAMES then this class assumes it is connecting to the appropriate
		 * server and will send it's authorization names in the authorization response.
		 * @param iAuthFlag How the client is authenticated: OMnlayer.OM_AUTH_FLAG checks its name against
		 * vAuthNames, OMTags.AUTHENTICATE_BY_NAME_OR_ADDR also accepts this server's host:port and
		 * ip:port, and OMTags.DO_NOT_AUTHENTICATE skips the exchange.
		 * 
		 */
		protected internal virtual void initServerStream(Socket oSock, String[] asAuthNames,
			String sName, int iAuthFlag)
		{
			NetworkStream oStream = null;
			String[] asMyAuthNames = null;
			int iPort;
            IPEndPoint plocal;

			try
			{
                PRO_oSocket = oSock;

                oStream = new NetworkStream(PRO_oSocket);
				this.OMsetName (sName);

                initOMRawStream(new System.IO.StreamReader(oStream), new System.IO.StreamWriter(oStream));

                setAddresses((IPEndPoint)PRO_oSocket.LocalEndPoint, (IPEndPoint)PRO_oSocket.RemoteEndPoint); 

                plocal = (System.Net.IPEndPoint)PRO_oSocket.LocalEndPoint;
                iPort = plocal.Port;

				//If this is OMclient be the catch all for anything that connects.
				if (iAuthFlag != OMTags.DO_NOT_AUTHENTICATE)
				{
					if (iAuthFlag == OMTags.AUTHENTICATE_BY_NAME_OR_ADDR)
					{
						int iStrCount = asAuthNames.Length;
                      
						asMyAuthNames = new String[iStrCount + 2];
                            
						for (int i = 0; i < iStrCount; i++)
                        {
							asMyAuthNames[i] = asAuthNames[i];
                        }
                      
                        asMyAuthNames[iStrCount] = OMMisc.OMgetHostName() + ":" + iPort;
						asMyAuthNames[iStrCount+1] = OMMisc.OMgetHostAddress() + ":" + iPort;
					}
					else if (iAuthFlag == OMnlayer.OM_AUTH_FLAG)// Normal Auth
					{
						asMyAuthNames = asAuthNames;
					}
				
					if (OMMisc.OMverifyAuthRequest (OMgetMessage(), asMyAuthNames))
					{
						OMputMessage(OMMisc.OMcreateAuthResponse(true));
					}
					else
					{
						OMputMessage(OMMisc.OMcreateAuthResponse(false));
						extinguish();
						throw OMErrors.OMcreate(OMErrors.ERR_AUTH_FAILED, this, "initServerStream");
					}
				}
			}
            catch (System.ArgumentException e)
            {
                extinguish();
                throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "initServerStream");
        	}
			catch(System.IO.IOException e)
			{
                extinguish();
                throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "initServerStream");
			}
            catch(OMException e)
            {
                if (e.OMgetFirstError() == OMErrors.ERR_AUTH_FAILED && PRO_oSocket != null)
                    OMputMessage(OMMisc.OMcreateAuthResponse(false));
                extinguish();
                throw OMErrors.OMappend(e, OMErrors.ERR_SRVR_ERR, this, "initServerStream");
            }
        }
		
		/**
		 * Garbage Collector overridden to make sure connection is terminated.
		 * @return void
		 */

		~OMServerStream()
		{
            extinguish();
		}

		/**
		 * Closes the device, this should be called any time an exception is caught
		 * in the constructors or any of the listed methods.
		 * @return void
		 */
        protected internal virtual void extinguish()
		{
            try
            {
                OMcloseStream();
            }
            catch (Exception e)
            { }
		}
	}
}
