namespace Jallavik.Sync.Communication.SyncSearchServiceReference {
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://jallavik.com/searchservice", ConfigurationName="SyncSearchServiceReference.ISearchService")]
    public interface ISearchService {
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/searchservice/ISearchService/ReIndexSearchDocuments", ReplyAction="http://jallavik.com/searchservice/ISearchService/ReIndexSearchDocumentsResponse")]
        void ReIndexSearchDocuments(Jallavik.FileSync.Common.BasicSyncProfile syncParams);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/searchservice/ISearchService/ReIndexAllDocs", ReplyAction="http://jallavik.com/searchservice/ISearchService/ReIndexAllDocsResponse")]
        void ReIndexAllDocs(Jallavik.FileSync.Common.BasicSyncProfile syncParams);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/searchservice/ISearchService/IsLoadBalanceSyncDone", ReplyAction="http://jallavik.com/searchservice/ISearchService/IsLoadBalanceSyncDoneResponse")]
        bool IsLoadBalanceSyncDone();
    }
}
