namespace Jallavik.Cms.Sync.Client.SyncCommunicationScheduleServiceReference {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public interface SyncCommunicationScheduleChannel : Jallavik.Cms.Sync.Client.SyncCommunicationScheduleServiceReference.SyncCommunicationSchedule, System.ServiceModel.IClientChannel {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class SyncCommunicationScheduleClient : System.ServiceModel.ClientBase<Jallavik.Cms.Sync.Client.SyncCommunicationScheduleServiceReference.SyncCommunicationSchedule>, Jallavik.Cms.Sync.Client.SyncCommunicationScheduleServiceReference.SyncCommunicationSchedule {
        
        public SyncCommunicationScheduleClient() {
        }
        
        public SyncCommunicationScheduleClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public SyncCommunicationScheduleClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public SyncCommunicationScheduleClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public SyncCommunicationScheduleClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public void Synchronize861(Jallavik.FileSync.Common.SyncProfileActions profileActions) {
            base.Channel.Synchronize861(profileActions);
        }
        
        public void Synchronize(Jallavik.FileSync.Common.SyncParameters syncParams) {
            base.Channel.Synchronize(syncParams);
        }
        
        public void SynchronizeTemplateFiles(Jallavik.FileSync.Common.TemplateFileSyncEnvelope parameters) {
            base.Channel.SynchronizeTemplateFiles(parameters);
        }
        
        public void SynchronizeFile(Jallavik.FileSync.Common.SyncFileParameters syncFileParams) {
            base.Channel.SynchronizeFile(syncFileParams);
        }
        
        public bool IsSyncInProgress(string sitePath, string siteName) {
            return base.Channel.IsSyncInProgress(sitePath, siteName);
        }
        
        public void SynchronizeContent861(Jallavik.FileSync.Common.ContentSyncEnvelope envelope) {
            base.Channel.SynchronizeContent861(envelope);
        }
        
        public void SynchronizeContent(Jallavik.FileSync.Common.SyncContentParameters syncContentParams) {
            base.Channel.SynchronizeContent(syncContentParams);
        }
        
        public void SynchronizeFolder861(Jallavik.FileSync.Common.FolderSyncEnvelope envelope) {
            base.Channel.SynchronizeFolder861(envelope);
        }
        
        public void SynchronizeFolder(Jallavik.FileSync.Common.SyncFolderParameters syncFolderParams) {
            base.Channel.SynchronizeFolder(syncFolderParams);
        }
        
        public void SynchronizeMultiSite861(Jallavik.FileSync.Common.MultiSiteSyncParameters parameters) {
            base.Channel.SynchronizeMultiSite861(parameters);
        }
        
        public void SynchronizeMultiSite(Jallavik.FileSync.Common.SyncMultiSiteParameters syncMultiSiteParams) {
            base.Channel.SynchronizeMultiSite(syncMultiSiteParams);
        }
        
        public void SynchronizePackage(Jallavik.FileSync.Common.PackageSyncEnvelope envelope) {
            base.Channel.SynchronizePackage(envelope);
        }
        
        public bool IsSyncable(string remoteUrl, string connectionString, string siteAddress, string sitePath) {
            return base.Channel.IsSyncable(remoteUrl, connectionString, siteAddress, sitePath);
        }
        
        public System.Collections.Generic.List<Jallavik.FileSync.Common.RemoteSiteConfigurationData> GetAllCMSSitesInformation(string remoteUrl, string siteAddress) {
            return base.Channel.GetAllCMSSitesInformation(remoteUrl, siteAddress);
        }
        
        public System.Collections.Generic.List<string> GetRemoteClients() {
            return base.Channel.GetRemoteClients();
        }
        
        public bool AreYouMultisite(string remoteUrl, string connectionString, string siteAddress, string sitePath) {
            return base.Channel.AreYouMultisite(remoteUrl, connectionString, siteAddress, sitePath);
        }
        
        public long UpdateRemoteRelationshipData(Jallavik.FileSync.Common.RemoteRelationshipData relationshipData, string siteAddress, string remoteUrl) {
            return base.Channel.UpdateRemoteRelationshipData(relationshipData, siteAddress, remoteUrl);
        }
        
        public System.Collections.Generic.List<Jallavik.FileSync.Common.SyncStatusInfo> GetCurrentSyncStatus(string remoteUrl, string siteAddress, string remotePath, string syncId) {
            return base.Channel.GetCurrentSyncStatus(remoteUrl, siteAddress, remotePath, syncId);
        }
        
