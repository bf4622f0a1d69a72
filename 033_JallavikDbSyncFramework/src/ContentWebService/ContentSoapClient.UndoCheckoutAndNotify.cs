namespace Jallavik.DbSync.Framework.ContentWebService
{
    using System;
    using System.Diagnostics;
    using System.ComponentModel;
    using System.Xml.Serialization;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Security.Cryptography.X509Certificates;
    using System.ServiceModel;
    
    
    public partial class ContentSoapClient : System.ServiceModel.ClientBase<ContentSoap>, ContentSoap {

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndUndoCheckout(System.IAsyncResult result) {
            UndoCheckoutResponse retVal = ((ContentSoap)(this)).EndUndoCheckout(result);
            return retVal.UndoCheckoutResult;
        }

        private System.IAsyncResult OnBeginUndoCheckout(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            return this.BeginUndoCheckout(AuthenticationHeader, RequestInfoParameters, ContentID, callback, asyncState);
        }

        private object[] OnEndUndoCheckout(System.IAsyncResult result) {
            bool retVal = this.EndUndoCheckout(result);
            return new object[] {
                    retVal};
        }

        private void OnUndoCheckoutCompleted(object state) {
            if ((this.UndoCheckoutCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.UndoCheckoutCompleted(this, new UndoCheckoutCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        public void UndoCheckoutAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID) {
            this.UndoCheckoutAsync(AuthenticationHeader, RequestInfoParameters, ContentID, null);
        }

        public void UndoCheckoutAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, object userState) {
            if ((this.onBeginUndoCheckoutDelegate == null)) {
                this.onBeginUndoCheckoutDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginUndoCheckout);
            }
            if ((this.onEndUndoCheckoutDelegate == null)) {
                this.onEndUndoCheckoutDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndUndoCheckout);
            }
            if ((this.onUndoCheckoutCompletedDelegate == null)) {
                this.onUndoCheckoutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnUndoCheckoutCompleted);
            }
            base.InvokeAsync(this.onBeginUndoCheckoutDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID}, this.onEndUndoCheckoutDelegate, this.onUndoCheckoutCompletedDelegate, userState);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifySubscriptionForSynchronizedContentResponse ContentSoap.NotifySubscriptionForSynchronizedContent(NotifySubscriptionForSynchronizedContentRequest request) {
            return base.Channel.NotifySubscriptionForSynchronizedContent(request);
        }

        public void NotifySubscriptionForSynchronizedContent(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long startVersion) {
            NotifySubscriptionForSynchronizedContentRequest inValue = new NotifySubscriptionForSynchronizedContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.startVersion = startVersion;
            NotifySubscriptionForSynchronizedContentResponse retVal = ((ContentSoap)(this)).NotifySubscriptionForSynchronizedContent(inValue);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginNotifySubscriptionForSynchronizedContent(NotifySubscriptionForSynchronizedContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginNotifySubscriptionForSynchronizedContent(request, callback, asyncState);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginNotifySubscriptionForSynchronizedContent(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long startVersion, System.AsyncCallback callback, object asyncState) {
            NotifySubscriptionForSynchronizedContentRequest inValue = new NotifySubscriptionForSynchronizedContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.startVersion = startVersion;
            return ((ContentSoap)(this)).BeginNotifySubscriptionForSynchronizedContent(inValue, callback, asyncState);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifySubscriptionForSynchronizedContentResponse ContentSoap.EndNotifySubscriptionForSynchronizedContent(System.IAsyncResult result) {
            return base.Channel.EndNotifySubscriptionForSynchronizedContent(result);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public void EndNotifySubscriptionForSynchronizedContent(System.IAsyncResult result) {
            ((ContentSoap)(this)).EndNotifySubscriptionForSynchronizedContent(result);
        }

        private System.IAsyncResult OnBeginNotifySubscriptionForSynchronizedContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long startVersion = ((long)(inValues[2]));
            return this.BeginNotifySubscriptionForSynchronizedContent(AuthenticationHeader, RequestInfoParameters, startVersion, callback, asyncState);
        }

        private object[] OnEndNotifySubscriptionForSynchronizedContent(System.IAsyncResult result) {
            this.EndNotifySubscriptionForSynchronizedContent(result);
            return null;
        }

        private void OnNotifySubscriptionForSynchronizedContentCompleted(object state) {
            if ((this.NotifySubscriptionForSynchronizedContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.NotifySubscriptionForSynchronizedContentCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState));
            }
        }

        public void NotifySubscriptionForSynchronizedContentAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long startVersion) {
            this.NotifySubscriptionForSynchronizedContentAsync(AuthenticationHeader, RequestInfoParameters, startVersion, null);
        }

        public void NotifySubscriptionForSynchronizedContentAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long startVersion, object userState) {
            if ((this.onBeginNotifySubscriptionForSynchronizedContentDelegate == null)) {
                this.onBeginNotifySubscriptionForSynchronizedContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginNotifySubscriptionForSynchronizedContent);
            }
            if ((this.onEndNotifySubscriptionForSynchronizedContentDelegate == null)) {
                this.onEndNotifySubscriptionForSynchronizedContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndNotifySubscriptionForSynchronizedContent);
            }
            if ((this.onNotifySubscriptionForSynchronizedContentCompletedDelegate == null)) {
                this.onNotifySubscriptionForSynchronizedContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnNotifySubscriptionForSynchronizedContentCompleted);
            }
            base.InvokeAsync(this.onBeginNotifySubscriptionForSynchronizedContentDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        startVersion}, this.onEndNotifySubscriptionForSynchronizedContentDelegate, this.onNotifySubscriptionForSynchronizedContentCompletedDelegate, userState);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifySubscriptionForSynchronizedContentByTypeResponse ContentSoap.NotifySubscriptionForSynchronizedContentByType(NotifySubscriptionForSynchronizedContentByTypeRequest request) {
            return base.Channel.NotifySubscriptionForSynchronizedContentByType(request);
        }

        public void NotifySubscriptionForSynchronizedContentByType(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long startVersion, int syncType) {
            NotifySubscriptionForSynchronizedContentByTypeRequest inValue = new NotifySubscriptionForSynchronizedContentByTypeRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.startVersion = startVersion;
            inValue.syncType = syncType;
            NotifySubscriptionForSynchronizedContentByTypeResponse retVal = ((ContentSoap)(this)).NotifySubscriptionForSynchronizedContentByType(inValue);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginNotifySubscriptionForSynchronizedContentByType(NotifySubscriptionForSynchronizedContentByTypeRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginNotifySubscriptionForSynchronizedContentByType(request, callback, asyncState);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginNotifySubscriptionForSynchronizedContentByType(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long startVersion, int syncType, System.AsyncCallback callback, object asyncState) {
            NotifySubscriptionForSynchronizedContentByTypeRequest inValue = new NotifySubscriptionForSynchronizedContentByTypeRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.startVersion = startVersion;
            inValue.syncType = syncType;
            return ((ContentSoap)(this)).BeginNotifySubscriptionForSynchronizedContentByType(inValue, callback, asyncState);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifySubscriptionForSynchronizedContentByTypeResponse ContentSoap.EndNotifySubscriptionForSynchronizedContentByType(System.IAsyncResult result) {
            return base.Channel.EndNotifySubscriptionForSynchronizedContentByType(result);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public void EndNotifySubscriptionForSynchronizedContentByType(System.IAsyncResult result) {
            ((ContentSoap)(this)).EndNotifySubscriptionForSynchronizedContentByType(result);
        }

        private System.IAsyncResult OnBeginNotifySubscriptionForSynchronizedContentByType(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long startVersion = ((long)(inValues[2]));
            int syncType = ((int)(inValues[3]));
            return this.BeginNotifySubscriptionForSynchronizedContentByType(AuthenticationHeader, RequestInfoParameters, startVersion, syncType, callback, asyncState);
        }

        private object[] OnEndNotifySubscriptionForSynchronizedContentByType(System.IAsyncResult result) {
            this.EndNotifySubscriptionForSynchronizedContentByType(result);
            return null;
        }

        private void OnNotifySubscriptionForSynchronizedContentByTypeCompleted(object state) {
            if ((this.NotifySubscriptionForSynchronizedContentByTypeCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.NotifySubscriptionForSynchronizedContentByTypeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState));
            }
        }

        public void NotifySubscriptionForSynchronizedContentByTypeAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long startVersion, int syncType) {
            this.NotifySubscriptionForSynchronizedContentByTypeAsync(AuthenticationHeader, RequestInfoParameters, startVersion, syncType, null);
        }

        public void NotifySubscriptionForSynchronizedContentByTypeAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long startVersion, int syncType, object userState) {
            if ((this.onBeginNotifySubscriptionForSynchronizedContentByTypeDelegate == null)) {
                this.onBeginNotifySubscriptionForSynchronizedContentByTypeDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginNotifySubscriptionForSynchronizedContentByType);
            }
            if ((this.onEndNotifySubscriptionForSynchronizedContentByTypeDelegate == null)) {
                this.onEndNotifySubscriptionForSynchronizedContentByTypeDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndNotifySubscriptionForSynchronizedContentByType);
            }
            if ((this.onNotifySubscriptionForSynchronizedContentByTypeCompletedDelegate == null)) {
                this.onNotifySubscriptionForSynchronizedContentByTypeCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnNotifySubscriptionForSynchronizedContentByTypeCompleted);
            }
            base.InvokeAsync(this.onBeginNotifySubscriptionForSynchronizedContentByTypeDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        startVersion,
                        syncType}, this.onEndNotifySubscriptionForSynchronizedContentByTypeDelegate, this.onNotifySubscriptionForSynchronizedContentByTypeCompletedDelegate, userState);
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CheckOutContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=0)]
        public string ContentID;

        public CheckOutContentRequest1() {
        }
        
        public CheckOutContentRequest1(string ContentID) {
            this.ContentID = ContentID;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class CopyContentToFolderRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=0)]
        public string ContentID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=1)]
        public string FolderID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=2)]
        public string Language;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=3)]
        public string Publish;

        public CopyContentToFolderRequest1() {
        }
        
        public CopyContentToFolderRequest1(string ContentID, string FolderID, string Language, string Publish) {
            this.ContentID = ContentID;
            this.FolderID = FolderID;
            this.Language = Language;
            this.Publish = Publish;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetContentForEditingRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=0)]
        public string ContentID;

        public GetContentForEditingRequest1() {
        }
        
        public GetContentForEditingRequest1(string ContentID) {
            this.ContentID = ContentID;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetAllCommentsRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=0)]
        public string KeyID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=1)]
        public string CommentID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=2)]
        public string RefID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=3)]
        public string RefType;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=4)]
        public string UserID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=5)]
        public string OrderBy;

        public GetAllCommentsRequest1() {
        }
        
        public GetAllCommentsRequest1(string KeyID, string CommentID, string RefID, string RefType, string UserID, string OrderBy) {
            this.KeyID = KeyID;
            this.CommentID = CommentID;
            this.RefID = RefID;
            this.RefType = RefType;
            this.UserID = UserID;
            this.OrderBy = OrderBy;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetAllTemplatesRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=0)]
        public string OrderBy;

        public GetAllTemplatesRequest1() {
        }
        
        public GetAllTemplatesRequest1(string OrderBy) {
            this.OrderBy = OrderBy;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class UpdateContentMetaDataRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=0)]
        public string ContentID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=1)]
        public string MetaDataTypeID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=2)]
        public string MetaDataText;
        
        public UpdateContentMetaDataRequest1() {
        }
        
        public UpdateContentMetaDataRequest1(string ContentID, string MetaDataTypeID, string MetaDataText) {
            this.ContentID = ContentID;
            this.MetaDataTypeID = MetaDataTypeID;
            this.MetaDataText = MetaDataText;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class UpdateContentMetaDataResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public bool @boolean;
        
        public UpdateContentMetaDataResponse1() {
        }
        
        public UpdateContentMetaDataResponse1(bool @boolean) {
            this.@boolean = @boolean;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetAllUnassignedItemApprovalsRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=0)]
        public string ContentID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=1)]
        public string ItemType;

        public GetAllUnassignedItemApprovalsRequest1() {
        }
        
        public GetAllUnassignedItemApprovalsRequest1(string ContentID, string ItemType) {
            this.ContentID = ContentID;
            this.ItemType = ItemType;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetChildContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=0)]
        public string FolderID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=1)]
        public string Recursive;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=2)]
        public string OrderBy;

        public GetChildContentRequest1() {
        }
        
        public GetChildContentRequest1(string FolderID, string Recursive, string OrderBy) {
            this.FolderID = FolderID;
            this.Recursive = Recursive;
            this.OrderBy = OrderBy;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public partial class GetContentResponse1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        [System.Xml.Serialization.XmlElementAttribute(IsNullable=true)]
        public ContentData ContentData;

        public GetContentResponse1() {
        }
        
        public GetContentResponse1(ContentData ContentData) {
            this.ContentData = ContentData;
        }
    }
}
