// Stand-in for the Org.Mentalis.Security library, which no registry serves.
// It holds only what OMSslClientStream (004) calls, written from those calls;
// System.Net.Security.SslStream does the TLS work. Client side only; the cipher
// choice (SslAlgorithms) and SecurityFlags are left to the platform.
using System;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using Org.Mentalis.Security.Certificates;

namespace Org.Mentalis.Security
{
    /// <summary>A TLS handshake that failed.</summary>
    public class SecurityException : Exception
    {
        public SecurityException(string sMessage) : base(sMessage) { }
    }
}

namespace Org.Mentalis.Security.Ssl
{
    public enum SecureProtocol { Tls1 }
    public enum ConnectionEnd { Client }
    public enum CredentialVerification { Auto, Manual }
    public enum SecurityFlags { Default }
    [Flags]
    public enum SslAlgorithms { RSA_3DES_168_SHA = 1, RSA_RC4_128_SHA = 2, RSA_RC4_128_MD5 = 4, NULL_COMPRESSION = 8 }

    /// <summary>Called during Connect with the server's certificate; it throws to refuse it.</summary>
    public delegate void CertVerifyEventHandler(SecureSocket oSocket, Certificate oCert, CertificateChain oChain, VerifyEventArgs oArgs);

    public class VerifyEventArgs : EventArgs { }

    /// <summary>The settings of a secure socket.</summary>
    public class SecurityOptions
    {
        public SecureProtocol Protocol;
        public Certificate Certificate;
        public ConnectionEnd Entity;
        public CredentialVerification VerificationType;
        public CertVerifyEventHandler Verifier;
        public string CommonName;
        public SecurityFlags Flags;
        public SslAlgorithms AllowedAlgorithms;
        public object Extra;

        public SecurityOptions(SecureProtocol eProtocol, Certificate oCert, ConnectionEnd eEntity,
            CredentialVerification eVerification, CertVerifyEventHandler oVerifier, string sCommonName,
            SecurityFlags eFlags, SslAlgorithms eAlgorithms, object oExtra)
        {
            Protocol = eProtocol; Certificate = oCert; Entity = eEntity; VerificationType = eVerification;
            Verifier = oVerifier; CommonName = sCommonName; Flags = eFlags; AllowedAlgorithms = eAlgorithms;
            Extra = oExtra;
        }
    }

    /// <summary>A TCP socket that runs a TLS client handshake on Connect.</summary>
    public class SecureSocket : Socket
    {
        private SecurityOptions oOptions;
        internal SslStream oSsl;

        public SecureSocket(AddressFamily eFamily, SocketType eType, ProtocolType eProtocol, SecurityOptions oOptions)
            : base(eFamily, eType, eProtocol)
        {
            this.oOptions = oOptions;
        }

        /// <summary>Connect, then authenticate as client to the server named CommonName.</summary>
        public new void Connect(EndPoint oEnd)
        {
            base.Connect(oEnd);
            oSsl = new SslStream(new NetworkStream(this, false), false, verify);
            X509CertificateCollection oCerts = new X509CertificateCollection();
            if (oOptions.Certificate != null)
                oCerts.Add(oOptions.Certificate.oCert);
            try
            {
                oSsl.AuthenticateAsClient(oOptions.CommonName, oCerts,
                    SslProtocols.Tls | SslProtocols.Tls11 | SslProtocols.Tls12, false);
            }
            catch (AuthenticationException e)
            {
                throw new SecurityException(e.Message);
            }
        }

        private bool verify(object oSender, X509Certificate oCert, X509Chain oChain, SslPolicyErrors eErrors)
        {
            if (oOptions.VerificationType != CredentialVerification.Manual || oOptions.Verifier == null)
                return eErrors == SslPolicyErrors.None;
            oOptions.Verifier(this, oCert == null ? null : new Certificate(new X509Certificate2(oCert)),
                new CertificateChain(eErrors), new VerifyEventArgs());
            return true;
        }
    }

    /// <summary>The TLS data stream of a connected SecureSocket.</summary>
    public class SecureNetworkStream : Stream
    {
        private Stream oSsl;

        public SecureNetworkStream(SecureSocket oSocket) { oSsl = oSocket.oSsl; }

        public override bool CanRead { get { return oSsl.CanRead; } }
        public override bool CanSeek { get { return false; } }
        public override bool CanWrite { get { return oSsl.CanWrite; } }
        public override long Length { get { throw new NotSupportedException(); } }
        public override long Position { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
        public override void Flush() { oSsl.Flush(); }
        public override int Read(byte[] ayBuf, int iOff, int iLen) { return oSsl.Read(ayBuf, iOff, iLen); }
        public override void Write(byte[] ayBuf, int iOff, int iLen) { oSsl.Write(ayBuf, iOff, iLen); }
        public override long Seek(long lOff, SeekOrigin eOrigin) { throw new NotSupportedException(); }
        public override void SetLength(long lLen) { throw new NotSupportedException(); }
    }
}

namespace Org.Mentalis.Security.Certificates
{
    public enum AuthType { Client, Server }
    public enum CertificateStatus { ValidCertificate, InvalidCertificate }

    public class CertificateException : Exception
    {
        public CertificateException(string sMessage) : base(sMessage) { }
    }

    /// <summary>An X.509 certificate, with its private key when read from a PFX file.</summary>
    public class Certificate
    {
        internal X509Certificate2 oCert;

        internal Certificate(X509Certificate2 oCert) { this.oCert = oCert; }

        public static Certificate CreateFromPfxFile(string sFile, string sPassword)
        {
            try
            {
                return new Certificate(new X509Certificate2(sFile, sPassword));
            }
            catch (CryptographicException e)
            {
                throw new CertificateException(e.Message);
            }
        }
    }

    /// <summary>The server's certificate chain as the platform checked it during the handshake.</summary>
    public class CertificateChain
    {
        private SslPolicyErrors eErrors;

        internal CertificateChain(SslPolicyErrors eErrors) { this.eErrors = eErrors; }

        /// <summary>Valid when the chain was present and trusted; the host name is not checked here.</summary>
        public CertificateStatus VerifyChain(string sServer, AuthType eType)
        {
            const SslPolicyErrors eChainErrors = SslPolicyErrors.RemoteCertificateNotAvailable | SslPolicyErrors.RemoteCertificateChainErrors;
            return (eErrors & eChainErrors) == 0 ? CertificateStatus.ValidCertificate : CertificateStatus.InvalidCertificate;
        }
    }
}

namespace Org.Mentalis.Security.Cryptography
{
    internal class Unused { }
}
