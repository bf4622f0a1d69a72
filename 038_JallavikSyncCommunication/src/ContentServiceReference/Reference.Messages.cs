//------------------------------------------------------------------------------
// The message, result and data classes of the content service reference, completed the way
// the service reference generator writes them (the generated files lacked them).
//------------------------------------------------------------------------------

#pragma warning disable 1591

namespace Jallavik.Sync.Communication.ContentServiceReference {
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class AddContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public AddContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class AddContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public AddContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class AddContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public AddContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class AddContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string title;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string comment;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string html;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=3)]
        public string summary;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=4)]
        public string FolderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=5)]
        public string ContentID;
        
        public AddContentRequest() {
        }
        
        public AddContentRequest(string title, string comment, string html, string summary, string FolderId, string ContentID) {
            this.title = title;
            this.comment = comment;
            this.html = html;
            this.summary = summary;
            this.FolderId = FolderId;
            this.ContentID = ContentID;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class AddContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string title;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string comment;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string html;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=3)]
        public string summary;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=4)]
        public string FolderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=5)]
        public string ContentID;
        
        public AddContentRequest1() {
        }
        
        public AddContentRequest1(string title, string comment, string html, string summary, string FolderId, string ContentID) {
            this.title = title;
            this.comment = comment;
            this.html = html;
            this.summary = summary;
            this.FolderId = FolderId;
            this.ContentID = ContentID;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class AddContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public AddContentResponse() {
        }
        
        public AddContentResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class AddContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public AddContentResponse1() {
        }
        
        public AddContentResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class ApproveContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public ApproveContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class ApproveContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public ApproveContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class ApproveContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public ApproveContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class ApproveContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public ApproveContentRequest() {
        }
        
        public ApproveContentRequest(string Id, string language) {
            this.Id = Id;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class ApproveContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public ApproveContentRequest1() {
        }
        
        public ApproveContentRequest1(string Id, string language) {
            this.Id = Id;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class ApproveContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public ApproveContentResponse() {
        }
        
        public ApproveContentResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class ApproveContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public ApproveContentResponse1() {
        }
        
        public ApproveContentResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class BaseDataOfContentBaseData {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class BaseDataOfContentMetaData {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class BaseDataOfFolderData {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class BaseDataOfPermissionData {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class BaseDataOfTemplateData {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class CanAddToFolderCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public CanAddToFolderCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class CanAddToFolderCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public CanAddToFolderCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class CanAddToFolderCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public CanAddToFolderCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CanAddToFolderRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        public CanAddToFolderRequest() {
        }
        
        public CanAddToFolderRequest(string folderId) {
            this.folderId = folderId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CanAddToFolderResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public CanAddToFolderResponse() {
        }
        
        public CanAddToFolderResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class CheckContentOutCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public CheckContentOutCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class CheckContentOutCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public CheckContentOutCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class CheckContentOutCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public CheckContentOutCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CheckContentOutRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public CheckContentOutRequest() {
        }
        
        public CheckContentOutRequest(string Id, string language) {
            this.Id = Id;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CheckContentOutResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public CheckContentOutResponse() {
        }
        
        public CheckContentOutResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CheckContentOutResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public CheckContentOutResponse1() {
        }
        
        public CheckContentOutResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class ChildContentReturn {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class ContentData {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class ContentReturn {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class CopyContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public CopyContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ContentData Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ContentData)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class CopyContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public CopyContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class CopyContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public CopyContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ContentServiceReference.ContentData Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ContentServiceReference.ContentData)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CopyContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string Folder;
        
        public CopyContentRequest() {
        }
        
        public CopyContentRequest(string Id, string Folder) {
            this.Id = Id;
            this.Folder = Folder;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CopyContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public Jallavik.Sync.Communication.ContentServiceReference.ContentData ContentData;
        
        public CopyContentResponse() {
        }
        
        public CopyContentResponse(Jallavik.Sync.Communication.ContentServiceReference.ContentData ContentData) {
            this.ContentData = ContentData;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CopyContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ContentServiceReference.ContentData ContentData;
        
        public CopyContentResponse1() {
        }
        
        public CopyContentResponse1(ContentServiceReference.ContentData ContentData) {
            this.ContentData = ContentData;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DeclineContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DeclineContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DeclineContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DeclineContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DeclineContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DeclineContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeclineContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public DeclineContentRequest() {
        }
        
        public DeclineContentRequest(string Id, string language) {
            this.Id = Id;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeclineContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public DeclineContentRequest1() {
        }
        
        public DeclineContentRequest1(string Id, string language) {
            this.Id = Id;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeclineContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public DeclineContentResponse() {
        }
        
        public DeclineContentResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeclineContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public DeclineContentResponse1() {
        }
        
        public DeclineContentResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DeleteContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DeleteContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DeleteContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DeleteContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DeleteContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DeleteContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeleteContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string fId;
        
        public DeleteContentRequest() {
        }
        
        public DeleteContentRequest(string Id, string fId) {
            this.Id = Id;
            this.fId = fId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeleteContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string fId;
        
        public DeleteContentRequest1() {
        }
        
        public DeleteContentRequest1(string Id, string fId) {
            this.Id = Id;
            this.fId = fId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeleteContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public DeleteContentResponse() {
        }
        
        public DeleteContentResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeleteContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public DeleteContentResponse1() {
        }
        
        public DeleteContentResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DeleteFolderCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DeleteFolderCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DeleteFolderCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DeleteFolderCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DeleteFolderCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DeleteFolderCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeleteFolderRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        public DeleteFolderRequest() {
        }
        
        public DeleteFolderRequest(string Id) {
            this.Id = Id;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeleteFolderRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        public DeleteFolderRequest1() {
        }
        
        public DeleteFolderRequest1(string Id) {
            this.Id = Id;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeleteFolderResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public DeleteFolderResponse() {
        }
        
        public DeleteFolderResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DeleteFolderResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public DeleteFolderResponse1() {
        }
        
        public DeleteFolderResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DoLoginCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DoLoginCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DoLoginCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DoLoginCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DoLoginCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DoLoginCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DoLoginForUploadCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DoLoginForUploadCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public LoginUpload Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((LoginUpload)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DoLoginForUploadCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DoLoginForUploadCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public LoginUpload Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((LoginUpload)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DoLoginForUploadCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DoLoginForUploadCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public LoginUpload Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((LoginUpload)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLoginForUploadRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string fileName;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string language;
        
        public DoLoginForUploadRequest() {
        }
        
        public DoLoginForUploadRequest(string fileName, string folderId, string language) {
            this.fileName = fileName;
            this.folderId = folderId;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLoginForUploadRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string fileName;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string language;
        
        public DoLoginForUploadRequest1() {
        }
        
        public DoLoginForUploadRequest1(string fileName, string folderId, string language) {
            this.fileName = fileName;
            this.folderId = folderId;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLoginForUploadResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public LoginUpload LoginUpload;
        
        public DoLoginForUploadResponse() {
        }
        
        public DoLoginForUploadResponse(LoginUpload LoginUpload) {
            this.LoginUpload = LoginUpload;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLoginForUploadResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public LoginUpload LoginUpload;
        
        public DoLoginForUploadResponse1() {
        }
        
        public DoLoginForUploadResponse1(LoginUpload LoginUpload) {
            this.LoginUpload = LoginUpload;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLoginRequest {
        
        public DoLoginRequest() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLoginRequest1 {
        
        public DoLoginRequest1() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLoginResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public DoLoginResponse() {
        }
        
        public DoLoginResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLoginResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public DoLoginResponse1() {
        }
        
        public DoLoginResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DoLogoutCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DoLogoutCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DoLogoutCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DoLogoutCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class DoLogoutCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DoLogoutCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLogoutRequest {
        
        public DoLogoutRequest() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLogoutRequest1 {
        
        public DoLogoutRequest1() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLogoutResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public DoLogoutResponse() {
        }
        
        public DoLogoutResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class DoLogoutResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public DoLogoutResponse1() {
        }
        
        public DoLogoutResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class FirePreSyncStrategiesRequest {
        
        public FirePreSyncStrategiesRequest() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class FirePreSyncStrategiesRequest1 {
        
        public FirePreSyncStrategiesRequest1() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class FirePreSyncStrategiesResponse {
        
        public FirePreSyncStrategiesResponse() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class FirePreSyncStrategiesResponse1 {
        
        public FirePreSyncStrategiesResponse1() {
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class FolderData {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class FolderReturn {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class ForumContentReturn {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetAllLanguagesCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetAllLanguagesCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public LanguageData[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((LanguageData[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetAllLanguagesCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetAllLanguagesCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public LanguageData[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((LanguageData[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetAllLanguagesCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetAllLanguagesCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public LanguageData[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((LanguageData[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetAllLanguagesRequest {
        
        public GetAllLanguagesRequest() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetAllLanguagesRequest1 {
        
        public GetAllLanguagesRequest1() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetAllLanguagesResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public LanguageData[] ArrayOfLanguageData;
        
        public GetAllLanguagesResponse() {
        }
        
        public GetAllLanguagesResponse(LanguageData[] ArrayOfLanguageData) {
            this.ArrayOfLanguageData = ArrayOfLanguageData;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetAllLanguagesResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public LanguageData[] ArrayOfLanguageData;
        
        public GetAllLanguagesResponse1() {
        }
        
        public GetAllLanguagesResponse1(LanguageData[] ArrayOfLanguageData) {
            this.ArrayOfLanguageData = ArrayOfLanguageData;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetChildContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetChildContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ChildContentReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ChildContentReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetChildContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetChildContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ChildContentReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ChildContentReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetChildContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetChildContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ChildContentReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ChildContentReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetChildContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string summary;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=3)]
        public string currentPage;
        
        public GetChildContentRequest() {
        }
        
        public GetChildContentRequest(string folderId, string language, string summary, string currentPage) {
            this.folderId = folderId;
            this.language = language;
            this.summary = summary;
            this.currentPage = currentPage;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetChildContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string summary;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=3)]
        public string currentPage;
        
        public GetChildContentRequest1() {
        }
        
        public GetChildContentRequest1(string folderId, string language, string summary, string currentPage) {
            this.folderId = folderId;
            this.language = language;
            this.summary = summary;
            this.currentPage = currentPage;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetChildContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ChildContentReturn[] ArrayOfChildContentReturn;
        
        public GetChildContentResponse() {
        }
        
        public GetChildContentResponse(ChildContentReturn[] ArrayOfChildContentReturn) {
            this.ArrayOfChildContentReturn = ArrayOfChildContentReturn;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetChildContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ChildContentReturn[] ArrayOfChildContentReturn;
        
        public GetChildContentResponse1() {
        }
        
        public GetChildContentResponse1(ChildContentReturn[] ArrayOfChildContentReturn) {
            this.ArrayOfChildContentReturn = ArrayOfChildContentReturn;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetChildFoldersCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetChildFoldersCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public FolderReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((FolderReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetChildFoldersCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetChildFoldersCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public FolderReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((FolderReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetChildFoldersCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetChildFoldersCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public FolderReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((FolderReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetChildFoldersRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        public GetChildFoldersRequest() {
        }
        
        public GetChildFoldersRequest(string folderId) {
            this.folderId = folderId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetChildFoldersRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        public GetChildFoldersRequest1() {
        }
        
        public GetChildFoldersRequest1(string folderId) {
            this.folderId = folderId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetChildFoldersResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public FolderReturn[] ArrayOfFolderReturn;
        
        public GetChildFoldersResponse() {
        }
        
        public GetChildFoldersResponse(FolderReturn[] ArrayOfFolderReturn) {
            this.ArrayOfFolderReturn = ArrayOfFolderReturn;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetChildFoldersResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public FolderReturn[] ArrayOfFolderReturn;
        
        public GetChildFoldersResponse1() {
        }
        
        public GetChildFoldersResponse1(FolderReturn[] ArrayOfFolderReturn) {
            this.ArrayOfFolderReturn = ArrayOfFolderReturn;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ContentReturn Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ContentReturn)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ContentReturn Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ContentReturn)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ContentReturn Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ContentReturn)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public GetContentRequest() {
        }
        
        public GetContentRequest(string id, string language) {
            this.id = id;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public GetContentRequest1() {
        }
        
        public GetContentRequest1(string id, string language) {
            this.id = id;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ContentReturn ContentReturn;
        
        public GetContentResponse() {
        }
        
        public GetContentResponse(ContentReturn ContentReturn) {
            this.ContentReturn = ContentReturn;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ContentReturn ContentReturn;
        
        public GetContentResponse1() {
        }
        
        public GetContentResponse1(ContentReturn ContentReturn) {
            this.ContentReturn = ContentReturn;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetFavoritesContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetFavoritesContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ChildContentReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ChildContentReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetFavoritesContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetFavoritesContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ChildContentReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ChildContentReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetFavoritesContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetFavoritesContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ChildContentReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ChildContentReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFavoritesContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string contentList;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string summary;
        
        public GetFavoritesContentRequest() {
        }
        
        public GetFavoritesContentRequest(string contentList, string language, string summary) {
            this.contentList = contentList;
            this.language = language;
            this.summary = summary;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFavoritesContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string contentList;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string summary;
        
        public GetFavoritesContentRequest1() {
        }
        
        public GetFavoritesContentRequest1(string contentList, string language, string summary) {
            this.contentList = contentList;
            this.language = language;
            this.summary = summary;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFavoritesContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ChildContentReturn[] ArrayOfChildContentReturn;
        
        public GetFavoritesContentResponse() {
        }
        
        public GetFavoritesContentResponse(ChildContentReturn[] ArrayOfChildContentReturn) {
            this.ArrayOfChildContentReturn = ArrayOfChildContentReturn;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFavoritesContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ChildContentReturn[] ArrayOfChildContentReturn;
        
        public GetFavoritesContentResponse1() {
        }
        
        public GetFavoritesContentResponse1(ChildContentReturn[] ArrayOfChildContentReturn) {
            this.ArrayOfChildContentReturn = ArrayOfChildContentReturn;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetFavoritesFolderCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetFavoritesFolderCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public FolderData[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((FolderData[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetFavoritesFolderCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetFavoritesFolderCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public FolderData[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((FolderData[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetFavoritesFolderCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetFavoritesFolderCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public FolderData[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((FolderData[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFavoritesFolderRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderList;
        
        public GetFavoritesFolderRequest() {
        }
        
        public GetFavoritesFolderRequest(string folderList) {
            this.folderList = folderList;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFavoritesFolderRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderList;
        
        public GetFavoritesFolderRequest1() {
        }
        
        public GetFavoritesFolderRequest1(string folderList) {
            this.folderList = folderList;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFavoritesFolderResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public FolderData[] ArrayOfFolderData;
        
        public GetFavoritesFolderResponse() {
        }
        
        public GetFavoritesFolderResponse(FolderData[] ArrayOfFolderData) {
            this.ArrayOfFolderData = ArrayOfFolderData;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFavoritesFolderResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public FolderData[] ArrayOfFolderData;
        
        public GetFavoritesFolderResponse1() {
        }
        
        public GetFavoritesFolderResponse1(FolderData[] ArrayOfFolderData) {
            this.ArrayOfFolderData = ArrayOfFolderData;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetFolderCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetFolderCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public FolderReturn Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((FolderReturn)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetFolderCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetFolderCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public FolderReturn Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((FolderReturn)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetFolderCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetFolderCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public FolderReturn Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((FolderReturn)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFolderRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string root;
        
        public GetFolderRequest() {
        }
        
        public GetFolderRequest(string id, string root) {
            this.id = id;
            this.root = root;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFolderRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string root;
        
        public GetFolderRequest1() {
        }
        
        public GetFolderRequest1(string id, string root) {
            this.id = id;
            this.root = root;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFolderResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public FolderReturn FolderReturn;
        
        public GetFolderResponse() {
        }
        
        public GetFolderResponse(FolderReturn FolderReturn) {
            this.FolderReturn = FolderReturn;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetFolderResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public FolderReturn FolderReturn;
        
        public GetFolderResponse1() {
        }
        
        public GetFolderResponse1(FolderReturn FolderReturn) {
            this.FolderReturn = FolderReturn;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetForumChildContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetForumChildContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ForumContentReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ForumContentReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetForumChildContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetForumChildContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ForumContentReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ForumContentReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class GetForumChildContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public GetForumChildContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ForumContentReturn[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ForumContentReturn[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetForumChildContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string type;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=3)]
        public string currentPage;
        
        public GetForumChildContentRequest() {
        }
        
        public GetForumChildContentRequest(string folderId, string language, string type, string currentPage) {
            this.folderId = folderId;
            this.language = language;
            this.type = type;
            this.currentPage = currentPage;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetForumChildContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string type;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=3)]
        public string currentPage;
        
        public GetForumChildContentRequest1() {
        }
        
        public GetForumChildContentRequest1(string folderId, string language, string type, string currentPage) {
            this.folderId = folderId;
            this.language = language;
            this.type = type;
            this.currentPage = currentPage;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetForumChildContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ForumContentReturn[] ArrayOfForumContentReturn;
        
        public GetForumChildContentResponse() {
        }
        
        public GetForumChildContentResponse(ForumContentReturn[] ArrayOfForumContentReturn) {
            this.ArrayOfForumContentReturn = ArrayOfForumContentReturn;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetForumChildContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ForumContentReturn[] ArrayOfForumContentReturn;
        
        public GetForumChildContentResponse1() {
        }
        
        public GetForumChildContentResponse1(ForumContentReturn[] ArrayOfForumContentReturn) {
            this.ArrayOfForumContentReturn = ArrayOfForumContentReturn;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class HIS {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class IsContentCheckedOutCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public IsContentCheckedOutCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class IsContentCheckedOutCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public IsContentCheckedOutCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class IsContentCheckedOutCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public IsContentCheckedOutCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class IsContentCheckedOutRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        public IsContentCheckedOutRequest() {
        }
        
        public IsContentCheckedOutRequest(string Id) {
            this.Id = Id;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class IsContentCheckedOutRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        public IsContentCheckedOutRequest1() {
        }
        
        public IsContentCheckedOutRequest1(string Id) {
            this.Id = Id;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class IsContentCheckedOutResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public IsContentCheckedOutResponse() {
        }
        
        public IsContentCheckedOutResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class IsContentCheckedOutResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public IsContentCheckedOutResponse1() {
        }
        
        public IsContentCheckedOutResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class LD {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class LanguageData {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class LoginUpload {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class MoveContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public MoveContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ContentData Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ContentData)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class MoveContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public MoveContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class MoveContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public MoveContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ContentServiceReference.ContentData Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ContentServiceReference.ContentData)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class MoveContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string Folder;
        
        public MoveContentRequest() {
        }
        
        public MoveContentRequest(string Id, string Folder) {
            this.Id = Id;
            this.Folder = Folder;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class MoveContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string Folder;
        
        public MoveContentRequest1() {
        }
        
        public MoveContentRequest1(string Id, string Folder) {
            this.Id = Id;
            this.Folder = Folder;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class MoveContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public Jallavik.Sync.Communication.ContentServiceReference.ContentData ContentData;
        
        public MoveContentResponse() {
        }
        
        public MoveContentResponse(Jallavik.Sync.Communication.ContentServiceReference.ContentData ContentData) {
            this.ContentData = ContentData;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class MoveContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ContentServiceReference.ContentData ContentData;
        
        public MoveContentResponse1() {
        }
        
        public MoveContentResponse1(ContentServiceReference.ContentData ContentData) {
            this.ContentData = ContentData;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class ODR {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class OFD {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public partial class OFR {
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class PublishContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public PublishContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class PublishContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public PublishContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class PublishContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public PublishContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class PublishContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string FolderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string language;
        
        public PublishContentRequest() {
        }
        
        public PublishContentRequest(string Id, string FolderId, string language) {
            this.Id = Id;
            this.FolderId = FolderId;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class PublishContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string FolderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string language;
        
        public PublishContentRequest1() {
        }
        
        public PublishContentRequest1(string Id, string FolderId, string language) {
            this.Id = Id;
            this.FolderId = FolderId;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class PublishContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public PublishContentResponse() {
        }
        
        public PublishContentResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class PublishContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public PublishContentResponse1() {
        }
        
        public PublishContentResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class QuickDeployContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public QuickDeployContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class QuickDeployContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public QuickDeployContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class QuickDeployContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public QuickDeployContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class QuickDeployContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string contentIDs;
        
        public QuickDeployContentRequest() {
        }
        
        public QuickDeployContentRequest(string contentIDs) {
            this.contentIDs = contentIDs;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class QuickDeployContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string contentIDs;
        
        public QuickDeployContentRequest1() {
        }
        
        public QuickDeployContentRequest1(string contentIDs) {
            this.contentIDs = contentIDs;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class QuickDeployContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public QuickDeployContentResponse() {
        }
        
        public QuickDeployContentResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class QuickDeployContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public QuickDeployContentResponse1() {
        }
        
        public QuickDeployContentResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RemoveTaskCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RemoveTaskCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RemoveTaskCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RemoveTaskCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RemoveTaskCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RemoveTaskCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RemoveTaskRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string taskId;
        
        public RemoveTaskRequest() {
        }
        
        public RemoveTaskRequest(string taskId) {
            this.taskId = taskId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RemoveTaskRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string taskId;
        
        public RemoveTaskRequest1() {
        }
        
        public RemoveTaskRequest1(string taskId) {
            this.taskId = taskId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RemoveTaskResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public RemoveTaskResponse() {
        }
        
        public RemoveTaskResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RemoveTaskResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public RemoveTaskResponse1() {
        }
        
        public RemoveTaskResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RenameContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RenameContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ContentData Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ContentData)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RenameContentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RenameContentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ContentData Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ContentData)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RenameContentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RenameContentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ContentData Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ContentData)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RenameContentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string Title;
        
        public RenameContentRequest() {
        }
        
        public RenameContentRequest(string Id, string Title) {
            this.Id = Id;
            this.Title = Title;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RenameContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string Title;
        
        public RenameContentRequest1() {
        }
        
        public RenameContentRequest1(string Id, string Title) {
            this.Id = Id;
            this.Title = Title;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RenameContentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ContentData ContentData;
        
        public RenameContentResponse() {
        }
        
        public RenameContentResponse(ContentData ContentData) {
            this.ContentData = ContentData;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RenameContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ContentData ContentData;
        
        public RenameContentResponse1() {
        }
        
        public RenameContentResponse1(ContentData ContentData) {
            this.ContentData = ContentData;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RenameFolderCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RenameFolderCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RenameFolderCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RenameFolderCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RenameFolderCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RenameFolderCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RenameFolderRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string Title;
        
        public RenameFolderRequest() {
        }
        
        public RenameFolderRequest(string Id, string Title) {
            this.Id = Id;
            this.Title = Title;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RenameFolderRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string Title;
        
        public RenameFolderRequest1() {
        }
        
        public RenameFolderRequest1(string Id, string Title) {
            this.Id = Id;
            this.Title = Title;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RenameFolderResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public RenameFolderResponse() {
        }
        
        public RenameFolderResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RenameFolderResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public RenameFolderResponse1() {
        }
        
        public RenameFolderResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RestoreHistroyCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RestoreHistroyCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RestoreHistroyCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RestoreHistroyCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class RestoreHistroyCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public RestoreHistroyCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RestoreHistroyRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string HistoryId;
        
        public RestoreHistroyRequest() {
        }
        
        public RestoreHistroyRequest(string Id, string HistoryId) {
            this.Id = Id;
            this.HistoryId = HistoryId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RestoreHistroyRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string HistoryId;
        
        public RestoreHistroyRequest1() {
        }
        
        public RestoreHistroyRequest1(string Id, string HistoryId) {
            this.Id = Id;
            this.HistoryId = HistoryId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RestoreHistroyResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public RestoreHistroyResponse() {
        }
        
        public RestoreHistroyResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class RestoreHistroyResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public RestoreHistroyResponse1() {
        }
        
        public RestoreHistroyResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetAllLanguagesCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetAllLanguagesCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public LD[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((LD[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetAllLanguagesCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetAllLanguagesCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public LD[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((LD[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetAllLanguagesCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetAllLanguagesCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public LD[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((LD[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetAllLanguagesRequest {
        
        public SolraRexGetAllLanguagesRequest() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetAllLanguagesRequest1 {
        
        public SolraRexGetAllLanguagesRequest1() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetAllLanguagesResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public LD[] ArrayOfLD;
        
        public SolraRexGetAllLanguagesResponse() {
        }
        
        public SolraRexGetAllLanguagesResponse(LD[] ArrayOfLD) {
            this.ArrayOfLD = ArrayOfLD;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetAllLanguagesResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public LD[] ArrayOfLD;
        
        public SolraRexGetAllLanguagesResponse1() {
        }
        
        public SolraRexGetAllLanguagesResponse1(LD[] ArrayOfLD) {
            this.ArrayOfLD = ArrayOfLD;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetChildDocumentsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetChildDocumentsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ODR[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ODR[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetChildDocumentsCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetChildDocumentsCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ODR[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ODR[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetChildDocumentsCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetChildDocumentsCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public ODR[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ODR[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetChildDocumentsRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string extensions;
        
        public SolraRexGetChildDocumentsRequest() {
        }
        
        public SolraRexGetChildDocumentsRequest(string folderId, string extensions) {
            this.folderId = folderId;
            this.extensions = extensions;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetChildDocumentsRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string extensions;
        
        public SolraRexGetChildDocumentsRequest1() {
        }
        
        public SolraRexGetChildDocumentsRequest1(string folderId, string extensions) {
            this.folderId = folderId;
            this.extensions = extensions;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetChildDocumentsResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ODR[] ArrayOfODR;
        
        public SolraRexGetChildDocumentsResponse() {
        }
        
        public SolraRexGetChildDocumentsResponse(ODR[] ArrayOfODR) {
            this.ArrayOfODR = ArrayOfODR;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetChildDocumentsResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public ODR[] ArrayOfODR;
        
        public SolraRexGetChildDocumentsResponse1() {
        }
        
        public SolraRexGetChildDocumentsResponse1(ODR[] ArrayOfODR) {
            this.ArrayOfODR = ArrayOfODR;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetChildFoldersCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetChildFoldersCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFR[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFR[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetChildFoldersCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetChildFoldersCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFR[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFR[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetChildFoldersCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetChildFoldersCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFR[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFR[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetChildFoldersRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        public SolraRexGetChildFoldersRequest() {
        }
        
        public SolraRexGetChildFoldersRequest(string folderId) {
            this.folderId = folderId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetChildFoldersRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        public SolraRexGetChildFoldersRequest1() {
        }
        
        public SolraRexGetChildFoldersRequest1(string folderId) {
            this.folderId = folderId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetChildFoldersResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public OFR[] ArrayOfOFR;
        
        public SolraRexGetChildFoldersResponse() {
        }
        
        public SolraRexGetChildFoldersResponse(OFR[] ArrayOfOFR) {
            this.ArrayOfOFR = ArrayOfOFR;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetChildFoldersResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public OFR[] ArrayOfOFR;
        
        public SolraRexGetChildFoldersResponse1() {
        }
        
        public SolraRexGetChildFoldersResponse1(OFR[] ArrayOfOFR) {
            this.ArrayOfOFR = ArrayOfOFR;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetDocumentByAssetIDCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetDocumentByAssetIDCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFD Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFD)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetDocumentByAssetIDCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetDocumentByAssetIDCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFD Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFD)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetDocumentByAssetIDCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetDocumentByAssetIDCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFD Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFD)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetDocumentByAssetIDRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string aId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public SolraRexGetDocumentByAssetIDRequest() {
        }
        
        public SolraRexGetDocumentByAssetIDRequest(string aId, string language) {
            this.aId = aId;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetDocumentByAssetIDRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string aId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public SolraRexGetDocumentByAssetIDRequest1() {
        }
        
        public SolraRexGetDocumentByAssetIDRequest1(string aId, string language) {
            this.aId = aId;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetDocumentByAssetIDResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public OFD OFD;
        
        public SolraRexGetDocumentByAssetIDResponse() {
        }
        
        public SolraRexGetDocumentByAssetIDResponse(OFD OFD) {
            this.OFD = OFD;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetDocumentByAssetIDResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public OFD OFD;
        
        public SolraRexGetDocumentByAssetIDResponse1() {
        }
        
        public SolraRexGetDocumentByAssetIDResponse1(OFD OFD) {
            this.OFD = OFD;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetDocumentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetDocumentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFD Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFD)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetDocumentCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetDocumentCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFD Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFD)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetDocumentCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetDocumentCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFD Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFD)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetDocumentQuicklinkCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetDocumentQuicklinkCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetDocumentQuicklinkCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetDocumentQuicklinkCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetDocumentQuicklinkCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetDocumentQuicklinkCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetDocumentQuicklinkRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string cId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string fId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string language;
        
        public SolraRexGetDocumentQuicklinkRequest() {
        }
        
        public SolraRexGetDocumentQuicklinkRequest(string cId, string fId, string language) {
            this.cId = cId;
            this.fId = fId;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetDocumentQuicklinkRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string cId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string fId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string language;
        
        public SolraRexGetDocumentQuicklinkRequest1() {
        }
        
        public SolraRexGetDocumentQuicklinkRequest1(string cId, string fId, string language) {
            this.cId = cId;
            this.fId = fId;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetDocumentQuicklinkResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string @string;
        
        public SolraRexGetDocumentQuicklinkResponse1() {
        }
        
        public SolraRexGetDocumentQuicklinkResponse1(string @string) {
            this.@string = @string;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetDocumentRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string filename;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string language;
        
        public SolraRexGetDocumentRequest() {
        }
        
        public SolraRexGetDocumentRequest(string folderId, string filename, string language) {
            this.folderId = folderId;
            this.filename = filename;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetDocumentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string filename;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string language;
        
        public SolraRexGetDocumentRequest1() {
        }
        
        public SolraRexGetDocumentRequest1(string folderId, string filename, string language) {
            this.folderId = folderId;
            this.filename = filename;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetDocumentResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public OFD OFD;
        
        public SolraRexGetDocumentResponse() {
        }
        
        public SolraRexGetDocumentResponse(OFD OFD) {
            this.OFD = OFD;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetDocumentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public OFD OFD;
        
        public SolraRexGetDocumentResponse1() {
        }
        
        public SolraRexGetDocumentResponse1(OFD OFD) {
            this.OFD = OFD;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetFileExtensionsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetFileExtensionsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetFileExtensionsCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetFileExtensionsCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetFileExtensionsCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetFileExtensionsCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetFileExtensionsRequest {
        
        public SolraRexGetFileExtensionsRequest() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetFileExtensionsRequest1 {
        
        public SolraRexGetFileExtensionsRequest1() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetFileExtensionsResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string @string;
        
        public SolraRexGetFileExtensionsResponse1() {
        }
        
        public SolraRexGetFileExtensionsResponse1(string @string) {
            this.@string = @string;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetFoldersAndDocumentsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetFoldersAndDocumentsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFD[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFD[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetFoldersAndDocumentsCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetFoldersAndDocumentsCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFD[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFD[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetFoldersAndDocumentsCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetFoldersAndDocumentsCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public OFD[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((OFD[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetFoldersAndDocumentsRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string extensions;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string languageId;
        
        public SolraRexGetFoldersAndDocumentsRequest() {
        }
        
        public SolraRexGetFoldersAndDocumentsRequest(string folderId, string extensions, string languageId) {
            this.folderId = folderId;
            this.extensions = extensions;
            this.languageId = languageId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetFoldersAndDocumentsRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string extensions;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string languageId;
        
        public SolraRexGetFoldersAndDocumentsRequest1() {
        }
        
        public SolraRexGetFoldersAndDocumentsRequest1(string folderId, string extensions, string languageId) {
            this.folderId = folderId;
            this.extensions = extensions;
            this.languageId = languageId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetFoldersAndDocumentsResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public OFD[] ArrayOfOFD;
        
        public SolraRexGetFoldersAndDocumentsResponse() {
        }
        
        public SolraRexGetFoldersAndDocumentsResponse(OFD[] ArrayOfOFD) {
            this.ArrayOfOFD = ArrayOfOFD;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetFoldersAndDocumentsResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public OFD[] ArrayOfOFD;
        
        public SolraRexGetFoldersAndDocumentsResponse1() {
        }
        
        public SolraRexGetFoldersAndDocumentsResponse1(OFD[] ArrayOfOFD) {
            this.ArrayOfOFD = ArrayOfOFD;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetHistoryCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetHistoryCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public HIS[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((HIS[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetHistoryCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetHistoryCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public HIS[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((HIS[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetHistoryCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetHistoryCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public Jallavik.Sync.Communication.ContentServiceReference.HIS[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((Jallavik.Sync.Communication.ContentServiceReference.HIS[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetHistoryRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public SolraRexGetHistoryRequest() {
        }
        
        public SolraRexGetHistoryRequest(string id, string language) {
            this.id = id;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetHistoryRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public SolraRexGetHistoryRequest1() {
        }
        
        public SolraRexGetHistoryRequest1(string id, string language) {
            this.id = id;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetHistoryResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public HIS[] ArrayOfHIS;
        
        public SolraRexGetHistoryResponse1() {
        }
        
        public SolraRexGetHistoryResponse1(HIS[] ArrayOfHIS) {
            this.ArrayOfHIS = ArrayOfHIS;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetParentIdCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetParentIdCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetParentIdCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetParentIdCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetParentIdCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetParentIdCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetParentIdRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        public SolraRexGetParentIdRequest() {
        }
        
        public SolraRexGetParentIdRequest(string folderId) {
            this.folderId = folderId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetParentIdRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string folderId;
        
        public SolraRexGetParentIdRequest1() {
        }
        
        public SolraRexGetParentIdRequest1(string folderId) {
            this.folderId = folderId;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetParentIdResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string @string;
        
        public SolraRexGetParentIdResponse1() {
        }
        
        public SolraRexGetParentIdResponse1(string @string) {
            this.@string = @string;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetSnippetCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetSnippetCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetSnippetCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetSnippetCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexGetSnippetCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexGetSnippetCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetSnippetRequest {
        
        public SolraRexGetSnippetRequest() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetSnippetRequest1 {
        
        public SolraRexGetSnippetRequest1() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexGetSnippetResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string @string;
        
        public SolraRexGetSnippetResponse1() {
        }
        
        public SolraRexGetSnippetResponse1(string @string) {
            this.@string = @string;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexNewFolderCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexNewFolderCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexNewFolderCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexNewFolderCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexNewFolderCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexNewFolderCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexNewFolderRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string title;
        
        public SolraRexNewFolderRequest() {
        }
        
        public SolraRexNewFolderRequest(string id, string title) {
            this.id = id;
            this.title = title;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexNewFolderRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string title;
        
        public SolraRexNewFolderRequest1() {
        }
        
        public SolraRexNewFolderRequest1(string id, string title) {
            this.id = id;
            this.title = title;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexNewFolderResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string @string;
        
        public SolraRexNewFolderResponse1() {
        }
        
        public SolraRexNewFolderResponse1(string @string) {
            this.@string = @string;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexSearchHistoryCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexSearchHistoryCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public HIS[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((HIS[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexSearchHistoryCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexSearchHistoryCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public HIS[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((HIS[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexSearchHistoryCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexSearchHistoryCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public Jallavik.Sync.Communication.ContentServiceReference.HIS[] Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((Jallavik.Sync.Communication.ContentServiceReference.HIS[])(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexSearchHistoryRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string assetId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string searchText;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=3)]
        public string language;
        
        public SolraRexSearchHistoryRequest() {
        }
        
        public SolraRexSearchHistoryRequest(string id, string assetId, string searchText, string language) {
            this.id = id;
            this.assetId = assetId;
            this.searchText = searchText;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexSearchHistoryRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string assetId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=2)]
        public string searchText;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=3)]
        public string language;
        
        public SolraRexSearchHistoryRequest1() {
        }
        
        public SolraRexSearchHistoryRequest1(string id, string assetId, string searchText, string language) {
            this.id = id;
            this.assetId = assetId;
            this.searchText = searchText;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexSearchHistoryResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public HIS[] ArrayOfHIS;
        
        public SolraRexSearchHistoryResponse1() {
        }
        
        public SolraRexSearchHistoryResponse1(HIS[] ArrayOfHIS) {
            this.ArrayOfHIS = ArrayOfHIS;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexUserLoginCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexUserLoginCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexUserLoginCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexUserLoginCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class SolraRexUserLoginCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public SolraRexUserLoginCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public string Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexUserLoginRequest {
        
        public SolraRexUserLoginRequest() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexUserLoginRequest1 {
        
        public SolraRexUserLoginRequest1() {
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class SolraRexUserLoginResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string @string;
        
        public SolraRexUserLoginResponse1() {
        }
        
        public SolraRexUserLoginResponse1(string @string) {
            this.@string = @string;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class UndoCheckOutCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public UndoCheckOutCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class UndoCheckOutCompletedEventArgs1 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public UndoCheckOutCompletedEventArgs1(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class UndoCheckOutCompletedEventArgs2 : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public UndoCheckOutCompletedEventArgs2(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public bool Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class UndoCheckOutRequest {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public UndoCheckOutRequest() {
        }
        
        public UndoCheckOutRequest(string Id, string language) {
            this.Id = Id;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class UndoCheckOutRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public string Id;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=1)]
        public string language;
        
        public UndoCheckOutRequest1() {
        }
        
        public UndoCheckOutRequest1(string Id, string language) {
            this.Id = Id;
            this.language = language;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class UndoCheckOutResponse {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public UndoCheckOutResponse() {
        }
        
        public UndoCheckOutResponse(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class UndoCheckOutResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.jallavik.com/webservices/", Order=0)]
        public bool boolean;
        
        public UndoCheckOutResponse1() {
        }
        
        public UndoCheckOutResponse1(bool boolean) {
            this.boolean = boolean;
        }
    }
    
    public partial class ContentServiceHttpGetClient {
        // The backing fields of the completion events whose add and remove accessors the
        // generated files write out.        
        private System.EventHandler<DeleteContentCompletedEventArgs1> deleteContentCompleted;
        
        private System.EventHandler<DeleteFolderCompletedEventArgs1> deleteFolderCompleted;
        
        private System.EventHandler<RenameContentCompletedEventArgs1> renameContentCompleted;
        
        private System.EventHandler<ApproveContentCompletedEventArgs1> approveContentCompleted;
        
        private System.EventHandler<RestoreHistroyCompletedEventArgs1> restoreHistroyCompleted;
        
        private System.EventHandler<DeclineContentCompletedEventArgs1> declineContentCompleted;
        
        private System.EventHandler<RenameFolderCompletedEventArgs1> renameFolderCompleted;
        
        private System.EventHandler<MoveContentCompletedEventArgs1> moveContentCompleted;
        
        private System.EventHandler<CopyContentCompletedEventArgs1> copyContentCompleted;
        
        private System.EventHandler<CheckContentOutCompletedEventArgs1> checkContentOutCompleted;
        
        private System.EventHandler<IsContentCheckedOutCompletedEventArgs1> isContentCheckedOutCompleted;
        
        private System.EventHandler<CanAddToFolderCompletedEventArgs1> canAddToFolderCompleted;
        
        private System.EventHandler<UndoCheckOutCompletedEventArgs1> undoCheckOutCompleted;
        
        private System.EventHandler<PublishContentCompletedEventArgs1> publishContentCompleted;
        
        private System.EventHandler<GetChildContentCompletedEventArgs1> getChildContentCompleted;
        
        private System.EventHandler<DoLoginForUploadCompletedEventArgs1> doLoginForUploadCompleted;
        
        private System.EventHandler<GetForumChildContentCompletedEventArgs1> getForumChildContentCompleted;
        
        private System.EventHandler<RemoveTaskCompletedEventArgs1> removeTaskCompleted;
        
        private System.EventHandler<GetFavoritesContentCompletedEventArgs1> getFavoritesContentCompleted;
        
        private System.EventHandler<GetAllLanguagesCompletedEventArgs1> getAllLanguagesCompleted;
        
        private System.EventHandler<SolraRexGetAllLanguagesCompletedEventArgs1> solraRexGetAllLanguagesCompleted;
        
        private System.EventHandler<QuickDeployContentCompletedEventArgs1> quickDeployContentCompleted;
        
        private System.EventHandler<SolraRexGetChildFoldersCompletedEventArgs1> solraRexGetChildFoldersCompleted;
        
        private System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs1> solraRexGetChildDocumentsCompleted;
        
        private System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs1> solraRexGetDocumentByAssetIDCompleted;
        
        private System.EventHandler<SolraRexGetDocumentCompletedEventArgs1> solraRexGetDocumentCompleted;
        
        private System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs1> solraRexGetDocumentQuicklinkCompleted;
        
        private System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs1> solraRexGetFileExtensionsCompleted;
        
        private System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs1> solraRexGetFoldersAndDocumentsCompleted;
        
        private System.EventHandler<SolraRexGetHistoryCompletedEventArgs1> solraRexGetHistoryCompleted;
        
        private System.EventHandler<SolraRexGetParentIdCompletedEventArgs1> solraRexGetParentIdCompleted;
        
        private System.EventHandler<SolraRexGetSnippetCompletedEventArgs1> solraRexGetSnippetCompleted;
        
        private System.EventHandler<SolraRexNewFolderCompletedEventArgs1> solraRexNewFolderCompleted;
        
        private System.EventHandler<SolraRexSearchHistoryCompletedEventArgs1> solraRexSearchHistoryCompleted;
        
        private System.EventHandler<SolraRexUserLoginCompletedEventArgs1> solraRexUserLoginCompleted;
    }
}
#pragma warning restore 1591
