#pragma warning disable 1591

namespace Jallavik.Sync.Communication.SyncCommunicationServiceReference {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://jallavik.com/synccommunicationservice", ConfigurationName="SyncCommunicationServiceReference.SyncCommunicationSchedule")]
    public interface SyncCommunicationSchedule {
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/Synchronize861")]
        void Synchronize861(Jallavik.FileSync.Common.SyncProfileActions profileActions);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/Synchronize", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeResp" +
            "onse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
        void Synchronize(Jallavik.FileSync.Common.SyncParameters syncParams);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeTempl" +
            "ateFiles")]
        void SynchronizeTemplateFiles(Jallavik.FileSync.Common.TemplateFileSyncEnvelope parameters);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFile", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFileRe" +
            "sponse")]
        void SynchronizeFile(Jallavik.FileSync.Common.SyncFileParameters syncFileParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsSyncInProgress", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsSyncInProgressR" +
            "esponse")]
        bool IsSyncInProgress(string sitePath, string siteName);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeCont" +
            "ent861")]
        void SynchronizeContent861(Jallavik.FileSync.Common.ContentSyncEnvelope envelope);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeConte" +
            "nt", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeContentResp" +
            "onse")]
        void SynchronizeContent(Jallavik.FileSync.Common.SyncContentParameters syncContentParams);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFold" +
            "er861")]
        void SynchronizeFolder861(Jallavik.FileSync.Common.FolderSyncEnvelope envelope);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFolder" +
            "", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFolderRespons" +
            "e")]
        void SynchronizeFolder(Jallavik.FileSync.Common.SyncFolderParameters syncFolderParams);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/Synchroniz" +
            "eMultiSite861")]
        void SynchronizeMultiSite861(Jallavik.FileSync.Common.MultiSiteSyncParameters parameters);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeMultiS" +
            "ite", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizeMultiSite" +
            "Response")]
        void SynchronizeMultiSite(Jallavik.FileSync.Common.SyncMultiSiteParameters syncMultiSiteParams);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/SynchronizePack" +
            "age")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        void SynchronizePackage(Jallavik.FileSync.Common.PackageSyncEnvelope envelope);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsSyncable", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsSyncableRespo" +
            "nse")]
        bool IsSyncable(string remoteUrl, string connectionString, string siteAddress, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetAllCMSSitesI" +
            "nformation", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetAllCMSSitesI" +
            "nformationResponse")]
        Jallavik.FileSync.Common.RemoteSiteConfigurationData[] GetAllCMSSitesInformation(string remoteUrl, string siteAddress);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetRemoteClients", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetRemoteClientsRe" +
            "sponse")]
        string[] GetRemoteClients();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/AreYouMultisite", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/AreYouMultisite" +
            "Response")]
        bool AreYouMultisite(string remoteUrl, string connectionString, string siteAddress, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/UpdateRemoteRelat" +
            "ionshipData", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/UpdateRemoteRelat" +
            "ionshipDataResponse")]
        long UpdateRemoteRelationshipData(Jallavik.FileSync.Common.RemoteRelationshipData relationshipData, string siteAddress, string remoteUrl);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetCurrentSyncStat" +
            "us", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetCurrentSyncStat" +
            "usResponse")]
        Jallavik.FileSync.Common.SyncStatusInfo[] GetCurrentSyncStatus(string remoteUrl, string siteAddress, string remotePath, string syncId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetAllRemoteCMSSit" +
            "esInformation", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetAllRemoteCMSSit" +
            "esInformationResponse")]
        Jallavik.FileSync.Common.RemoteSiteConfigurationData[] GetAllRemoteCMSSitesInformation(string serverUrl, string siteAddress, bool isRemote);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetRemoteSyncStatu" +
            "s", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetRemoteSyncStatu" +
            "sResponse")]
        Jallavik.FileSync.Common.SyncStatusInfo[] GetRemoteSyncStatus(string siteAddress, string sitePath, string syncId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPreviewData" +
            "861", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPreviewData" +
            "861Response")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="localChanges")]
        System.Data.DataSet GetPreviewData861(out System.Data.DataSet remoteChanges, Jallavik.FileSync.Common.PreviewSyncParameters parameters);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPreviewData" +
            "", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPreviewData" +
            "Response")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="localChanges")]
        System.Data.DataSet GetPreviewData(out System.Data.DataSet remoteChanges, Jallavik.FileSync.Common.SyncPreviewParameters syncPreviewParams);
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunDCC861" +
            "", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunDCC861Resp" +
            "onse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.PreviewSyncParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncProfileActions))]
        long RunDCC861(Jallavik.FileSync.Common.BasicSyncProfile profile);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunDCC" +
            "", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunDCCRespo" +
            "nse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncContentParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFolderParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncPreviewParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncParameters))]
        long RunDCC(Jallavik.FileSync.Common.SyncCommonParams syncPreviewParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsAllToAll", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/IsAllToAllResp" +
            "onse")]
        bool IsAllToAll(string remoteUrl, string connectionString, string siteAddress, string sitePath);
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetFilePrevi" +
            "ew861", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetFilePrevi" +
            "ew861Response")]
        System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetFilePreview861(Jallavik.FileSync.Common.SyncProfileActions profileActions);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetFilePrevi" +
            "ew", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetFilePrevi" +
            "ewResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
        System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetFilePreview(Jallavik.FileSync.Common.SyncParameters syncParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetMultiSite" +
            "FilePreview861", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetMultiSite" +
            "FilePreview861Response")]
        System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetMultiSiteFilePreview861(Jallavik.FileSync.Common.MultiSiteSyncParameters parameters);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetMultiSite" +
            "FilePreview", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetMultiSite" +
            "FilePreviewResponse")]
        System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetMultiSiteFilePreview(Jallavik.FileSync.Common.SyncMultiSiteParameters syncParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetContentSyn" +
            "cPreview861", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetContentSyn" +
            "cPreview861Response")]
        Jallavik.FileSync.Common.SyncPreviewState GetContentSyncPreview861(Jallavik.FileSync.Common.ContentSyncEnvelope envelope);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetContentSyn" +
            "cPreview", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetContentSyn" +
            "cPreviewResponse")]
        Jallavik.FileSync.Common.SyncPreviewState GetContentSyncPreview(Jallavik.FileSync.Common.SyncContentParameters syncParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPackageSyn" +
            "cPreview", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPackageSyn" +
            "cPreviewResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        Jallavik.FileSync.Common.SyncPreviewState GetPackageSyncPreview(Jallavik.FileSync.Common.PackageSyncEnvelope envelope);
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunAzureService" +
            "Command861", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunAzureService" +
            "Command861Response")]
        void RunAzureServiceCommand861(Jallavik.FileSync.Common.SyncProfileActions profileActions, Jallavik.Cloud.Common.CloudCommandType commandType);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunAzureService" +
            "Command", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/RunAzureService" +
            "CommandResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
        void RunAzureServiceCommand(Jallavik.FileSync.Common.SyncParameters syncParams, Jallavik.Cloud.Common.CloudCommandType commandType);
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.PreviewSyncParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncProfileActions))]
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPeerServerPa" +
            "rentFolderStatus", ReplyAction="http://jallavik.com/synccommunicationservice/SyncCommunicationSchedule/GetPeerServerPa" +
            "rentFolderStatusResponse")]
        Jallavik.FileSync.Common.PeerServerParentFolderStatus[] GetPeerServerParentFolderStatus(long[] parentFolderIds, Jallavik.FileSync.Common.BasicSyncProfile profile);
    }
}

#pragma warning restore 1591
