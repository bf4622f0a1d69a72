/*
 * Builds WCF endpoint identities from X.509 certificates taken from one of three sources: a base64
 * app setting, the jallavik.serviceModel section's public certificate list looked up by a
 * rewritten site name, or a certificate file. The two encoded-value paths decode base64 into a
 * collection, use its first certificate as the identity's primary certificate and pass the rest as
 * supporting certificates. The site-name path relies on Section and its case-insensitive key
 * lookup, and on ServiceConfiguration for the host name and certificate prefix.
 */
using System;
using System.Security.Cryptography.X509Certificates;
using System.DirectoryServices;
using System.Configuration;
using System.Linq;
using System.Text.RegularExpressions;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Configuration;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;
using Microsoft.Synchronization;
using Jallavik.FileSync.Common.Sync;
using Jallavik.WindowsServices.Common;
using ServiceConfiguration = Jallavik.WindowsServices.Common.ServiceConfiguration;
using InvalidOperationException = System.InvalidOperationException;


namespace Jallavik.FileSync.Common
{
    public class EndPointUtil
    {
        /// <summary>
        /// Returns the endpoint identity for the certificate from the client application config
        /// </summary>
        /// <returns>The endpoint identity</returns>
        public static EndpointIdentity GetIdentity()
        {
            // Load the client certificate from appConfig.
            String value = ConfigurationManager.AppSettings["encodedValue"];
            X509Certificate2Collection certificates = new X509Certificate2Collection();
            // The setting must decode to at least one certificate: a missing setting makes
            // FromBase64String throw, and an empty collection makes the index below throw.
            certificates.Import(Convert.FromBase64String(value));

            // Create an X509CertificateEndpointIdentity for the client certificate.
            X509Certificate2 endpointCert = certificates[0];
            // Removing the primary certificate leaves only the others as supporting certificates,
            // so the primary is not listed twice.
            certificates.RemoveAt(0);
            return EndpointIdentity.CreateX509CertificateIdentity(endpointCert,
                                                                        certificates);
        }

        public static EndpointIdentity GetIdentity(String siteName)
        {
            Section section = Section.GetSection();
            if (section == null || section.PublicCertificates == null)
            {
                // A missing section or certificate list gives no identity rather than an error,
                // while a missing key further down throws.
                return null;
            }
            // Rewrites the site name into a configuration key. With host HOSTA and prefix P,
            // "localhost_x.cer" becomes "HOSTA_x.cer" here and then "P_x.cer" at the regex step.
            if (siteName.IndexOf("localhost") > -1)
            {
                siteName = siteName.Replace("localhost", ServiceConfiguration.GetHostName());
            }
            if (siteName.ToLower().Contains("cloudapp.net_syncclient.cer"))
            {
                siteName = "cloudapp_SyncClient.cer";
            }
            // Host name matching and replacement both ignore case.
            if (siteName.ToLower().IndexOf(ServiceConfiguration.GetHostName().ToLower()) > -1)
            {
                // Each $ is doubled so the prefix is inserted literally, because $ starts a
                // substitution in a regex replacement pattern.
                siteName = Regex.Replace(siteName, Regex.Escape(ServiceConfiguration.GetHostName()), ServiceConfiguration.GetCertificatePrefix().Replace("$", "$$"), RegexOptions.IgnoreCase);
            }
            // The key lookup ignores case, so the rewritten name does not have to match the
            // configured key's casing.
            if (section.PublicCertificates.GetElementByKey(siteName) == null)
            {
                throw new CertificateNotFoundException("6f0c7ea5-2718-43c6-afe5-c4b3fc8db4ef");
            }
            String value = section.PublicCertificates.GetElementByKey(siteName).EncodedValue;

            X509Certificate2Collection certificates = new X509Certificate2Collection();
            certificates.Import(Convert.FromBase64String(value));

            // Create an X509CertificateEndpointIdentity for the client certificate.
            X509Certificate2 endpointCert = certificates[0];
            certificates.RemoveAt(0);
            return EndpointIdentity.CreateX509CertificateIdentity(endpointCert,
                                                                        certificates);
        }

        public static EndpointIdentity GetIdentity(String siteName, Boolean bServer)
        {
            X509Certificate2Collection certificates = new X509Certificate2Collection();
            X509Certificate2 endpointCert = null;

            // Loads a single certificate from a file and passes an empty supporting collection.
            endpointCert = CertificateHelper.LoadFromFile(siteName);
            return EndpointIdentity.CreateX509CertificateIdentity(endpointCert, certificates);
        }
    }
}
