#pragma warning disable 1591

namespace Jallavik.Sync.Communication.SiteCommunicationServiceReference {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="SiteCommunicationServiceReference.ISiteCommunication")]
    public interface ISiteCommunication {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetAllCMSSitesInformationSecured", ReplyAction="http://tempuri.org/ISiteCommunication/GetAllCMSSitesInformationSecuredResponse")]
        Jallavik.FileSync.Common.SiteConfigurationData[] GetAllCMSSitesInformationSecured(string callingServerName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetCMSSiteInformationSecured", ReplyAction="http://tempuri.org/ISiteCommunication/GetCMSSiteInformationSecuredResponse")]
        Jallavik.FileSync.Common.SiteConfigurationData GetCMSSiteInformationSecured(string callingServerName, string siteName, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetServerInfoSecured", ReplyAction="http://tempuri.org/ISiteCommunication/GetServerInfoSecuredResponse")]
        Jallavik.FileSync.Common.SyncServerInfo GetServerInfoSecured(string callingServerName, string connectionString, bool isLocal, Jallavik.FileSync.Common.SyncDirection direction, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/UpdateServerInfo", ReplyAction="http://tempuri.org/ISiteCommunication/UpdateServerInfoResponse")]
        void UpdateServerInfo(System.Guid requestId, Jallavik.FileSync.Common.SyncServerInfo serverInfo);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/UpdateServerInfoList", ReplyAction="http://tempuri.org/ISiteCommunication/UpdateServerInfoListResponse")]
        void UpdateServerInfoList(System.Guid requestId, Jallavik.FileSync.Common.SyncServerInfo[] serverInfoList, string serverInfo, string senderInfo, Jallavik.FileSync.Common.SyncServerInfo[] updatedServers);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/IsTimeSynced", ReplyAction="http://tempuri.org/ISiteCommunication/IsTimeSyncedResponse")]
        void IsTimeSynced(System.DateTime myTime);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetLoadBalanceSyncStatus", ReplyAction="http://tempuri.org/ISiteCommunication/GetLoadBalanceSyncStatusResponse")]
        Jallavik.FileSync.Common.LoadBalanceSyncStatus GetLoadBalanceSyncStatus(System.Nullable<System.Guid> requestId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/IsSyncable", ReplyAction="http://tempuri.org/ISiteCommunication/IsSyncableResponse")]
        bool IsSyncable(string connectionString, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/AreYouMultisite", ReplyAction="http://tempuri.org/ISiteCommunication/AreYouMultisiteResponse")]
        bool AreYouMultisite(string connectionString, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/MakeLoadbalancedSyncCall", ReplyAction="http://tempuri.org/ISiteCommunication/MakeLoadbalancedSyncCallResponse")]
        void MakeLoadbalancedSyncCall(Jallavik.FileSync.Common.LoadBalancerParameters loadBalParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetLoadBalSiteInformationSecured", ReplyAction="http://tempuri.org/ISiteCommunication/GetLoadBalSiteInformationSecuredResponse")]
        Jallavik.FileSync.Common.SiteConfigurationData GetLoadBalSiteInformationSecured(string callingServerName, string siteName, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/UpdateRemoteRelationshipData", ReplyAction="http://tempuri.org/ISiteCommunication/UpdateRemoteRelationshipDataResponse")]
        long UpdateRemoteRelationshipData(Jallavik.FileSync.Common.RemoteRelationshipData remoteData);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/UpdateLastSyncRunResultsInDB", ReplyAction="http://tempuri.org/ISiteCommunication/UpdateLastSyncRunResultsInDBResponse")]
        void UpdateLastSyncRunResultsInDB(string connectionInfo, string errorString, string sitePath, long scheduleId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/IsDBProvisionedForSyncAndJallavikScopeExists", ReplyAction="http://tempuri.org/ISiteCommunication/IsDBProvisionedForSyncAndJallavikScopeExistsResponse")]
        bool IsDBProvisionedForSyncAndJallavikScopeExists(string connectionString, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/IsDBProvisionedForSyncAndScopeExists", ReplyAction="http://tempuri.org/ISiteCommunication/IsDBProvisionedForSyncAndScopeExistsResponse")]
        bool IsDBProvisionedForSyncAndScopeExists(string connectionString, string sitePath, string scopeName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/IsDBProvisionedForSyncAndAnyScopeExists", ReplyAction="http://tempuri.org/ISiteCommunication/IsDBProvisionedForSyncAndAnyScopeExistsResponse")]
        bool IsDBProvisionedForSyncAndAnyScopeExists(string connectionString, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/IsAllToAll", ReplyAction="http://tempuri.org/ISiteCommunication/IsAllToAllResponse")]
        bool IsAllToAll(string connectionString, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetRemoteSyncStatus", ReplyAction="http://tempuri.org/ISiteCommunication/GetRemoteSyncStatusResponse")]
        Jallavik.FileSync.Common.SyncStatusInfo[] GetRemoteSyncStatus(string sitePath, string syncId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetAllSubDirectories", ReplyAction="http://tempuri.org/ISiteCommunication/GetAllSubDirectoriesResponse")]
        System.IO.DirectoryInfo[] GetAllSubDirectories(string rootFolderPath, System.IO.SearchOption option);
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.GetContentDetailEntity))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetRelativeUrlForContentId", ReplyAction="http://tempuri.org/ISiteCommunication/GetRelativeUrlForContentIdResponse")]
        Jallavik.FileSync.Common.GetContentRelUrlEntity GetRelativeUrlForContentId(long contentId, Jallavik.FileSync.Common.ContentDetail parentContentDetail, string remoteConnInfo, string remoteSitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetDependentContentDetail", ReplyAction="http://tempuri.org/ISiteCommunication/GetDependentContentDetailResponse")]
        Jallavik.FileSync.Common.GetDependentContentDetailEntity GetDependentContentDetail(long contentId, int languageId, long parentContentId, string remoteConnInfo, string remoteSitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetContentDependentMetadataDetail", ReplyAction="http://tempuri.org/ISiteCommunication/GetContentDependentMetadataDetailResponse")]
        Jallavik.FileSync.Common.GetContentDependentMetadataDetailEntity[] GetContentDependentMetadataDetail(long contentId, int languageId, string remoteConnInfo, string remoteSitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/CheckFolderExistence", ReplyAction="http://tempuri.org/ISiteCommunication/CheckFolderExistenceResponse")]
        Jallavik.FileSync.Common.CheckFolderExistenceResponse CheckFolderExistence(string remoteFolderPath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetAssetDetailFromUrl", ReplyAction="http://tempuri.org/ISiteCommunication/GetAssetDetailFromUrlResponse")]
        Jallavik.FileSync.Common.GetAssetDetailFromUrlEntity GetAssetDetailFromUrl(string assetLanguage, string fileNameWithoutExtension, string remoteConnInfo, string remoteSitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetAllSubFoldersSummary", ReplyAction="http://tempuri.org/ISiteCommunication/GetAllSubFoldersSummaryResponse")]
        Jallavik.FileSync.Common.GetAllSubFoldersResponse GetAllSubFoldersSummary(string rootFolderPath, System.IO.SearchOption option);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetPagedSubFolders", ReplyAction="http://tempuri.org/ISiteCommunication/GetPagedSubFoldersResponse")]
        System.IO.DirectoryInfo[] GetPagedSubFolders(System.Nullable<System.Guid> requestId, int page);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetLibraryDetailsFromUrl", ReplyAction="http://tempuri.org/ISiteCommunication/GetLibraryDetailsFromUrlResponse")]
        Jallavik.FileSync.Common.GetLibraryDetailFromUrlEntity[] GetLibraryDetailsFromUrl(int languageId, string fileUrl, string remoteConnInfo, string remoteSitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetContentDetail", ReplyAction="http://tempuri.org/ISiteCommunication/GetContentDetailResponse")]
        Jallavik.FileSync.Common.GetContentDetailEntity GetContentDetail(long contentId, int contentLanguage, string remoteConnInfo, string remoteSitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/ExecuteActionOnPeerService", ReplyAction="http://tempuri.org/ISiteCommunication/ExecuteActionOnPeerServiceResponse")]
        byte[] ExecuteActionOnPeerService(string identifier, byte[] parameters);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://tempuri.org/ISiteCommunication/ExecuteOneWayActionOnPeerService")]
        void ExecuteOneWayActionOnPeerService(string identifier, byte[] parameters);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetFileInfoSummary", ReplyAction="http://tempuri.org/ISiteCommunication/GetFileInfoSummaryResponse")]
        Jallavik.FileSync.Common.GetFileInfoSummaryResponse GetFileInfoSummary(string rootFolderPath, string searchPattern, System.IO.SearchOption option);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetPagedFileInfo", ReplyAction="http://tempuri.org/ISiteCommunication/GetPagedFileInfoResponse")]
        Jallavik.FileSync.Common.CachedFileInfo[] GetPagedFileInfo(System.Nullable<System.Guid> requestId, int page);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/GetAllFileInfo", ReplyAction="http://tempuri.org/ISiteCommunication/GetAllFileInfoResponse")]
        Jallavik.FileSync.Common.CachedFileInfo[] GetAllFileInfo(string rootFolderPath, string searchPattern, System.IO.SearchOption option);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ISiteCommunication/ResetDBServerIndexes", ReplyAction="http://tempuri.org/ISiteCommunication/ResetDBServerIndexesResponse")]
        void ResetDBServerIndexes(string remoteConnString, string remoteSitePath);
    }
}

#pragma warning restore 1591
