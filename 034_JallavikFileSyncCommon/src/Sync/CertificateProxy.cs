/*
 * Attaches a client certificate to a WCF channel factory for a given address, and must run before
 * the factory is opened, since its credentials then become read-only. With integrated security the
 * certificate is looked up in the local machine's personal store by subject name, so address
 * 'srv01' searches for 'srv01client'; otherwise the sync endpoint configured under the contract's
 * configuration name loads 'srv01_SyncClient.pfx'. Missing configuration, endpoint or certificate
 * leaves the credentials unchanged.
 */
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;

namespace Jallavik.FileSync.Common.Sync
{
    public static class CertificateProxy<T>
    where T : IClientChannel
    {
        public static void Configure(ChannelFactory<T> channelFactory, string address)
        {
            if (FileSyncUtils.IsIntegratedSecurityEnabled())
            {
                channelFactory.Credentials.ClientCertificate.SetCertificate(StoreLocation.LocalMachine, StoreName.My, X509FindType.FindBySubjectName, address + "client");
            }
            else
            {
                Section syncConfig = Section.GetSection();

                if (syncConfig == null || syncConfig.EndPoints == null)
                {
                    return;
                }

                EndPointElement endpoint = syncConfig.EndPoints.GetElementByKey(channelFactory.Endpoint.Contract.ConfigurationName);

                if (endpoint == null)
                {
                    return;
                }

                X509Certificate2 clientCertificate = null; 

                clientCertificate = endpoint.GetClientCertificate(address + "_SyncClient.pfx");

                if (clientCertificate != null)
                {
                    channelFactory.Credentials.ClientCertificate.Certificate = clientCertificate;
                }
            }
        }
    }
}
