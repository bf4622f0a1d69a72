namespace Jallavik.Sync.Communication.SiteCommunicationServiceReference {
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class SiteCommunicationClient : System.ServiceModel.ClientBase<Jallavik.Sync.Communication.SiteCommunicationServiceReference.ISiteCommunication>, Jallavik.Sync.Communication.SiteCommunicationServiceReference.ISiteCommunication {
        
        public SiteCommunicationClient() {
        }
        
        public SiteCommunicationClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public SiteCommunicationClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public SiteCommunicationClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public SiteCommunicationClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public Jallavik.FileSync.Common.SiteConfigurationData[] GetAllCMSSitesInformationSecured(string callingServerName) {
            return base.Channel.GetAllCMSSitesInformationSecured(callingServerName);
        }
        
        public Jallavik.FileSync.Common.SiteConfigurationData GetCMSSiteInformationSecured(string callingServerName, string siteName, string sitePath) {
            return base.Channel.GetCMSSiteInformationSecured(callingServerName, siteName, sitePath);
        }
        
        public Jallavik.FileSync.Common.SyncServerInfo GetServerInfoSecured(string callingServerName, string connectionString, bool isLocal, Jallavik.FileSync.Common.SyncDirection direction, string sitePath) {
            return base.Channel.GetServerInfoSecured(callingServerName, connectionString, isLocal, direction, sitePath);
        }
        
        public void UpdateServerInfo(System.Guid requestId, Jallavik.FileSync.Common.SyncServerInfo serverInfo) {
            base.Channel.UpdateServerInfo(requestId, serverInfo);
        }
        
        public void UpdateServerInfoList(System.Guid requestId, Jallavik.FileSync.Common.SyncServerInfo[] serverInfoList, string serverInfo, string senderInfo, Jallavik.FileSync.Common.SyncServerInfo[] updatedServers) {
            base.Channel.UpdateServerInfoList(requestId, serverInfoList, serverInfo, senderInfo, updatedServers);
        }
        
        public void IsTimeSynced(System.DateTime myTime) {
            base.Channel.IsTimeSynced(myTime);
        }
        
        public Jallavik.FileSync.Common.LoadBalanceSyncStatus GetLoadBalanceSyncStatus(System.Nullable<System.Guid> requestId) {
            return base.Channel.GetLoadBalanceSyncStatus(requestId);
        }
        
        public bool IsSyncable(string connectionString, string sitePath) {
            return base.Channel.IsSyncable(connectionString, sitePath);
        }
        
        public bool AreYouMultisite(string connectionString, string sitePath) {
            return base.Channel.AreYouMultisite(connectionString, sitePath);
        }
        
        public void MakeLoadbalancedSyncCall(Jallavik.FileSync.Common.LoadBalancerParameters loadBalParams) {
            base.Channel.MakeLoadbalancedSyncCall(loadBalParams);
        }
        
        public Jallavik.FileSync.Common.SiteConfigurationData GetLoadBalSiteInformationSecured(string callingServerName, string siteName, string sitePath) {
            return base.Channel.GetLoadBalSiteInformationSecured(callingServerName, siteName, sitePath);
        }
        
        public long UpdateRemoteRelationshipData(Jallavik.FileSync.Common.RemoteRelationshipData remoteData) {
            return base.Channel.UpdateRemoteRelationshipData(remoteData);
        }
        
        public void UpdateLastSyncRunResultsInDB(string connectionInfo, string errorString, string sitePath, long scheduleId) {
            base.Channel.UpdateLastSyncRunResultsInDB(connectionInfo, errorString, sitePath, scheduleId);
        }
        
        public bool IsDBProvisionedForSyncAndJallavikScopeExists(string connectionString, string sitePath) {
            return base.Channel.IsDBProvisionedForSyncAndJallavikScopeExists(connectionString, sitePath);
        }
        
        public bool IsDBProvisionedForSyncAndScopeExists(string connectionString, string sitePath, string scopeName) {
            return base.Channel.IsDBProvisionedForSyncAndScopeExists(connectionString, sitePath, scopeName);
        }
        
        public bool IsDBProvisionedForSyncAndAnyScopeExists(string connectionString, string sitePath) {
            return base.Channel.IsDBProvisionedForSyncAndAnyScopeExists(connectionString, sitePath);
        }
        
        public bool IsAllToAll(string connectionString, string sitePath) {
            return base.Channel.IsAllToAll(connectionString, sitePath);
        }
        
        public Jallavik.FileSync.Common.SyncStatusInfo[] GetRemoteSyncStatus(string sitePath, string syncId) {
            return base.Channel.GetRemoteSyncStatus(sitePath, syncId);
        }

        public System.IO.DirectoryInfo[] GetAllSubDirectories(string rootFolderPath, System.IO.SearchOption option) {
            return base.Channel.GetAllSubDirectories(rootFolderPath, option);
        }
        
        public Jallavik.FileSync.Common.GetContentRelUrlEntity GetRelativeUrlForContentId(long contentId, Jallavik.FileSync.Common.ContentDetail parentContentDetail, string remoteConnInfo, string remoteSitePath) {
            return base.Channel.GetRelativeUrlForContentId(contentId, parentContentDetail, remoteConnInfo, remoteSitePath);
        }
        
        public Jallavik.FileSync.Common.GetDependentContentDetailEntity GetDependentContentDetail(long contentId, int languageId, long parentContentId, string remoteConnInfo, string remoteSitePath) {
            return base.Channel.GetDependentContentDetail(contentId, languageId, parentContentId, remoteConnInfo, remoteSitePath);
        }
        
        public Jallavik.FileSync.Common.GetContentDependentMetadataDetailEntity[] GetContentDependentMetadataDetail(long contentId, int languageId, string remoteConnInfo, string remoteSitePath) {
            return base.Channel.GetContentDependentMetadataDetail(contentId, languageId, remoteConnInfo, remoteSitePath);
        }
        
        public Jallavik.FileSync.Common.CheckFolderExistenceResponse CheckFolderExistence(string remoteFolderPath) {
            return base.Channel.CheckFolderExistence(remoteFolderPath);
        }
        
        public Jallavik.FileSync.Common.GetAssetDetailFromUrlEntity GetAssetDetailFromUrl(string assetLanguage, string fileNameWithoutExtension, string remoteConnInfo, string remoteSitePath) {
            return base.Channel.GetAssetDetailFromUrl(assetLanguage, fileNameWithoutExtension, remoteConnInfo, remoteSitePath);
        }
        
        public Jallavik.FileSync.Common.GetAllSubFoldersResponse GetAllSubFoldersSummary(string rootFolderPath, System.IO.SearchOption option) {
            return base.Channel.GetAllSubFoldersSummary(rootFolderPath, option);
        }
        
        public System.IO.DirectoryInfo[] GetPagedSubFolders(System.Nullable<System.Guid> requestId, int page) {
            return base.Channel.GetPagedSubFolders(requestId, page);
        }
        
        public Jallavik.FileSync.Common.GetLibraryDetailFromUrlEntity[] GetLibraryDetailsFromUrl(int languageId, string fileUrl, string remoteConnInfo, string remoteSitePath) {
            return base.Channel.GetLibraryDetailsFromUrl(languageId, fileUrl, remoteConnInfo, remoteSitePath);
        }
        
        public Jallavik.FileSync.Common.GetContentDetailEntity GetContentDetail(long contentId, int contentLanguage, string remoteConnInfo, string remoteSitePath) {
            return base.Channel.GetContentDetail(contentId, contentLanguage, remoteConnInfo, remoteSitePath);
        }
        
        public byte[] ExecuteActionOnPeerService(string identifier, byte[] parameters) {
            return base.Channel.ExecuteActionOnPeerService(identifier, parameters);
        }
        
        public void ExecuteOneWayActionOnPeerService(string identifier, byte[] parameters) {
            base.Channel.ExecuteOneWayActionOnPeerService(identifier, parameters);
        }
        
        public Jallavik.FileSync.Common.GetFileInfoSummaryResponse GetFileInfoSummary(string rootFolderPath, string searchPattern, System.IO.SearchOption option) {
            return base.Channel.GetFileInfoSummary(rootFolderPath, searchPattern, option);
        }
        
        public Jallavik.FileSync.Common.CachedFileInfo[] GetPagedFileInfo(System.Nullable<System.Guid> requestId, int page) {
            return base.Channel.GetPagedFileInfo(requestId, page);
        }
        
        public Jallavik.FileSync.Common.CachedFileInfo[] GetAllFileInfo(string rootFolderPath, string searchPattern, System.IO.SearchOption option) {
            return base.Channel.GetAllFileInfo(rootFolderPath, searchPattern, option);
        }
        
        public void ResetDBServerIndexes(string remoteConnString, string remoteSitePath) {
            base.Channel.ResetDBServerIndexes(remoteConnString, remoteSitePath);
        }
    }
}
