namespace Jallavik.Cms.Sync.Client.SiteCommunicationService {
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class SiteCommunicationClient : System.ServiceModel.ClientBase<Jallavik.Cms.Sync.Client.SiteCommunicationService.ISiteCommunication>, Jallavik.Cms.Sync.Client.SiteCommunicationService.ISiteCommunication {
        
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
        
        public System.Collections.Generic.List<Jallavik.FileSync.Common.SiteConfigurationData> GetAllCMSSitesInformationSecured(string callingServerName) {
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
        
        public void UpdateServerInfoList(System.Guid requestId, System.Collections.Generic.List<Jallavik.FileSync.Common.SyncServerInfo> serverInfoList, string serverInfo, string senderInfo, System.Collections.Generic.List<Jallavik.FileSync.Common.SyncServerInfo> updatedServers) {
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
        
        public bool IsDBProvisionedForSyncAndScopeExists(string connectionString, string sitePath) {
            return base.Channel.IsDBProvisionedForSyncAndScopeExists(connectionString, sitePath);
        }
        
        public bool IsAllToAll(string connectionString, string sitePath) {
            return base.Channel.IsAllToAll(connectionString, sitePath);
        }
        
        public System.Collections.Generic.List<Jallavik.FileSync.Common.SyncStatusInfo> GetRemoteSyncStatus(string sitePath, string syncId) {
            return base.Channel.GetRemoteSyncStatus(sitePath, syncId);
        }
    }
}
