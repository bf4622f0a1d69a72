namespace Jallavik.Sync.SyncServices.PdfGeneratorServiceReference {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://jallavik.com/pdfgenservices/")]
    public class RetrievePdfFileRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public DocumentData data;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public int Offset;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public int BufferSize;
        
        public RetrievePdfFileRequestBody() {
        }
        
        public RetrievePdfFileRequestBody(DocumentData data, int Offset, int BufferSize) {
            this.data = data;
            this.Offset = Offset;
            this.BufferSize = BufferSize;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://jallavik.com/pdfgenservices/")]
    public class DeletePdfFileRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string documentId;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public DocumentData data;
        
        public DeletePdfFileRequestBody() {
        }
        
        public DeletePdfFileRequestBody(string documentId, DocumentData data) {
            this.documentId = documentId;
            this.data = data;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class PdfGeneratorServiceSoapClient : System.ServiceModel.ClientBase<PdfGeneratorServiceSoap>, PdfGeneratorServiceSoap {

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfGeneratorServiceSoapClient"/> class.
        /// </summary>
        public PdfGeneratorServiceSoapClient() {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfGeneratorServiceSoapClient"/> class.
        /// </summary>
        /// <param name="endpointConfigurationName">Name of the endpoint configuration.</param>
        public PdfGeneratorServiceSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfGeneratorServiceSoapClient"/> class.
        /// </summary>
        /// <param name="endpointConfigurationName">Name of the endpoint configuration.</param>
        /// <param name="remoteAddress">The remote address.</param>
        public PdfGeneratorServiceSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfGeneratorServiceSoapClient"/> class.
        /// </summary>
        /// <param name="endpointConfigurationName">Name of the endpoint configuration.</param>
        /// <param name="remoteAddress">The remote address.</param>
        public PdfGeneratorServiceSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PdfGeneratorServiceSoapClient"/> class.
        /// </summary>
        /// <param name="binding">The binding.</param>
        /// <param name="remoteAddress">The remote address.</param>
        public PdfGeneratorServiceSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        #endregion Constructors

        #region Methods
        #region PdfGeneratorServiceSoapClient Methods

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CreatePdfFileResponse PdfGeneratorServiceSoap.CreatePdfFile(CreatePdfFileRequest request) {
            return base.Channel.CreatePdfFile(request);
        }

        /// <summary>
        /// Creates the Pdf File
        /// </summary>
        /// <param name="getFileRequestStreaming">The file content to convert to PDF</param>
        public bool CreatePdfFile(GetFileRequestStreaming getFileRequestStreaming) {
            CreatePdfFileRequest inValue = new CreatePdfFileRequest();
            inValue.getFileRequestStreaming = getFileRequestStreaming;
            return ((PdfGeneratorServiceSoap)(this)).CreatePdfFile(inValue).CreatePdfFileResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RetrievePdfFileResponse PdfGeneratorServiceSoap.RetrievePdfFile(RetrievePdfFileRequest request) {
            return base.Channel.RetrievePdfFile(request);
        }

        /// <summary>
        /// Retrieve PDF file
        /// </summary>
        public GetFileResponseStreaming RetrievePdfFile(DocumentData data, int Offset, int BufferSize) {
            RetrievePdfFileRequest inValue = new RetrievePdfFileRequest();
            inValue.Body = new RetrievePdfFileRequestBody();
            inValue.Body.data = data;
            inValue.Body.Offset = Offset;
            inValue.Body.BufferSize = BufferSize;
            return ((PdfGeneratorServiceSoap)(this)).RetrievePdfFile(inValue).Body.getFileResponseStreaming;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeletePdfFileResponse PdfGeneratorServiceSoap.DeletePdfFile(DeletePdfFileRequest request) {
            return base.Channel.DeletePdfFile(request);
        }

        /// <summary>
        /// Delete the file
        /// </summary>
        public void DeletePdfFile(string documentId, DocumentData data) {
            DeletePdfFileRequest inValue = new DeletePdfFileRequest();
            inValue.Body = new DeletePdfFileRequestBody();
            inValue.Body.documentId = documentId;
            inValue.Body.data = data;
            ((PdfGeneratorServiceSoap)(this)).DeletePdfFile(inValue);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DocumentsReadyForClientResponse PdfGeneratorServiceSoap.DocumentsReadyForClient(DocumentsReadyForClientRequest request) {
            return base.Channel.DocumentsReadyForClient(request);
        }

        /// <summary>
        /// Get documents ready for client
        /// </summary>
        public DocumentData[] DocumentsReadyForClient(string clientID) {
            DocumentsReadyForClientRequest inValue = new DocumentsReadyForClientRequest();
            inValue.Body = new DocumentsReadyForClientRequestBody();
            inValue.Body.clientID = clientID;
            return ((PdfGeneratorServiceSoap)(this)).DocumentsReadyForClient(inValue).Body.DocumentsReadyForClientResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFileSizeResponse PdfGeneratorServiceSoap.GetFileSize(GetFileSizeRequest request) {
            return base.Channel.GetFileSize(request);
        }

        /// <summary>
        /// GetFileSize
        /// </summary>
        public long GetFileSize(DocumentData docData) {
            GetFileSizeRequest inValue = new GetFileSizeRequest();
            inValue.Body = new GetFileSizeRequestBody();
            inValue.Body.docData = docData;
            return ((PdfGeneratorServiceSoap)(this)).GetFileSize(inValue).Body.GetFileSizeResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CheckFileHashResponse PdfGeneratorServiceSoap.CheckFileHash(CheckFileHashRequest request) {
            return base.Channel.CheckFileHash(request);
        }

        /// <summary>
        /// Check the file hash value
        /// </summary>
        public string CheckFileHash(string FileName, bool isOutput) {
            CheckFileHashRequest inValue = new CheckFileHashRequest();
            inValue.Body = new CheckFileHashRequestBody();
            inValue.Body.FileName = FileName;
            inValue.Body.isOutput = isOutput;
            return ((PdfGeneratorServiceSoap)(this)).CheckFileHash(inValue).Body.CheckFileHashResult;
        }

        /// <summary>
        /// Service health check/ping
        /// </summary>
        public void Ping() {
            base.Channel.Ping();
        }
        #endregion PdfGeneratorServiceSoapClient Methods
        #endregion Methods
    }
}
