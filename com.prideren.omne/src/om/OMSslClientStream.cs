using System;
using System.IO;
using System.Net;                   // IP address
using Org.Mentalis.Security;
using Org.Mentalis.Security.Ssl;
using Org.Mentalis.Security.Certificates;
using Org.Mentalis.Security.Cryptography; // certificates, session

namespace com.prideren.omne.om
{
/// <summary>
/// <tt>OMSslClientStream</tt> implements a SSL Client endpoint of a SSL/TCP/IP
/// based communications network.
/// </summary>
/// 
/// <remarks> 
/// The <tt>OMSslClientStream</tt> represents
/// a SSL client that communicates with a SSL server over a Secure Socket.
/// The SSL server need not be an OmneVerse server.
/// The normal start-up sequence for an SSL communications network
/// (assuming two hosts, each with an OmneVerse program, server and client)
/// is as follows: first, a server program is started on one host by constructing
/// an OMSslServerStream and opening it; then a client program is 
/// started on the other host, by constructing an
/// OMSslClientStream and opening it; finally, when the client has
/// finished opening the server starts listening on its server socket,
/// to receive data sent by the client.
/// An OMSslServerStream cannot forge a connection by itself but has to wait
/// for a client request since a server normally waits for a client to supply
/// certificates that it needs to be given before it can establish the server's authenticity.  
/// </remarks>
public class OMSslClientStream : OMStream
{
    protected internal SecureSocket PRO_oSocket;      // SecureSocket on which the client communicates
	
    /// <summary>
    /// <tt>OMSslClientStream</tt> constructs an instance of the OmneSock client
    /// SslClientStream class, given certain parameters.
    /// </summary>
    /// 
    /// <param name="sHostName"> the name of the host on which the SSL server is running.
    ///        May be an IP address in decimal-dotted format.</param>
    /// <param name="iPort"> the port number on which the SSL server is expected to listen.
    ///        Valid ports are in the range 0 through 65535</param>
    /// <param name="sName"> the stream name for this stream, to be used when generating
    ///        error messages</param>
    /// <param name="sAuthName"> the string to be used in building the header message that
    ///        contains Authorization information</param>
    /// <param name="iAuthFlag"> the authorization flag</param>
    ///        Since this is an SSL stream, authorization is built assuming a certificate is needed.
    /// <param name="sCertFile"> the complete pathname of the Certificate file</param>
    /// 
    /// <exception cref="OMException"> the associated error code and description can be
    ///      located in the Error Chain when an exception occurs. It indicates
    ///      either a protocol (bad message) error (codes 1001, 1002, 1003, 1004, 1009), or
    ///      an extreme anomaly or unrecoverable condition (code 1020), 
    ///      or an invalid parameter(s) (code 9011) was(were) passed.</exception>
    /// 
    /// <remarks>The OMSslClientStream connects to the server while it is being constructed,
    /// using the certificate file to build its credentials.
    /// </remarks>	
    public OMSslClientStream(string sHostName, int iPort, string sName, string sAuthName, int iAuthFlag, string sCertFile)
    {
        if (sHostName == null || sName == null || sCertFile == null)
            throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMSslClientStream");
        if (iPort < 0 || iPort > 65535)
            throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMSslClientStream");
        switch (iAuthFlag)
        {
            case 6:
                if (sAuthName == null)
                    throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMSslClientStream");
                break;
            case 9:
                break;
            default:
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMSslClientStream");
        }	// close switch
        try
        {
            createSocket(sHostName, iPort, sCertFile);
            initSslClientStream(sName, sAuthName, iAuthFlag);
        }
        catch (OMException exc)
        {
            throw OMErrors.OMappend(exc, OMErrors.CREATE_ERROR, this, "OMSslClientStream");
        }
    }
	
    /// <summary>
    /// <tt>OMcloseStream</tt> closes the OMSslClientStream down fully by closing its socket.
    /// </summary>
    /// 
    /// <exception cref="OMException"> the associated error code and description can be
    ///      located in the Error Chain when an exception occurs. It indicates
    ///      that the socket was not successfully closed due to a protocol (bad message) error
    ///      (code 1001).</exception>
    /// 
    /// <remarks> OMcloseStream is different from OMstopInput and OMstopOutput in that
    /// it completes the closure of the stream, making it unavailable for any I/O.</remarks>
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
        catch (System.Net.Sockets.SocketException exc)
        {
            throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMcloseStream");
        }
        catch (System.ObjectDisposedException exc)
        {
            throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMcloseStream");
        }
    }
	
