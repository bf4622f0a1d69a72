namespace Jallavik.Sync.SyncServices.localhost {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetCollectionResponse", WrapperNamespace="http://www.jallavik.com/cms/WebService/ContentWS", IsWrapped=true)]
    public class GetCollectionResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS", Order=0)]
        public CollectionItemsResult GetCollectionResult;
        
        public GetCollectionResponse() {
        }
        
        public GetCollectionResponse(CollectionItemsResult GetCollectionResult) {
            this.GetCollectionResult = GetCollectionResult;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetContentBlock", WrapperNamespace="http://www.jallavik.com/cms/WebService/ContentWS", IsWrapped=true)]
    public class GetContentBlockRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS", Order=0)]
        public long ContentId;
        
        public GetContentBlockRequest() {
        }
        
        public GetContentBlockRequest(long ContentId) {
            this.ContentId = ContentId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetContentBlockResponse", WrapperNamespace="http://www.jallavik.com/cms/WebService/ContentWS", IsWrapped=true)]
    public class GetContentBlockResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS", Order=0)]
        public ShowContentResult GetContentBlockResult;
        
        public GetContentBlockResponse() {
        }
        
        public GetContentBlockResponse(ShowContentResult GetContentBlockResult) {
            this.GetContentBlockResult = GetContentBlockResult;
        }
    }
}
