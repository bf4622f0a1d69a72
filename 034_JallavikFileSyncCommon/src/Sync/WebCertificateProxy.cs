/*
 * Sets the client certificate on a WCF ClientBase proxy before it opens, along the same two paths
 * as the channel-factory variant. With integrated security it searches the local machine's
 * personal store for subject name address plus 'client'. Otherwise it asks the sync endpoint
 * matching the contract's configuration name for the file address plus '_SyncClient.pfx'. Absent
 * configuration, endpoint or certificate returns without touching the credentials.
 */
using System.Security.Cryptography.X509Certificates;
using System.ServiceModel;

namespace Jallavik.FileSync.Common.Sync
{
    public static class WebCertificateProxy<T>
        where T : class
    {
        public static void Configure(ClientBase<T> client, string address)
        {
            if (FileSyncUtils.IsIntegratedSecurityEnabled())
            {
                client.ClientCredentials.ClientCertificate.SetCertificate(StoreLocation.LocalMachine, StoreName.My, X509FindType.FindBySubjectName, address + "client");
            }
            else
            {
                Section syncConfig = Section.GetSection();

                if (syncConfig == null || syncConfig.EndPoints == null)
                {
                    return;
                }

                EndPointElement endpoint = syncConfig.EndPoints.GetElementByKey(client.Endpoint.Contract.ConfigurationName);

                if (endpoint == null)
                {
                    return;
                }

                X509Certificate2 clientCertificate = null;

                clientCertificate = endpoint.GetClientCertificate(address + "_SyncClient.pfx");

                if (clientCertificate != null)
                {
                    client.ClientCredentials.ClientCertificate.Certificate = clientCertificate;
                }
            }
        }
    }
}
