/*
 * Returns the package folders of a peer database. The three parameters (package XML, peer name,
 * peer database name) are read by position, and the peer pair is resolved to a connection string
 * name. GetPackageFoldersHandler then runs with that name and the XML.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.SyncServices
{
    static class GetPackageFoldersAction
    {
        /// <summary>
        /// when calling the Package.GetPackageFolders method on a remote Cms database
        /// </summary>
        /// <param name="parameters">a list of 3 parameters: packageXml, PeerName and Database Name</param>
        /// <returns>Array of PackageFolders objects.</returns>
        internal static byte[] HandleRequestForPeer(object[] parameters)
        {
            byte[] result = null;

            if (parameters.Length < 3)
            {
                return result;
            }
            string packageXML = parameters[0].ToString();
            string peerName = parameters[1].ToString();
            string peerDBName = parameters[2].ToString();
            string connectionName = null;
            if (!ConnStringHelper.GetConnStringName(SiteCommunicationService.SiteDbCommonData, peerName, peerDBName, out connectionName))
            {
                return result;
            }

            GetPackageFoldersResult entityResult = null;
            GetPackageFoldersHandler handler = new GetPackageFoldersHandler();
            GetPackageFoldersParameter entityDataSource = new GetPackageFoldersParameter() { ConnectionStringName = connectionName, PackageXML = packageXML };
            entityResult = handler.Execute(entityDataSource);

            // The result object is serialized as a whole, and only when it succeeded with at least
            // one record. Otherwise null is returned, as at each earlier exit.
            if (entityResult.IsSuccessful() && entityResult.Records.Count > 0)
            {
                result = BinaryObjectSerializer<GetPackageFoldersResult>.Serialize(entityResult);
            }

            return result;
        }
    }
}