        public System.Collections.Generic.List<Jallavik.FileSync.Common.RemoteSiteConfigurationData> GetAllRemoteCMSSitesInformation(string serverUrl, string siteAddress, bool isRemote) {
            return base.Channel.GetAllRemoteCMSSitesInformation(serverUrl, siteAddress, isRemote);
        }
        
        public System.Collections.Generic.List<Jallavik.FileSync.Common.SyncStatusInfo> GetRemoteSyncStatus(string siteAddress, string sitePath, string syncId) {
            return base.Channel.GetRemoteSyncStatus(siteAddress, sitePath, syncId);
        }
        
        public System.Data.DataSet GetPreviewData861(out System.Data.DataSet remoteChanges, Jallavik.FileSync.Common.PreviewSyncParameters parameters) {
            return base.Channel.GetPreviewData861(out remoteChanges, parameters);
        }
        
        public System.Data.DataSet GetPreviewData(out System.Data.DataSet remoteChanges, Jallavik.FileSync.Common.SyncPreviewParameters syncPreviewParams) {
            return base.Channel.GetPreviewData(out remoteChanges, syncPreviewParams);
        }
        
        public long RunDCC861(Jallavik.FileSync.Common.BasicSyncProfile profile) {
            return base.Channel.RunDCC861(profile);
        }
        
        public long RunDCC(Jallavik.FileSync.Common.SyncCommonParams syncPreviewParams) {
            return base.Channel.RunDCC(syncPreviewParams);
        }

		public bool IsAllToAll(string remoteUrl, string connectionString, string siteAddress, string sitePath)
		{
			return base.Channel.IsAllToAll(remoteUrl, connectionString, siteAddress, sitePath);
		}

        public System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetFilePreview861(Jallavik.FileSync.Common.SyncProfileActions profileActions) {
            return base.Channel.GetFilePreview861(profileActions);
        }
        
        public System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetFilePreview(Jallavik.FileSync.Common.SyncParameters syncParams) {
            return base.Channel.GetFilePreview(syncParams);
        }
        
        public System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetMultiSiteFilePreview861(Jallavik.FileSync.Common.MultiSiteSyncParameters parameters) {
            return base.Channel.GetMultiSiteFilePreview861(parameters);
        }
        
        public System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetMultiSiteFilePreview(Jallavik.FileSync.Common.SyncMultiSiteParameters syncParams) {
            return base.Channel.GetMultiSiteFilePreview(syncParams);
        }
        
        public Jallavik.FileSync.Common.SyncPreviewState GetContentSyncPreview861(Jallavik.FileSync.Common.ContentSyncEnvelope envelope) {
            return base.Channel.GetContentSyncPreview861(envelope);
        }
        
        public Jallavik.FileSync.Common.SyncPreviewState GetContentSyncPreview(Jallavik.FileSync.Common.SyncContentParameters syncParams) {
            return base.Channel.GetContentSyncPreview(syncParams);
        }
        
        public Jallavik.FileSync.Common.SyncPreviewState GetPackageSyncPreview(Jallavik.FileSync.Common.PackageSyncEnvelope envelope) {
            return base.Channel.GetPackageSyncPreview(envelope);
        }
        
        public void CloudDeployment(Jallavik.FileSync.Common.SyncProfileActions profileActions, Jallavik.Cloud.Common.CloudCommandType commandType, Jallavik.FileSync.Common.ProfileType type) {
            base.Channel.CloudDeployment(profileActions, commandType, type);
        }
        
        public void RunAzureServiceCommand861(Jallavik.FileSync.Common.SyncProfileActions profileActions, Jallavik.Cloud.Common.CloudCommandType commandType) {
            base.Channel.RunAzureServiceCommand861(profileActions, commandType);
        }
        
        public void RunAzureServiceCommand(Jallavik.FileSync.Common.SyncParameters syncParams, Jallavik.Cloud.Common.CloudCommandType commandType) {
            base.Channel.RunAzureServiceCommand(syncParams, commandType);
        }
        
        public System.Collections.Generic.List<Jallavik.FileSync.Common.PeerServerParentFolderStatus> GetPeerServerParentFolderStatus(System.Collections.Generic.List<long> parentFolderIds, Jallavik.FileSync.Common.BasicSyncProfile profile) {
            return base.Channel.GetPeerServerParentFolderStatus(parentFolderIds, profile);
        }
    }
}
