namespace Jallavik.Sync.Communication.ContentServiceReference {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://ws.content.cms.jallavik.com", IsNullable=false)]
    public partial class SolraRexGetDocumentQuicklinkResponse {
        
        private string stringField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string @string {
            get {
                return this.stringField;
            }
            set {
                this.stringField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://ws.content.cms.jallavik.com", IsNullable=false)]
    public partial class SolraRexGetFileExtensionsResponse {
        
        private string stringField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string @string {
            get {
                return this.stringField;
            }
            set {
                this.stringField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://ws.content.cms.jallavik.com", IsNullable=false)]
    public partial class SolraRexGetSnippetResponse {
        
        private string stringField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string @string {
            get {
                return this.stringField;
            }
            set {
                this.stringField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://ws.content.cms.jallavik.com", IsNullable=false)]
    public partial class SolraRexGetParentIdResponse {
        
        private string stringField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string @string {
            get {
                return this.stringField;
            }
            set {
                this.stringField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://ws.content.cms.jallavik.com", IsNullable=false)]
    public partial class SolraRexUserLoginResponse {
        
        private string stringField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string @string {
            get {
                return this.stringField;
            }
            set {
                this.stringField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://ws.content.cms.jallavik.com", IsNullable=false)]
    public partial class SolraRexGetHistoryResponse {
        
        private HIS[] arrayOfHISField;
        
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        [System.Xml.Serialization.XmlArrayItemAttribute("HIS", IsNullable=false)]
        public HIS[] ArrayOfHIS {
            get {
                return this.arrayOfHISField;
            }
            set {
                this.arrayOfHISField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://ws.content.cms.jallavik.com", IsNullable=false)]
    public partial class SolraRexSearchHistoryResponse {
        
        private HIS[] arrayOfHISField;
        
        [System.Xml.Serialization.XmlArrayAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=true)]
        [System.Xml.Serialization.XmlArrayItemAttribute("HIS", IsNullable=false)]
        public HIS[] ArrayOfHIS {
            get {
                return this.arrayOfHISField;
            }
            set {
                this.arrayOfHISField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://ws.content.cms.jallavik.com", IsNullable=false)]
    public partial class SolraRexNewFolderResponse {
        
        private string stringField;
        
        [System.Xml.Serialization.XmlElementAttribute(Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string @string {
            get {
                return this.stringField;
            }
            set {
                this.stringField = value;
            }
        }
    }
}

namespace Jallavik.Sync.Communication.ContentServiceReference {
    
    
#if DEFINED_IN_CONTENTFRAMEWORK // second copy of the ContentServiceHttpGet contract (ContentFramework.ContentServiceHttpGetClient.cs holds the one built)
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.33440")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://ws.content.cms.jallavik.com", ConfigurationName="ContentServiceReference.ContentServiceHttpGet")]
    public interface ContentServiceHttpGet {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://ws.content.cms.jallavik.com/SolraRexGetDocumentQuicklink", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        SolraRexGetDocumentQuicklinkResponse SolraRexGetDocumentQuicklink(SolraRexGetDocumentQuicklinkRequest request) ;
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.content.cms.jallavik.com/SolraRexGetDocumentQuicklink", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.IAsyncResult BeginSolraRexGetDocumentQuicklink(SolraRexGetDocumentQuicklinkRequest request, System.AsyncCallback callback, object asyncState) ;
        
        SolraRexGetDocumentQuicklinkResponse EndSolraRexGetDocumentQuicklink(System.IAsyncResult result) ;
        
        [System.ServiceModel.OperationContractAttribute(Action="http://ws.content.cms.jallavik.com/SolraRexGetFileExtensions", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        SolraRexGetFileExtensionsResponse SolraRexGetFileExtensions(SolraRexGetFileExtensionsRequest request) ;
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.content.cms.jallavik.com/SolraRexGetFileExtensions", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.IAsyncResult BeginSolraRexGetFileExtensions(SolraRexGetFileExtensionsRequest request, System.AsyncCallback callback, object asyncState) ;
        
        SolraRexGetFileExtensionsResponse EndSolraRexGetFileExtensions(System.IAsyncResult result) ;
        
        [System.ServiceModel.OperationContractAttribute(Action="http://ws.content.cms.jallavik.com/SolraRexGetSnippet", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        SolraRexGetSnippetResponse SolraRexGetSnippet(SolraRexGetSnippetRequest request) ;
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.content.cms.jallavik.com/SolraRexGetSnippet", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.IAsyncResult BeginSolraRexGetSnippet(SolraRexGetSnippetRequest request, System.AsyncCallback callback, object asyncState) ;
        
        SolraRexGetSnippetResponse EndSolraRexGetSnippet(System.IAsyncResult result) ;
        
        [System.ServiceModel.OperationContractAttribute(Action="http://ws.content.cms.jallavik.com/SolraRexGetParentId", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        SolraRexGetParentIdResponse SolraRexGetParentId(SolraRexGetParentIdRequest request) ;
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.content.cms.jallavik.com/SolraRexGetParentId", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.IAsyncResult BeginSolraRexGetParentId(SolraRexGetParentIdRequest request, System.AsyncCallback callback, object asyncState) ;
        
        SolraRexGetParentIdResponse EndSolraRexGetParentId(System.IAsyncResult result) ;
        
        [System.ServiceModel.OperationContractAttribute(Action="http://ws.content.cms.jallavik.com/SolraRexUserLogin", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        SolraRexUserLoginResponse SolraRexUserLogin(SolraRexUserLoginRequest request) ;
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.content.cms.jallavik.com/SolraRexUserLogin", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.IAsyncResult BeginSolraRexUserLogin(SolraRexUserLoginRequest request, System.AsyncCallback callback, object asyncState) ;
        
        SolraRexUserLoginResponse EndSolraRexUserLogin(System.IAsyncResult result) ;
        
        [System.ServiceModel.OperationContractAttribute(Action="http://ws.content.cms.jallavik.com/SolraRexGetHistory", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        SolraRexGetHistoryResponse SolraRexGetHistory(SolraRexGetHistoryRequest request) ;
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.content.cms.jallavik.com/SolraRexGetHistory", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.IAsyncResult BeginSolraRexGetHistory(SolraRexGetHistoryRequest request, System.AsyncCallback callback, object asyncState) ;
        
        SolraRexGetHistoryResponse EndSolraRexGetHistory(System.IAsyncResult result) ;
        
        [System.ServiceModel.OperationContractAttribute(Action="http://ws.content.cms.jallavik.com/SolraRexSearchHistory", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        SolraRexSearchHistoryResponse SolraRexSearchHistory(SolraRexSearchHistoryRequest request) ;
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.content.cms.jallavik.com/SolraRexSearchHistory", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.IAsyncResult BeginSolraRexSearchHistory(SolraRexSearchHistoryRequest request, System.AsyncCallback callback, object asyncState) ;
        
        SolraRexSearchHistoryResponse EndSolraRexSearchHistory(System.IAsyncResult result) ;
        
        [System.ServiceModel.OperationContractAttribute(Action="http://ws.content.cms.jallavik.com/SolraRexNewFolder", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        SolraRexNewFolderResponse SolraRexNewFolder(SolraRexNewFolderRequest request) ;
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://ws.content.cms.jallavik.com/SolraRexNewFolder", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        System.IAsyncResult BeginSolraRexNewFolder(SolraRexNewFolderRequest request, System.AsyncCallback callback, object asyncState) ;
        
        SolraRexNewFolderResponse EndSolraRexNewFolder(System.IAsyncResult result) ;
    }
#endif
    
    public partial class ContentServiceHttpGetClient : System.ServiceModel.ClientBase<ContentServiceHttpGet>, ContentServiceHttpGet {
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetDocumentQuicklink(string cId, string fId, string language, System.AsyncCallback callback, object asyncState) {
            SolraRexGetDocumentQuicklinkRequest inValue = new SolraRexGetDocumentQuicklinkRequest();
            inValue.cId = cId;
            inValue.fId = fId;
            inValue.language = language;
            return ((ContentServiceHttpGet)(this)).BeginSolraRexGetDocumentQuicklink(inValue, callback, asyncState);
        }

        #region CMS400v10Update

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetDocumentQuicklinkResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndSolraRexGetDocumentQuicklink(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetDocumentQuicklink(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexGetDocumentQuicklink(System.IAsyncResult result) {
            SolraRexGetDocumentQuicklinkResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexGetDocumentQuicklink(result);
            return retVal.@string;
        }
        #endregion

        private System.IAsyncResult OnBeginSolraRexGetDocumentQuicklink(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string cId = ((string)(inValues[0]));
            string fId = ((string)(inValues[1]));
            string language = ((string)(inValues[2]));
            return this.BeginSolraRexGetDocumentQuicklink(cId, fId, language, callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetDocumentQuicklink(System.IAsyncResult result) {
            string retVal = this.EndSolraRexGetDocumentQuicklink(result);
            return new object[] {
                    retVal};
        }
        
        private void OnSolraRexGetDocumentQuicklinkCompleted(object state) {
            if ((this.solraRexGetDocumentQuicklinkCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexGetDocumentQuicklinkCompleted(this, new SolraRexGetDocumentQuicklinkCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SolraRexGetDocumentQuicklinkAsync(string cId, string fId, string language) {
            this.SolraRexGetDocumentQuicklinkAsync(cId, fId, language, null);
        }
        
        public void SolraRexGetDocumentQuicklinkAsync(string cId, string fId, string language, object userState) {
            if ((this.onBeginSolraRexGetDocumentQuicklinkDelegate == null)) {
                this.onBeginSolraRexGetDocumentQuicklinkDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexGetDocumentQuicklink);
            }
            if ((this.onEndSolraRexGetDocumentQuicklinkDelegate == null)) {
                this.onEndSolraRexGetDocumentQuicklinkDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexGetDocumentQuicklink);
            }
            if ((this.onSolraRexGetDocumentQuicklinkCompletedDelegate == null)) {
                this.onSolraRexGetDocumentQuicklinkCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetDocumentQuicklinkCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetDocumentQuicklinkDelegate, new object[] {
                        cId,
                        fId,
                        language}, this.onEndSolraRexGetDocumentQuicklinkDelegate, this.onSolraRexGetDocumentQuicklinkCompletedDelegate, userState);
        }
        
        #region CMS400v10Update

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetFileExtensionsResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.SolraRexGetFileExtensions(SolraRexGetFileExtensionsRequest request) {
            return base.Channel.SolraRexGetFileExtensions(request);
        }
        
        public string SolraRexGetFileExtensions() {
            SolraRexGetFileExtensionsRequest request = new SolraRexGetFileExtensionsRequest();
            SolraRexGetFileExtensionsResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexGetFileExtensions(request);
            return retVal.@string;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginSolraRexGetFileExtensions(SolraRexGetFileExtensionsRequest request, System.AsyncCallback callback, object asyncState){
            return base.Channel.BeginSolraRexGetFileExtensions(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetFileExtensions(System.AsyncCallback callback, object asyncState) {
            SolraRexGetFileExtensionsRequest inValue = new SolraRexGetFileExtensionsRequest();
            return ((ContentServiceHttpGet)(this)).BeginSolraRexGetFileExtensions(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetFileExtensionsResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndSolraRexGetFileExtensions(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetFileExtensions(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexGetFileExtensions(System.IAsyncResult result) {
            SolraRexGetFileExtensionsResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexGetFileExtensions(result);
            return retVal.@string;
        }
        #endregion

        private System.IAsyncResult OnBeginSolraRexGetFileExtensions(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginSolraRexGetFileExtensions(callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetFileExtensions(System.IAsyncResult result) {
            string retVal = this.EndSolraRexGetFileExtensions(result);
            return new object[] {
                    retVal};
        }
        
        private void OnSolraRexGetFileExtensionsCompleted(object state) {
            if ((this.solraRexGetFileExtensionsCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexGetFileExtensionsCompleted(this, new SolraRexGetFileExtensionsCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SolraRexGetFileExtensionsAsync() {
            this.SolraRexGetFileExtensionsAsync(null);
        }
        
        public void SolraRexGetFileExtensionsAsync(object userState) {
            if ((this.onBeginSolraRexGetFileExtensionsDelegate == null)) {
                this.onBeginSolraRexGetFileExtensionsDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexGetFileExtensions);
            }
            if ((this.onEndSolraRexGetFileExtensionsDelegate == null)) {
                this.onEndSolraRexGetFileExtensionsDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexGetFileExtensions);
            }
            if ((this.onSolraRexGetFileExtensionsCompletedDelegate == null)) {
                this.onSolraRexGetFileExtensionsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetFileExtensionsCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetFileExtensionsDelegate, null, this.onEndSolraRexGetFileExtensionsDelegate, this.onSolraRexGetFileExtensionsCompletedDelegate, userState);
        }

        #region CMS400v10Update

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetSnippetResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.SolraRexGetSnippet(SolraRexGetSnippetRequest request) {
            return base.Channel.SolraRexGetSnippet(request);
        }
        
        public string SolraRexGetSnippet() {
            SolraRexGetSnippetRequest request = new SolraRexGetSnippetRequest();
            SolraRexGetSnippetResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexGetSnippet(request);
            return retVal.@string;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginSolraRexGetSnippet(SolraRexGetSnippetRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetSnippet(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetSnippet(System.AsyncCallback callback, object asyncState) {
            SolraRexGetSnippetRequest inValue = new SolraRexGetSnippetRequest();
            return ((ContentServiceHttpGet)(this)).BeginSolraRexGetSnippet(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetSnippetResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndSolraRexGetSnippet(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetSnippet(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexGetSnippet(System.IAsyncResult result) {
            SolraRexGetSnippetResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexGetSnippet(result);
            return retVal.@string;
        }
        #endregion

        private System.IAsyncResult OnBeginSolraRexGetSnippet(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginSolraRexGetSnippet(callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetSnippet(System.IAsyncResult result) {
            string retVal = this.EndSolraRexGetSnippet(result);
            return new object[] {
                    retVal};
        }
        
        private void OnSolraRexGetSnippetCompleted(object state) {
            if ((this.solraRexGetSnippetCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexGetSnippetCompleted(this, new SolraRexGetSnippetCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SolraRexGetSnippetAsync() {
            this.SolraRexGetSnippetAsync(null);
        }
        
        public void SolraRexGetSnippetAsync(object userState) {
            if ((this.onBeginSolraRexGetSnippetDelegate == null)) {
                this.onBeginSolraRexGetSnippetDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexGetSnippet);
            }
            if ((this.onEndSolraRexGetSnippetDelegate == null)) {
                this.onEndSolraRexGetSnippetDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexGetSnippet);
            }
            if ((this.onSolraRexGetSnippetCompletedDelegate == null)) {
                this.onSolraRexGetSnippetCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetSnippetCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetSnippetDelegate, null, this.onEndSolraRexGetSnippetDelegate, this.onSolraRexGetSnippetCompletedDelegate, userState);
        }
        #region CMS400v10Update

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetParentIdResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.SolraRexGetParentId(SolraRexGetParentIdRequest request) {
            return base.Channel.SolraRexGetParentId(request);
        }
        
        public string SolraRexGetParentId(string folderId) {
            SolraRexGetParentIdRequest request = new SolraRexGetParentIdRequest();
            request.folderId = folderId;
            SolraRexGetParentIdResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexGetParentId(request);
            return retVal.@string;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginSolraRexGetParentId(SolraRexGetParentIdRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetParentId(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetParentId(string folderId, System.AsyncCallback callback, object asyncState) {
            SolraRexGetParentIdRequest inValue = new SolraRexGetParentIdRequest();
            inValue.folderId = folderId;
            return ((ContentServiceHttpGet)(this)).BeginSolraRexGetParentId(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetParentIdResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndSolraRexGetParentId(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetParentId(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexGetParentId(System.IAsyncResult result) {
            SolraRexGetParentIdResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexGetParentId(result);
            return retVal.@string;
        }
        #endregion

        private System.IAsyncResult OnBeginSolraRexGetParentId(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            return this.BeginSolraRexGetParentId(folderId, callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetParentId(System.IAsyncResult result) {
            string retVal = this.EndSolraRexGetParentId(result);
            return new object[] {
                    retVal};
        }
        
        private void OnSolraRexGetParentIdCompleted(object state) {
            if ((this.solraRexGetParentIdCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexGetParentIdCompleted(this, new SolraRexGetParentIdCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SolraRexGetParentIdAsync(string folderId) {
            this.SolraRexGetParentIdAsync(folderId, null);
        }
        
        public void SolraRexGetParentIdAsync(string folderId, object userState) {
            if ((this.onBeginSolraRexGetParentIdDelegate == null)) {
                this.onBeginSolraRexGetParentIdDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexGetParentId);
            }
            if ((this.onEndSolraRexGetParentIdDelegate == null)) {
                this.onEndSolraRexGetParentIdDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexGetParentId);
            }
            if ((this.onSolraRexGetParentIdCompletedDelegate == null)) {
                this.onSolraRexGetParentIdCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetParentIdCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetParentIdDelegate, new object[] {
                        folderId}, this.onEndSolraRexGetParentIdDelegate, this.onSolraRexGetParentIdCompletedDelegate, userState);
        }
        #region CMS400v10Update

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexUserLoginResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.SolraRexUserLogin(SolraRexUserLoginRequest request) {
            return base.Channel.SolraRexUserLogin(request);
        }
        
        public string SolraRexUserLogin() {
            SolraRexUserLoginRequest request = new SolraRexUserLoginRequest();
            SolraRexUserLoginResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexUserLogin(request);
            return retVal.@string;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginSolraRexUserLogin(SolraRexUserLoginRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexUserLogin(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexUserLogin(System.AsyncCallback callback, object asyncState) {
            SolraRexUserLoginRequest inValue = new SolraRexUserLoginRequest();
            return ((ContentServiceHttpGet)(this)).BeginSolraRexUserLogin(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexUserLoginResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndSolraRexUserLogin(System.IAsyncResult result) {
            return base.Channel.EndSolraRexUserLogin(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexUserLogin(System.IAsyncResult result) {
            SolraRexUserLoginResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexUserLogin(result);
            return retVal.@string;
        }
        #endregion

        private System.IAsyncResult OnBeginSolraRexUserLogin(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginSolraRexUserLogin(callback, asyncState);
        }
        
        private object[] OnEndSolraRexUserLogin(System.IAsyncResult result) {
            string retVal = this.EndSolraRexUserLogin(result);
            return new object[] {
                    retVal};
        }
        
        private void OnSolraRexUserLoginCompleted(object state) {
            if ((this.solraRexUserLoginCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexUserLoginCompleted(this, new SolraRexUserLoginCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SolraRexUserLoginAsync() {
            this.SolraRexUserLoginAsync(null);
        }
        
        public void SolraRexUserLoginAsync(object userState) {
            if ((this.onBeginSolraRexUserLoginDelegate == null)) {
                this.onBeginSolraRexUserLoginDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexUserLogin);
            }
            if ((this.onEndSolraRexUserLoginDelegate == null)) {
                this.onEndSolraRexUserLoginDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexUserLogin);
            }
            if ((this.onSolraRexUserLoginCompletedDelegate == null)) {
                this.onSolraRexUserLoginCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexUserLoginCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexUserLoginDelegate, null, this.onEndSolraRexUserLoginDelegate, this.onSolraRexUserLoginCompletedDelegate, userState);
        }

        #region CMS400v10Update

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetHistoryResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.SolraRexGetHistory(SolraRexGetHistoryRequest request) {
            return base.Channel.SolraRexGetHistory(request);
        }
        
        public HIS[] SolraRexGetHistory(string id, string language) {
            SolraRexGetHistoryRequest request = new SolraRexGetHistoryRequest();
            request.id = id;
            request.language = language;
            SolraRexGetHistoryResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexGetHistory(request);
            return retVal.ArrayOfHIS;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginSolraRexGetHistory(SolraRexGetHistoryRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetHistory(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetHistory(string id, string language, System.AsyncCallback callback, object asyncState) {
            SolraRexGetHistoryRequest inValue = new SolraRexGetHistoryRequest();
            inValue.id = id;
            inValue.language = language;
            return ((ContentServiceHttpGet)(this)).BeginSolraRexGetHistory(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetHistoryResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndSolraRexGetHistory(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetHistory(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public HIS[] EndSolraRexGetHistory(System.IAsyncResult result) {
            SolraRexGetHistoryResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexGetHistory(result);
            return retVal.ArrayOfHIS;
        }
        #endregion

        private System.IAsyncResult OnBeginSolraRexGetHistory(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginSolraRexGetHistory(id, language, callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetHistory(System.IAsyncResult result) {
            HIS[] retVal = this.EndSolraRexGetHistory(result);
            return new object[] {
                    retVal};
        }
        
        private void OnSolraRexGetHistoryCompleted(object state) {
            if ((this.solraRexGetHistoryCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexGetHistoryCompleted(this, new SolraRexGetHistoryCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SolraRexGetHistoryAsync(string id, string language) {
            this.SolraRexGetHistoryAsync(id, language, null);
        }
        
        public void SolraRexGetHistoryAsync(string id, string language, object userState) {
            if ((this.onBeginSolraRexGetHistoryDelegate == null)) {
                this.onBeginSolraRexGetHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexGetHistory);
            }
            if ((this.onEndSolraRexGetHistoryDelegate == null)) {
                this.onEndSolraRexGetHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexGetHistory);
            }
            if ((this.onSolraRexGetHistoryCompletedDelegate == null)) {
                this.onSolraRexGetHistoryCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetHistoryCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetHistoryDelegate, new object[] {
                        id,
                        language}, this.onEndSolraRexGetHistoryDelegate, this.onSolraRexGetHistoryCompletedDelegate, userState);
        }

        #region CMS400v10Update

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexSearchHistoryResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.SolraRexSearchHistory(SolraRexSearchHistoryRequest request) {
            return base.Channel.SolraRexSearchHistory(request);
        }
        
        public HIS[] SolraRexSearchHistory(string id, string assetId, string searchText, string language) {
            SolraRexSearchHistoryRequest request = new SolraRexSearchHistoryRequest();
            request.id = id;
            request.assetId = assetId;
            request.searchText = searchText;
            request.language = language;
            SolraRexSearchHistoryResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexSearchHistory(request);
            return retVal.ArrayOfHIS;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginSolraRexSearchHistory(SolraRexSearchHistoryRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexSearchHistory(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexSearchHistory(string id, string assetId, string searchText, string language, System.AsyncCallback callback, object asyncState) {
            SolraRexSearchHistoryRequest inValue = new SolraRexSearchHistoryRequest();
            inValue.id = id;
            inValue.assetId = assetId;
            inValue.searchText = searchText;
            inValue.language = language;
            return ((ContentServiceHttpGet)(this)).BeginSolraRexSearchHistory(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexSearchHistoryResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndSolraRexSearchHistory(System.IAsyncResult result) {
            return base.Channel.EndSolraRexSearchHistory(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public HIS[] EndSolraRexSearchHistory(System.IAsyncResult result) {
            SolraRexSearchHistoryResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexSearchHistory(result);
            return retVal.ArrayOfHIS;
        }
        #endregion

        private System.IAsyncResult OnBeginSolraRexSearchHistory(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            string assetId = ((string)(inValues[1]));
            string searchText = ((string)(inValues[2]));
            string language = ((string)(inValues[3]));
            return this.BeginSolraRexSearchHistory(id, assetId, searchText, language, callback, asyncState);
        }
        
        private object[] OnEndSolraRexSearchHistory(System.IAsyncResult result) {
            HIS[] retVal = this.EndSolraRexSearchHistory(result);
            return new object[] {
                    retVal};
        }
        
        private void OnSolraRexSearchHistoryCompleted(object state) {
            if ((this.solraRexSearchHistoryCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexSearchHistoryCompleted(this, new SolraRexSearchHistoryCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SolraRexSearchHistoryAsync(string id, string assetId, string searchText, string language) {
            this.SolraRexSearchHistoryAsync(id, assetId, searchText, language, null);
        }
        
        public void SolraRexSearchHistoryAsync(string id, string assetId, string searchText, string language, object userState) {
            if ((this.onBeginSolraRexSearchHistoryDelegate == null)) {
                this.onBeginSolraRexSearchHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexSearchHistory);
            }
            if ((this.onEndSolraRexSearchHistoryDelegate == null)) {
                this.onEndSolraRexSearchHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexSearchHistory);
            }
            if ((this.onSolraRexSearchHistoryCompletedDelegate == null)) {
                this.onSolraRexSearchHistoryCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexSearchHistoryCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexSearchHistoryDelegate, new object[] {
                        id,
                        assetId,
                        searchText,
                        language}, this.onEndSolraRexSearchHistoryDelegate, this.onSolraRexSearchHistoryCompletedDelegate, userState);
        }
        #region CMS400v10Update

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexNewFolderResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.SolraRexNewFolder(SolraRexNewFolderRequest request) {
            return base.Channel.SolraRexNewFolder(request);
        }
        
        public string SolraRexNewFolder(string id, string title) {
            SolraRexNewFolderRequest request = new SolraRexNewFolderRequest();
            request.id = id;
            request.title = title;
            SolraRexNewFolderResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexNewFolder(request);
            return retVal.@string;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginSolraRexNewFolder(SolraRexNewFolderRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexNewFolder(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexNewFolder(string id, string title, System.AsyncCallback callback, object asyncState) {
            SolraRexNewFolderRequest inValue = new SolraRexNewFolderRequest();
            inValue.id = id;
            inValue.title = title;
            return ((ContentServiceHttpGet)(this)).BeginSolraRexNewFolder(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexNewFolderResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndSolraRexNewFolder(System.IAsyncResult result) {
            return base.Channel.EndSolraRexNewFolder(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexNewFolder(System.IAsyncResult result) {
            SolraRexNewFolderResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexNewFolder(result);
            return retVal.@string;
        }
        #endregion

        private System.IAsyncResult OnBeginSolraRexNewFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            string title = ((string)(inValues[1]));
            return this.BeginSolraRexNewFolder(id, title, callback, asyncState);
        }
    }
}
#pragma warning restore 1591
