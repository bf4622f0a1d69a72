using System.ServiceModel;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    /// <summary>
    /// The service of a cloud worker role's web role that tells the sync service which web sites
    /// (and connection strings) the role hosts.
    /// </summary>
    [ServiceContract]
    public interface IHostedWebSiteConfigService
    {
        [OperationContract]
        HostedWebSiteConfigData GetAllWebSiteConfigData();
    }
}
