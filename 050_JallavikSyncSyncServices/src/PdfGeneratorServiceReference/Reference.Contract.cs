#pragma warning disable 1591

namespace Jallavik.Sync.SyncServices.PdfGeneratorServiceReference {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="PdfGenStatus", Namespace="http://jallavik.com/pdfgenservices/")]
    public enum PdfGenStatus {
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        notStarted = 0,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        failedOpen = 1,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        opened = 2,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        failedCreation = 3,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        failedUpload = 4,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        pdfCreated = 5,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://jallavik.com/pdfgenservices/", ConfigurationName="PdfGeneratorServiceReference.PdfGeneratorServiceSoap")]
    public interface PdfGeneratorServiceSoap {
        
        // CODEGEN: Generating message contract since the operation CreatePdfFile is neither RPC nor document wrapped.
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/pdfgenservices/CreatePdfFile", ReplyAction="*")]
        Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.CreatePdfFileResponse CreatePdfFile(Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.CreatePdfFileRequest request);
        
        // CODEGEN: Generating message contract since the operation RetrievePdfFile is neither RPC nor document wrapped.
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/pdfgenservices/RetrievePdfFile", ReplyAction="*")]
        Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.RetrievePdfFileResponse RetrievePdfFile(Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.RetrievePdfFileRequest request);
        
        // CODEGEN: Generating message contract since the operation DeletePdfFile is neither RPC nor document wrapped.
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/pdfgenservices/DeletePdfFile", ReplyAction="*")]
        Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.DeletePdfFileResponse DeletePdfFile(Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.DeletePdfFileRequest request);
        
        // CODEGEN: Generating message contract since the operation DocumentsReadyForClient is neither RPC nor document wrapped.
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/pdfgenservices/DocumentsReadyForClient", ReplyAction="*")]
        Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.DocumentsReadyForClientResponse DocumentsReadyForClient(Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.DocumentsReadyForClientRequest request);
        
        // CODEGEN: Generating message contract since the operation GetFileSize is neither RPC nor document wrapped.
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/pdfgenservices/GetFileSize", ReplyAction="*")]
        Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.GetFileSizeResponse GetFileSize(Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.GetFileSizeRequest request);
        
        // CODEGEN: Generating message contract since the operation CheckFileHash is neither RPC nor document wrapped.
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/pdfgenservices/CheckFileHash", ReplyAction="*")]
        Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.CheckFileHashResponse CheckFileHash(Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.CheckFileHashRequest request);
        
        /// <remarks/>
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/pdfgenservices/Ping", ReplyAction="*")]
        void Ping();
    }
}
#pragma warning restore 1591