    /// <summary>
    /// <tt>OMstopInput</tt> disables the inputstreamreader for the OMSslClientStream.
    /// </summary>
    /// 
    /// <exception cref="OMException"> the associated error code and description can be
    ///      located in the Error Chain when an exception occurs. It indicates
    ///      that the SSl Client stream was not successfully shut down for input due to a
    ///      communications error (code 1001).</exception>
    ///      
    /// <remarks> OMstopInput represents a way for the SSl Client stream to simulate the
    /// abrupt departure of a SSL client connection. The SecureSocket's shutdown procedure for
    /// input is invoked. </remarks>
    public virtual void OMstopInput()
    {
        try
        {
            if (PRO_oSocket != null)
                PRO_oSocket.Shutdown(System.Net.Sockets.SocketShutdown.Receive);
        }
        catch (System.Net.Sockets.SocketException exc)
        {
            throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMstopInput");
        }
        catch (System.ObjectDisposedException exc)
        {
            throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMstopInput");
        }
    }
	
    /// <summary>
    /// <tt>OMstopOutput</tt> shuts down output to the underlying socket 
    /// for the OMSslClientStream.
    /// </summary>
    /// 
    /// <exception cref="OMException"> the associated error code and description can be
    ///      located in the Error Chain when an exception occurs. It indicates
    ///      that the output to the SSl Client stream was not successfully shut down due to a
    ///      communications error (code 1001).</exception>
    ///      
    /// <remarks> OMstopOutput represents a way for the SSL client stream to simulate the
    /// abrupt departure of an SSL client connection. The SecureSocket's shutdown procedure for
    /// output is invoked. </remarks>
    ///
    public virtual void OMstopOutput()
    {
        try
        {
            if (PRO_oSocket != null)
                PRO_oSocket.Shutdown(System.Net.Sockets.SocketShutdown.Send);
        }
        catch (System.Net.Sockets.SocketException exc)
        {
            throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMstopOutput");
        }
        catch (System.ObjectDisposedException exc)
        {
            throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMstopOutput");
        }
    }
	
