/*
 * Fetches users for a taxonomy scope on a peer. Package XML, peer name and peer database name
 * arrive in that order, and the peer pair becomes a connection string name.
 * GetUsersForTaxonomyScopeHandler then runs with a GetEntitiesForTaxonomyScopeParameter built from
 * these values.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.SyncServices
{
    static class GetUsersForTaxonomyScopeAction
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
            GetUsersForTaxonomyScopeHandler handler = new GetUsersForTaxonomyScopeHandler();
            GetEntitiesForTaxonomyScopeParameter entityDataSource =
                new GetEntitiesForTaxonomyScopeParameter() { ConnectionStringName = connectionName, PackageXML = packageXML };
            GetUsersForTaxonomyScopeResult entityResult = handler.Execute(entityDataSource);

            // Only a successful result with records is serialized, and it is serialized whole. A
            // failed or empty query yields null, which cannot be told apart from a short parameter
            // array or an unknown peer database.
            if (entityResult.IsSuccessful() && entityResult.Records.Count > 0)
            {
                result = BinaryObjectSerializer<GetUsersForTaxonomyScopeResult>.Serialize(entityResult);
            }

            return result;
        }
    }
}
