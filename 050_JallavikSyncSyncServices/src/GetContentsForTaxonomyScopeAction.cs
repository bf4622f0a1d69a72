/*
 * Runs the taxonomy-scope contents query for a peer, taking package XML, peer name and peer
 * database name as the three leading parameters. The peer pair is resolved to a connection string
 * name, which fills a GetEntitiesForTaxonomyScopeParameter together with the XML.
 * GetContentsForTaxonomyScopeHandler runs with it, and the full result object is what gets
 * serialized back.
 */
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.FileSync.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;
using System.ServiceModel;
using Jallavik.FileSync.Common.DataConfiguration;

namespace Jallavik.Sync.SyncServices
{
    static class GetContentsForTaxonomyScopeAction
    {
        internal static byte[] HandleRequestForPeer(object[] parameters)
        {
            byte[] result = null;

            if (parameters.Length < 3)
            {
                return result;
            }

            //package.XML -> @PackageXML
            string packageXML = parameters[0].ToString();

            string peerName = parameters[1].ToString();

            // find the query structure that is configured.
            string peerDBName = parameters[2].ToString();
            string connectionName = null;

            if (!ConnStringHelper.GetConnStringName(SiteCommunicationService.SiteDbCommonData, peerName, peerDBName, out connectionName))
            {
                return result;
            }

            // Query the information with an XML packed as listed folders and taxonomies parameters.
            GetContentsForTaxonomyScopeHandler handler = new GetContentsForTaxonomyScopeHandler();
            GetEntitiesForTaxonomyScopeParameter entityDataSource =
                new GetEntitiesForTaxonomyScopeParameter() { ConnectionStringName = connectionName, PackageXML = packageXML };
            GetContentsForTaxonomyScopeResult entityResult = handler.Execute(entityDataSource);

            // Null comes back for a failed or empty query as well as for a short parameter array
            // or an unresolved peer database. An empty answer and an error therefore look the same
            // to the caller.
            if (entityResult.IsSuccessful() && entityResult.Records.Count > 0)
            {
                result = BinaryObjectSerializer<GetContentsForTaxonomyScopeResult>.Serialize(entityResult);
            }

            return result;
        }
    }
}
