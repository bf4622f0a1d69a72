namespace Jallavik.Sync.Communication.SyncLoadBalanceServiceReference {
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://jallavik.com/syncloadbalanceservice", ConfigurationName="SyncLoadBalanceServiceReference.SyncLoadBalance")]
    public interface SyncLoadBalance {
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/MakeLoadbalancedSyncCall", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/MakeLoadbalancedSyncCal" +
            "lResponse")]
        void MakeLoadbalancedSyncCall(Jallavik.FileSync.Common.LoadBalancerParameters loadBalParams);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/ForceLoadBalancerFileSync", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/ForceLoadBalancerFileSyncRespon" +
            "se")]
        void ForceLoadBalancerFileSync(Jallavik.FileSync.Common.LoadBalancerParameters loadBalParams);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/UpdateServerInfoList", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/UpdateServerInfoListResponse")]
        void UpdateServerInfoList(System.Guid requestId, Jallavik.FileSync.Common.SyncServerInfo[] serverInfoList, string serverInfo, string senderInfo, Jallavik.FileSync.Common.SyncServerInfo[] updatedServers);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/EnableOrDisableLoadBalancing", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/EnableOrDisableLoadBalancingR" +
            "esponse")]
        Jallavik.FileSync.Common.SetLibraryLoadBalancingStatus EnableOrDisableLoadBalancing(bool enable, string clientName, Jallavik.FileSync.Common.LoadBalancingProfile profile);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingControlOn" +
            "ServersInProfile", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingControlOnServersIn" +
            "ProfileResponse")]
        void SetLoadBalancingControlOnServersInProfile(Jallavik.FileSync.Common.SyncProfileActions syncParams, bool enable, bool isRemote, string clientName, Jallavik.FileSync.Common.FolderToSync[] foldersSynced);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingControlOn" +
            "ValidatedLBServers", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/SetLoadBalancingControlOnValidate" +
            "dLBServersResponse")]
        void SetLoadBalancingControlOnValidatedLBServers(string[] idList, bool enable, Jallavik.FileSync.Common.LoadBalancingProfile profile);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/CanConnect", ReplyAction="http://jallavik.com/syncloadbalanceservice/SyncLoadBalance/CanConnectResponse")]
        bool CanConnect();
    }
}
