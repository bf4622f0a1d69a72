namespace Jallavik.DbSync.Framework.ContentWebService {
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class ContentHttpPostClient : System.ServiceModel.ClientBase<ContentHttpPost>, ContentHttpPost {
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginCheckOutContentDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndCheckOutContentDelegate;
        private System.Threading.SendOrPostCallback onCheckOutContentCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginCopyContentToFolderDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndCopyContentToFolderDelegate;
        private System.Threading.SendOrPostCallback onCopyContentToFolderCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginGetContentForEditingDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndGetContentForEditingDelegate;
        private System.Threading.SendOrPostCallback onGetContentForEditingCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginDeleteContentItemDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndDeleteContentItemDelegate;
        private System.Threading.SendOrPostCallback onDeleteContentItemCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginGetAddViewLanguageDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndGetAddViewLanguageDelegate;
        private System.Threading.SendOrPostCallback onGetAddViewLanguageCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginGetAllCommentsDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndGetAllCommentsDelegate;
        private System.Threading.SendOrPostCallback onGetAllCommentsCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginGetAllTemplatesDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndGetAllTemplatesDelegate;
        private System.Threading.SendOrPostCallback onGetAllTemplatesCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginUpdateContentMetaDataDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndUpdateContentMetaDataDelegate;
        private System.Threading.SendOrPostCallback onUpdateContentMetaDataCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginGetAllUnassignedItemApprovalsDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndGetAllUnassignedItemApprovalsDelegate;
        private System.Threading.SendOrPostCallback onGetAllUnassignedItemApprovalsCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginGetChildContentDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndGetChildContentDelegate;
        private System.Threading.SendOrPostCallback onGetChildContentCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginGetContentDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndGetContentDelegate;
        private System.Threading.SendOrPostCallback onGetContentCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginGetContentByHistoryDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndGetContentByHistoryDelegate;
        private System.Threading.SendOrPostCallback onGetContentByHistoryCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginGetContentStateDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndGetContentStateDelegate;
        private System.Threading.SendOrPostCallback onGetContentStateCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginGetContentStatusDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndGetContentStatusDelegate;
        private System.Threading.SendOrPostCallback onGetContentStatusCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginGetDomainDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndGetDomainDelegate;
        private System.Threading.SendOrPostCallback onGetDomainCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginMoveContentToFolderDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndMoveContentToFolderDelegate;
        private System.Threading.SendOrPostCallback onMoveContentToFolderCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginPublishContentDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndPublishContentDelegate;
        private System.Threading.SendOrPostCallback onPublishContentCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginRenameContentDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndRenameContentDelegate;
        private System.Threading.SendOrPostCallback onRenameContentCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginSubmitForDeleteDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndSubmitForDeleteDelegate;
        private System.Threading.SendOrPostCallback onSubmitForDeleteCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginUndoCheckoutDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndUndoCheckoutDelegate;
        private System.Threading.SendOrPostCallback onUndoCheckoutCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginNotifySubscriptionForSynchronizedContentDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndNotifySubscriptionForSynchronizedContentDelegate;
        private System.Threading.SendOrPostCallback onNotifySubscriptionForSynchronizedContentCompletedDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate onBeginNotifySubscriptionForSynchronizedContentByTypeDelegate;
        private System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate onEndNotifySubscriptionForSynchronizedContentByTypeDelegate;
        private System.Threading.SendOrPostCallback onNotifySubscriptionForSynchronizedContentByTypeCompletedDelegate;
        public event System.EventHandler<CheckOutContentCompletedEventArgs2> CheckOutContentCompleted;
        public event System.EventHandler<CopyContentToFolderCompletedEventArgs2> CopyContentToFolderCompleted;
        public event System.EventHandler<GetContentForEditingCompletedEventArgs2> GetContentForEditingCompleted;
        public event System.EventHandler<DeleteContentItemCompletedEventArgs2> DeleteContentItemCompleted;
        public event System.EventHandler<GetAddViewLanguageCompletedEventArgs2> GetAddViewLanguageCompleted;
        public event System.EventHandler<GetAllCommentsCompletedEventArgs2> GetAllCommentsCompleted;
        public event System.EventHandler<GetAllTemplatesCompletedEventArgs2> GetAllTemplatesCompleted;
        public event System.EventHandler<UpdateContentMetaDataCompletedEventArgs2> UpdateContentMetaDataCompleted;
        public event System.EventHandler<GetAllUnassignedItemApprovalsCompletedEventArgs2> GetAllUnassignedItemApprovalsCompleted;
        public event System.EventHandler<GetChildContentCompletedEventArgs2> GetChildContentCompleted;
        public event System.EventHandler<GetContentCompletedEventArgs2> GetContentCompleted;
        public event System.EventHandler<GetContentByHistoryCompletedEventArgs2> GetContentByHistoryCompleted;
        public event System.EventHandler<GetContentStateCompletedEventArgs2> GetContentStateCompleted;
        public event System.EventHandler<GetContentStatusCompletedEventArgs2> GetContentStatusCompleted;
        public event System.EventHandler<GetDomainCompletedEventArgs2> GetDomainCompleted;
        public event System.EventHandler<MoveContentToFolderCompletedEventArgs2> MoveContentToFolderCompleted;
        public event System.EventHandler<PublishContentCompletedEventArgs2> PublishContentCompleted;
        public event System.EventHandler<RenameContentCompletedEventArgs2> RenameContentCompleted;
        public event System.EventHandler<SubmitForDeleteCompletedEventArgs2> SubmitForDeleteCompleted;
        public event System.EventHandler<UndoCheckoutCompletedEventArgs2> UndoCheckoutCompleted;
        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> NotifySubscriptionForSynchronizedContentCompleted;
        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> NotifySubscriptionForSynchronizedContentByTypeCompleted;
        
        public ContentHttpPostClient() {
        }
        
        public ContentHttpPostClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public ContentHttpPostClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ContentHttpPostClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ContentHttpPostClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CheckOutContentResponse2 ContentHttpPost.CheckOutContent(CheckOutContentRequest2 request) {
            return base.Channel.CheckOutContent(request);
        }
        
        public bool CheckOutContent(string ContentID) {
            CheckOutContentRequest2 inValue = new CheckOutContentRequest2();
            inValue.ContentID = ContentID;
            CheckOutContentResponse2 retVal = ((ContentHttpPost)(this)).CheckOutContent(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginCheckOutContent(CheckOutContentRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCheckOutContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCheckOutContent(string ContentID, System.AsyncCallback callback, object asyncState) {
            CheckOutContentRequest2 inValue = new CheckOutContentRequest2();
            inValue.ContentID = ContentID;
            return ((ContentHttpPost)(this)).BeginCheckOutContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CheckOutContentResponse2 ContentHttpPost.EndCheckOutContent(System.IAsyncResult result) {
            return base.Channel.EndCheckOutContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndCheckOutContent(System.IAsyncResult result) {
            CheckOutContentResponse2 retVal = ((ContentHttpPost)(this)).EndCheckOutContent(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginCheckOutContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            return this.BeginCheckOutContent(ContentID, callback, asyncState);
        }
        
        private object[] OnEndCheckOutContent(System.IAsyncResult result) {
            bool retVal = this.EndCheckOutContent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnCheckOutContentCompleted(object state) {
            if ((this.CheckOutContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.CheckOutContentCompleted(this, new CheckOutContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void CheckOutContentAsync(string ContentID) {
            this.CheckOutContentAsync(ContentID, null);
        }
        
        public void CheckOutContentAsync(string ContentID, object userState) {
            if ((this.onBeginCheckOutContentDelegate == null)) {
                this.onBeginCheckOutContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginCheckOutContent);
            }
            if ((this.onEndCheckOutContentDelegate == null)) {
                this.onEndCheckOutContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndCheckOutContent);
            }
            if ((this.onCheckOutContentCompletedDelegate == null)) {
                this.onCheckOutContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCheckOutContentCompleted);
            }
            base.InvokeAsync(this.onBeginCheckOutContentDelegate, new object[] {
                        ContentID}, this.onEndCheckOutContentDelegate, this.onCheckOutContentCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CopyContentToFolderResponse2 ContentHttpPost.CopyContentToFolder(CopyContentToFolderRequest2 request) {
            return base.Channel.CopyContentToFolder(request);
        }
        
        public ContentData CopyContentToFolder(string ContentID, string FolderID, string Language, string Publish) {
            CopyContentToFolderRequest2 inValue = new CopyContentToFolderRequest2();
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            inValue.Language = Language;
            inValue.Publish = Publish;
            CopyContentToFolderResponse2 retVal = ((ContentHttpPost)(this)).CopyContentToFolder(inValue);
            return retVal.ContentData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginCopyContentToFolder(CopyContentToFolderRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCopyContentToFolder(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCopyContentToFolder(string ContentID, string FolderID, string Language, string Publish, System.AsyncCallback callback, object asyncState) {
            CopyContentToFolderRequest2 inValue = new CopyContentToFolderRequest2();
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            inValue.Language = Language;
            inValue.Publish = Publish;
            return ((ContentHttpPost)(this)).BeginCopyContentToFolder(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CopyContentToFolderResponse2 ContentHttpPost.EndCopyContentToFolder(System.IAsyncResult result) {
            return base.Channel.EndCopyContentToFolder(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndCopyContentToFolder(System.IAsyncResult result) {
            CopyContentToFolderResponse2 retVal = ((ContentHttpPost)(this)).EndCopyContentToFolder(result);
            return retVal.ContentData;
        }
        
        private System.IAsyncResult OnBeginCopyContentToFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            string FolderID = ((string)(inValues[1]));
            string Language = ((string)(inValues[2]));
            string Publish = ((string)(inValues[3]));
            return this.BeginCopyContentToFolder(ContentID, FolderID, Language, Publish, callback, asyncState);
        }
        
        private object[] OnEndCopyContentToFolder(System.IAsyncResult result) {
            ContentData retVal = this.EndCopyContentToFolder(result);
            return new object[] {
                    retVal};
        }
        
        private void OnCopyContentToFolderCompleted(object state) {
            if ((this.CopyContentToFolderCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.CopyContentToFolderCompleted(this, new CopyContentToFolderCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void CopyContentToFolderAsync(string ContentID, string FolderID, string Language, string Publish) {
            this.CopyContentToFolderAsync(ContentID, FolderID, Language, Publish, null);
        }
        
        public void CopyContentToFolderAsync(string ContentID, string FolderID, string Language, string Publish, object userState) {
            if ((this.onBeginCopyContentToFolderDelegate == null)) {
                this.onBeginCopyContentToFolderDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginCopyContentToFolder);
            }
            if ((this.onEndCopyContentToFolderDelegate == null)) {
                this.onEndCopyContentToFolderDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndCopyContentToFolder);
            }
            if ((this.onCopyContentToFolderCompletedDelegate == null)) {
                this.onCopyContentToFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCopyContentToFolderCompleted);
            }
            base.InvokeAsync(this.onBeginCopyContentToFolderDelegate, new object[] {
                        ContentID,
                        FolderID,
                        Language,
                        Publish}, this.onEndCopyContentToFolderDelegate, this.onCopyContentToFolderCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentForEditingResponse2 ContentHttpPost.GetContentForEditing(GetContentForEditingRequest2 request) {
            return base.Channel.GetContentForEditing(request);
        }
        
        public ContentEditData GetContentForEditing(string ContentID) {
            GetContentForEditingRequest2 inValue = new GetContentForEditingRequest2();
            inValue.ContentID = ContentID;
            GetContentForEditingResponse2 retVal = ((ContentHttpPost)(this)).GetContentForEditing(inValue);
            return retVal.ContentEditData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginGetContentForEditing(GetContentForEditingRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContentForEditing(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContentForEditing(string ContentID, System.AsyncCallback callback, object asyncState) {
            GetContentForEditingRequest2 inValue = new GetContentForEditingRequest2();
            inValue.ContentID = ContentID;
            return ((ContentHttpPost)(this)).BeginGetContentForEditing(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentForEditingResponse2 ContentHttpPost.EndGetContentForEditing(System.IAsyncResult result) {
            return base.Channel.EndGetContentForEditing(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentEditData EndGetContentForEditing(System.IAsyncResult result) {
            GetContentForEditingResponse2 retVal = ((ContentHttpPost)(this)).EndGetContentForEditing(result);
            return retVal.ContentEditData;
        }
        
        private System.IAsyncResult OnBeginGetContentForEditing(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            return this.BeginGetContentForEditing(ContentID, callback, asyncState);
        }
        
        private object[] OnEndGetContentForEditing(System.IAsyncResult result) {
            ContentEditData retVal = this.EndGetContentForEditing(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetContentForEditingCompleted(object state) {
            if ((this.GetContentForEditingCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetContentForEditingCompleted(this, new GetContentForEditingCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetContentForEditingAsync(string ContentID) {
            this.GetContentForEditingAsync(ContentID, null);
        }
        
        public void GetContentForEditingAsync(string ContentID, object userState) {
            if ((this.onBeginGetContentForEditingDelegate == null)) {
                this.onBeginGetContentForEditingDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginGetContentForEditing);
            }
            if ((this.onEndGetContentForEditingDelegate == null)) {
                this.onEndGetContentForEditingDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndGetContentForEditing);
            }
            if ((this.onGetContentForEditingCompletedDelegate == null)) {
                this.onGetContentForEditingCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentForEditingCompleted);
            }
            base.InvokeAsync(this.onBeginGetContentForEditingDelegate, new object[] {
                        ContentID}, this.onEndGetContentForEditingDelegate, this.onGetContentForEditingCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeleteContentItemResponse2 ContentHttpPost.DeleteContentItem(DeleteContentItemRequest2 request) {
            return base.Channel.DeleteContentItem(request);
        }
        
        public bool DeleteContentItem(string ContentID) {
            DeleteContentItemRequest2 inValue = new DeleteContentItemRequest2();
            inValue.ContentID = ContentID;
            DeleteContentItemResponse2 retVal = ((ContentHttpPost)(this)).DeleteContentItem(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginDeleteContentItem(DeleteContentItemRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeleteContentItem(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDeleteContentItem(string ContentID, System.AsyncCallback callback, object asyncState) {
            DeleteContentItemRequest2 inValue = new DeleteContentItemRequest2();
            inValue.ContentID = ContentID;
            return ((ContentHttpPost)(this)).BeginDeleteContentItem(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeleteContentItemResponse2 ContentHttpPost.EndDeleteContentItem(System.IAsyncResult result) {
            return base.Channel.EndDeleteContentItem(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDeleteContentItem(System.IAsyncResult result) {
            DeleteContentItemResponse2 retVal = ((ContentHttpPost)(this)).EndDeleteContentItem(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginDeleteContentItem(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            return this.BeginDeleteContentItem(ContentID, callback, asyncState);
        }
        
        private object[] OnEndDeleteContentItem(System.IAsyncResult result) {
            bool retVal = this.EndDeleteContentItem(result);
            return new object[] {
                    retVal};
        }
        
        private void OnDeleteContentItemCompleted(object state) {
            if ((this.DeleteContentItemCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.DeleteContentItemCompleted(this, new DeleteContentItemCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void DeleteContentItemAsync(string ContentID) {
            this.DeleteContentItemAsync(ContentID, null);
        }
        
        public void DeleteContentItemAsync(string ContentID, object userState) {
            if ((this.onBeginDeleteContentItemDelegate == null)) {
                this.onBeginDeleteContentItemDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginDeleteContentItem);
            }
            if ((this.onEndDeleteContentItemDelegate == null)) {
                this.onEndDeleteContentItemDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndDeleteContentItem);
            }
            if ((this.onDeleteContentItemCompletedDelegate == null)) {
                this.onDeleteContentItemCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeleteContentItemCompleted);
            }
            base.InvokeAsync(this.onBeginDeleteContentItemDelegate, new object[] {
                        ContentID}, this.onEndDeleteContentItemDelegate, this.onDeleteContentItemCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAddViewLanguageResponse2 ContentHttpPost.GetAddViewLanguage(GetAddViewLanguageRequest2 request) {
            return base.Channel.GetAddViewLanguage(request);
        }
        
        public LanguageData[] GetAddViewLanguage(string ContentID) {
            GetAddViewLanguageRequest2 inValue = new GetAddViewLanguageRequest2();
            inValue.ContentID = ContentID;
            GetAddViewLanguageResponse2 retVal = ((ContentHttpPost)(this)).GetAddViewLanguage(inValue);
            return retVal.ArrayOfLanguageData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginGetAddViewLanguage(GetAddViewLanguageRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAddViewLanguage(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAddViewLanguage(string ContentID, System.AsyncCallback callback, object asyncState) {
            GetAddViewLanguageRequest2 inValue = new GetAddViewLanguageRequest2();
            inValue.ContentID = ContentID;
            return ((ContentHttpPost)(this)).BeginGetAddViewLanguage(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAddViewLanguageResponse2 ContentHttpPost.EndGetAddViewLanguage(System.IAsyncResult result) {
            return base.Channel.EndGetAddViewLanguage(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public LanguageData[] EndGetAddViewLanguage(System.IAsyncResult result) {
            GetAddViewLanguageResponse2 retVal = ((ContentHttpPost)(this)).EndGetAddViewLanguage(result);
            return retVal.ArrayOfLanguageData;
        }
        
        private System.IAsyncResult OnBeginGetAddViewLanguage(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            return this.BeginGetAddViewLanguage(ContentID, callback, asyncState);
        }
        
        private object[] OnEndGetAddViewLanguage(System.IAsyncResult result) {
            LanguageData[] retVal = this.EndGetAddViewLanguage(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetAddViewLanguageCompleted(object state) {
            if ((this.GetAddViewLanguageCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAddViewLanguageCompleted(this, new GetAddViewLanguageCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetAddViewLanguageAsync(string ContentID) {
            this.GetAddViewLanguageAsync(ContentID, null);
        }
        
        public void GetAddViewLanguageAsync(string ContentID, object userState) {
            if ((this.onBeginGetAddViewLanguageDelegate == null)) {
                this.onBeginGetAddViewLanguageDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginGetAddViewLanguage);
            }
            if ((this.onEndGetAddViewLanguageDelegate == null)) {
                this.onEndGetAddViewLanguageDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndGetAddViewLanguage);
            }
            if ((this.onGetAddViewLanguageCompletedDelegate == null)) {
                this.onGetAddViewLanguageCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAddViewLanguageCompleted);
            }
            base.InvokeAsync(this.onBeginGetAddViewLanguageDelegate, new object[] {
                        ContentID}, this.onEndGetAddViewLanguageDelegate, this.onGetAddViewLanguageCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllCommentsResponse2 ContentHttpPost.GetAllComments(GetAllCommentsRequest2 request) {
            return base.Channel.GetAllComments(request);
        }
        
        public CommentData[] GetAllComments(string KeyID, string CommentID, string RefID, string RefType, string UserID, string OrderBy) {
            GetAllCommentsRequest2 inValue = new GetAllCommentsRequest2();
            inValue.KeyID = KeyID;
            inValue.CommentID = CommentID;
            inValue.RefID = RefID;
            inValue.RefType = RefType;
            inValue.UserID = UserID;
            inValue.OrderBy = OrderBy;
            GetAllCommentsResponse2 retVal = ((ContentHttpPost)(this)).GetAllComments(inValue);
            return retVal.ArrayOfCommentData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginGetAllComments(GetAllCommentsRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAllComments(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAllComments(string KeyID, string CommentID, string RefID, string RefType, string UserID, string OrderBy, System.AsyncCallback callback, object asyncState) {
            GetAllCommentsRequest2 inValue = new GetAllCommentsRequest2();
            inValue.KeyID = KeyID;
            inValue.CommentID = CommentID;
            inValue.RefID = RefID;
            inValue.RefType = RefType;
            inValue.UserID = UserID;
            inValue.OrderBy = OrderBy;
            return ((ContentHttpPost)(this)).BeginGetAllComments(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllCommentsResponse2 ContentHttpPost.EndGetAllComments(System.IAsyncResult result) {
            return base.Channel.EndGetAllComments(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public CommentData[] EndGetAllComments(System.IAsyncResult result) {
            GetAllCommentsResponse2 retVal = ((ContentHttpPost)(this)).EndGetAllComments(result);
            return retVal.ArrayOfCommentData;
        }
        
        private System.IAsyncResult OnBeginGetAllComments(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string KeyID = ((string)(inValues[0]));
            string CommentID = ((string)(inValues[1]));
            string RefID = ((string)(inValues[2]));
            string RefType = ((string)(inValues[3]));
            string UserID = ((string)(inValues[4]));
            string OrderBy = ((string)(inValues[5]));
            return this.BeginGetAllComments(KeyID, CommentID, RefID, RefType, UserID, OrderBy, callback, asyncState);
        }
        
        private object[] OnEndGetAllComments(System.IAsyncResult result) {
            CommentData[] retVal = this.EndGetAllComments(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetAllCommentsCompleted(object state) {
            if ((this.GetAllCommentsCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAllCommentsCompleted(this, new GetAllCommentsCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetAllCommentsAsync(string KeyID, string CommentID, string RefID, string RefType, string UserID, string OrderBy) {
            this.GetAllCommentsAsync(KeyID, CommentID, RefID, RefType, UserID, OrderBy, null);
        }
        
        public void GetAllCommentsAsync(string KeyID, string CommentID, string RefID, string RefType, string UserID, string OrderBy, object userState) {
            if ((this.onBeginGetAllCommentsDelegate == null)) {
                this.onBeginGetAllCommentsDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginGetAllComments);
            }
            if ((this.onEndGetAllCommentsDelegate == null)) {
                this.onEndGetAllCommentsDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndGetAllComments);
            }
            if ((this.onGetAllCommentsCompletedDelegate == null)) {
                this.onGetAllCommentsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAllCommentsCompleted);
            }
            base.InvokeAsync(this.onBeginGetAllCommentsDelegate, new object[] {
                        KeyID,
                        CommentID,
                        RefID,
                        RefType,
                        UserID,
                        OrderBy}, this.onEndGetAllCommentsDelegate, this.onGetAllCommentsCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllTemplatesResponse2 ContentHttpPost.GetAllTemplates(GetAllTemplatesRequest2 request) {
            return base.Channel.GetAllTemplates(request);
        }
        
        public TemplateData[] GetAllTemplates(string OrderBy) {
            GetAllTemplatesRequest2 inValue = new GetAllTemplatesRequest2();
            inValue.OrderBy = OrderBy;
            GetAllTemplatesResponse2 retVal = ((ContentHttpPost)(this)).GetAllTemplates(inValue);
            return retVal.ArrayOfTemplateData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginGetAllTemplates(GetAllTemplatesRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAllTemplates(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAllTemplates(string OrderBy, System.AsyncCallback callback, object asyncState) {
            GetAllTemplatesRequest2 inValue = new GetAllTemplatesRequest2();
            inValue.OrderBy = OrderBy;
            return ((ContentHttpPost)(this)).BeginGetAllTemplates(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllTemplatesResponse2 ContentHttpPost.EndGetAllTemplates(System.IAsyncResult result) {
            return base.Channel.EndGetAllTemplates(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public TemplateData[] EndGetAllTemplates(System.IAsyncResult result) {
            GetAllTemplatesResponse2 retVal = ((ContentHttpPost)(this)).EndGetAllTemplates(result);
            return retVal.ArrayOfTemplateData;
        }
        
        private System.IAsyncResult OnBeginGetAllTemplates(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string OrderBy = ((string)(inValues[0]));
            return this.BeginGetAllTemplates(OrderBy, callback, asyncState);
        }
        
        private object[] OnEndGetAllTemplates(System.IAsyncResult result) {
            TemplateData[] retVal = this.EndGetAllTemplates(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetAllTemplatesCompleted(object state) {
            if ((this.GetAllTemplatesCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAllTemplatesCompleted(this, new GetAllTemplatesCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetAllTemplatesAsync(string OrderBy) {
            this.GetAllTemplatesAsync(OrderBy, null);
        }
        
        public void GetAllTemplatesAsync(string OrderBy, object userState) {
            if ((this.onBeginGetAllTemplatesDelegate == null)) {
                this.onBeginGetAllTemplatesDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginGetAllTemplates);
            }
            if ((this.onEndGetAllTemplatesDelegate == null)) {
                this.onEndGetAllTemplatesDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndGetAllTemplates);
            }
            if ((this.onGetAllTemplatesCompletedDelegate == null)) {
                this.onGetAllTemplatesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAllTemplatesCompleted);
            }
            base.InvokeAsync(this.onBeginGetAllTemplatesDelegate, new object[] {
                        OrderBy}, this.onEndGetAllTemplatesDelegate, this.onGetAllTemplatesCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        UpdateContentMetaDataResponse2 ContentHttpPost.UpdateContentMetaData(UpdateContentMetaDataRequest2 request) {
            return base.Channel.UpdateContentMetaData(request);
        }
        
        public bool UpdateContentMetaData(string ContentID, string MetaDataTypeID, string MetaDataText) {
            UpdateContentMetaDataRequest2 inValue = new UpdateContentMetaDataRequest2();
            inValue.ContentID = ContentID;
            inValue.MetaDataTypeID = MetaDataTypeID;
            inValue.MetaDataText = MetaDataText;
            UpdateContentMetaDataResponse2 retVal = ((ContentHttpPost)(this)).UpdateContentMetaData(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginUpdateContentMetaData(UpdateContentMetaDataRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginUpdateContentMetaData(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginUpdateContentMetaData(string ContentID, string MetaDataTypeID, string MetaDataText, System.AsyncCallback callback, object asyncState) {
            UpdateContentMetaDataRequest2 inValue = new UpdateContentMetaDataRequest2();
            inValue.ContentID = ContentID;
            inValue.MetaDataTypeID = MetaDataTypeID;
            inValue.MetaDataText = MetaDataText;
            return ((ContentHttpPost)(this)).BeginUpdateContentMetaData(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        UpdateContentMetaDataResponse2 ContentHttpPost.EndUpdateContentMetaData(System.IAsyncResult result) {
            return base.Channel.EndUpdateContentMetaData(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndUpdateContentMetaData(System.IAsyncResult result) {
            UpdateContentMetaDataResponse2 retVal = ((ContentHttpPost)(this)).EndUpdateContentMetaData(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginUpdateContentMetaData(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            string MetaDataTypeID = ((string)(inValues[1]));
            string MetaDataText = ((string)(inValues[2]));
            return this.BeginUpdateContentMetaData(ContentID, MetaDataTypeID, MetaDataText, callback, asyncState);
        }
        
        private object[] OnEndUpdateContentMetaData(System.IAsyncResult result) {
            bool retVal = this.EndUpdateContentMetaData(result);
            return new object[] {
                    retVal};
        }
        
        private void OnUpdateContentMetaDataCompleted(object state) {
            if ((this.UpdateContentMetaDataCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.UpdateContentMetaDataCompleted(this, new UpdateContentMetaDataCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void UpdateContentMetaDataAsync(string ContentID, string MetaDataTypeID, string MetaDataText) {
            this.UpdateContentMetaDataAsync(ContentID, MetaDataTypeID, MetaDataText, null);
        }
        
        public void UpdateContentMetaDataAsync(string ContentID, string MetaDataTypeID, string MetaDataText, object userState) {
            if ((this.onBeginUpdateContentMetaDataDelegate == null)) {
                this.onBeginUpdateContentMetaDataDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginUpdateContentMetaData);
            }
            if ((this.onEndUpdateContentMetaDataDelegate == null)) {
                this.onEndUpdateContentMetaDataDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndUpdateContentMetaData);
            }
            if ((this.onUpdateContentMetaDataCompletedDelegate == null)) {
                this.onUpdateContentMetaDataCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnUpdateContentMetaDataCompleted);
            }
            base.InvokeAsync(this.onBeginUpdateContentMetaDataDelegate, new object[] {
                        ContentID,
                        MetaDataTypeID,
                        MetaDataText}, this.onEndUpdateContentMetaDataDelegate, this.onUpdateContentMetaDataCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllUnassignedItemApprovalsResponse2 ContentHttpPost.GetAllUnassignedItemApprovals(GetAllUnassignedItemApprovalsRequest2 request) {
            return base.Channel.GetAllUnassignedItemApprovals(request);
        }
        
        public ApprovalData[] GetAllUnassignedItemApprovals(string ContentID, string ItemType) {
            GetAllUnassignedItemApprovalsRequest2 inValue = new GetAllUnassignedItemApprovalsRequest2();
            inValue.ContentID = ContentID;
            inValue.ItemType = ItemType;
            GetAllUnassignedItemApprovalsResponse2 retVal = ((ContentHttpPost)(this)).GetAllUnassignedItemApprovals(inValue);
            return retVal.ArrayOfApprovalData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginGetAllUnassignedItemApprovals(GetAllUnassignedItemApprovalsRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAllUnassignedItemApprovals(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAllUnassignedItemApprovals(string ContentID, string ItemType, System.AsyncCallback callback, object asyncState) {
            GetAllUnassignedItemApprovalsRequest2 inValue = new GetAllUnassignedItemApprovalsRequest2();
            inValue.ContentID = ContentID;
            inValue.ItemType = ItemType;
            return ((ContentHttpPost)(this)).BeginGetAllUnassignedItemApprovals(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllUnassignedItemApprovalsResponse2 ContentHttpPost.EndGetAllUnassignedItemApprovals(System.IAsyncResult result) {
            return base.Channel.EndGetAllUnassignedItemApprovals(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ApprovalData[] EndGetAllUnassignedItemApprovals(System.IAsyncResult result) {
            GetAllUnassignedItemApprovalsResponse2 retVal = ((ContentHttpPost)(this)).EndGetAllUnassignedItemApprovals(result);
            return retVal.ArrayOfApprovalData;
        }
        
        private System.IAsyncResult OnBeginGetAllUnassignedItemApprovals(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            string ItemType = ((string)(inValues[1]));
            return this.BeginGetAllUnassignedItemApprovals(ContentID, ItemType, callback, asyncState);
        }
        
        private object[] OnEndGetAllUnassignedItemApprovals(System.IAsyncResult result) {
            ApprovalData[] retVal = this.EndGetAllUnassignedItemApprovals(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetAllUnassignedItemApprovalsCompleted(object state) {
            if ((this.GetAllUnassignedItemApprovalsCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAllUnassignedItemApprovalsCompleted(this, new GetAllUnassignedItemApprovalsCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetAllUnassignedItemApprovalsAsync(string ContentID, string ItemType) {
            this.GetAllUnassignedItemApprovalsAsync(ContentID, ItemType, null);
        }
        
        public void GetAllUnassignedItemApprovalsAsync(string ContentID, string ItemType, object userState) {
            if ((this.onBeginGetAllUnassignedItemApprovalsDelegate == null)) {
                this.onBeginGetAllUnassignedItemApprovalsDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginGetAllUnassignedItemApprovals);
            }
            if ((this.onEndGetAllUnassignedItemApprovalsDelegate == null)) {
                this.onEndGetAllUnassignedItemApprovalsDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndGetAllUnassignedItemApprovals);
            }
            if ((this.onGetAllUnassignedItemApprovalsCompletedDelegate == null)) {
                this.onGetAllUnassignedItemApprovalsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAllUnassignedItemApprovalsCompleted);
            }
            base.InvokeAsync(this.onBeginGetAllUnassignedItemApprovalsDelegate, new object[] {
                        ContentID,
                        ItemType}, this.onEndGetAllUnassignedItemApprovalsDelegate, this.onGetAllUnassignedItemApprovalsCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildContentResponse2 ContentHttpPost.GetChildContent(GetChildContentRequest2 request) {
            return base.Channel.GetChildContent(request);
        }
        
        public ContentData[] GetChildContent(string FolderID, string Recursive, string OrderBy) {
            GetChildContentRequest2 inValue = new GetChildContentRequest2();
            inValue.FolderID = FolderID;
            inValue.Recursive = Recursive;
            inValue.OrderBy = OrderBy;
            GetChildContentResponse2 retVal = ((ContentHttpPost)(this)).GetChildContent(inValue);
            return retVal.ArrayOfContentData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginGetChildContent(GetChildContentRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetChildContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetChildContent(string FolderID, string Recursive, string OrderBy, System.AsyncCallback callback, object asyncState) {
            GetChildContentRequest2 inValue = new GetChildContentRequest2();
            inValue.FolderID = FolderID;
            inValue.Recursive = Recursive;
            inValue.OrderBy = OrderBy;
            return ((ContentHttpPost)(this)).BeginGetChildContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildContentResponse2 ContentHttpPost.EndGetChildContent(System.IAsyncResult result) {
            return base.Channel.EndGetChildContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData[] EndGetChildContent(System.IAsyncResult result) {
            GetChildContentResponse2 retVal = ((ContentHttpPost)(this)).EndGetChildContent(result);
            return retVal.ArrayOfContentData;
        }
        
        private System.IAsyncResult OnBeginGetChildContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string FolderID = ((string)(inValues[0]));
            string Recursive = ((string)(inValues[1]));
            string OrderBy = ((string)(inValues[2]));
            return this.BeginGetChildContent(FolderID, Recursive, OrderBy, callback, asyncState);
        }
        
        private object[] OnEndGetChildContent(System.IAsyncResult result) {
            ContentData[] retVal = this.EndGetChildContent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetChildContentCompleted(object state) {
            if ((this.GetChildContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetChildContentCompleted(this, new GetChildContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetChildContentAsync(string FolderID, string Recursive, string OrderBy) {
            this.GetChildContentAsync(FolderID, Recursive, OrderBy, null);
        }
        
        public void GetChildContentAsync(string FolderID, string Recursive, string OrderBy, object userState) {
            if ((this.onBeginGetChildContentDelegate == null)) {
                this.onBeginGetChildContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginGetChildContent);
            }
            if ((this.onEndGetChildContentDelegate == null)) {
                this.onEndGetChildContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndGetChildContent);
            }
            if ((this.onGetChildContentCompletedDelegate == null)) {
                this.onGetChildContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetChildContentCompleted);
            }
            base.InvokeAsync(this.onBeginGetChildContentDelegate, new object[] {
                        FolderID,
                        Recursive,
                        OrderBy}, this.onEndGetChildContentDelegate, this.onGetChildContentCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentResponse2 ContentHttpPost.GetContent(GetContentRequest2 request) {
            return base.Channel.GetContent(request);
        }
        
        public ContentData GetContent(string ContentID, string ResultType) {
            GetContentRequest2 inValue = new GetContentRequest2();
            inValue.ContentID = ContentID;
            inValue.ResultType = ResultType;
            GetContentResponse2 retVal = ((ContentHttpPost)(this)).GetContent(inValue);
            return retVal.ContentData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginGetContent(GetContentRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContent(string ContentID, string ResultType, System.AsyncCallback callback, object asyncState) {
            GetContentRequest2 inValue = new GetContentRequest2();
            inValue.ContentID = ContentID;
            inValue.ResultType = ResultType;
            return ((ContentHttpPost)(this)).BeginGetContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentResponse2 ContentHttpPost.EndGetContent(System.IAsyncResult result) {
            return base.Channel.EndGetContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndGetContent(System.IAsyncResult result) {
            GetContentResponse2 retVal = ((ContentHttpPost)(this)).EndGetContent(result);
            return retVal.ContentData;
        }
        
        private System.IAsyncResult OnBeginGetContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            string ResultType = ((string)(inValues[1]));
            return this.BeginGetContent(ContentID, ResultType, callback, asyncState);
        }
        
        private object[] OnEndGetContent(System.IAsyncResult result) {
            ContentData retVal = this.EndGetContent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetContentCompleted(object state) {
            if ((this.GetContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetContentCompleted(this, new GetContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetContentAsync(string ContentID, string ResultType) {
            this.GetContentAsync(ContentID, ResultType, null);
        }
        
        public void GetContentAsync(string ContentID, string ResultType, object userState) {
            if ((this.onBeginGetContentDelegate == null)) {
                this.onBeginGetContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginGetContent);
            }
            if ((this.onEndGetContentDelegate == null)) {
                this.onEndGetContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndGetContent);
            }
            if ((this.onGetContentCompletedDelegate == null)) {
                this.onGetContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentCompleted);
            }
            base.InvokeAsync(this.onBeginGetContentDelegate, new object[] {
                        ContentID,
                        ResultType}, this.onEndGetContentDelegate, this.onGetContentCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentByHistoryResponse2 ContentHttpPost.GetContentByHistory(GetContentByHistoryRequest2 request) {
            return base.Channel.GetContentByHistory(request);
        }
        
        public ContentData GetContentByHistory(string HistoryID) {
            GetContentByHistoryRequest2 inValue = new GetContentByHistoryRequest2();
            inValue.HistoryID = HistoryID;
            GetContentByHistoryResponse2 retVal = ((ContentHttpPost)(this)).GetContentByHistory(inValue);
            return retVal.ContentData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginGetContentByHistory(GetContentByHistoryRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContentByHistory(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContentByHistory(string HistoryID, System.AsyncCallback callback, object asyncState) {
            GetContentByHistoryRequest2 inValue = new GetContentByHistoryRequest2();
            inValue.HistoryID = HistoryID;
            return ((ContentHttpPost)(this)).BeginGetContentByHistory(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentByHistoryResponse2 ContentHttpPost.EndGetContentByHistory(System.IAsyncResult result) {
            return base.Channel.EndGetContentByHistory(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndGetContentByHistory(System.IAsyncResult result) {
            GetContentByHistoryResponse2 retVal = ((ContentHttpPost)(this)).EndGetContentByHistory(result);
            return retVal.ContentData;
        }
        
        private System.IAsyncResult OnBeginGetContentByHistory(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string HistoryID = ((string)(inValues[0]));
            return this.BeginGetContentByHistory(HistoryID, callback, asyncState);
        }
        
        private object[] OnEndGetContentByHistory(System.IAsyncResult result) {
            ContentData retVal = this.EndGetContentByHistory(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetContentByHistoryCompleted(object state) {
            if ((this.GetContentByHistoryCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetContentByHistoryCompleted(this, new GetContentByHistoryCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetContentByHistoryAsync(string HistoryID) {
            this.GetContentByHistoryAsync(HistoryID, null);
        }
        
        public void GetContentByHistoryAsync(string HistoryID, object userState) {
            if ((this.onBeginGetContentByHistoryDelegate == null)) {
                this.onBeginGetContentByHistoryDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginGetContentByHistory);
            }
            if ((this.onEndGetContentByHistoryDelegate == null)) {
                this.onEndGetContentByHistoryDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndGetContentByHistory);
            }
            if ((this.onGetContentByHistoryCompletedDelegate == null)) {
                this.onGetContentByHistoryCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentByHistoryCompleted);
            }
            base.InvokeAsync(this.onBeginGetContentByHistoryDelegate, new object[] {
                        HistoryID}, this.onEndGetContentByHistoryDelegate, this.onGetContentByHistoryCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentStateResponse2 ContentHttpPost.GetContentState(GetContentStateRequest2 request) {
            return base.Channel.GetContentState(request);
        }
        
        public ContentStateData GetContentState(string ContentID) {
            GetContentStateRequest2 inValue = new GetContentStateRequest2();
            inValue.ContentID = ContentID;
            GetContentStateResponse2 retVal = ((ContentHttpPost)(this)).GetContentState(inValue);
            return retVal.ContentStateData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginGetContentState(GetContentStateRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContentState(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContentState(string ContentID, System.AsyncCallback callback, object asyncState) {
            GetContentStateRequest2 inValue = new GetContentStateRequest2();
            inValue.ContentID = ContentID;
            return ((ContentHttpPost)(this)).BeginGetContentState(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentStateResponse2 ContentHttpPost.EndGetContentState(System.IAsyncResult result) {
            return base.Channel.EndGetContentState(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentStateData EndGetContentState(System.IAsyncResult result) {
            GetContentStateResponse2 retVal = ((ContentHttpPost)(this)).EndGetContentState(result);
            return retVal.ContentStateData;
        }
        
        private System.IAsyncResult OnBeginGetContentState(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            return this.BeginGetContentState(ContentID, callback, asyncState);
        }
        
        private object[] OnEndGetContentState(System.IAsyncResult result) {
            ContentStateData retVal = this.EndGetContentState(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetContentStateCompleted(object state) {
            if ((this.GetContentStateCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetContentStateCompleted(this, new GetContentStateCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetContentStateAsync(string ContentID) {
            this.GetContentStateAsync(ContentID, null);
        }
        
        public void GetContentStateAsync(string ContentID, object userState) {
            if ((this.onBeginGetContentStateDelegate == null)) {
                this.onBeginGetContentStateDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginGetContentState);
            }
            if ((this.onEndGetContentStateDelegate == null)) {
                this.onEndGetContentStateDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndGetContentState);
            }
            if ((this.onGetContentStateCompletedDelegate == null)) {
                this.onGetContentStateCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentStateCompleted);
            }
            base.InvokeAsync(this.onBeginGetContentStateDelegate, new object[] {
                        ContentID}, this.onEndGetContentStateDelegate, this.onGetContentStateCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentStatusResponse2 ContentHttpPost.GetContentStatus(GetContentStatusRequest2 request) {
            return base.Channel.GetContentStatus(request);
        }
        
        public string GetContentStatus(string ContentID) {
            GetContentStatusRequest2 inValue = new GetContentStatusRequest2();
            inValue.ContentID = ContentID;
            GetContentStatusResponse2 retVal = ((ContentHttpPost)(this)).GetContentStatus(inValue);
            return retVal.@string;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginGetContentStatus(GetContentStatusRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContentStatus(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContentStatus(string ContentID, System.AsyncCallback callback, object asyncState) {
            GetContentStatusRequest2 inValue = new GetContentStatusRequest2();
            inValue.ContentID = ContentID;
            return ((ContentHttpPost)(this)).BeginGetContentStatus(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentStatusResponse2 ContentHttpPost.EndGetContentStatus(System.IAsyncResult result) {
            return base.Channel.EndGetContentStatus(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndGetContentStatus(System.IAsyncResult result) {
            GetContentStatusResponse2 retVal = ((ContentHttpPost)(this)).EndGetContentStatus(result);
            return retVal.@string;
        }
        
        private System.IAsyncResult OnBeginGetContentStatus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            return this.BeginGetContentStatus(ContentID, callback, asyncState);
        }
        
        private object[] OnEndGetContentStatus(System.IAsyncResult result) {
            string retVal = this.EndGetContentStatus(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetContentStatusCompleted(object state) {
            if ((this.GetContentStatusCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetContentStatusCompleted(this, new GetContentStatusCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetContentStatusAsync(string ContentID) {
            this.GetContentStatusAsync(ContentID, null);
        }
        
        public void GetContentStatusAsync(string ContentID, object userState) {
            if ((this.onBeginGetContentStatusDelegate == null)) {
                this.onBeginGetContentStatusDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginGetContentStatus);
            }
            if ((this.onEndGetContentStatusDelegate == null)) {
                this.onEndGetContentStatusDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndGetContentStatus);
            }
            if ((this.onGetContentStatusCompletedDelegate == null)) {
                this.onGetContentStatusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentStatusCompleted);
            }
            base.InvokeAsync(this.onBeginGetContentStatusDelegate, new object[] {
                        ContentID}, this.onEndGetContentStatusDelegate, this.onGetContentStatusCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetDomainResponse2 ContentHttpPost.GetDomain(GetDomainRequest2 request) {
            return base.Channel.GetDomain(request);
        }
        
        public string GetDomain(string ContentID) {
            GetDomainRequest2 inValue = new GetDomainRequest2();
            inValue.ContentID = ContentID;
            GetDomainResponse2 retVal = ((ContentHttpPost)(this)).GetDomain(inValue);
            return retVal.@string;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginGetDomain(GetDomainRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetDomain(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetDomain(string ContentID, System.AsyncCallback callback, object asyncState) {
            GetDomainRequest2 inValue = new GetDomainRequest2();
            inValue.ContentID = ContentID;
            return ((ContentHttpPost)(this)).BeginGetDomain(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetDomainResponse2 ContentHttpPost.EndGetDomain(System.IAsyncResult result) {
            return base.Channel.EndGetDomain(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndGetDomain(System.IAsyncResult result) {
            GetDomainResponse2 retVal = ((ContentHttpPost)(this)).EndGetDomain(result);
            return retVal.@string;
        }
        
        private System.IAsyncResult OnBeginGetDomain(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            return this.BeginGetDomain(ContentID, callback, asyncState);
        }
        
        private object[] OnEndGetDomain(System.IAsyncResult result) {
            string retVal = this.EndGetDomain(result);
            return new object[] {
                    retVal};
        }
        
        private void OnGetDomainCompleted(object state) {
            if ((this.GetDomainCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetDomainCompleted(this, new GetDomainCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetDomainAsync(string ContentID) {
            this.GetDomainAsync(ContentID, null);
        }
        
        public void GetDomainAsync(string ContentID, object userState) {
            if ((this.onBeginGetDomainDelegate == null)) {
                this.onBeginGetDomainDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginGetDomain);
            }
            if ((this.onEndGetDomainDelegate == null)) {
                this.onEndGetDomainDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndGetDomain);
            }
            if ((this.onGetDomainCompletedDelegate == null)) {
                this.onGetDomainCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetDomainCompleted);
            }
            base.InvokeAsync(this.onBeginGetDomainDelegate, new object[] {
                        ContentID}, this.onEndGetDomainDelegate, this.onGetDomainCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        MoveContentToFolderResponse2 ContentHttpPost.MoveContentToFolder(MoveContentToFolderRequest2 request) {
            return base.Channel.MoveContentToFolder(request);
        }
        
        public ContentData MoveContentToFolder(string ContentID, string ContentLanguage, string FolderID) {
            MoveContentToFolderRequest2 inValue = new MoveContentToFolderRequest2();
            inValue.ContentID = ContentID;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderID = FolderID;
            MoveContentToFolderResponse2 retVal = ((ContentHttpPost)(this)).MoveContentToFolder(inValue);
            return retVal.ContentData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginMoveContentToFolder(MoveContentToFolderRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginMoveContentToFolder(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginMoveContentToFolder(string ContentID, string ContentLanguage, string FolderID, System.AsyncCallback callback, object asyncState) {
            MoveContentToFolderRequest2 inValue = new MoveContentToFolderRequest2();
            inValue.ContentID = ContentID;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderID = FolderID;
            return ((ContentHttpPost)(this)).BeginMoveContentToFolder(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        MoveContentToFolderResponse2 ContentHttpPost.EndMoveContentToFolder(System.IAsyncResult result) {
            return base.Channel.EndMoveContentToFolder(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndMoveContentToFolder(System.IAsyncResult result) {
            MoveContentToFolderResponse2 retVal = ((ContentHttpPost)(this)).EndMoveContentToFolder(result);
            return retVal.ContentData;
        }
        
        private System.IAsyncResult OnBeginMoveContentToFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            string ContentLanguage = ((string)(inValues[1]));
            string FolderID = ((string)(inValues[2]));
            return this.BeginMoveContentToFolder(ContentID, ContentLanguage, FolderID, callback, asyncState);
        }
        
        private object[] OnEndMoveContentToFolder(System.IAsyncResult result) {
            ContentData retVal = this.EndMoveContentToFolder(result);
            return new object[] {
                    retVal};
        }
        
        private void OnMoveContentToFolderCompleted(object state) {
            if ((this.MoveContentToFolderCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.MoveContentToFolderCompleted(this, new MoveContentToFolderCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void MoveContentToFolderAsync(string ContentID, string ContentLanguage, string FolderID) {
            this.MoveContentToFolderAsync(ContentID, ContentLanguage, FolderID, null);
        }
        
        public void MoveContentToFolderAsync(string ContentID, string ContentLanguage, string FolderID, object userState) {
            if ((this.onBeginMoveContentToFolderDelegate == null)) {
                this.onBeginMoveContentToFolderDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginMoveContentToFolder);
            }
            if ((this.onEndMoveContentToFolderDelegate == null)) {
                this.onEndMoveContentToFolderDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndMoveContentToFolder);
            }
            if ((this.onMoveContentToFolderCompletedDelegate == null)) {
                this.onMoveContentToFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnMoveContentToFolderCompleted);
            }
            base.InvokeAsync(this.onBeginMoveContentToFolderDelegate, new object[] {
                        ContentID,
                        ContentLanguage,
                        FolderID}, this.onEndMoveContentToFolderDelegate, this.onMoveContentToFolderCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        PublishContentResponse2 ContentHttpPost.PublishContent(PublishContentRequest2 request) {
            return base.Channel.PublishContent(request);
        }
        
        public bool PublishContent(string ContentID, string FolderID, string ContentLanguage, string DontCreateTask, string UserID, string TaskTitle) {
            PublishContentRequest2 inValue = new PublishContentRequest2();
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            inValue.ContentLanguage = ContentLanguage;
            inValue.DontCreateTask = DontCreateTask;
            inValue.UserID = UserID;
            inValue.TaskTitle = TaskTitle;
            PublishContentResponse2 retVal = ((ContentHttpPost)(this)).PublishContent(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginPublishContent(PublishContentRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginPublishContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginPublishContent(string ContentID, string FolderID, string ContentLanguage, string DontCreateTask, string UserID, string TaskTitle, System.AsyncCallback callback, object asyncState) {
            PublishContentRequest2 inValue = new PublishContentRequest2();
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            inValue.ContentLanguage = ContentLanguage;
            inValue.DontCreateTask = DontCreateTask;
            inValue.UserID = UserID;
            inValue.TaskTitle = TaskTitle;
            return ((ContentHttpPost)(this)).BeginPublishContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        PublishContentResponse2 ContentHttpPost.EndPublishContent(System.IAsyncResult result) {
            return base.Channel.EndPublishContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndPublishContent(System.IAsyncResult result) {
            PublishContentResponse2 retVal = ((ContentHttpPost)(this)).EndPublishContent(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginPublishContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            string FolderID = ((string)(inValues[1]));
            string ContentLanguage = ((string)(inValues[2]));
            string DontCreateTask = ((string)(inValues[3]));
            string UserID = ((string)(inValues[4]));
            string TaskTitle = ((string)(inValues[5]));
            return this.BeginPublishContent(ContentID, FolderID, ContentLanguage, DontCreateTask, UserID, TaskTitle, callback, asyncState);
        }
        
        private object[] OnEndPublishContent(System.IAsyncResult result) {
            bool retVal = this.EndPublishContent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnPublishContentCompleted(object state) {
            if ((this.PublishContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.PublishContentCompleted(this, new PublishContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void PublishContentAsync(string ContentID, string FolderID, string ContentLanguage, string DontCreateTask, string UserID, string TaskTitle) {
            this.PublishContentAsync(ContentID, FolderID, ContentLanguage, DontCreateTask, UserID, TaskTitle, null);
        }
        
        public void PublishContentAsync(string ContentID, string FolderID, string ContentLanguage, string DontCreateTask, string UserID, string TaskTitle, object userState) {
            if ((this.onBeginPublishContentDelegate == null)) {
                this.onBeginPublishContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginPublishContent);
            }
            if ((this.onEndPublishContentDelegate == null)) {
                this.onEndPublishContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndPublishContent);
            }
            if ((this.onPublishContentCompletedDelegate == null)) {
                this.onPublishContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnPublishContentCompleted);
            }
            base.InvokeAsync(this.onBeginPublishContentDelegate, new object[] {
                        ContentID,
                        FolderID,
                        ContentLanguage,
                        DontCreateTask,
                        UserID,
                        TaskTitle}, this.onEndPublishContentDelegate, this.onPublishContentCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RenameContentResponse2 ContentHttpPost.RenameContent(RenameContentRequest2 request) {
            return base.Channel.RenameContent(request);
        }
        
        public ContentData RenameContent(string ContentID, string Title) {
            RenameContentRequest2 inValue = new RenameContentRequest2();
            inValue.ContentID = ContentID;
            inValue.Title = Title;
            RenameContentResponse2 retVal = ((ContentHttpPost)(this)).RenameContent(inValue);
            return retVal.ContentData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginRenameContent(RenameContentRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRenameContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRenameContent(string ContentID, string Title, System.AsyncCallback callback, object asyncState) {
            RenameContentRequest2 inValue = new RenameContentRequest2();
            inValue.ContentID = ContentID;
            inValue.Title = Title;
            return ((ContentHttpPost)(this)).BeginRenameContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RenameContentResponse2 ContentHttpPost.EndRenameContent(System.IAsyncResult result) {
            return base.Channel.EndRenameContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndRenameContent(System.IAsyncResult result) {
            RenameContentResponse2 retVal = ((ContentHttpPost)(this)).EndRenameContent(result);
            return retVal.ContentData;
        }
        
        private System.IAsyncResult OnBeginRenameContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            string Title = ((string)(inValues[1]));
            return this.BeginRenameContent(ContentID, Title, callback, asyncState);
        }
        
        private object[] OnEndRenameContent(System.IAsyncResult result) {
            ContentData retVal = this.EndRenameContent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnRenameContentCompleted(object state) {
            if ((this.RenameContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.RenameContentCompleted(this, new RenameContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void RenameContentAsync(string ContentID, string Title) {
            this.RenameContentAsync(ContentID, Title, null);
        }
        
        public void RenameContentAsync(string ContentID, string Title, object userState) {
            if ((this.onBeginRenameContentDelegate == null)) {
                this.onBeginRenameContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginRenameContent);
            }
            if ((this.onEndRenameContentDelegate == null)) {
                this.onEndRenameContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndRenameContent);
            }
            if ((this.onRenameContentCompletedDelegate == null)) {
                this.onRenameContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRenameContentCompleted);
            }
            base.InvokeAsync(this.onBeginRenameContentDelegate, new object[] {
                        ContentID,
                        Title}, this.onEndRenameContentDelegate, this.onRenameContentCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SubmitForDeleteResponse2 ContentHttpPost.SubmitForDelete(SubmitForDeleteRequest2 request) {
            return base.Channel.SubmitForDelete(request);
        }
        
        public bool SubmitForDelete(string ContentID, string FolderID) {
            SubmitForDeleteRequest2 inValue = new SubmitForDeleteRequest2();
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            SubmitForDeleteResponse2 retVal = ((ContentHttpPost)(this)).SubmitForDelete(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginSubmitForDelete(SubmitForDeleteRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSubmitForDelete(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSubmitForDelete(string ContentID, string FolderID, System.AsyncCallback callback, object asyncState) {
            SubmitForDeleteRequest2 inValue = new SubmitForDeleteRequest2();
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            return ((ContentHttpPost)(this)).BeginSubmitForDelete(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SubmitForDeleteResponse2 ContentHttpPost.EndSubmitForDelete(System.IAsyncResult result) {
            return base.Channel.EndSubmitForDelete(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndSubmitForDelete(System.IAsyncResult result) {
            SubmitForDeleteResponse2 retVal = ((ContentHttpPost)(this)).EndSubmitForDelete(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginSubmitForDelete(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            string FolderID = ((string)(inValues[1]));
            return this.BeginSubmitForDelete(ContentID, FolderID, callback, asyncState);
        }
        
        private object[] OnEndSubmitForDelete(System.IAsyncResult result) {
            bool retVal = this.EndSubmitForDelete(result);
            return new object[] {
                    retVal};
        }
        
        private void OnSubmitForDeleteCompleted(object state) {
            if ((this.SubmitForDeleteCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.SubmitForDeleteCompleted(this, new SubmitForDeleteCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SubmitForDeleteAsync(string ContentID, string FolderID) {
            this.SubmitForDeleteAsync(ContentID, FolderID, null);
        }
        
        public void SubmitForDeleteAsync(string ContentID, string FolderID, object userState) {
            if ((this.onBeginSubmitForDeleteDelegate == null)) {
                this.onBeginSubmitForDeleteDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginSubmitForDelete);
            }
            if ((this.onEndSubmitForDeleteDelegate == null)) {
                this.onEndSubmitForDeleteDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndSubmitForDelete);
            }
            if ((this.onSubmitForDeleteCompletedDelegate == null)) {
                this.onSubmitForDeleteCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSubmitForDeleteCompleted);
            }
            base.InvokeAsync(this.onBeginSubmitForDeleteDelegate, new object[] {
                        ContentID,
                        FolderID}, this.onEndSubmitForDeleteDelegate, this.onSubmitForDeleteCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        UndoCheckoutResponse2 ContentHttpPost.UndoCheckout(UndoCheckoutRequest2 request) {
            return base.Channel.UndoCheckout(request);
        }
        
        public bool UndoCheckout(string ContentID) {
            UndoCheckoutRequest2 inValue = new UndoCheckoutRequest2();
            inValue.ContentID = ContentID;
            UndoCheckoutResponse2 retVal = ((ContentHttpPost)(this)).UndoCheckout(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginUndoCheckout(UndoCheckoutRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginUndoCheckout(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginUndoCheckout(string ContentID, System.AsyncCallback callback, object asyncState) {
            UndoCheckoutRequest2 inValue = new UndoCheckoutRequest2();
            inValue.ContentID = ContentID;
            return ((ContentHttpPost)(this)).BeginUndoCheckout(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        UndoCheckoutResponse2 ContentHttpPost.EndUndoCheckout(System.IAsyncResult result) {
            return base.Channel.EndUndoCheckout(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndUndoCheckout(System.IAsyncResult result) {
            UndoCheckoutResponse2 retVal = ((ContentHttpPost)(this)).EndUndoCheckout(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginUndoCheckout(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string ContentID = ((string)(inValues[0]));
            return this.BeginUndoCheckout(ContentID, callback, asyncState);
        }
        
        private object[] OnEndUndoCheckout(System.IAsyncResult result) {
            bool retVal = this.EndUndoCheckout(result);
            return new object[] {
                    retVal};
        }
        
        private void OnUndoCheckoutCompleted(object state) {
            if ((this.UndoCheckoutCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.UndoCheckoutCompleted(this, new UndoCheckoutCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void UndoCheckoutAsync(string ContentID) {
            this.UndoCheckoutAsync(ContentID, null);
        }
        
        public void UndoCheckoutAsync(string ContentID, object userState) {
            if ((this.onBeginUndoCheckoutDelegate == null)) {
                this.onBeginUndoCheckoutDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginUndoCheckout);
            }
            if ((this.onEndUndoCheckoutDelegate == null)) {
                this.onEndUndoCheckoutDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndUndoCheckout);
            }
            if ((this.onUndoCheckoutCompletedDelegate == null)) {
                this.onUndoCheckoutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnUndoCheckoutCompleted);
            }
            base.InvokeAsync(this.onBeginUndoCheckoutDelegate, new object[] {
                        ContentID}, this.onEndUndoCheckoutDelegate, this.onUndoCheckoutCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifySubscriptionForSynchronizedContentResponse2 ContentHttpPost.NotifySubscriptionForSynchronizedContent(NotifySubscriptionForSynchronizedContentRequest2 request) {
            return base.Channel.NotifySubscriptionForSynchronizedContent(request);
        }
        
        public void NotifySubscriptionForSynchronizedContent(string startVersion) {
            NotifySubscriptionForSynchronizedContentRequest2 inValue = new NotifySubscriptionForSynchronizedContentRequest2();
            inValue.startVersion = startVersion;
            ((ContentHttpPost)(this)).NotifySubscriptionForSynchronizedContent(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginNotifySubscriptionForSynchronizedContent(NotifySubscriptionForSynchronizedContentRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginNotifySubscriptionForSynchronizedContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginNotifySubscriptionForSynchronizedContent(string startVersion, System.AsyncCallback callback, object asyncState) {
            NotifySubscriptionForSynchronizedContentRequest2 inValue = new NotifySubscriptionForSynchronizedContentRequest2();
            inValue.startVersion = startVersion;
            return ((ContentHttpPost)(this)).BeginNotifySubscriptionForSynchronizedContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifySubscriptionForSynchronizedContentResponse2 ContentHttpPost.EndNotifySubscriptionForSynchronizedContent(System.IAsyncResult result) {
            return base.Channel.EndNotifySubscriptionForSynchronizedContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public void EndNotifySubscriptionForSynchronizedContent(System.IAsyncResult result) {
            ((ContentHttpPost)(this)).EndNotifySubscriptionForSynchronizedContent(result);
        }
        
        private System.IAsyncResult OnBeginNotifySubscriptionForSynchronizedContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string startVersion = ((string)(inValues[0]));
            return this.BeginNotifySubscriptionForSynchronizedContent(startVersion, callback, asyncState);
        }
        
        private object[] OnEndNotifySubscriptionForSynchronizedContent(System.IAsyncResult result) {
            this.EndNotifySubscriptionForSynchronizedContent(result);
            return null;
        }
        
        private void OnNotifySubscriptionForSynchronizedContentCompleted(object state) {
            if ((this.NotifySubscriptionForSynchronizedContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.NotifySubscriptionForSynchronizedContentCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void NotifySubscriptionForSynchronizedContentAsync(string startVersion) {
            this.NotifySubscriptionForSynchronizedContentAsync(startVersion, null);
        }
        
        public void NotifySubscriptionForSynchronizedContentAsync(string startVersion, object userState) {
            if ((this.onBeginNotifySubscriptionForSynchronizedContentDelegate == null)) {
                this.onBeginNotifySubscriptionForSynchronizedContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginNotifySubscriptionForSynchronizedContent);
            }
            if ((this.onEndNotifySubscriptionForSynchronizedContentDelegate == null)) {
                this.onEndNotifySubscriptionForSynchronizedContentDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndNotifySubscriptionForSynchronizedContent);
            }
            if ((this.onNotifySubscriptionForSynchronizedContentCompletedDelegate == null)) {
                this.onNotifySubscriptionForSynchronizedContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnNotifySubscriptionForSynchronizedContentCompleted);
            }
            base.InvokeAsync(this.onBeginNotifySubscriptionForSynchronizedContentDelegate, new object[] {
                        startVersion}, this.onEndNotifySubscriptionForSynchronizedContentDelegate, this.onNotifySubscriptionForSynchronizedContentCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifySubscriptionForSynchronizedContentByTypeResponse2 ContentHttpPost.NotifySubscriptionForSynchronizedContentByType(NotifySubscriptionForSynchronizedContentByTypeRequest2 request) {
            return base.Channel.NotifySubscriptionForSynchronizedContentByType(request);
        }
        
        public void NotifySubscriptionForSynchronizedContentByType(string startVersion, string syncType) {
            NotifySubscriptionForSynchronizedContentByTypeRequest2 inValue = new NotifySubscriptionForSynchronizedContentByTypeRequest2();
            inValue.startVersion = startVersion;
            inValue.syncType = syncType;
            ((ContentHttpPost)(this)).NotifySubscriptionForSynchronizedContentByType(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentHttpPost.BeginNotifySubscriptionForSynchronizedContentByType(NotifySubscriptionForSynchronizedContentByTypeRequest2 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginNotifySubscriptionForSynchronizedContentByType(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginNotifySubscriptionForSynchronizedContentByType(string startVersion, string syncType, System.AsyncCallback callback, object asyncState) {
            NotifySubscriptionForSynchronizedContentByTypeRequest2 inValue = new NotifySubscriptionForSynchronizedContentByTypeRequest2();
            inValue.startVersion = startVersion;
            inValue.syncType = syncType;
            return ((ContentHttpPost)(this)).BeginNotifySubscriptionForSynchronizedContentByType(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifySubscriptionForSynchronizedContentByTypeResponse2 ContentHttpPost.EndNotifySubscriptionForSynchronizedContentByType(System.IAsyncResult result) {
            return base.Channel.EndNotifySubscriptionForSynchronizedContentByType(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public void EndNotifySubscriptionForSynchronizedContentByType(System.IAsyncResult result) {
            ((ContentHttpPost)(this)).EndNotifySubscriptionForSynchronizedContentByType(result);
        }
        
        private System.IAsyncResult OnBeginNotifySubscriptionForSynchronizedContentByType(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string startVersion = ((string)(inValues[0]));
            string syncType = ((string)(inValues[1]));
            return this.BeginNotifySubscriptionForSynchronizedContentByType(startVersion, syncType, callback, asyncState);
        }
        
        private object[] OnEndNotifySubscriptionForSynchronizedContentByType(System.IAsyncResult result) {
            this.EndNotifySubscriptionForSynchronizedContentByType(result);
            return null;
        }
        
        private void OnNotifySubscriptionForSynchronizedContentByTypeCompleted(object state) {
            if ((this.NotifySubscriptionForSynchronizedContentByTypeCompleted != null)) {
                System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.NotifySubscriptionForSynchronizedContentByTypeCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void NotifySubscriptionForSynchronizedContentByTypeAsync(string startVersion, string syncType) {
            this.NotifySubscriptionForSynchronizedContentByTypeAsync(startVersion, syncType, null);
        }
        
        public void NotifySubscriptionForSynchronizedContentByTypeAsync(string startVersion, string syncType, object userState) {
            if ((this.onBeginNotifySubscriptionForSynchronizedContentByTypeDelegate == null)) {
                this.onBeginNotifySubscriptionForSynchronizedContentByTypeDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.BeginOperationDelegate(this.OnBeginNotifySubscriptionForSynchronizedContentByType);
            }
            if ((this.onEndNotifySubscriptionForSynchronizedContentByTypeDelegate == null)) {
                this.onEndNotifySubscriptionForSynchronizedContentByTypeDelegate = new System.ServiceModel.ClientBase<ContentHttpPost>.EndOperationDelegate(this.OnEndNotifySubscriptionForSynchronizedContentByType);
            }
            if ((this.onNotifySubscriptionForSynchronizedContentByTypeCompletedDelegate == null)) {
                this.onNotifySubscriptionForSynchronizedContentByTypeCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnNotifySubscriptionForSynchronizedContentByTypeCompleted);
            }
            base.InvokeAsync(this.onBeginNotifySubscriptionForSynchronizedContentByTypeDelegate, new object[] {
                        startVersion,
                        syncType}, this.onEndNotifySubscriptionForSynchronizedContentByTypeDelegate, this.onNotifySubscriptionForSynchronizedContentByTypeCompletedDelegate, userState);
        }
    }
}
