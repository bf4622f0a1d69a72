namespace Jallavik.Sync.Communication.SyncSearchServiceReference {
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class SearchServiceClient : System.ServiceModel.ClientBase<Jallavik.Sync.Communication.SyncSearchServiceReference.ISearchService>, Jallavik.Sync.Communication.SyncSearchServiceReference.ISearchService {
        
        public SearchServiceClient() {
        }
        
        public SearchServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public SearchServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public SearchServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public SearchServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public void ReIndexSearchDocuments(Jallavik.FileSync.Common.BasicSyncProfile syncParams) {
            base.Channel.ReIndexSearchDocuments(syncParams);
        }
        
        public void ReIndexAllDocs(Jallavik.FileSync.Common.BasicSyncProfile syncParams) {
            base.Channel.ReIndexAllDocs(syncParams);
        }
        
        public bool IsLoadBalanceSyncDone() {
            return base.Channel.IsLoadBalanceSyncDone();
        }
    }
}
