using System;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// Gets the package details given the package items
    /// </summary>
    static class GetPackageContentsAction
    {
        /// <summary>
        /// when calling the GetPackageContent method on a remote Cms database
        /// </summary>
        /// <param name="parameters">a list of 3 parameters: packageXml, PeerName and Database Name</param>
        /// <returns>Array of PackageContents objects.</returns>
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

            GetPackageContentsResult entityResult = null;
            GetPackageContentsHandler handler = new GetPackageContentsHandler();
            GetPackageContentsParameter entityDataSource = new GetPackageContentsParameter() { ConnectionStringName = connectionName, PackageXML = packageXML };
            entityResult = handler.Execute(entityDataSource);

            if (entityResult.IsSuccessful() && entityResult.Records.Count > 0)
            {
                result = BinaryObjectSerializer<GetPackageContentsResult>.Serialize(entityResult);
            }

            return result;
        }
    }
}
