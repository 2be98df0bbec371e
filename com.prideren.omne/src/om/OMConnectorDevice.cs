using System;
using System.Threading;
using System.Net.Sockets;

namespace com.prideren.omne.om
{
	public class OMConnectorDevice : OMDevice
	{
		protected internal OMConnector		PRO_oConnector;
		protected internal OMServerStream	PRO_oServer = null;
		protected internal int		PRO_iProtocol;

		protected internal OMConnectorDevice( String sName,
			String sPhysicalName, OMConnectorCallback oCallback, Object oContext,
			OMNotifier oController, OMConnectorInfo oDeviceInfo, OMRendezvous oLock,
			int iProtocol )
			: base( sName, 
			oCallback, oContext, oController, oDeviceInfo, oLock, true )
		{
			if( iProtocol != 17 &&
				iProtocol != 18 )
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR,this,"OMConnectorDevice");

			PRO_iProtocol = iProtocol;
			PRO_oConnector = new OMConnector( sPhysicalName );
			PRO_oThread		= new Thread(new ThreadStart(Run));
			PRO_oThread.Name	= sName;
			OMMisc.OMgetProcGroup().Add( PRO_oThread );

			setStatus( new OMStatus());
			setDeviceMeters( PRO_oConnector.OMgetMeters() );

			PRO_oThread.Priority = OMTags.CONNECTOR_PRIORITY;

			PRO_oThread.IsBackground = true;	// for daemon properties

			PRO_oThread.Start();
		}
	
		// Internal methods
		// open(called from OMDevice:open)  - device packaging, upward calling,
		//	increments open count, clears close count
		protected override void doOpen(  )
		{
			OMConnectorInfo		oDeviceInfo = (OMConnectorInfo)OMgetDeviceInfo();

			if( oDeviceInfo != null )
			{
				oDeviceInfo.OMsetState( 3 );

				OMOpenCloseCallback	oOpenClose;
				String			sDeviceName;

				sDeviceName = oDeviceInfo.OMgetDeviceName();	// fetch OMDevice info
				oOpenClose = oDeviceInfo.OMgetFinishOpen();

				PRO_oEx = null;

				if( oOpenClose != null )
				{
					try
					{
						// call user callback to let app open stuff it manages
						oOpenClose.OMcall(sDeviceName, oDeviceInfo.OMgetContext() );
					}
					catch( OMException		ex )
					{
						PRO_oEx = ex;
					}
					catch( Exception		ex )
					{
						PRO_oEx = OMErrors.OMcreate( OMErrors.RUNTIME_ERROR, this, "Exception : " + ex );
					}
					finally
					{
						if( PRO_oEx != null )
						{
							oDeviceInfo.OMsetState( 2 );

							// wake up client thread
							doSignal();

							throw OMErrors.OMcreate( OMErrors.CREATE_ERROR, this, "doOpen" );
						}
					}
				}

				oDeviceInfo.OMsetDeviceMeters( OMgetDeviceMeters() );
				oDeviceInfo.OMsetStatus( OMgetStatus() );
				oDeviceInfo.OMsetDevice( this );
				oDeviceInfo.OMincOpenCount();	// inc OPEN count

				oDeviceInfo.OMsetState( 5 );
			}
		}

		protected override void doClose()
		{
			OMConnectorInfo		oDeviceInfo = (OMConnectorInfo)OMgetDeviceInfo();

			bool		bFailed = false;
			OMException	originalException = null;

			if( oDeviceInfo != null )
			{
				oDeviceInfo.OMsetState( 7 );

				OMOpenCloseCallback 	oOpenClose;
				String				sDeviceName;

				sDeviceName = oDeviceInfo.OMgetDeviceName();	// fetch OMDevice info
				oOpenClose = oDeviceInfo.OMgetStartClose();

				if( oOpenClose != null )
				{
					try
					{
						// call user callback to close doneHandler
						oOpenClose.OMcall(sDeviceName, oDeviceInfo.OMgetContext() );
					}
					catch( OMException	ex )
					{
						bFailed = true;
						originalException = ex;
					}
					catch( Exception		ex )
					{
						bFailed = true;
						originalException = OMErrors.OMcreate( OMErrors.RUNTIME_ERROR, this, "Exception : " + ex  );
					}
				}

				oDeviceInfo.OMincCloseCount();	// inc CLOSE count
				oDeviceInfo.OMsetDevice( null );
				oDeviceInfo.OMsetDeviceMeters( null );
				oDeviceInfo.OMsetState( 2 );
			}

			try
			{
				// if device is disabled, re-enable so it can receive
				// a close command even when disabled
				if( ! PRO_oStatus.OMisEnabled() )
					enable();

				PRO_oConnector.OMcloseConnector();
			}
			finally
			{
				if (bFailed)
					throw originalException;
			}
		}

		// Lock may be null for a connector device
		protected override void doSignal()
		{
			if( PRO_oLock != null )
				PRO_oLock.OMsignal( 0, 1, true );
		}

		public override void		OMrun()
		{
			try
			{
				PRO_oServer = oServer;

				// quit the thread if kernel shut down or device was closed
				if( ! PRO_bOkToRun )
				{
					close();
					return;
				}

				// if customer disables the device, a server thread cannot do anything
				if( ! PRO_bEnabled )
					return;

				OMConnectorCallback		callbackHandler =
					(OMConnectorCallback)OMgetCallback();

				// Call the user's callback handler with a shiny new server
				callbackHandler.OMcall(OMgetDeviceName(), PRO_oServer,
					OMgetContext());
			}
			catch( OMException oEx )
			{
				// an interrupt is expected when the device is closed
				if( oEx.OMgetFirstError() != 1002 )
					OMMisc.OMlog( this + " " + oEx);
			}
			catch( SocketException sEx )
			{
				PRO_oConnector.OMcloseRawConnector();
				if( PRO_bOkToRun )
					throw sEx;
			}
			catch( System.SystemException exc )
			{
				PRO_oConnector.OMcloseRawConnector();
				throw exc;
			}
			finally
			{
				PRO_oServer = null;
			}
		}

		protected internal virtual void close()
		{
			try
			{
				if( PRO_oServer != null )
					PRO_oServer.OMcloseStream();
			}
			catch( OMException e )
			{
				OMMisc.OMlog(this + "failed to close " + PRO_oServer + " : " + e);
			}

			try
			{
				PRO_oConnector.OMcloseRawConnector();
			}
			catch( OMException e )
			{
				OMMisc.OMlog(this + "failed to close " + PRO_oConnector + " : " + e);
			}
		}

		protected internal virtual OMServerStream oServer
		{
			get
			{
				OMServerStream		oStream = null;

				if( PRO_iProtocol == OMTags.OS_PROTOCOL )
					oStream = PRO_oConnector.OMgetServer( OMTags.AUTHENTICATE_BY_NAME_OR_ADDR );
				else if( PRO_iProtocol == OMTags.HTTP_TNL_PROTOCOL )
					oStream = PRO_oConnector.OMgetTnlServer( OMTags.AUTHENTICATE_BY_NAME_OR_ADDR );

				return oStream;
			}
		}
	}
}	// namespace com.prideren.omne.om
