namespace Jallavik.Cms.Sync.Client.SyncLoadBalanceService {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public interface SyncLoadBalanceChannel : Jallavik.Cms.Sync.Client.SyncLoadBalanceService.SyncLoadBalance, System.ServiceModel.IClientChannel {
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class SyncLoadBalanceClient : System.ServiceModel.ClientBase<Jallavik.Cms.Sync.Client.SyncLoadBalanceService.SyncLoadBalance>, Jallavik.Cms.Sync.Client.SyncLoadBalanceService.SyncLoadBalance {
        
        public SyncLoadBalanceClient() {
        }
        
        public SyncLoadBalanceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public SyncLoadBalanceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public SyncLoadBalanceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public SyncLoadBalanceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }

        public void MakeLoadbalancedSyncCall(Jallavik.FileSync.Common.LoadBalancerParameters loadBalParams) {
            base.Channel.MakeLoadbalancedSyncCall(loadBalParams);
        }
        
        public void ForceLoadBalancerFileSync(Jallavik.FileSync.Common.LoadBalancerParameters loadBalParams) {
            base.Channel.ForceLoadBalancerFileSync(loadBalParams);
        }
        
        public void UpdateServerInfoList(System.Guid requestId, Jallavik.FileSync.Common.SyncServerInfo[] serverInfoList, string serverInfo, string senderInfo, Jallavik.FileSync.Common.SyncServerInfo[] updatedServers) {
            base.Channel.UpdateServerInfoList(requestId, serverInfoList, serverInfo, senderInfo, updatedServers);
        }
        
        public Jallavik.FileSync.Common.SetLibraryLoadBalancingStatus EnableOrDisableLoadBalancing(bool enable, string clientName, Jallavik.FileSync.Common.LoadBalancingProfile profile) {
            return base.Channel.EnableOrDisableLoadBalancing(enable, clientName, profile);
        }
        
        public void SetLoadBalancingControlOnServersInProfile(Jallavik.FileSync.Common.SyncProfileActions syncParams, bool enable, bool isRemote, Jallavik.FileSync.Common.FolderToSync[] foldersSynced) {
            base.Channel.SetLoadBalancingControlOnServersInProfile(syncParams, enable, isRemote, foldersSynced);
        }
        
        public void SetLoadBalancingControlOnValidatedLBServers(string[] idList, bool enable, Jallavik.FileSync.Common.BasicSyncProfile profile) {
            base.Channel.SetLoadBalancingControlOnValidatedLBServers(idList, enable, profile);
        }
        
        public bool CanConnect() {
            return base.Channel.CanConnect();
        }
    }
}
