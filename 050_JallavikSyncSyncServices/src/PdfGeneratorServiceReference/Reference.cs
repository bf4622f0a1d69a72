namespace Jallavik.Sync.SyncServices.PdfGeneratorServiceReference {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="CreatePdfFile", WrapperNamespace="http://jallavik.com/pdfgenservices/", IsWrapped=true)]
    public partial class CreatePdfFileRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://jallavik.com/services", Order=0)]
        public Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.GetFileRequestStreaming getFileRequestStreaming;
        
        public CreatePdfFileRequest() {
        }
        
		public CreatePdfFileRequest(Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.GetFileRequestStreaming getFileRequestStreaming) {
			this.getFileRequestStreaming = getFileRequestStreaming;
		}
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="CreatePdfFileResponse", WrapperNamespace="http://jallavik.com/pdfgenservices/", IsWrapped=true)]
    public partial class CreatePdfFileResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://jallavik.com/pdfgenservices/", Order=0)]
        public bool CreatePdfFileResult;
        
        public CreatePdfFileResponse() {
        }
        
		public CreatePdfFileResponse(bool CreatePdfFileResult) {
			this.CreatePdfFileResult = CreatePdfFileResult;
		}
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RetrievePdfFileRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Name="RetrievePdfFile", Namespace="http://jallavik.com/pdfgenservices/", Order=0)]
        public Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.RetrievePdfFileRequestBody Body;
        
        public RetrievePdfFileRequest() {
        }
        
		public RetrievePdfFileRequest(Jallavik.Sync.SyncServices.PdfGeneratorServiceReference.RetrievePdfFileRequestBody Body) {
			this.Body = Body;
		}
    }
}
namespace Jallavik.Sync.SyncServices.PdfGeneratorServiceReference {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="GetFileRequestStreaming", Namespace="http://jallavik.com/services")]
    [System.SerializableAttribute()]
    public partial class GetFileRequestStreaming : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string assetFileNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string assetIDField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string clientIDField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private byte[] fileDataField;
        
        private int fileOffsetField;
        
        private int bytesReadField;
        
        private bool isLastChunkField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string assetFileName {
            get {
                return this.assetFileNameField;
            }
            set {
                if ((object.ReferenceEquals(this.assetFileNameField, value) != true)) {
                    this.assetFileNameField = value;
                    this.RaisePropertyChanged("assetFileName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string assetID {
            get {
                return this.assetIDField;
            }
            set {
                if ((object.ReferenceEquals(this.assetIDField, value) != true)) {
                    this.assetIDField = value;
                    this.RaisePropertyChanged("assetID");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string clientID {
            get {
                return this.clientIDField;
            }
            set {
                if ((object.ReferenceEquals(this.clientIDField, value) != true)) {
                    this.clientIDField = value;
                    this.RaisePropertyChanged("clientID");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public byte[] fileData {
            get {
                return this.fileDataField;
            }
            set {
                if ((object.ReferenceEquals(this.fileDataField, value) != true)) {
                    this.fileDataField = value;
                    this.RaisePropertyChanged("fileData");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int fileOffset {
            get {
                return this.fileOffsetField;
            }
            set {
                if ((this.fileOffsetField.Equals(value) != true)) {
                    this.fileOffsetField = value;
                    this.RaisePropertyChanged("fileOffset");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=5)]
        public int bytesRead {
            get {
                return this.bytesReadField;
            }
            set {
                if ((this.bytesReadField.Equals(value) != true)) {
                    this.bytesReadField = value;
                    this.RaisePropertyChanged("bytesRead");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=6)]
        public bool isLastChunk {
            get {
                return this.isLastChunkField;
            }
            set {
                if ((this.isLastChunkField.Equals(value) != true)) {
                    this.isLastChunkField = value;
                    this.RaisePropertyChanged("isLastChunk");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="DocumentData", Namespace="http://jallavik.com/pdfgenservices/")]
    [System.SerializableAttribute()]
    public partial class DocumentData : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FileNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string IDField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ClientIDField;
        
        private PdfGenStatus PdfCreationStatusField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string FileName {
            get {
                return this.FileNameField;
            }
            set {
                if ((object.ReferenceEquals(this.FileNameField, value) != true)) {
                    this.FileNameField = value;
                    this.RaisePropertyChanged("FileName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string ID {
            get {
                return this.IDField;
            }
            set {
                if ((object.ReferenceEquals(this.IDField, value) != true)) {
                    this.IDField = value;
                    this.RaisePropertyChanged("ID");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string ClientID {
            get {
                return this.ClientIDField;
            }
            set {
                if ((object.ReferenceEquals(this.ClientIDField, value) != true)) {
                    this.ClientIDField = value;
                    this.RaisePropertyChanged("ClientID");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=3)]
        public PdfGenStatus PdfCreationStatus {
            get {
                return this.PdfCreationStatusField;
            }
            set {
                if ((this.PdfCreationStatusField.Equals(value) != true)) {
                    this.PdfCreationStatusField = value;
                    this.RaisePropertyChanged("PdfCreationStatus");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="GetFileResponseStreaming", Namespace="http://jallavik.com/services")]
    [System.SerializableAttribute()]
    public partial class GetFileResponseStreaming : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string assetFileNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string assetIDField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string clientIDField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private byte[] fileDataField;
        
        private int fileOffsetField;
        
        private int bytesReadField;
        
        private bool isLastChunkField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string assetFileName {
            get {
                return this.assetFileNameField;
            }
            set {
                if ((object.ReferenceEquals(this.assetFileNameField, value) != true)) {
                    this.assetFileNameField = value;
                    this.RaisePropertyChanged("assetFileName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string assetID {
            get {
                return this.assetIDField;
            }
            set {
                if ((object.ReferenceEquals(this.assetIDField, value) != true)) {
                    this.assetIDField = value;
                    this.RaisePropertyChanged("assetID");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public string clientID {
            get {
                return this.clientIDField;
            }
            set {
                if ((object.ReferenceEquals(this.clientIDField, value) != true)) {
                    this.clientIDField = value;
                    this.RaisePropertyChanged("clientID");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false)]
        public byte[] fileData {
            get {
                return this.fileDataField;
            }
            set {
                if ((object.ReferenceEquals(this.fileDataField, value) != true)) {
                    this.fileDataField = value;
                    this.RaisePropertyChanged("fileData");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public int fileOffset {
            get {
                return this.fileOffsetField;
            }
            set {
                if ((this.fileOffsetField.Equals(value) != true)) {
                    this.fileOffsetField = value;
                    this.RaisePropertyChanged("fileOffset");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=5)]
        public int bytesRead {
            get {
                return this.bytesReadField;
            }
            set {
                if ((this.bytesReadField.Equals(value) != true)) {
                    this.bytesReadField = value;
                    this.RaisePropertyChanged("bytesRead");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=6)]
        public bool isLastChunk {
            get {
                return this.isLastChunkField;
            }
            set {
                if ((this.isLastChunkField.Equals(value) != true)) {
                    this.isLastChunkField = value;
                    this.RaisePropertyChanged("isLastChunk");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
