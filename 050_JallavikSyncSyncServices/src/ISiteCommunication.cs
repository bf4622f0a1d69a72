using System;
using System.IO;
using System.ServiceModel;
using Jallavik.FileSync.Common;
using System.Collections.Generic;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// Communication interface for all the sites available on this particular server node.
    /// </summary>
    [ServiceContract]
    public interface ISiteCommunication
    {
        /// <summary>
        /// Gets all the cms sites information
        /// </summary>
        /// <returns>Sites Data</returns>
        [Obsolete("This method should not be used as it is unsecure.")]
        [OperationContract]
        List<SiteConfigurationData> GetAllCMSSitesInformation();

        /// <summary>
        /// Gets all the cms sites information
        /// </summary>
        /// <returns>Sites Data</returns>
        [OperationContract]
        List<SiteConfigurationData> GetAllCMSSitesInformationSecured(string callingServerName);

        /// <summary>
        /// Gets CMS Site information
        /// </summary>
        /// <param name="siteName">The site name</param>
        /// <param name="sitePath">The site path</param>
        /// <returns>Site Configuration Data</returns>
        [Obsolete("This method should not be used as it is unsecure.")]
        [OperationContract]
        SiteConfigurationData GetCMSSiteInformation(string siteName, string sitePath);

        /// <summary>
        /// Gets CMS Site information
        /// </summary>
        /// <param name="siteName">Name of the site</param>
        /// <param name="sitePath">Path of the site</param>
        /// <returns>Site Configuration Data</returns>
        [OperationContract]
        SiteConfigurationData GetCMSSiteInformationSecured(string callingServerName, string siteName, string sitePath);

        /// <summary>
        /// Gets server info from this node's cached data
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="isLocal">if set to <c>true</c> [is local] else roundrobin distributed Sync with 2 loadbalancers.</param>
        /// <param name="direction">The direction.</param>
        /// <param name="sitePath">The site path.</param>
        /// <returns></returns>
        [Obsolete("This method should not be used as it is unsecure.")]
        [OperationContract]
        SyncServerInfo GetServerInfo(string connectionString, bool isLocal, SyncDirection direction, string sitePath);

        /// <summary>
        /// Gets server info from this node's cached data
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="isLocal">if set to <c>true</c> [is local] else roundrobin distributed Sync with 2 loadbalancers.</param>
        /// <param name="direction">The direction.</param>
        /// <param name="sitePath">The site path.</param>
        /// <returns></returns>
        [OperationContract]
        SyncServerInfo GetServerInfoSecured(string callingServerName, string connectionString, bool isLocal, SyncDirection direction, string sitePath);

        /// <summary>
        /// Updates the server info
        /// </summary>
        /// <param name="requestId">The request id</param>
        /// <param name="serverInfo">Information about the server</param>
        [OperationContract]
        void UpdateServerInfo(Guid requestId, SyncServerInfo serverInfo);

        /// <summary>
        /// Notify other load balancers when a sync call ends
        /// </summary>
        /// <param name="requestId"></param>
        /// <param name="serverInfo"></param>
        /// <param name="serverInfoList"></param>
        /// <param name="senderInfo"></param>
        [OperationContract]
        void UpdateServerInfoList(Guid requestId,
            List<SyncServerInfo> serverInfoList, string serverInfo, string senderInfo, List<SyncServerInfo> updatedServers);

        /// <summary>
        /// Checks if time is synced with other servers
        /// </summary>
        /// <param name="myTime">Date time of the server</param>
        [OperationContract]
        void IsTimeSynced(DateTime myTime);

        /// <summary>
        /// Gets Load Balance Sync Status
        /// </summary>
        /// <param name="requestId">Id for this request</param>
        /// <returns>Load Balance Sync Status</returns>
        [OperationContract]
        LoadBalanceSyncStatus GetLoadBalanceSyncStatus(Guid? requestId);

        /// <summary>
        /// Is the site where client is pointing to is syncable
        /// </summary>
        /// <returns>True if it is syncable</returns>
        [OperationContract]
        bool IsSyncable(string connectionString, string sitePath);

        /// <summary>
        /// Gets if its a multi site
        /// </summary>
        /// <returns></returns>
        [OperationContract]
        bool AreYouMultisite(string connectionString, string sitePath);

        /// <summary>
        /// Makes load balanced sync call
        /// </summary>
        /// <param name="loadBalParams">Load balancer parameters</param>
        [OperationContract]
        void MakeLoadbalancedSyncCall(LoadBalancerParameters loadBalParams);

        /// <summary>
        /// Gets load balancing site info for the site and site path given
        /// </summary>
        /// <param name="siteName"></param>
        /// <param name="sitePath"></param>
        /// <returns></returns>
        [Obsolete("This method should not be used as it is unsecure.")]
        [OperationContract]
        SiteConfigurationData GetLoadBalSiteInformation(string siteName, string sitePath);

        /// <summary>
        /// Gets load balancing site info for the site and site path given
        /// </summary>
        /// <param name="siteName"></param>
        /// <param name="sitePath"></param>
        /// <returns></returns>
        [OperationContract]
        SiteConfigurationData GetLoadBalSiteInformationSecured(string callingServerName, string siteName, string sitePath);

        /// <summary>
        /// Updates the remote relationship data
        /// </summary>
        /// <param name="remoteData"></param>
        /// <returns></returns>
        [OperationContract]
        long UpdateRemoteRelationshipData(RemoteRelationshipData remoteData);

        /// <summary>
        /// Updates last sync succeed time in db
        /// </summary>
        /// <param name="connectionInfo"></param>
        /// <param name="errorString"></param>
        /// <param name="sitePath"></param>
        [OperationContract]
        void UpdateLastSyncRunResultsInDB(string connectionInfo, string errorString, string sitePath, long scheduleId);

        /// <summary>
        /// Checks if schema is updated for sync
        /// </summary>
        /// <param name="connectionString"></param>
        /// <param name="sitePath"></param>
        [OperationContract]
        [Obsolete("Obsolete method, kept for backwards compatibility.", false)]
        bool IsDBProvisionedForSyncAndJallavikScopeExists(string connectionString, string sitePath);

        /// <summary>
        /// Checks if schema is updated for sync
        /// </summary>
        /// <param name="connectionString"></param>
        /// <param name="sitePath"></param>
        /// <param name="scopeName">check if the provided scope exists on db</param>
        [OperationContract]
        bool IsDBProvisionedForSyncAndScopeExists(string connectionString, string sitePath, string scopeName);

        /// <summary>
        /// Checks if schema is updated for sync
        /// </summary>
        /// <param name="connectionString"></param>
        /// <param name="sitePath"></param>
        [OperationContract]
        bool IsDBProvisionedForSyncAndAnyScopeExists(string connectionString, string sitePath);

        /// <summary>
        /// Checks if the topology is fully connected or not
        /// </summary>
        /// <param name="connectionString"></param>
        /// <param name="sitePath"></param>
        [OperationContract]
        bool IsAllToAll(string connectionString, string sitePath);

        /// <summary>
        /// Gets a summary of each sync run
        /// </summary>
        /// <param name="sitePath"></param>
        /// <param name="syncId"></param>
        [OperationContract]
        SyncStatusInfo[] GetRemoteSyncStatus(string sitePath, string syncId);

        /// <summary>
        /// Gets all the subfolders information like relative paths
        /// and actual paths
        /// </summary>
        /// <param name="rootFolderPath"></param>
        /// <param name="option"></param>
        /// <returns></returns>
        [OperationContract]
        DirectoryInfo[] GetAllSubDirectories(string rootFolderPath, SearchOption option);

        /// <summary>
        /// Gets relative URL for a content id with its placement type (Main/Private/Public) and if content is untranslated
        /// </summary>
        /// <param name="contentId">Content Id</param>
        /// <param name="parentContentDetail">Parent content detail</param>
        /// <returns>get content relative url entity</returns>
        [OperationContract]
        GetContentRelUrlEntity GetRelativeUrlForContentId(long contentId, ContentDetail parentContentDetail, string remoteConnInfo, string remoteSitePath);

        /// <summary>
        /// Returns Complete Content Detail in Asset specific format
        /// </summary>
        /// <param name="contentId"></param>
        /// <param name="languageId"></param>
        /// <param name="parentContentId"></param>
        /// <returns></returns>
        [OperationContract]
        GetDependentContentDetailEntity GetDependentContentDetail(long contentId, int languageId, long parentContentId, string remoteConnInfo, string remoteSitePath);

        /// <summary>
        /// Returns Content Metadata Detail
        /// </summary>
        /// <param name="contentId"></param>
        /// <param name="languageId"></param>
        /// <returns></returns>
        [OperationContract]
        List<GetContentDependentMetadataDetailEntity> GetContentDependentMetadataDetail(long contentId, int languageId, string remoteConnInfo, string remoteSitePath);

        /// <summary>
        /// Chceck folder existence
        /// </summary>
        /// <param name="remoteFolderPath"></param>
        /// <returns></returns>
        [OperationContract]
        CheckFolderExistenceResponse CheckFolderExistence(string remoteFolderPath);

        /// <summary>
        /// Get Asset Detail for a particular url
        /// </summary>
        /// <returns></returns>
        [OperationContract]
        GetAssetDetailFromUrlEntity GetAssetDetailFromUrl(string assetLanguage, string fileNameWithoutExtension, string remoteConnInfo, string remoteSitePath);

        /// <summary>
        /// Gets all the subfolders information like relative paths
        /// and actual paths
        /// </summary>
        /// <param name="rootFolderPath"></param>
        /// <param name="option"></param>
        [OperationContract]
        GetAllSubFoldersResponse GetAllSubFoldersSummary(string rootFolderPath, SearchOption option);

        /// <summary>
        /// Get paged sub folders for this particular call.
        /// </summary>
        /// <param name="requestId"></param>
        /// <param name="page"></param>
        /// <returns></returns>
        [OperationContract]
        DirectoryInfo[] GetPagedSubFolders(Guid? requestId, int page);

        /// <summary>
        /// Gets library detail for the file url specified
        /// </summary>
        /// <returns></returns>
        [OperationContract]
        GetLibraryDetailFromUrlEntity[] GetLibraryDetailsFromUrl(int languageId, string fileUrl, string remoteConnInfo,
            string remoteSitePath);

        /// <summary>
        /// Get Content Detail in Asset Specific format
        /// </summary>
        /// <param name="contentId"></param>
        /// <param name="contentLanguage"></param>
        /// <returns></returns>
        [OperationContract]
        GetContentDetailEntity GetContentDetail(long contentId, int contentLanguage, string remoteConnInfo, string remoteSitePath);

        /// <summary>
        /// Executes a client requested service on its own server.
        /// </summary>
        /// <param name="identifier">The identifier to define which service to execute</param>
        /// <param name="parameters">The parameters required by this service to execute on a client</param>
        [OperationContract]
        byte[] ExecuteActionOnPeerService(string identifier, byte[] parameters);

        /// <summary>
        /// Executes a client requested service on its own server.
        /// It waits for the server to queue the request and returns.
        /// The service should be architected to return immediately.
        /// </summary>
        /// <param name="identifier">The identifier to define which service to execute</param>
        /// <param name="parameters">The parameters required by this service to execute on a client</param>
        [OperationContract(IsOneWay = true)]
        void ExecuteOneWayActionOnPeerService(string identifier, byte[] parameters);

        /// <summary>
        /// Get number of files and folders that satisfy a certain criteria
        /// </summary>
        /// <param name="rootFolderPath">Root folder path</param>
        /// <param name="searchPattern">File search pattern</param>
        /// <param name="option">search sub folders or not</param>
        /// <returns>File and folder information summary</returns>
        [OperationContract]
        GetFileInfoSummaryResponse GetFileInfoSummary(string rootFolderPath, string searchPattern, SearchOption option);

        /// <summary>
        /// Get paged files and folders for this particular call.
        /// </summary>
        /// <param name="requestId">Internal request id</param>
        /// <param name="page">Zero based page number</param>
        /// <returns>Paged file and folder information</returns>
        [OperationContract]
        List<CachedFileInfo> GetPagedFileInfo(Guid? requestId, int page);

        /// <summary>
        /// Gets all the file and folder information like relative paths
        /// and actual paths
        /// </summary>
        /// <param name="rootFolderPath">Root folder path</param>
        /// <param name="searchPattern">File search pattern</param>
        /// <param name="option">search sub folders or not</param>
        /// <returns>File and folder information list</returns>
        [OperationContract]
        List<CachedFileInfo> GetAllFileInfo(string rootFolderPath, string searchPattern, SearchOption option);

        /// <summary>
        /// Request-reply by default, so the caller waits until the reset finishes. With no declared
        /// fault contract, failures reach the caller only as untyped faults.
        /// </summary>
        [OperationContract]
        void ResetDBServerIndexes(string remoteConnString, string remoteSitePath);
    }
}
