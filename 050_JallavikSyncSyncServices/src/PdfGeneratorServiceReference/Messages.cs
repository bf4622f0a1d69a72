namespace Jallavik.Sync.SyncServices.PdfGeneratorServiceReference {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RetrievePdfFileResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Name="RetrievePdfFileResponse", Namespace="http://jallavik.com/pdfgenservices/", Order=0)]
        public RetrievePdfFileResponseBody Body;
        
        public RetrievePdfFileResponse() {
        }
        
        public RetrievePdfFileResponse(RetrievePdfFileResponseBody Body) {
            this.Body = Body;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://jallavik.com/pdfgenservices/")]
    public partial class RetrievePdfFileResponseBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public GetFileResponseStreaming getFileResponseStreaming;
        
        public RetrievePdfFileResponseBody() {
        }
        
        public RetrievePdfFileResponseBody(GetFileResponseStreaming getFileResponseStreaming) {
            this.getFileResponseStreaming = getFileResponseStreaming;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeletePdfFileRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Name="DeletePdfFile", Namespace="http://jallavik.com/pdfgenservices/", Order=0)]
        public DeletePdfFileRequestBody Body;
        
        public DeletePdfFileRequest() {
        }
        
        public DeletePdfFileRequest(DeletePdfFileRequestBody Body) {
            this.Body = Body;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeletePdfFileResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Name="DeletePdfFileResponse", Namespace="http://jallavik.com/pdfgenservices/", Order=0)]
        public DeletePdfFileResponseBody Body;
        
        public DeletePdfFileResponse() {
        }
        
        public DeletePdfFileResponse(DeletePdfFileResponseBody Body) {
            this.Body = Body;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://jallavik.com/pdfgenservices/")]
    public partial class DeletePdfFileResponseBody {
        
        public DeletePdfFileResponseBody() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DocumentsReadyForClientRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Name="DocumentsReadyForClient", Namespace="http://jallavik.com/pdfgenservices/", Order=0)]
        public DocumentsReadyForClientRequestBody Body;
        
        public DocumentsReadyForClientRequest() {
        }
        
        public DocumentsReadyForClientRequest(DocumentsReadyForClientRequestBody Body) {
            this.Body = Body;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://jallavik.com/pdfgenservices/")]
    public partial class DocumentsReadyForClientRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string clientID;
        
        public DocumentsReadyForClientRequestBody() {
        }
        
        public DocumentsReadyForClientRequestBody(string clientID) {
            this.clientID = clientID;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DocumentsReadyForClientResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Name="DocumentsReadyForClientResponse", Namespace="http://jallavik.com/pdfgenservices/", Order=0)]
        public DocumentsReadyForClientResponseBody Body;
        
        public DocumentsReadyForClientResponse() {
        }
        
        public DocumentsReadyForClientResponse(DocumentsReadyForClientResponseBody Body) {
            this.Body = Body;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://jallavik.com/pdfgenservices/")]
    public partial class DocumentsReadyForClientResponseBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public DocumentData[] DocumentsReadyForClientResult;
        
        public DocumentsReadyForClientResponseBody() {
        }
        
        public DocumentsReadyForClientResponseBody(DocumentData[] DocumentsReadyForClientResult) {
            this.DocumentsReadyForClientResult = DocumentsReadyForClientResult;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFileSizeRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Name="GetFileSize", Namespace="http://jallavik.com/pdfgenservices/", Order=0)]
        public GetFileSizeRequestBody Body;
        
        public GetFileSizeRequest() {
        }
        
        public GetFileSizeRequest(GetFileSizeRequestBody Body) {
            this.Body = Body;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://jallavik.com/pdfgenservices/")]
    public partial class GetFileSizeRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public DocumentData docData;
        
        public GetFileSizeRequestBody() {
        }
        
        public GetFileSizeRequestBody(DocumentData docData) {
            this.docData = docData;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFileSizeResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Name="GetFileSizeResponse", Namespace="http://jallavik.com/pdfgenservices/", Order=0)]
        public GetFileSizeResponseBody Body;
        
        public GetFileSizeResponse() {
        }
        
        public GetFileSizeResponse(GetFileSizeResponseBody Body) {
            this.Body = Body;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://jallavik.com/pdfgenservices/")]
    public partial class GetFileSizeResponseBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=0)]
        public long GetFileSizeResult;
        
        public GetFileSizeResponseBody() {
        }
        
        public GetFileSizeResponseBody(long GetFileSizeResult) {
            this.GetFileSizeResult = GetFileSizeResult;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CheckFileHashRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Name="CheckFileHash", Namespace="http://jallavik.com/pdfgenservices/", Order=0)]
        public CheckFileHashRequestBody Body;
        
        public CheckFileHashRequest() {
        }
        
        public CheckFileHashRequest(CheckFileHashRequestBody Body) {
            this.Body = Body;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://jallavik.com/pdfgenservices/")]
    public partial class CheckFileHashRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string FileName;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public bool isOutput;
        
        public CheckFileHashRequestBody() {
        }
        
        public CheckFileHashRequestBody(string FileName, bool isOutput) {
            this.FileName = FileName;
            this.isOutput = isOutput;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CheckFileHashResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Name="CheckFileHashResponse", Namespace="http://jallavik.com/pdfgenservices/", Order=0)]
        public CheckFileHashResponseBody Body;
        
        public CheckFileHashResponse() {
        }
        
        public CheckFileHashResponse(CheckFileHashResponseBody Body) {
            this.Body = Body;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://jallavik.com/pdfgenservices/")]
    public partial class CheckFileHashResponseBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string CheckFileHashResult;
        
        public CheckFileHashResponseBody() {
        }
        
        public CheckFileHashResponseBody(string CheckFileHashResult) {
            this.CheckFileHashResult = CheckFileHashResult;
        }
    }
}
