#pragma warning disable 1591

namespace Jallavik.DbSync.Framework.ContentWebService {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class ContentStateData : ContentData {
        
        private string currentTitleField;
        
        private string currentDisplayEndDateField;
        
        private string currentEndDateField;
        
        private string currentEditorFirstNameField;
        
        private string currentEditorLastNameField;
        
        private string previousStatusField;
        
        private long currentFolderIdField;
        
        private string currentGoLiveField;
        
        private string currentDisplayGoLiveField;
        
        private string currentLastEditDateField;
        
        private string currentDisplayLastEditDateField;
        
        private bool currentMetaCompleteField;
        
        private long currentUserIdField;
        
        private string currentCommentField;
        
        private bool isFolderPrivateField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string CurrentTitle {
            get {
                return this.currentTitleField;
            }
            set {
                this.currentTitleField = value;
                this.RaisePropertyChanged("CurrentTitle");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string CurrentDisplayEndDate {
            get {
                return this.currentDisplayEndDateField;
            }
            set {
                this.currentDisplayEndDateField = value;
                this.RaisePropertyChanged("CurrentDisplayEndDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string CurrentEndDate {
            get {
                return this.currentEndDateField;
            }
            set {
                this.currentEndDateField = value;
                this.RaisePropertyChanged("CurrentEndDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string CurrentEditorFirstName {
            get {
                return this.currentEditorFirstNameField;
            }
            set {
                this.currentEditorFirstNameField = value;
                this.RaisePropertyChanged("CurrentEditorFirstName");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string CurrentEditorLastName {
            get {
                return this.currentEditorLastNameField;
            }
            set {
                this.currentEditorLastNameField = value;
                this.RaisePropertyChanged("CurrentEditorLastName");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string PreviousStatus {
            get {
                return this.previousStatusField;
            }
            set {
                this.previousStatusField = value;
                this.RaisePropertyChanged("PreviousStatus");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public long CurrentFolderId {
            get {
                return this.currentFolderIdField;
            }
            set {
                this.currentFolderIdField = value;
                this.RaisePropertyChanged("CurrentFolderId");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public string CurrentGoLive {
            get {
                return this.currentGoLiveField;
            }
            set {
                this.currentGoLiveField = value;
                this.RaisePropertyChanged("CurrentGoLive");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public string CurrentDisplayGoLive {
            get {
                return this.currentDisplayGoLiveField;
            }
            set {
                this.currentDisplayGoLiveField = value;
                this.RaisePropertyChanged("CurrentDisplayGoLive");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public string CurrentLastEditDate {
            get {
                return this.currentLastEditDateField;
            }
            set {
                this.currentLastEditDateField = value;
                this.RaisePropertyChanged("CurrentLastEditDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public string CurrentDisplayLastEditDate {
            get {
                return this.currentDisplayLastEditDateField;
            }
            set {
                this.currentDisplayLastEditDateField = value;
                this.RaisePropertyChanged("CurrentDisplayLastEditDate");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public bool CurrentMetaComplete {
            get {
                return this.currentMetaCompleteField;
            }
            set {
                this.currentMetaCompleteField = value;
                this.RaisePropertyChanged("CurrentMetaComplete");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public long CurrentUserId {
            get {
                return this.currentUserIdField;
            }
            set {
                this.currentUserIdField = value;
                this.RaisePropertyChanged("CurrentUserId");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
        public string CurrentComment {
            get {
                return this.currentCommentField;
            }
            set {
                this.currentCommentField = value;
                this.RaisePropertyChanged("CurrentComment");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=14)]
        public bool IsFolderPrivate {
            get {
                return this.isFolderPrivateField;
            }
            set {
                this.isFolderPrivateField = value;
                this.RaisePropertyChanged("IsFolderPrivate");
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class ContentEditData : ContentData {
        
        private int noOfSavesField;
        
        private int maxContentSizeField;
        
        private int maxSummarySizeField;
        
        private string currentStatusField;
        
        private bool lockedContentLinkField;
        
        private bool fileChangedField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public int NoOfSaves {
            get {
                return this.noOfSavesField;
            }
            set {
                this.noOfSavesField = value;
                this.RaisePropertyChanged("NoOfSaves");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public int MaxContentSize {
            get {
                return this.maxContentSizeField;
            }
            set {
                this.maxContentSizeField = value;
                this.RaisePropertyChanged("MaxContentSize");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public int MaxSummarySize {
            get {
                return this.maxSummarySizeField;
            }
            set {
                this.maxSummarySizeField = value;
                this.RaisePropertyChanged("MaxSummarySize");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string CurrentStatus {
            get {
                return this.currentStatusField;
            }
            set {
                this.currentStatusField = value;
                this.RaisePropertyChanged("CurrentStatus");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public bool LockedContentLink {
            get {
                return this.lockedContentLinkField;
            }
            set {
                this.lockedContentLinkField = value;
                this.RaisePropertyChanged("LockedContentLink");
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public bool FileChanged {
            get {
                return this.fileChangedField;
            }
            set {
                this.fileChangedField = value;
                this.RaisePropertyChanged("FileChanged");
            }
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public partial class RequestInfoParameters : object, System.ComponentModel.INotifyPropertyChanged {
        
        private int contentLanguageField;
        
        private System.Xml.XmlAttribute[] anyAttrField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public int ContentLanguage {
            get {
                return this.contentLanguageField;
            }
            set {
                this.contentLanguageField = value;
                this.RaisePropertyChanged("ContentLanguage");
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAnyAttributeAttribute()]
        public System.Xml.XmlAttribute[] AnyAttr {
            get {
                return this.anyAttrField;
            }
            set {
                this.anyAttrField = value;
                this.RaisePropertyChanged("AnyAttr");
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="CheckOutContent", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class CheckOutContentRequest {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long ContentID;
        
        public CheckOutContentRequest() {
        }
        
        public CheckOutContentRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID) {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(WrapperName="CheckOutContentResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class CheckOutContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public bool CheckOutContentResult;
        
        public CheckOutContentResponse() {
        }
        
        public CheckOutContentResponse(bool CheckOutContentResult) {
            this.CheckOutContentResult = CheckOutContentResult;
        }
    }
}
