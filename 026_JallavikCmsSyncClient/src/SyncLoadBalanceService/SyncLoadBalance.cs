namespace Jallavik.Cms.Sync.Client.SyncLoadBalanceService {
    using Jallavik.FileSync.Common;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://jallavik.com/syncloadbalanceservice", ConfigurationName="SyncLoadBalanceService.SyncLoadBalance")]
    public interface SyncLoadBalance {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/MakeLoadbalancedSyncCall", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/MakeLoadbalancedSyncCallResponse")]
        void MakeLoadbalancedSyncCall(Jallavik.FileSync.Common.LoadBalancerParameters loadBalParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/ForceLoadBalancerFileSync", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/ForceLoadBalancerFileSyncRe" +
            "sponse")]
        void ForceLoadBalancerFileSync(Jallavik.FileSync.Common.LoadBalancerParameters loadBalParams);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/UpdateServerInfoList", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/UpdateServerInfoListRespo" +
            "nse")]
        void UpdateServerInfoList(System.Guid requestId, Jallavik.FileSync.Common.SyncServerInfo[] serverInfoList, string serverInfo, string senderInfo, Jallavik.FileSync.Common.SyncServerInfo[] updatedServers);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/EnableOrDisableLoadBalancing", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/EnableOrDisableLoadBalanci" +
            "ngResponse")]
        Jallavik.FileSync.Common.SetLibraryLoadBalancingStatus EnableOrDisableLoadBalancing(bool enable, string clientName, Jallavik.FileSync.Common.LoadBalancingProfile profile);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingControlOnServersInProfile", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingContr" +
            "olOnServersInProfileResponse")]
        void SetLoadBalancingControlOnServersInProfile(Jallavik.FileSync.Common.SyncProfileActions syncParams, bool enable, bool isRemote, Jallavik.FileSync.Common.FolderToSync[] foldersSynced);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingControlOnValid" +
            "atedLBServers", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingControlOnValidatedLBSer" +
            "versResponse")]
        void SetLoadBalancingControlOnValidatedLBServers(string[] idList, bool enable, Jallavik.FileSync.Common.BasicSyncProfile profile);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/CanConnect", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/CanConnectResponse")]
        bool CanConnect();
    }
}
