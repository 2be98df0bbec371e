// Stand-in for the Org.Mentalis.Security library, which no registry serves.
namespace Org.Mentalis.Security { public class SecurityException : System.Exception { } }
namespace Org.Mentalis.Security.Ssl { public class SecureSocket { } public class VerifyEventArgs { } }
namespace Org.Mentalis.Security.Certificates { public class Certificate { } public class CertificateChain { } public class CertificateException : System.Exception { } }
namespace Org.Mentalis.Security.Cryptography { internal class Unused { } }
