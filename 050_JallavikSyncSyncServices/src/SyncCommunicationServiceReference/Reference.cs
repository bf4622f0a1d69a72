#pragma warning disable 1591

namespace Jallavik.Sync.SyncServices.SyncCommunicationServiceReference {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://vendor.example/synccommunicationservice", ConfigurationName="SyncCommunicationServiceReference.SyncCommunicationSchedule")]
    public interface SyncCommunicationSchedule {
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/Synchronize8" +
            "61")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        void Synchronize861(Jallavik.FileSync.Common.SyncProfileActions profileActions);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/Synchronize", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeR" +
            "esponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
        void Synchronize(Jallavik.FileSync.Common.SyncParameters syncParams);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeTem" +
            "plateFiles")]
        void SynchronizeTemplateFiles(Jallavik.FileSync.Common.TemplateFileSyncEnvelope parameters);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFil" +
            "e", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFil" +
            "eResponse")]
        void SynchronizeFile(Jallavik.FileSync.Common.SyncFileParameters syncFileParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/IsSyncInProgress", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/IsSyncInProgr" +
            "essResponse")]
        bool IsSyncInProgress(string sitePath, string siteName);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeCon" +
            "tent861")]
        void SynchronizeContent861(Jallavik.FileSync.Common.ContentSyncEnvelope envelope);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeCon" +
            "tent", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeCon" +
            "tentResponse")]
        void SynchronizeContent(Jallavik.FileSync.Common.SyncContentParameters syncContentParams);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFol" +
            "der861")]
        void SynchronizeFolder861(Jallavik.FileSync.Common.FolderSyncEnvelope envelope);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFol" +
            "der", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeFol" +
            "derResponse")]
        void SynchronizeFolder(Jallavik.FileSync.Common.SyncFolderParameters syncFolderParams);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeMul" +
            "tiSite861")]
        void SynchronizeMultiSite861(Jallavik.FileSync.Common.MultiSiteSyncParameters parameters);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeMul" +
            "tiSite", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizeMul" +
            "tiSiteResponse")]
        void SynchronizeMultiSite(Jallavik.FileSync.Common.SyncMultiSiteParameters syncMultiSiteParams);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/SynchronizePac" +
            "kage")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        void SynchronizePackage(Jallavik.FileSync.Common.PackageSyncEnvelope envelope);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/IsSyncable", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/IsSyncableRe" +
            "sponse")]
        bool IsSyncable(string remoteUrl, string connectionString, string siteAddress, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetAllCMSSitesIn" +
            "formation", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetAllCMSSitesIn" +
            "formationResponse")]
        Jallavik.FileSync.Common.RemoteSiteConfigurationData[] GetAllCMSSitesInformation(string remoteUrl, string siteAddress);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetRemoteClients", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetRemoteClient" +
            "sResponse")]
        string[] GetRemoteClients();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/AreYouMultisite", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/AreYouMultisit" +
            "eResponse")]
        bool AreYouMultisite(string remoteUrl, string connectionString, string siteAddress, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/UpdateRemoteRelatio" +
            "nshipData", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/UpdateRemoteRelatio" +
            "nshipDataResponse")]
        long UpdateRemoteRelationshipData(Jallavik.FileSync.Common.RemoteRelationshipData relationshipData, string siteAddress, string remoteUrl);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetCurrentSyncSt" +
            "atus", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetCurrentSyncSt" +
            "atusResponse")]
        Jallavik.FileSync.Common.SyncStatusInfo[] GetCurrentSyncStatus(string remoteUrl, string siteAddress, string remotePath, string syncId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetAllRemoteCMSSi" +
            "tesInformation", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetAllRemoteCMSSi" +
            "tesInformationResponse")]
        Jallavik.FileSync.Common.RemoteSiteConfigurationData[] GetAllRemoteCMSSitesInformation(string serverUrl, string siteAddress, bool isRemote);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetRemoteSyncSta" +
            "tus", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetRemoteSyncSta" +
            "tusResponse")]
        Jallavik.FileSync.Common.SyncStatusInfo[] GetRemoteSyncStatus(string siteAddress, string sitePath, string syncId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetPreviewData8" +
            "61", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetPreviewData8" +
            "61Response")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="localChanges")]
        System.Data.DataSet GetPreviewData861(out System.Data.DataSet remoteChanges, Jallavik.FileSync.Common.PreviewSyncParameters parameters);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetPreviewData", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetPreviewDa" +
            "taResponse")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="localChanges")]
        System.Data.DataSet GetPreviewData(out System.Data.DataSet remoteChanges, Jallavik.FileSync.Common.SyncPreviewParameters syncPreviewParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/RunDCC861", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/RunDCC861Res" +
            "ponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.PreviewSyncParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncProfileActions))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        long RunDCC861(Jallavik.FileSync.Common.BasicSyncProfile profile);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/RunDCC", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/RunDCCRespon" +
            "se")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncContentParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFolderParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncPreviewParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
        long RunDCC(Jallavik.FileSync.Common.SyncCommonParams syncPreviewParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/IsAllToAll", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/IsAllToAllRes" +
            "ponse")]
        bool IsAllToAll(string remoteUrl, string connectionString, string siteAddress, string sitePath);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetFilePreview86" +
            "1", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetFilePreview86" +
            "1Response")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetFilePreview861(Jallavik.FileSync.Common.SyncProfileActions profileActions);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetFilePreview", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetFilePreviewRe" +
            "sponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
        System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetFilePreview(Jallavik.FileSync.Common.SyncParameters syncParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetMultiSiteFileP" +
            "review861", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetMultiSiteFileP" +
            "review861Response")]
        System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetMultiSiteFilePreview861(Jallavik.FileSync.Common.MultiSiteSyncParameters parameters);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetMultiSiteFileP" +
            "review", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetMultiSiteFileP" +
            "reviewResponse")]
        System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, string>> GetMultiSiteFilePreview(Jallavik.FileSync.Common.SyncMultiSiteParameters syncParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetContentSyncPre" +
            "view861", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetContentSyncPre" +
            "view861Response")]
        Jallavik.FileSync.Common.SyncPreviewState GetContentSyncPreview861(Jallavik.FileSync.Common.ContentSyncEnvelope envelope);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetContentSyncPre" +
            "view", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetContentSyncPre" +
            "viewResponse")]
        Jallavik.FileSync.Common.SyncPreviewState GetContentSyncPreview(Jallavik.FileSync.Common.SyncContentParameters syncParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetPackageSyncP" +
            "review", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetPackageSyncP" +
            "reviewResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        Jallavik.FileSync.Common.SyncPreviewState GetPackageSyncPreview(Jallavik.FileSync.Common.PackageSyncEnvelope envelope);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/RunAzureServiceC" +
            "ommand861", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/RunAzureServiceC" +
            "ommand861Response")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        void RunAzureServiceCommand861(Jallavik.FileSync.Common.SyncProfileActions profileActions, Jallavik.Cloud.Common.CloudCommandType commandType);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/RunAzureServiceC" +
            "ommand", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/RunAzureServiceC" +
            "ommandResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncFileParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncMultiSiteParameters))]
        void RunAzureServiceCommand(Jallavik.FileSync.Common.SyncParameters syncParams, Jallavik.Cloud.Common.CloudCommandType commandType);

        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetPeerServerPare" +
            "ntFolderStatus", ReplyAction="http://vendor.example/synccommunicationservice/SyncCommunicationSchedule/GetPeerServerPare" +
            "ntFolderStatusResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.PreviewSyncParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.SyncProfileActions))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.MultiSiteSyncParameters))]
        Jallavik.FileSync.Common.PeerServerParentFolderStatus[] GetPeerServerParentFolderStatus(long[] parentFolderIds, Jallavik.FileSync.Common.BasicSyncProfile profile);
    }
}