    /// <summary>
    /// <tt>createSocket</tt> does creates the underlying socket 
    /// for the OMSslClientStream and connects the secure socket to the remote server host.
    /// This socket will be used for write operations by the <tt>OMSslClientStream</tt>.
    /// </summary>
    /// 
    /// <param name="sHost"> the name of the remote host</param>
    /// <param name="iPort"> the port where the remote host will be listening for connection requests</param>
    /// <param name="sCertFile"> the complete pathname of the Certificate file</param>
    /// 
    /// <exception cref="OMException"> the associated error code and description can be
    ///      located in the Error Chain when an exception occurs. It indicates
    ///      that the socket could not be created for one of the below reasons:
    ///      a bad host address (code 1), a problem with the certificate file, related
    ///      to it's format (code 6), incorrect credentials (code 1003), or an unexpected error
    ///      was encountered (code 1009).</exception>
    ///      
    /// <remarks> Secure Sockets are used for SSL connections by by the 
    /// SSL server and client to read client and server requtests and data. 
    /// For this, secure sockets must first be created. This procedure is invoked by the 
    /// OMSslClientStream constructor.</remarks>
    protected internal virtual void createSocket(String sHost, int iPort, String sCertFile)
    {
        IPAddress oHost;		// the host that the client will connect to
	
        try
        {
            oHost = Dns.Resolve(sHost).AddressList[0];
        }
        catch (System.Net.Sockets.SocketException exc)
        {
            throw OMErrors.OMcreate(OMErrors.OS_ERROR, this, "createSocket");
        }
        catch (System.ArgumentNullException exc)
        {
            throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "createSocket");
        }
        catch (System.Security.SecurityException exc)
        {
            throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "createSocket");
        }
	
        IPEndPoint oEnd = null;
        try
        {
            oEnd = new IPEndPoint(oHost, iPort);
        }
        catch (System.ArgumentOutOfRangeException exc)
        {
            throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "createSocket");
        }
	
        // Gets the certificate of the local host (client) from the Certificate file
        Certificate oCert;
        try  // for producing secure socket
        {
            oCert = Certificate.CreateFromPfxFile(sCertFile, "");
        }
        catch (System.ArgumentNullException exc)
        {
            throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "createSocket");
        }
        catch (System.IO.IOException exc)
        {
            this.extinguish();
            throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "createSocket");
        }
        catch (Org.Mentalis.Security.Certificates.CertificateException exc)
        {
            throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "createSocket");
        }

        CertInspector oInspector = new CertInspector();
        CertVerifyEventHandler oHandler;
        oHandler = new CertVerifyEventHandler(oInspector.InspectCert);
        
        // create SSL security options structure
        SecurityOptions oOptions = new SecurityOptions(SecureProtocol.Tls1,
            oCert, ConnectionEnd.Client, CredentialVerification.Manual, oHandler, sHost,
            SecurityFlags.Default, SslAlgorithms.RSA_3DES_168_SHA | SslAlgorithms.RSA_RC4_128_SHA |
            SslAlgorithms.RSA_RC4_128_MD5 | SslAlgorithms.NULL_COMPRESSION, null);
	
        try
        {
            PRO_oSocket = new SecureSocket(System.Net.Sockets.AddressFamily.InterNetwork,
                System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp, oOptions);
        }
        catch (Org.Mentalis.Security.SecurityException exc)
        {
            throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "createSocket");
        }
	
        try
        {
            PRO_oSocket.Connect(oEnd);              // Connect finishes socket initialization
        }
        catch (System.Net.Sockets.SocketException exc)
        {
            this.extinguish();
            throw OMErrors.OMcreate(OMErrors.OS_ERROR, this, "createSocket");
        }
        catch (System.ArgumentNullException exc)
        {
            this.extinguish();
            throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "createSocket");
        }
        catch (System.ObjectDisposedException exc)
        {
            this.extinguish();
            throw OMErrors.OMcreate(OMErrors.OS_ERROR, this, "createSocket");
        }
        catch (System.IO.IOException exc)
        {
            this.extinguish();
            throw OMErrors.OMcreate(OMErrors.OS_ERROR, this, "createSocket");
        }
        catch (Org.Mentalis.Security.SecurityException exc)
        {
            this.extinguish();
            throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "createSocket");
        }
        catch (Exception exc)
        {
            this.extinguish();
            throw OMErrors.OMcreate(OMErrors.RUNTIME_ERROR, this, "createSocket");
        }
    }
	
    /// <summary>
    /// <tt>initSslClientStream</tt> does the rest of the work involved in initializing
    /// the OMSslClientStream: initializing the stream reader and writer,
    /// and performing authorization if that is requested. It is called by the constructor.
    /// </summary>
    /// 
    /// <param name="sName">the stream name to be used for document generation</param>
    /// <param name="sAuthName">the string to be used for building Authorization information</param>
    /// <param name="iAuthFlag">the authorization flag to indicate the type of Authorization to build</param>
    /// 
    /// <exception cref="OMException"> the associated error code and description can be
    ///      located in the Error Chain when an exception occurs. It indicates
    ///      that the socket was not successfully created due to problems with authentication (code 1002),
    ///      or communication (code 1001).</exception>
    /// 
    /// <remarks> The initialization in this case follows socket creation, and involves reading and writing
    /// authentication information, and initializing input and output streams to be read later</remarks>
    protected internal virtual void initSslClientStream(String sName, String sAuthName, int iAuthFlag)
    {
        SecureNetworkStream oStream = null;
	
        try
        {
            oStream = new SecureNetworkStream(PRO_oSocket);
            OMsetName(sName);
            initOMRawStream(new StreamReader(oStream),new StreamWriter(oStream));
            setAddresses((System.Net.IPEndPoint) PRO_oSocket.LocalEndPoint, (System.Net.IPEndPoint) PRO_oSocket.RemoteEndPoint);
		
            if (iAuthFlag == 6)
            {
                OMputMessage((OMMisc.OMcreateAuthRequest(sAuthName)));
                if (OMMisc.OMverifyAuthResponse(OMgetMessage()) == false)
                    throw OMErrors.OMcreate(OMErrors.AUTHENTICATION_ERROR, this, "OMSslClientStream");
            }
        }
        catch (System.ArgumentException ae)
        {
            this.extinguish();
            throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMSslClientStream");
        }
        catch (System.IO.IOException ioe)
        {
            this.extinguish();
            throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMSslClientStream");
        }
        catch (OMException oe)
        {
            this.extinguish();
            throw oe;         // These were generated by the functions called above
        }
    }

    ~OMSslClientStream()
    {
        extinguish();
    }

    /// <summary>
    /// <tt>extinguish</tt> tries to deallocated the resources used up by the SSl
    /// client stream. 
    /// </summary>
    /// 
    /// <exception cref="OMException"> the associated error code and description can be
    ///      located in the Error Chain when an exception occurs. It indicates
    ///      that the socket was not successfully closed due a protocol (bad message) error (code 1001)</exception>
    /// 
    /// <remarks> The finalizer calls this procedure to close the socket, if one exists, when the stream is closing. </remarks>
    protected internal virtual void extinguish()
    {
        try
        {
            this.OMcloseStream();
        }
        catch (System.Exception dc)
        {
        }
    }
}; // end of OMSslClientStream class implementation



/// <summary>
/// CertInspector implements a callback mechanism for the OMSOcketClient to
/// authenticate itself to the OMSocketServer using certificates
/// </summary>
/// 
/// <remarks> This class provides the callback for the PRO_oSocket's event handler.
/// It uses the Certificate chain to authenticate
/// the Client credentials
/// </remarks>
internal class CertInspector
{
    /// <summary>
    /// <tt>InspectCert</tt> implements the callback required by the OMSocketClient's event handler.
    /// It verifies the certificate chain presented by the remote peer.
    /// </summary>
    ///
    /// <remarks> This procedure is called during connect. If the certificate chain does not
    /// verify as valid, an exception is thrown.
    /// </remarks>
    public void InspectCert(SecureSocket oSock, Org.Mentalis.Security.Certificates.Certificate oCert, CertificateChain oChain, VerifyEventArgs oEventArgs)
    {
        CertificateStatus iStatus = oChain.VerifyChain(null, AuthType.Server);
        if (iStatus != CertificateStatus.ValidCertificate)
            throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "VerifyCertificate");
    }
}
}
