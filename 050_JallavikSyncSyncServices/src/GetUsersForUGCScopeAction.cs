/*
 * Fetches users for the UGC scope from a peer database. It takes only peer name and peer database
 * name, and passes nothing to the handler but the resolved connection string name.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.SyncServices
{
    static class GetUsersForUGCScopeAction
    {
        internal static byte[] HandleRequestForPeer(object[] parameters)
        {
            byte[] result = null;

            if (parameters.Length < 2)
            {
                return result;
            }

            string peerName = parameters[0].ToString();

            // find the query structure that is configured.
            string peerDBName = parameters[1].ToString();
            string connectionName = null;

            if (!ConnStringHelper.GetConnStringName(SiteCommunicationService.SiteDbCommonData, peerName, peerDBName, out connectionName))
            {
                return result;
            }
            GetUsersForUGCScopeHandler handler = new GetUsersForUGCScopeHandler();
            GetUsersForUGCScopeParameter entityDataSource = new GetUsersForUGCScopeParameter() { ConnectionStringName = connectionName };
            GetUsersForUGCScopeResult entityResult = handler.Execute(entityDataSource);

            // Null is returned for a failed or empty result, just as for too few parameters or an
            // unresolved peer. Otherwise the whole result is serialized.
            if (entityResult.IsSuccessful() && entityResult.Records.Count > 0)
            {
                result = BinaryObjectSerializer<GetUsersForUGCScopeResult>.Serialize(entityResult);
            }

            return result;
        }
    }
}