namespace Jallavik.Sync.SyncServices.SyncLoadBalanceServiceReference {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://vendor.example/syncloadbalanceservice", ConfigurationName="SyncLoadBalanceServiceReference.SyncLoadBalance")]
    public interface SyncLoadBalance {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/MakeLoadbalancedSyncCall" +
            "", ReplyAction="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/MakeLoadbalancedSyncCall" +
            "Response")]
        void MakeLoadbalancedSyncCall(Jallavik.FileSync.Common.LoadBalancerParameters loadBalParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/ForceLoadBalancerFileSync" +
            "", ReplyAction="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/ForceLoadBalancerFileSync" +
            "Response")]
        void ForceLoadBalancerFileSync(Jallavik.FileSync.Common.LoadBalancerParameters loadBalParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/UpdateServerInfoList", ReplyAction="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/UpdateServerInfoListRe" +
            "sponse")]
        void UpdateServerInfoList(System.Guid requestId, Jallavik.FileSync.Common.SyncServerInfo[] serverInfoList, string serverInfo, string senderInfo, Jallavik.FileSync.Common.SyncServerInfo[] updatedServers);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/EnableOrDisableLoadBalanc" +
            "ing", ReplyAction="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/EnableOrDisableLoadBalanc" +
            "ingResponse")]
        Jallavik.FileSync.Common.SetLibraryLoadBalancingStatus EnableOrDisableLoadBalancing(bool enable, string clientName, Jallavik.FileSync.Common.LoadBalancingProfile profile);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingControlOnS" +
            "erversInProfile", ReplyAction="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingControlOnS" +
            "erversInProfileResponse")]
        void SetLoadBalancingControlOnServersInProfile(Jallavik.FileSync.Common.SyncProfileActions syncParams, bool enable, bool isRemote, string clientName, Jallavik.FileSync.Common.FolderToSync[] foldersSynced);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingControlOnV" +
            "alidatedLBServers", ReplyAction="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingControlOnV" +
            "alidatedLBServersResponse")]
        void SetLoadBalancingControlOnValidatedLBServers(string[] idList, bool enable, Jallavik.FileSync.Common.LoadBalancingProfile profile);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/CanConnect", ReplyAction="http://vendor.example/syncloadbalanceservice/SyncLoadBalance/CanConnectResponse" +
            "")]
        bool CanConnect();
    }
}
#pragma warning restore 1591
