/*
 * Validates X.509 certificates for WCF. It accepts any certificate in an explicit allow list and
 * otherwise falls back to peer-or-chain trust validation.
 */
using System;
using System.Security.Cryptography.X509Certificates;
using System.Collections.Generic;
using System.IdentityModel.Selectors;

namespace Jallavik.FileSync.Common.Sync
{
    public class CustomCertificateValidator : X509CertificateValidator
    {
        /// <summary>
        /// The list-taking constructor copies its input. The ValidCertificates setter stores the
        /// given list as is, so later changes to that list affect validation.
        /// </summary>
        private IList<System.Security.Cryptography.X509Certificates.X509Certificate2> mValidCertificates;

        public CustomCertificateValidator()
        {
            this.mValidCertificates = new List<System.Security.Cryptography.X509Certificates.X509Certificate2>();
        }

        public CustomCertificateValidator(IEnumerable<System.Security.Cryptography.X509Certificates.X509Certificate2> validCertificates)
        {
            this.mValidCertificates = new List<System.Security.Cryptography.X509Certificates.X509Certificate2>(validCertificates);
        }

        public IList<System.Security.Cryptography.X509Certificates.X509Certificate2> ValidCertificates
        {
            get { return mValidCertificates; }
            set { mValidCertificates = value; }
        }

        /// <summary>
        /// Returns normally on success. PeerOrChainTrust.Validate throws when a certificate that is
        /// not in the list fails trust checks.
        /// </summary>
        public override void Validate(X509Certificate2 certificate)
        {
            if (certificate == null)
            {
                throw new ArgumentNullException("certificate");
            }

            // Check to see if this certificate was explicitly included in our list of valid certificates.
            foreach (System.Security.Cryptography.X509Certificates.X509Certificate2 validCertificate in this.ValidCertificates)
            {
                // X509Certificate2.Equals compares issuer and serial number rather than the full
                // certificate contents.
                if (validCertificate.Equals(certificate))
                {
                    return;
                }
            }

            // Otherwise rely on normal .NET X509 certificate validation.
            PeerOrChainTrust.Validate(certificate);
        }
    }
}
