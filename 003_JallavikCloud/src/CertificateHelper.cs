/*
 * Loads the management certificate's .cer file once, on first use, and exposes its thumbprint; a
 * failure loading the file surfaces as a type initialization error when the class is accessed.
 */
using Jallavik.Cloud.Azure.Installer;
using System.Security.Cryptography.X509Certificates;

namespace Jallavik.Cloud
{
    static class CertificateHelper
    {
        private static readonly string _thumbprint;
        static CertificateHelper()
        {
            _thumbprint = string.Empty;
            X509Certificate2 cert1 = new X509Certificate2(PathInfo.Cert_Cer_File);
            if (cert1 != null) _thumbprint = cert1.Thumbprint;
        }
        internal static string Thumbprint
        {
            get { return _thumbprint; }
        }
    }
}
