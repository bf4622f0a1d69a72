namespace Jallavik.Sync.Communication.ContentServiceReference {
    using System.Diagnostics;
    using System.ComponentModel;
    using System;
    using System.Xml.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class ContentServiceSoapClient : System.ServiceModel.ClientBase<ContentServiceSoap>, ContentServiceSoap {
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginDoLoginDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndDoLoginDelegate;
        
        private System.Threading.SendOrPostCallback onDoLoginCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginFirePreSyncStrategiesDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndFirePreSyncStrategiesDelegate;
        
        private System.Threading.SendOrPostCallback onFirePreSyncStrategiesCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginDoLogoutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndDoLogoutDelegate;
        
        private System.Threading.SendOrPostCallback onDoLogoutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginGetContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndGetContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginGetFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndGetFolderDelegate;
        
        private System.Threading.SendOrPostCallback onGetFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginGetChildFoldersDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndGetChildFoldersDelegate;
        
        private System.Threading.SendOrPostCallback onGetChildFoldersCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginGetFavoritesFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndGetFavoritesFolderDelegate;
        
        private System.Threading.SendOrPostCallback onGetFavoritesFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginAddContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndAddContentDelegate;
        
        private System.Threading.SendOrPostCallback onAddContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginDeleteContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndDeleteContentDelegate;
        
        private System.Threading.SendOrPostCallback onDeleteContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginDeleteFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndDeleteFolderDelegate;
        
        private System.Threading.SendOrPostCallback onDeleteFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginRenameContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndRenameContentDelegate;
        
        private System.Threading.SendOrPostCallback onRenameContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginApproveContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndApproveContentDelegate;
        
        private System.Threading.SendOrPostCallback onApproveContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginRestoreHistroyDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndRestoreHistroyDelegate;
        
        private System.Threading.SendOrPostCallback onRestoreHistroyCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginDeclineContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndDeclineContentDelegate;
        
        private System.Threading.SendOrPostCallback onDeclineContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginRenameFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndRenameFolderDelegate;
        
        private System.Threading.SendOrPostCallback onRenameFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginMoveContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndMoveContentDelegate;
        
        private System.Threading.SendOrPostCallback onMoveContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginCopyContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndCopyContentDelegate;
        
        private System.Threading.SendOrPostCallback onCopyContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginCheckContentOutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndCheckContentOutDelegate;
        
        private System.Threading.SendOrPostCallback onCheckContentOutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginIsContentCheckedOutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndIsContentCheckedOutDelegate;
        
        private System.Threading.SendOrPostCallback onIsContentCheckedOutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginCanAddToFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndCanAddToFolderDelegate;
        
        private System.Threading.SendOrPostCallback onCanAddToFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginUndoCheckOutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndUndoCheckOutDelegate;
        
        private System.Threading.SendOrPostCallback onUndoCheckOutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginPublishContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndPublishContentDelegate;
        
        private System.Threading.SendOrPostCallback onPublishContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginGetChildContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndGetChildContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetChildContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginDoLoginForUploadDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndDoLoginForUploadDelegate;
        
        private System.Threading.SendOrPostCallback onDoLoginForUploadCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginGetForumChildContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndGetForumChildContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetForumChildContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginRemoveTaskDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndRemoveTaskDelegate;
        
        private System.Threading.SendOrPostCallback onRemoveTaskCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginGetFavoritesContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndGetFavoritesContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetFavoritesContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginGetAllLanguagesDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndGetAllLanguagesDelegate;
        
        private System.Threading.SendOrPostCallback onGetAllLanguagesCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexGetAllLanguagesDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexGetAllLanguagesDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetAllLanguagesCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginQuickDeployContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndQuickDeployContentDelegate;
        
        private System.Threading.SendOrPostCallback onQuickDeployContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexGetChildFoldersDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexGetChildFoldersDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetChildFoldersCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexGetChildDocumentsDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexGetChildDocumentsDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetChildDocumentsCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexGetFoldersAndDocumentsDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexGetFoldersAndDocumentsDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetFoldersAndDocumentsCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexGetDocumentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexGetDocumentDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetDocumentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexGetDocumentByAssetIDDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexGetDocumentByAssetIDDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetDocumentByAssetIDCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexGetDocumentQuicklinkDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexGetDocumentQuicklinkDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetDocumentQuicklinkCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexGetFileExtensionsDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexGetFileExtensionsDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetFileExtensionsCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexGetSnippetDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexGetSnippetDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetSnippetCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexGetParentIdDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexGetParentIdDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetParentIdCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexUserLoginDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexUserLoginDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexUserLoginCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexGetHistoryDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexGetHistoryDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetHistoryCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexSearchHistoryDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexSearchHistoryDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexSearchHistoryCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate onBeginSolraRexNewFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate onEndSolraRexNewFolderDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexNewFolderCompletedDelegate;
        
        public ContentServiceSoapClient() {
        }
        
        public ContentServiceSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public ContentServiceSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ContentServiceSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ContentServiceSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }

        private void OnDoLoginCompleted(object state) {
            if ((this.DoLoginCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DoLoginCompleted(this, new DoLoginCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnFirePreSyncStrategiesCompleted(object state) {
            if ((this.FirePreSyncStrategiesCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.FirePreSyncStrategiesCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnDoLogoutCompleted(object state) {
            if ((this.DoLogoutCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DoLogoutCompleted(this, new DoLogoutCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnGetContentCompleted(object state) {
            if ((this.GetContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetContentCompleted(this, new GetContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnGetFolderCompleted(object state) {
            if ((this.GetFolderCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetFolderCompleted(this, new GetFolderCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnGetChildFoldersCompleted(object state) {
            if ((this.GetChildFoldersCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetChildFoldersCompleted(this, new GetChildFoldersCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnGetFavoritesFolderCompleted(object state) {
            if ((this.GetFavoritesFolderCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetFavoritesFolderCompleted(this, new GetFavoritesFolderCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnAddContentCompleted(object state) {
            if ((this.AddContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AddContentCompleted(this, new AddContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnDeleteContentCompleted(object state) {
            if ((this.DeleteContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DeleteContentCompleted(this, new DeleteContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnDeleteFolderCompleted(object state) {
            if ((this.DeleteFolderCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DeleteFolderCompleted(this, new DeleteFolderCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnRenameContentCompleted(object state) {
            if ((this.RenameContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.RenameContentCompleted(this, new RenameContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnApproveContentCompleted(object state) {
            if ((this.ApproveContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.ApproveContentCompleted(this, new ApproveContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnRestoreHistroyCompleted(object state) {
            if ((this.RestoreHistroyCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.RestoreHistroyCompleted(this, new RestoreHistroyCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnDeclineContentCompleted(object state) {
            if ((this.DeclineContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DeclineContentCompleted(this, new DeclineContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnRenameFolderCompleted(object state) {
            if ((this.RenameFolderCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.RenameFolderCompleted(this, new RenameFolderCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnMoveContentCompleted(object state) {
            if ((this.MoveContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.MoveContentCompleted(this, new MoveContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnCopyContentCompleted(object state) {
            if ((this.CopyContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.CopyContentCompleted(this, new CopyContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnCheckContentOutCompleted(object state) {
            if ((this.CheckContentOutCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.CheckContentOutCompleted(this, new CheckContentOutCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnIsContentCheckedOutCompleted(object state) {
            if ((this.IsContentCheckedOutCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.IsContentCheckedOutCompleted(this, new IsContentCheckedOutCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnCanAddToFolderCompleted(object state) {
            if ((this.CanAddToFolderCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.CanAddToFolderCompleted(this, new CanAddToFolderCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnUndoCheckOutCompleted(object state) {
            if ((this.UndoCheckOutCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.UndoCheckOutCompleted(this, new UndoCheckOutCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnPublishContentCompleted(object state) {
            if ((this.PublishContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.PublishContentCompleted(this, new PublishContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnGetChildContentCompleted(object state) {
            if ((this.GetChildContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetChildContentCompleted(this, new GetChildContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnDoLoginForUploadCompleted(object state) {
            if ((this.DoLoginForUploadCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DoLoginForUploadCompleted(this, new DoLoginForUploadCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnGetForumChildContentCompleted(object state) {
            if ((this.GetForumChildContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetForumChildContentCompleted(this, new GetForumChildContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnRemoveTaskCompleted(object state) {
            if ((this.RemoveTaskCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.RemoveTaskCompleted(this, new RemoveTaskCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnGetFavoritesContentCompleted(object state) {
            if ((this.GetFavoritesContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetFavoritesContentCompleted(this, new GetFavoritesContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnGetAllLanguagesCompleted(object state) {
            if ((this.GetAllLanguagesCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAllLanguagesCompleted(this, new GetAllLanguagesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexGetAllLanguagesCompleted(object state) {
            if ((this.SolraRexGetAllLanguagesCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetAllLanguagesCompleted(this, new SolraRexGetAllLanguagesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnQuickDeployContentCompleted(object state) {
            if ((this.QuickDeployContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.QuickDeployContentCompleted(this, new QuickDeployContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexGetChildFoldersCompleted(object state) {
            if ((this.SolraRexGetChildFoldersCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetChildFoldersCompleted(this, new SolraRexGetChildFoldersCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexGetChildDocumentsCompleted(object state) {
            if ((this.SolraRexGetChildDocumentsCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetChildDocumentsCompleted(this, new SolraRexGetChildDocumentsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexGetFoldersAndDocumentsCompleted(object state) {
            if ((this.SolraRexGetFoldersAndDocumentsCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetFoldersAndDocumentsCompleted(this, new SolraRexGetFoldersAndDocumentsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexGetDocumentCompleted(object state) {
            if ((this.SolraRexGetDocumentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetDocumentCompleted(this, new SolraRexGetDocumentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexGetDocumentByAssetIDCompleted(object state) {
            if ((this.SolraRexGetDocumentByAssetIDCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetDocumentByAssetIDCompleted(this, new SolraRexGetDocumentByAssetIDCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexGetDocumentQuicklinkCompleted(object state) {
            if ((this.SolraRexGetDocumentQuicklinkCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetDocumentQuicklinkCompleted(this, new SolraRexGetDocumentQuicklinkCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexGetFileExtensionsCompleted(object state) {
            if ((this.SolraRexGetFileExtensionsCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetFileExtensionsCompleted(this, new SolraRexGetFileExtensionsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexGetSnippetCompleted(object state) {
            if ((this.SolraRexGetSnippetCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetSnippetCompleted(this, new SolraRexGetSnippetCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexGetParentIdCompleted(object state) {
            if ((this.SolraRexGetParentIdCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetParentIdCompleted(this, new SolraRexGetParentIdCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexUserLoginCompleted(object state) {
            if ((this.SolraRexUserLoginCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexUserLoginCompleted(this, new SolraRexUserLoginCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexGetHistoryCompleted(object state) {
            if ((this.SolraRexGetHistoryCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetHistoryCompleted(this, new SolraRexGetHistoryCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexSearchHistoryCompleted(object state) {
            if ((this.SolraRexSearchHistoryCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexSearchHistoryCompleted(this, new SolraRexSearchHistoryCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        private void OnSolraRexNewFolderCompleted(object state) {
            if ((this.SolraRexNewFolderCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexNewFolderCompleted(this, new SolraRexNewFolderCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public event System.EventHandler<DoLoginCompletedEventArgs> DoLoginCompleted;
        
        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> FirePreSyncStrategiesCompleted;
        
        public event System.EventHandler<DoLogoutCompletedEventArgs> DoLogoutCompleted;
        
        public event System.EventHandler<GetContentCompletedEventArgs> GetContentCompleted;
        
        public event System.EventHandler<GetFolderCompletedEventArgs> GetFolderCompleted;
        
        public event System.EventHandler<GetChildFoldersCompletedEventArgs> GetChildFoldersCompleted;
        
        public event System.EventHandler<GetFavoritesFolderCompletedEventArgs> GetFavoritesFolderCompleted;
        
        public event System.EventHandler<AddContentCompletedEventArgs> AddContentCompleted;
        
        public event System.EventHandler<DeleteContentCompletedEventArgs> DeleteContentCompleted;
        
        public event System.EventHandler<DeleteFolderCompletedEventArgs> DeleteFolderCompleted;
        
        public event System.EventHandler<RenameContentCompletedEventArgs> RenameContentCompleted;
        
        public event System.EventHandler<ApproveContentCompletedEventArgs> ApproveContentCompleted;
        
        public event System.EventHandler<RestoreHistroyCompletedEventArgs> RestoreHistroyCompleted;
        
        public event System.EventHandler<DeclineContentCompletedEventArgs> DeclineContentCompleted;
        
        public event System.EventHandler<RenameFolderCompletedEventArgs> RenameFolderCompleted;
        
        public event System.EventHandler<MoveContentCompletedEventArgs> MoveContentCompleted;
        
        public event System.EventHandler<CopyContentCompletedEventArgs> CopyContentCompleted;
        
        public event System.EventHandler<CheckContentOutCompletedEventArgs> CheckContentOutCompleted;
        
        public event System.EventHandler<IsContentCheckedOutCompletedEventArgs> IsContentCheckedOutCompleted;
        
        public event System.EventHandler<CanAddToFolderCompletedEventArgs> CanAddToFolderCompleted;
        
        public event System.EventHandler<UndoCheckOutCompletedEventArgs> UndoCheckOutCompleted;
        
        public event System.EventHandler<PublishContentCompletedEventArgs> PublishContentCompleted;
        
        public event System.EventHandler<GetChildContentCompletedEventArgs> GetChildContentCompleted;
        
        public event System.EventHandler<DoLoginForUploadCompletedEventArgs> DoLoginForUploadCompleted;
        
        public event System.EventHandler<GetForumChildContentCompletedEventArgs> GetForumChildContentCompleted;
        
        public event System.EventHandler<RemoveTaskCompletedEventArgs> RemoveTaskCompleted;
        
        public event System.EventHandler<GetFavoritesContentCompletedEventArgs> GetFavoritesContentCompleted;
        
        public event System.EventHandler<GetAllLanguagesCompletedEventArgs> GetAllLanguagesCompleted;
        
        public event System.EventHandler<SolraRexGetAllLanguagesCompletedEventArgs> SolraRexGetAllLanguagesCompleted;
        
        public event System.EventHandler<QuickDeployContentCompletedEventArgs> QuickDeployContentCompleted;
        
        public event System.EventHandler<SolraRexGetChildFoldersCompletedEventArgs> SolraRexGetChildFoldersCompleted;
        
        public event System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs> SolraRexGetChildDocumentsCompleted;
        
        public event System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs> SolraRexGetFoldersAndDocumentsCompleted;
        
        public event System.EventHandler<SolraRexGetDocumentCompletedEventArgs> SolraRexGetDocumentCompleted;
        
        public event System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs> SolraRexGetDocumentByAssetIDCompleted;
        
        public event System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs> SolraRexGetDocumentQuicklinkCompleted;
        
        public event System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs> SolraRexGetFileExtensionsCompleted;
        
        public event System.EventHandler<SolraRexGetSnippetCompletedEventArgs> SolraRexGetSnippetCompleted;
        
        public event System.EventHandler<SolraRexGetParentIdCompletedEventArgs> SolraRexGetParentIdCompleted;
        
        public event System.EventHandler<SolraRexUserLoginCompletedEventArgs> SolraRexUserLoginCompleted;
        
        public event System.EventHandler<SolraRexGetHistoryCompletedEventArgs> SolraRexGetHistoryCompleted;
        
        public event System.EventHandler<SolraRexSearchHistoryCompletedEventArgs> SolraRexSearchHistoryCompleted;
        
        public event System.EventHandler<SolraRexNewFolderCompletedEventArgs> SolraRexNewFolderCompleted;
        
        public bool DoLogin() {
            return base.Channel.DoLogin();
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDoLogin(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDoLogin(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDoLogin(System.IAsyncResult result) {
            return base.Channel.EndDoLogin(result);
        }
        
        private System.IAsyncResult OnBeginDoLogin(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return ((ContentServiceSoap)(this)).BeginDoLogin(callback, asyncState);
        }
        
        private object[] OnEndDoLogin(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndDoLogin(result);
            return new object[] {
                    retVal};
        }
        
        public void DoLoginAsync() {
            this.DoLoginAsync(null);
        }
        
        public void DoLoginAsync(object userState) {
            if ((this.onBeginDoLoginDelegate == null)) {
                this.onBeginDoLoginDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginDoLogin);
            }
            if ((this.onEndDoLoginDelegate == null)) {
                this.onEndDoLoginDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndDoLogin);
            }
            if ((this.onDoLoginCompletedDelegate == null)) {
                this.onDoLoginCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDoLoginCompleted);
            }
            base.InvokeAsync(this.onBeginDoLoginDelegate, null, this.onEndDoLoginDelegate, this.onDoLoginCompletedDelegate, userState);
        }
        
        public void FirePreSyncStrategies() {
            base.Channel.FirePreSyncStrategies();
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginFirePreSyncStrategies(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginFirePreSyncStrategies(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public void EndFirePreSyncStrategies(System.IAsyncResult result) {
            base.Channel.EndFirePreSyncStrategies(result);
        }
        
        private System.IAsyncResult OnBeginFirePreSyncStrategies(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return ((ContentServiceSoap)(this)).BeginFirePreSyncStrategies(callback, asyncState);
        }
        
        private object[] OnEndFirePreSyncStrategies(System.IAsyncResult result) {
            ((ContentServiceSoap)(this)).EndFirePreSyncStrategies(result);
            return null;
        }
        
        public void FirePreSyncStrategiesAsync() {
            this.FirePreSyncStrategiesAsync(null);
        }
        
        public void FirePreSyncStrategiesAsync(object userState) {
            if ((this.onBeginFirePreSyncStrategiesDelegate == null)) {
                this.onBeginFirePreSyncStrategiesDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginFirePreSyncStrategies);
            }
            if ((this.onEndFirePreSyncStrategiesDelegate == null)) {
                this.onEndFirePreSyncStrategiesDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndFirePreSyncStrategies);
            }
            if ((this.onFirePreSyncStrategiesCompletedDelegate == null)) {
                this.onFirePreSyncStrategiesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnFirePreSyncStrategiesCompleted);
            }
            base.InvokeAsync(this.onBeginFirePreSyncStrategiesDelegate, null, this.onEndFirePreSyncStrategiesDelegate, this.onFirePreSyncStrategiesCompletedDelegate, userState);
        }
        
        public bool DoLogout() {
            return base.Channel.DoLogout();
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDoLogout(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDoLogout(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDoLogout(System.IAsyncResult result) {
            return base.Channel.EndDoLogout(result);
        }
        
        private System.IAsyncResult OnBeginDoLogout(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return ((ContentServiceSoap)(this)).BeginDoLogout(callback, asyncState);
        }
        
        private object[] OnEndDoLogout(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndDoLogout(result);
            return new object[] {
                    retVal};
        }
        
        public void DoLogoutAsync() {
            this.DoLogoutAsync(null);
        }
        
        public void DoLogoutAsync(object userState) {
            if ((this.onBeginDoLogoutDelegate == null)) {
                this.onBeginDoLogoutDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginDoLogout);
            }
            if ((this.onEndDoLogoutDelegate == null)) {
                this.onEndDoLogoutDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndDoLogout);
            }
            if ((this.onDoLogoutCompletedDelegate == null)) {
                this.onDoLogoutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDoLogoutCompleted);
            }
            base.InvokeAsync(this.onBeginDoLogoutDelegate, null, this.onEndDoLogoutDelegate, this.onDoLogoutCompletedDelegate, userState);
        }
        
        public ContentReturn GetContent(long id, int language) {
            return base.Channel.GetContent(id, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContent(long id, int language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContent(id, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentReturn EndGetContent(System.IAsyncResult result) {
            return base.Channel.EndGetContent(result);
        }
        
        private System.IAsyncResult OnBeginGetContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long id = ((long)(inValues[0]));
            int language = ((int)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginGetContent(id, language, callback, asyncState);
        }
        
        private object[] OnEndGetContent(System.IAsyncResult result) {
            ContentReturn retVal = ((ContentServiceSoap)(this)).EndGetContent(result);
            return new object[] {
                    retVal};
        }
        
        public void GetContentAsync(long id, int language) {
            this.GetContentAsync(id, language, null);
        }
        
        public void GetContentAsync(long id, int language, object userState) {
            if ((this.onBeginGetContentDelegate == null)) {
                this.onBeginGetContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginGetContent);
            }
            if ((this.onEndGetContentDelegate == null)) {
                this.onEndGetContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndGetContent);
            }
            if ((this.onGetContentCompletedDelegate == null)) {
                this.onGetContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentCompleted);
            }
            base.InvokeAsync(this.onBeginGetContentDelegate, new object[] {
                        id,
                        language}, this.onEndGetContentDelegate, this.onGetContentCompletedDelegate, userState);
        }
        
        public FolderReturn GetFolder(long id, bool root) {
            return base.Channel.GetFolder(id, root);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetFolder(long id, bool root, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetFolder(id, root, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public FolderReturn EndGetFolder(System.IAsyncResult result) {
            return base.Channel.EndGetFolder(result);
        }
        
        private System.IAsyncResult OnBeginGetFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long id = ((long)(inValues[0]));
            bool root = ((bool)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginGetFolder(id, root, callback, asyncState);
        }
        
        private object[] OnEndGetFolder(System.IAsyncResult result) {
            FolderReturn retVal = ((ContentServiceSoap)(this)).EndGetFolder(result);
            return new object[] {
                    retVal};
        }
        
        public void GetFolderAsync(long id, bool root) {
            this.GetFolderAsync(id, root, null);
        }
        
        public void GetFolderAsync(long id, bool root, object userState) {
            if ((this.onBeginGetFolderDelegate == null)) {
                this.onBeginGetFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginGetFolder);
            }
            if ((this.onEndGetFolderDelegate == null)) {
                this.onEndGetFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndGetFolder);
            }
            if ((this.onGetFolderCompletedDelegate == null)) {
                this.onGetFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetFolderCompleted);
            }
            base.InvokeAsync(this.onBeginGetFolderDelegate, new object[] {
                        id,
                        root}, this.onEndGetFolderDelegate, this.onGetFolderCompletedDelegate, userState);
        }
        
        public FolderReturn[] GetChildFolders(long folderId) {
            return base.Channel.GetChildFolders(folderId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetChildFolders(long folderId, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetChildFolders(folderId, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public FolderReturn[] EndGetChildFolders(System.IAsyncResult result) {
            return base.Channel.EndGetChildFolders(result);
        }
        
        private System.IAsyncResult OnBeginGetChildFolders(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long folderId = ((long)(inValues[0]));
            return ((ContentServiceSoap)(this)).BeginGetChildFolders(folderId, callback, asyncState);
        }
        
        private object[] OnEndGetChildFolders(System.IAsyncResult result) {
            FolderReturn[] retVal = ((ContentServiceSoap)(this)).EndGetChildFolders(result);
            return new object[] {
                    retVal};
        }
        
        public void GetChildFoldersAsync(long folderId) {
            this.GetChildFoldersAsync(folderId, null);
        }
        
        public void GetChildFoldersAsync(long folderId, object userState) {
            if ((this.onBeginGetChildFoldersDelegate == null)) {
                this.onBeginGetChildFoldersDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginGetChildFolders);
            }
            if ((this.onEndGetChildFoldersDelegate == null)) {
                this.onEndGetChildFoldersDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndGetChildFolders);
            }
            if ((this.onGetChildFoldersCompletedDelegate == null)) {
                this.onGetChildFoldersCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetChildFoldersCompleted);
            }
            base.InvokeAsync(this.onBeginGetChildFoldersDelegate, new object[] {
                        folderId}, this.onEndGetChildFoldersDelegate, this.onGetChildFoldersCompletedDelegate, userState);
        }
        
        public FolderData[] GetFavoritesFolder(string folderList) {
            return base.Channel.GetFavoritesFolder(folderList);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetFavoritesFolder(string folderList, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetFavoritesFolder(folderList, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public FolderData[] EndGetFavoritesFolder(System.IAsyncResult result) {
            return base.Channel.EndGetFavoritesFolder(result);
        }
        
        private System.IAsyncResult OnBeginGetFavoritesFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderList = ((string)(inValues[0]));
            return ((ContentServiceSoap)(this)).BeginGetFavoritesFolder(folderList, callback, asyncState);
        }
        
        private object[] OnEndGetFavoritesFolder(System.IAsyncResult result) {
            FolderData[] retVal = ((ContentServiceSoap)(this)).EndGetFavoritesFolder(result);
            return new object[] {
                    retVal};
        }
        
        public void GetFavoritesFolderAsync(string folderList) {
            this.GetFavoritesFolderAsync(folderList, null);
        }
        
        public void GetFavoritesFolderAsync(string folderList, object userState) {
            if ((this.onBeginGetFavoritesFolderDelegate == null)) {
                this.onBeginGetFavoritesFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginGetFavoritesFolder);
            }
            if ((this.onEndGetFavoritesFolderDelegate == null)) {
                this.onEndGetFavoritesFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndGetFavoritesFolder);
            }
            if ((this.onGetFavoritesFolderCompletedDelegate == null)) {
                this.onGetFavoritesFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetFavoritesFolderCompleted);
            }
            base.InvokeAsync(this.onBeginGetFavoritesFolderDelegate, new object[] {
                        folderList}, this.onEndGetFavoritesFolderDelegate, this.onGetFavoritesFolderCompletedDelegate, userState);
        }
        
        public bool AddContent(string title, string comment, string html, string summary, long FolderId, long ContentID) {
            return base.Channel.AddContent(title, comment, html, summary, FolderId, ContentID);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAddContent(string title, string comment, string html, string summary, long FolderId, long ContentID, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginAddContent(title, comment, html, summary, FolderId, ContentID, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndAddContent(System.IAsyncResult result) {
            return base.Channel.EndAddContent(result);
        }
        
        private System.IAsyncResult OnBeginAddContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string title = ((string)(inValues[0]));
            string comment = ((string)(inValues[1]));
            string html = ((string)(inValues[2]));
            string summary = ((string)(inValues[3]));
            long FolderId = ((long)(inValues[4]));
            long ContentID = ((long)(inValues[5]));
            return ((ContentServiceSoap)(this)).BeginAddContent(title, comment, html, summary, FolderId, ContentID, callback, asyncState);
        }
        
        private object[] OnEndAddContent(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndAddContent(result);
            return new object[] {
                    retVal};
        }
        
        public void AddContentAsync(string title, string comment, string html, string summary, long FolderId, long ContentID) {
            this.AddContentAsync(title, comment, html, summary, FolderId, ContentID, null);
        }
        
        public void AddContentAsync(string title, string comment, string html, string summary, long FolderId, long ContentID, object userState) {
            if ((this.onBeginAddContentDelegate == null)) {
                this.onBeginAddContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginAddContent);
            }
            if ((this.onEndAddContentDelegate == null)) {
                this.onEndAddContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndAddContent);
            }
            if ((this.onAddContentCompletedDelegate == null)) {
                this.onAddContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAddContentCompleted);
            }
            base.InvokeAsync(this.onBeginAddContentDelegate, new object[] {
                        title,
                        comment,
                        html,
                        summary,
                        FolderId,
                        ContentID}, this.onEndAddContentDelegate, this.onAddContentCompletedDelegate, userState);
        }
        
        public bool DeleteContent(long Id, long fId) {
            return base.Channel.DeleteContent(Id, fId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDeleteContent(long Id, long fId, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeleteContent(Id, fId, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDeleteContent(System.IAsyncResult result) {
            return base.Channel.EndDeleteContent(result);
        }
        
        private System.IAsyncResult OnBeginDeleteContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            long fId = ((long)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginDeleteContent(Id, fId, callback, asyncState);
        }
        
        private object[] OnEndDeleteContent(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndDeleteContent(result);
            return new object[] {
                    retVal};
        }
        
        public void DeleteContentAsync(long Id, long fId) {
            this.DeleteContentAsync(Id, fId, null);
        }
        
        public void DeleteContentAsync(long Id, long fId, object userState) {
            if ((this.onBeginDeleteContentDelegate == null)) {
                this.onBeginDeleteContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginDeleteContent);
            }
            if ((this.onEndDeleteContentDelegate == null)) {
                this.onEndDeleteContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndDeleteContent);
            }
            if ((this.onDeleteContentCompletedDelegate == null)) {
                this.onDeleteContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeleteContentCompleted);
            }
            base.InvokeAsync(this.onBeginDeleteContentDelegate, new object[] {
                        Id,
                        fId}, this.onEndDeleteContentDelegate, this.onDeleteContentCompletedDelegate, userState);
        }
        
        public bool DeleteFolder(long Id) {
            return base.Channel.DeleteFolder(Id);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDeleteFolder(long Id, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeleteFolder(Id, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDeleteFolder(System.IAsyncResult result) {
            return base.Channel.EndDeleteFolder(result);
        }
        
        private System.IAsyncResult OnBeginDeleteFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            return ((ContentServiceSoap)(this)).BeginDeleteFolder(Id, callback, asyncState);
        }
        
        private object[] OnEndDeleteFolder(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndDeleteFolder(result);
            return new object[] {
                    retVal};
        }
        
        public void DeleteFolderAsync(long Id) {
            this.DeleteFolderAsync(Id, null);
        }
        
        public void DeleteFolderAsync(long Id, object userState) {
            if ((this.onBeginDeleteFolderDelegate == null)) {
                this.onBeginDeleteFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginDeleteFolder);
            }
            if ((this.onEndDeleteFolderDelegate == null)) {
                this.onEndDeleteFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndDeleteFolder);
            }
            if ((this.onDeleteFolderCompletedDelegate == null)) {
                this.onDeleteFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeleteFolderCompleted);
            }
            base.InvokeAsync(this.onBeginDeleteFolderDelegate, new object[] {
                        Id}, this.onEndDeleteFolderDelegate, this.onDeleteFolderCompletedDelegate, userState);
        }
        
        public ContentData RenameContent(long Id, string Title) {
            return base.Channel.RenameContent(Id, Title);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRenameContent(long Id, string Title, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRenameContent(Id, Title, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndRenameContent(System.IAsyncResult result) {
            return base.Channel.EndRenameContent(result);
        }
        
        private System.IAsyncResult OnBeginRenameContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            string Title = ((string)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginRenameContent(Id, Title, callback, asyncState);
        }
        
        private object[] OnEndRenameContent(System.IAsyncResult result) {
            ContentData retVal = ((ContentServiceSoap)(this)).EndRenameContent(result);
            return new object[] {
                    retVal};
        }
        
        public void RenameContentAsync(long Id, string Title) {
            this.RenameContentAsync(Id, Title, null);
        }
        
        public void RenameContentAsync(long Id, string Title, object userState) {
            if ((this.onBeginRenameContentDelegate == null)) {
                this.onBeginRenameContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginRenameContent);
            }
            if ((this.onEndRenameContentDelegate == null)) {
                this.onEndRenameContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndRenameContent);
            }
            if ((this.onRenameContentCompletedDelegate == null)) {
                this.onRenameContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRenameContentCompleted);
            }
            base.InvokeAsync(this.onBeginRenameContentDelegate, new object[] {
                        Id,
                        Title}, this.onEndRenameContentDelegate, this.onRenameContentCompletedDelegate, userState);
        }
        
        public bool ApproveContent(long Id, int language) {
            return base.Channel.ApproveContent(Id, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginApproveContent(long Id, int language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginApproveContent(Id, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndApproveContent(System.IAsyncResult result) {
            return base.Channel.EndApproveContent(result);
        }
        
        private System.IAsyncResult OnBeginApproveContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            int language = ((int)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginApproveContent(Id, language, callback, asyncState);
        }
        
        private object[] OnEndApproveContent(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndApproveContent(result);
            return new object[] {
                    retVal};
        }
        
        public void ApproveContentAsync(long Id, int language) {
            this.ApproveContentAsync(Id, language, null);
        }
        
        public void ApproveContentAsync(long Id, int language, object userState) {
            if ((this.onBeginApproveContentDelegate == null)) {
                this.onBeginApproveContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginApproveContent);
            }
            if ((this.onEndApproveContentDelegate == null)) {
                this.onEndApproveContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndApproveContent);
            }
            if ((this.onApproveContentCompletedDelegate == null)) {
                this.onApproveContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnApproveContentCompleted);
            }
            base.InvokeAsync(this.onBeginApproveContentDelegate, new object[] {
                        Id,
                        language}, this.onEndApproveContentDelegate, this.onApproveContentCompletedDelegate, userState);
        }
        
        public bool RestoreHistroy(string Id, string HistoryId) {
            return base.Channel.RestoreHistroy(Id, HistoryId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRestoreHistroy(string Id, string HistoryId, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRestoreHistroy(Id, HistoryId, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndRestoreHistroy(System.IAsyncResult result) {
            return base.Channel.EndRestoreHistroy(result);
        }
        
        private System.IAsyncResult OnBeginRestoreHistroy(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string HistoryId = ((string)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginRestoreHistroy(Id, HistoryId, callback, asyncState);
        }
        
        private object[] OnEndRestoreHistroy(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndRestoreHistroy(result);
            return new object[] {
                    retVal};
        }
        
        public void RestoreHistroyAsync(string Id, string HistoryId) {
            this.RestoreHistroyAsync(Id, HistoryId, null);
        }
        
        public void RestoreHistroyAsync(string Id, string HistoryId, object userState) {
            if ((this.onBeginRestoreHistroyDelegate == null)) {
                this.onBeginRestoreHistroyDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginRestoreHistroy);
            }
            if ((this.onEndRestoreHistroyDelegate == null)) {
                this.onEndRestoreHistroyDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndRestoreHistroy);
            }
            if ((this.onRestoreHistroyCompletedDelegate == null)) {
                this.onRestoreHistroyCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRestoreHistroyCompleted);
            }
            base.InvokeAsync(this.onBeginRestoreHistroyDelegate, new object[] {
                        Id,
                        HistoryId}, this.onEndRestoreHistroyDelegate, this.onRestoreHistroyCompletedDelegate, userState);
        }
        
        public bool DeclineContent(long Id, int language) {
            return base.Channel.DeclineContent(Id, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDeclineContent(long Id, int language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeclineContent(Id, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDeclineContent(System.IAsyncResult result) {
            return base.Channel.EndDeclineContent(result);
        }
        
        private System.IAsyncResult OnBeginDeclineContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            int language = ((int)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginDeclineContent(Id, language, callback, asyncState);
        }
        
        private object[] OnEndDeclineContent(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndDeclineContent(result);
            return new object[] {
                    retVal};
        }
        
        public void DeclineContentAsync(long Id, int language) {
            this.DeclineContentAsync(Id, language, null);
        }
        
        public void DeclineContentAsync(long Id, int language, object userState) {
            if ((this.onBeginDeclineContentDelegate == null)) {
                this.onBeginDeclineContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginDeclineContent);
            }
            if ((this.onEndDeclineContentDelegate == null)) {
                this.onEndDeclineContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndDeclineContent);
            }
            if ((this.onDeclineContentCompletedDelegate == null)) {
                this.onDeclineContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeclineContentCompleted);
            }
            base.InvokeAsync(this.onBeginDeclineContentDelegate, new object[] {
                        Id,
                        language}, this.onEndDeclineContentDelegate, this.onDeclineContentCompletedDelegate, userState);
        }
        
        public bool RenameFolder(long Id, string Title) {
            return base.Channel.RenameFolder(Id, Title);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRenameFolder(long Id, string Title, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRenameFolder(Id, Title, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndRenameFolder(System.IAsyncResult result) {
            return base.Channel.EndRenameFolder(result);
        }
        
        private System.IAsyncResult OnBeginRenameFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            string Title = ((string)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginRenameFolder(Id, Title, callback, asyncState);
        }
        
        private object[] OnEndRenameFolder(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndRenameFolder(result);
            return new object[] {
                    retVal};
        }
        
        public void RenameFolderAsync(long Id, string Title) {
            this.RenameFolderAsync(Id, Title, null);
        }
        
        public void RenameFolderAsync(long Id, string Title, object userState) {
            if ((this.onBeginRenameFolderDelegate == null)) {
                this.onBeginRenameFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginRenameFolder);
            }
            if ((this.onEndRenameFolderDelegate == null)) {
                this.onEndRenameFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndRenameFolder);
            }
            if ((this.onRenameFolderCompletedDelegate == null)) {
                this.onRenameFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRenameFolderCompleted);
            }
            base.InvokeAsync(this.onBeginRenameFolderDelegate, new object[] {
                        Id,
                        Title}, this.onEndRenameFolderDelegate, this.onRenameFolderCompletedDelegate, userState);
        }
        
        public ContentData MoveContent(long Id, long Folder) {
            return base.Channel.MoveContent(Id, Folder);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginMoveContent(long Id, long Folder, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginMoveContent(Id, Folder, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndMoveContent(System.IAsyncResult result) {
            return base.Channel.EndMoveContent(result);
        }
        
        private System.IAsyncResult OnBeginMoveContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            long Folder = ((long)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginMoveContent(Id, Folder, callback, asyncState);
        }
        
        private object[] OnEndMoveContent(System.IAsyncResult result) {
            ContentData retVal = ((ContentServiceSoap)(this)).EndMoveContent(result);
            return new object[] {
                    retVal};
        }
        
        public void MoveContentAsync(long Id, long Folder) {
            this.MoveContentAsync(Id, Folder, null);
        }
        
        public void MoveContentAsync(long Id, long Folder, object userState) {
            if ((this.onBeginMoveContentDelegate == null)) {
                this.onBeginMoveContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginMoveContent);
            }
            if ((this.onEndMoveContentDelegate == null)) {
                this.onEndMoveContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndMoveContent);
            }
            if ((this.onMoveContentCompletedDelegate == null)) {
                this.onMoveContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnMoveContentCompleted);
            }
            base.InvokeAsync(this.onBeginMoveContentDelegate, new object[] {
                        Id,
                        Folder}, this.onEndMoveContentDelegate, this.onMoveContentCompletedDelegate, userState);
        }
        
        public ContentData CopyContent(long Id, long Folder) {
            return base.Channel.CopyContent(Id, Folder);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCopyContent(long Id, long Folder, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCopyContent(Id, Folder, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndCopyContent(System.IAsyncResult result) {
            return base.Channel.EndCopyContent(result);
        }
        
        private System.IAsyncResult OnBeginCopyContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            long Folder = ((long)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginCopyContent(Id, Folder, callback, asyncState);
        }
        
        private object[] OnEndCopyContent(System.IAsyncResult result) {
            ContentData retVal = ((ContentServiceSoap)(this)).EndCopyContent(result);
            return new object[] {
                    retVal};
        }
        
        public void CopyContentAsync(long Id, long Folder) {
            this.CopyContentAsync(Id, Folder, null);
        }
        
        public void CopyContentAsync(long Id, long Folder, object userState) {
            if ((this.onBeginCopyContentDelegate == null)) {
                this.onBeginCopyContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginCopyContent);
            }
            if ((this.onEndCopyContentDelegate == null)) {
                this.onEndCopyContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndCopyContent);
            }
            if ((this.onCopyContentCompletedDelegate == null)) {
                this.onCopyContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCopyContentCompleted);
            }
            base.InvokeAsync(this.onBeginCopyContentDelegate, new object[] {
                        Id,
                        Folder}, this.onEndCopyContentDelegate, this.onCopyContentCompletedDelegate, userState);
        }
        
        public bool CheckContentOut(long Id, int language) {
            return base.Channel.CheckContentOut(Id, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCheckContentOut(long Id, int language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCheckContentOut(Id, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndCheckContentOut(System.IAsyncResult result) {
            return base.Channel.EndCheckContentOut(result);
        }
        
        private System.IAsyncResult OnBeginCheckContentOut(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            int language = ((int)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginCheckContentOut(Id, language, callback, asyncState);
        }
        
        private object[] OnEndCheckContentOut(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndCheckContentOut(result);
            return new object[] {
                    retVal};
        }
        
        public void CheckContentOutAsync(long Id, int language) {
            this.CheckContentOutAsync(Id, language, null);
        }
        
        public void CheckContentOutAsync(long Id, int language, object userState) {
            if ((this.onBeginCheckContentOutDelegate == null)) {
                this.onBeginCheckContentOutDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginCheckContentOut);
            }
            if ((this.onEndCheckContentOutDelegate == null)) {
                this.onEndCheckContentOutDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndCheckContentOut);
            }
            if ((this.onCheckContentOutCompletedDelegate == null)) {
                this.onCheckContentOutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCheckContentOutCompleted);
            }
            base.InvokeAsync(this.onBeginCheckContentOutDelegate, new object[] {
                        Id,
                        language}, this.onEndCheckContentOutDelegate, this.onCheckContentOutCompletedDelegate, userState);
        }
        
        public bool IsContentCheckedOut(long Id) {
            return base.Channel.IsContentCheckedOut(Id);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIsContentCheckedOut(long Id, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIsContentCheckedOut(Id, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndIsContentCheckedOut(System.IAsyncResult result) {
            return base.Channel.EndIsContentCheckedOut(result);
        }
        
        private System.IAsyncResult OnBeginIsContentCheckedOut(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            return ((ContentServiceSoap)(this)).BeginIsContentCheckedOut(Id, callback, asyncState);
        }
        
        private object[] OnEndIsContentCheckedOut(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndIsContentCheckedOut(result);
            return new object[] {
                    retVal};
        }
        
        public void IsContentCheckedOutAsync(long Id) {
            this.IsContentCheckedOutAsync(Id, null);
        }
        
        public void IsContentCheckedOutAsync(long Id, object userState) {
            if ((this.onBeginIsContentCheckedOutDelegate == null)) {
                this.onBeginIsContentCheckedOutDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginIsContentCheckedOut);
            }
            if ((this.onEndIsContentCheckedOutDelegate == null)) {
                this.onEndIsContentCheckedOutDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndIsContentCheckedOut);
            }
            if ((this.onIsContentCheckedOutCompletedDelegate == null)) {
                this.onIsContentCheckedOutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIsContentCheckedOutCompleted);
            }
            base.InvokeAsync(this.onBeginIsContentCheckedOutDelegate, new object[] {
                        Id}, this.onEndIsContentCheckedOutDelegate, this.onIsContentCheckedOutCompletedDelegate, userState);
        }
        
        public bool CanAddToFolder(long folderId) {
            return base.Channel.CanAddToFolder(folderId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCanAddToFolder(long folderId, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCanAddToFolder(folderId, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndCanAddToFolder(System.IAsyncResult result) {
            return base.Channel.EndCanAddToFolder(result);
        }
        
        private System.IAsyncResult OnBeginCanAddToFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long folderId = ((long)(inValues[0]));
            return ((ContentServiceSoap)(this)).BeginCanAddToFolder(folderId, callback, asyncState);
        }
        
        private object[] OnEndCanAddToFolder(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndCanAddToFolder(result);
            return new object[] {
                    retVal};
        }
        
        public void CanAddToFolderAsync(long folderId) {
            this.CanAddToFolderAsync(folderId, null);
        }
        
        public void CanAddToFolderAsync(long folderId, object userState) {
            if ((this.onBeginCanAddToFolderDelegate == null)) {
                this.onBeginCanAddToFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginCanAddToFolder);
            }
            if ((this.onEndCanAddToFolderDelegate == null)) {
                this.onEndCanAddToFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndCanAddToFolder);
            }
            if ((this.onCanAddToFolderCompletedDelegate == null)) {
                this.onCanAddToFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCanAddToFolderCompleted);
            }
            base.InvokeAsync(this.onBeginCanAddToFolderDelegate, new object[] {
                        folderId}, this.onEndCanAddToFolderDelegate, this.onCanAddToFolderCompletedDelegate, userState);
        }
        
        public bool UndoCheckOut(long Id, int language) {
            return base.Channel.UndoCheckOut(Id, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginUndoCheckOut(long Id, int language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginUndoCheckOut(Id, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndUndoCheckOut(System.IAsyncResult result) {
            return base.Channel.EndUndoCheckOut(result);
        }
        
        private System.IAsyncResult OnBeginUndoCheckOut(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            int language = ((int)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginUndoCheckOut(Id, language, callback, asyncState);
        }
        
        private object[] OnEndUndoCheckOut(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndUndoCheckOut(result);
            return new object[] {
                    retVal};
        }
        
        public void UndoCheckOutAsync(long Id, int language) {
            this.UndoCheckOutAsync(Id, language, null);
        }
        
        public void UndoCheckOutAsync(long Id, int language, object userState) {
            if ((this.onBeginUndoCheckOutDelegate == null)) {
                this.onBeginUndoCheckOutDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginUndoCheckOut);
            }
            if ((this.onEndUndoCheckOutDelegate == null)) {
                this.onEndUndoCheckOutDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndUndoCheckOut);
            }
            if ((this.onUndoCheckOutCompletedDelegate == null)) {
                this.onUndoCheckOutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnUndoCheckOutCompleted);
            }
            base.InvokeAsync(this.onBeginUndoCheckOutDelegate, new object[] {
                        Id,
                        language}, this.onEndUndoCheckOutDelegate, this.onUndoCheckOutCompletedDelegate, userState);
        }
        
        public bool PublishContent(long Id, long FolderId, int language) {
            return base.Channel.PublishContent(Id, FolderId, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginPublishContent(long Id, long FolderId, int language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginPublishContent(Id, FolderId, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndPublishContent(System.IAsyncResult result) {
            return base.Channel.EndPublishContent(result);
        }
        
        private System.IAsyncResult OnBeginPublishContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long Id = ((long)(inValues[0]));
            long FolderId = ((long)(inValues[1]));
            int language = ((int)(inValues[2]));
            return ((ContentServiceSoap)(this)).BeginPublishContent(Id, FolderId, language, callback, asyncState);
        }
        
        private object[] OnEndPublishContent(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndPublishContent(result);
            return new object[] {
                    retVal};
        }
        
        public void PublishContentAsync(long Id, long FolderId, int language) {
            this.PublishContentAsync(Id, FolderId, language, null);
        }
        
        public void PublishContentAsync(long Id, long FolderId, int language, object userState) {
            if ((this.onBeginPublishContentDelegate == null)) {
                this.onBeginPublishContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginPublishContent);
            }
            if ((this.onEndPublishContentDelegate == null)) {
                this.onEndPublishContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndPublishContent);
            }
            if ((this.onPublishContentCompletedDelegate == null)) {
                this.onPublishContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnPublishContentCompleted);
            }
            base.InvokeAsync(this.onBeginPublishContentDelegate, new object[] {
                        Id,
                        FolderId,
                        language}, this.onEndPublishContentDelegate, this.onPublishContentCompletedDelegate, userState);
        }
        
        public ChildContentReturn[] GetChildContent(long folderId, int language, bool summary, int currentPage) {
            return base.Channel.GetChildContent(folderId, language, summary, currentPage);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetChildContent(long folderId, int language, bool summary, int currentPage, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetChildContent(folderId, language, summary, currentPage, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ChildContentReturn[] EndGetChildContent(System.IAsyncResult result) {
            return base.Channel.EndGetChildContent(result);
        }
        
        private System.IAsyncResult OnBeginGetChildContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long folderId = ((long)(inValues[0]));
            int language = ((int)(inValues[1]));
            bool summary = ((bool)(inValues[2]));
            int currentPage = ((int)(inValues[3]));
            return ((ContentServiceSoap)(this)).BeginGetChildContent(folderId, language, summary, currentPage, callback, asyncState);
        }
        
        private object[] OnEndGetChildContent(System.IAsyncResult result) {
            ChildContentReturn[] retVal = ((ContentServiceSoap)(this)).EndGetChildContent(result);
            return new object[] {
                    retVal};
        }
        
        public void GetChildContentAsync(long folderId, int language, bool summary, int currentPage) {
            this.GetChildContentAsync(folderId, language, summary, currentPage, null);
        }
        
        public void GetChildContentAsync(long folderId, int language, bool summary, int currentPage, object userState) {
            if ((this.onBeginGetChildContentDelegate == null)) {
                this.onBeginGetChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginGetChildContent);
            }
            if ((this.onEndGetChildContentDelegate == null)) {
                this.onEndGetChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndGetChildContent);
            }
            if ((this.onGetChildContentCompletedDelegate == null)) {
                this.onGetChildContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetChildContentCompleted);
            }
            base.InvokeAsync(this.onBeginGetChildContentDelegate, new object[] {
                        folderId,
                        language,
                        summary,
                        currentPage}, this.onEndGetChildContentDelegate, this.onGetChildContentCompletedDelegate, userState);
        }
        
        public LoginUpload DoLoginForUpload(string fileName, long folderId, int language) {
            return base.Channel.DoLoginForUpload(fileName, folderId, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDoLoginForUpload(string fileName, long folderId, int language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDoLoginForUpload(fileName, folderId, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public LoginUpload EndDoLoginForUpload(System.IAsyncResult result) {
            return base.Channel.EndDoLoginForUpload(result);
        }
        
        private System.IAsyncResult OnBeginDoLoginForUpload(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string fileName = ((string)(inValues[0]));
            long folderId = ((long)(inValues[1]));
            int language = ((int)(inValues[2]));
            return ((ContentServiceSoap)(this)).BeginDoLoginForUpload(fileName, folderId, language, callback, asyncState);
        }
        
        private object[] OnEndDoLoginForUpload(System.IAsyncResult result) {
            LoginUpload retVal = ((ContentServiceSoap)(this)).EndDoLoginForUpload(result);
            return new object[] {
                    retVal};
        }
        
        public void DoLoginForUploadAsync(string fileName, long folderId, int language) {
            this.DoLoginForUploadAsync(fileName, folderId, language, null);
        }
        
        public void DoLoginForUploadAsync(string fileName, long folderId, int language, object userState) {
            if ((this.onBeginDoLoginForUploadDelegate == null)) {
                this.onBeginDoLoginForUploadDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginDoLoginForUpload);
            }
            if ((this.onEndDoLoginForUploadDelegate == null)) {
                this.onEndDoLoginForUploadDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndDoLoginForUpload);
            }
            if ((this.onDoLoginForUploadCompletedDelegate == null)) {
                this.onDoLoginForUploadCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDoLoginForUploadCompleted);
            }
            base.InvokeAsync(this.onBeginDoLoginForUploadDelegate, new object[] {
                        fileName,
                        folderId,
                        language}, this.onEndDoLoginForUploadDelegate, this.onDoLoginForUploadCompletedDelegate, userState);
        }
        
        public ForumContentReturn[] GetForumChildContent(long folderId, int language, int type, int currentPage) {
            return base.Channel.GetForumChildContent(folderId, language, type, currentPage);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetForumChildContent(long folderId, int language, int type, int currentPage, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetForumChildContent(folderId, language, type, currentPage, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ForumContentReturn[] EndGetForumChildContent(System.IAsyncResult result) {
            return base.Channel.EndGetForumChildContent(result);
        }
        
        private System.IAsyncResult OnBeginGetForumChildContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            long folderId = ((long)(inValues[0]));
            int language = ((int)(inValues[1]));
            int type = ((int)(inValues[2]));
            int currentPage = ((int)(inValues[3]));
            return ((ContentServiceSoap)(this)).BeginGetForumChildContent(folderId, language, type, currentPage, callback, asyncState);
        }
        
        private object[] OnEndGetForumChildContent(System.IAsyncResult result) {
            ForumContentReturn[] retVal = ((ContentServiceSoap)(this)).EndGetForumChildContent(result);
            return new object[] {
                    retVal};
        }
        
        public void GetForumChildContentAsync(long folderId, int language, int type, int currentPage) {
            this.GetForumChildContentAsync(folderId, language, type, currentPage, null);
        }
        
        public void GetForumChildContentAsync(long folderId, int language, int type, int currentPage, object userState) {
            if ((this.onBeginGetForumChildContentDelegate == null)) {
                this.onBeginGetForumChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginGetForumChildContent);
            }
            if ((this.onEndGetForumChildContentDelegate == null)) {
                this.onEndGetForumChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndGetForumChildContent);
            }
            if ((this.onGetForumChildContentCompletedDelegate == null)) {
                this.onGetForumChildContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetForumChildContentCompleted);
            }
            base.InvokeAsync(this.onBeginGetForumChildContentDelegate, new object[] {
                        folderId,
                        language,
                        type,
                        currentPage}, this.onEndGetForumChildContentDelegate, this.onGetForumChildContentCompletedDelegate, userState);
        }
        
        public bool RemoveTask(string taskId) {
            return base.Channel.RemoveTask(taskId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRemoveTask(string taskId, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRemoveTask(taskId, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndRemoveTask(System.IAsyncResult result) {
            return base.Channel.EndRemoveTask(result);
        }
        
        private System.IAsyncResult OnBeginRemoveTask(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string taskId = ((string)(inValues[0]));
            return ((ContentServiceSoap)(this)).BeginRemoveTask(taskId, callback, asyncState);
        }
        
        private object[] OnEndRemoveTask(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndRemoveTask(result);
            return new object[] {
                    retVal};
        }
        
        public void RemoveTaskAsync(string taskId) {
            this.RemoveTaskAsync(taskId, null);
        }
        
        public void RemoveTaskAsync(string taskId, object userState) {
            if ((this.onBeginRemoveTaskDelegate == null)) {
                this.onBeginRemoveTaskDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginRemoveTask);
            }
            if ((this.onEndRemoveTaskDelegate == null)) {
                this.onEndRemoveTaskDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndRemoveTask);
            }
            if ((this.onRemoveTaskCompletedDelegate == null)) {
                this.onRemoveTaskCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRemoveTaskCompleted);
            }
            base.InvokeAsync(this.onBeginRemoveTaskDelegate, new object[] {
                        taskId}, this.onEndRemoveTaskDelegate, this.onRemoveTaskCompletedDelegate, userState);
        }
        
        public ChildContentReturn[] GetFavoritesContent(string contentList, int language, bool summary) {
            return base.Channel.GetFavoritesContent(contentList, language, summary);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetFavoritesContent(string contentList, int language, bool summary, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetFavoritesContent(contentList, language, summary, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ChildContentReturn[] EndGetFavoritesContent(System.IAsyncResult result) {
            return base.Channel.EndGetFavoritesContent(result);
        }
        
        private System.IAsyncResult OnBeginGetFavoritesContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string contentList = ((string)(inValues[0]));
            int language = ((int)(inValues[1]));
            bool summary = ((bool)(inValues[2]));
            return ((ContentServiceSoap)(this)).BeginGetFavoritesContent(contentList, language, summary, callback, asyncState);
        }
        
        private object[] OnEndGetFavoritesContent(System.IAsyncResult result) {
            ChildContentReturn[] retVal = ((ContentServiceSoap)(this)).EndGetFavoritesContent(result);
            return new object[] {
                    retVal};
        }
        
        public void GetFavoritesContentAsync(string contentList, int language, bool summary) {
            this.GetFavoritesContentAsync(contentList, language, summary, null);
        }
        
        public void GetFavoritesContentAsync(string contentList, int language, bool summary, object userState) {
            if ((this.onBeginGetFavoritesContentDelegate == null)) {
                this.onBeginGetFavoritesContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginGetFavoritesContent);
            }
            if ((this.onEndGetFavoritesContentDelegate == null)) {
                this.onEndGetFavoritesContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndGetFavoritesContent);
            }
            if ((this.onGetFavoritesContentCompletedDelegate == null)) {
                this.onGetFavoritesContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetFavoritesContentCompleted);
            }
            base.InvokeAsync(this.onBeginGetFavoritesContentDelegate, new object[] {
                        contentList,
                        language,
                        summary}, this.onEndGetFavoritesContentDelegate, this.onGetFavoritesContentCompletedDelegate, userState);
        }
        
        public LanguageData[] GetAllLanguages() {
            return base.Channel.GetAllLanguages();
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAllLanguages(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAllLanguages(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public LanguageData[] EndGetAllLanguages(System.IAsyncResult result) {
            return base.Channel.EndGetAllLanguages(result);
        }
        
        private System.IAsyncResult OnBeginGetAllLanguages(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return ((ContentServiceSoap)(this)).BeginGetAllLanguages(callback, asyncState);
        }
        
        private object[] OnEndGetAllLanguages(System.IAsyncResult result) {
            LanguageData[] retVal = ((ContentServiceSoap)(this)).EndGetAllLanguages(result);
            return new object[] {
                    retVal};
        }
        
        public void GetAllLanguagesAsync() {
            this.GetAllLanguagesAsync(null);
        }
        
        public void GetAllLanguagesAsync(object userState) {
            if ((this.onBeginGetAllLanguagesDelegate == null)) {
                this.onBeginGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginGetAllLanguages);
            }
            if ((this.onEndGetAllLanguagesDelegate == null)) {
                this.onEndGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndGetAllLanguages);
            }
            if ((this.onGetAllLanguagesCompletedDelegate == null)) {
                this.onGetAllLanguagesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAllLanguagesCompleted);
            }
            base.InvokeAsync(this.onBeginGetAllLanguagesDelegate, null, this.onEndGetAllLanguagesDelegate, this.onGetAllLanguagesCompletedDelegate, userState);
        }
        
        public LD[] SolraRexGetAllLanguages() {
            return base.Channel.SolraRexGetAllLanguages();
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetAllLanguages(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetAllLanguages(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public LD[] EndSolraRexGetAllLanguages(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetAllLanguages(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexGetAllLanguages(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return ((ContentServiceSoap)(this)).BeginSolraRexGetAllLanguages(callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetAllLanguages(System.IAsyncResult result) {
            LD[] retVal = ((ContentServiceSoap)(this)).EndSolraRexGetAllLanguages(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexGetAllLanguagesAsync() {
            this.SolraRexGetAllLanguagesAsync(null);
        }
        
        public void SolraRexGetAllLanguagesAsync(object userState) {
            if ((this.onBeginSolraRexGetAllLanguagesDelegate == null)) {
                this.onBeginSolraRexGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexGetAllLanguages);
            }
            if ((this.onEndSolraRexGetAllLanguagesDelegate == null)) {
                this.onEndSolraRexGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexGetAllLanguages);
            }
            if ((this.onSolraRexGetAllLanguagesCompletedDelegate == null)) {
                this.onSolraRexGetAllLanguagesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetAllLanguagesCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetAllLanguagesDelegate, null, this.onEndSolraRexGetAllLanguagesDelegate, this.onSolraRexGetAllLanguagesCompletedDelegate, userState);
        }
        
        public bool QuickDeployContent(string contentIDs) {
            return base.Channel.QuickDeployContent(contentIDs);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginQuickDeployContent(string contentIDs, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginQuickDeployContent(contentIDs, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndQuickDeployContent(System.IAsyncResult result) {
            return base.Channel.EndQuickDeployContent(result);
        }
        
        private System.IAsyncResult OnBeginQuickDeployContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string contentIDs = ((string)(inValues[0]));
            return ((ContentServiceSoap)(this)).BeginQuickDeployContent(contentIDs, callback, asyncState);
        }
        
        private object[] OnEndQuickDeployContent(System.IAsyncResult result) {
            bool retVal = ((ContentServiceSoap)(this)).EndQuickDeployContent(result);
            return new object[] {
                    retVal};
        }
        
        public void QuickDeployContentAsync(string contentIDs) {
            this.QuickDeployContentAsync(contentIDs, null);
        }
        
        public void QuickDeployContentAsync(string contentIDs, object userState) {
            if ((this.onBeginQuickDeployContentDelegate == null)) {
                this.onBeginQuickDeployContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginQuickDeployContent);
            }
            if ((this.onEndQuickDeployContentDelegate == null)) {
                this.onEndQuickDeployContentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndQuickDeployContent);
            }
            if ((this.onQuickDeployContentCompletedDelegate == null)) {
                this.onQuickDeployContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnQuickDeployContentCompleted);
            }
            base.InvokeAsync(this.onBeginQuickDeployContentDelegate, new object[] {
                        contentIDs}, this.onEndQuickDeployContentDelegate, this.onQuickDeployContentCompletedDelegate, userState);
        }
        
        public OFR[] SolraRexGetChildFolders(string folderId) {
            return base.Channel.SolraRexGetChildFolders(folderId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetChildFolders(string folderId, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetChildFolders(folderId, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFR[] EndSolraRexGetChildFolders(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetChildFolders(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexGetChildFolders(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            return ((ContentServiceSoap)(this)).BeginSolraRexGetChildFolders(folderId, callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetChildFolders(System.IAsyncResult result) {
            OFR[] retVal = ((ContentServiceSoap)(this)).EndSolraRexGetChildFolders(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexGetChildFoldersAsync(string folderId) {
            this.SolraRexGetChildFoldersAsync(folderId, null);
        }
        
        public void SolraRexGetChildFoldersAsync(string folderId, object userState) {
            if ((this.onBeginSolraRexGetChildFoldersDelegate == null)) {
                this.onBeginSolraRexGetChildFoldersDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexGetChildFolders);
            }
            if ((this.onEndSolraRexGetChildFoldersDelegate == null)) {
                this.onEndSolraRexGetChildFoldersDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexGetChildFolders);
            }
            if ((this.onSolraRexGetChildFoldersCompletedDelegate == null)) {
                this.onSolraRexGetChildFoldersCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetChildFoldersCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetChildFoldersDelegate, new object[] {
                        folderId}, this.onEndSolraRexGetChildFoldersDelegate, this.onSolraRexGetChildFoldersCompletedDelegate, userState);
        }
        
        public ODR[] SolraRexGetChildDocuments(string folderId, string extensions) {
            return base.Channel.SolraRexGetChildDocuments(folderId, extensions);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetChildDocuments(string folderId, string extensions, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetChildDocuments(folderId, extensions, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ODR[] EndSolraRexGetChildDocuments(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetChildDocuments(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexGetChildDocuments(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            string extensions = ((string)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginSolraRexGetChildDocuments(folderId, extensions, callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetChildDocuments(System.IAsyncResult result) {
            ODR[] retVal = ((ContentServiceSoap)(this)).EndSolraRexGetChildDocuments(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexGetChildDocumentsAsync(string folderId, string extensions) {
            this.SolraRexGetChildDocumentsAsync(folderId, extensions, null);
        }
        
        public void SolraRexGetChildDocumentsAsync(string folderId, string extensions, object userState) {
            if ((this.onBeginSolraRexGetChildDocumentsDelegate == null)) {
                this.onBeginSolraRexGetChildDocumentsDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexGetChildDocuments);
            }
            if ((this.onEndSolraRexGetChildDocumentsDelegate == null)) {
                this.onEndSolraRexGetChildDocumentsDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexGetChildDocuments);
            }
            if ((this.onSolraRexGetChildDocumentsCompletedDelegate == null)) {
                this.onSolraRexGetChildDocumentsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetChildDocumentsCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetChildDocumentsDelegate, new object[] {
                        folderId,
                        extensions}, this.onEndSolraRexGetChildDocumentsDelegate, this.onSolraRexGetChildDocumentsCompletedDelegate, userState);
        }
        
        public OFD[] SolraRexGetFoldersAndDocuments(string folderId, string extensions, string languageId) {
            return base.Channel.SolraRexGetFoldersAndDocuments(folderId, extensions, languageId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetFoldersAndDocuments(string folderId, string extensions, string languageId, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetFoldersAndDocuments(folderId, extensions, languageId, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFD[] EndSolraRexGetFoldersAndDocuments(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetFoldersAndDocuments(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexGetFoldersAndDocuments(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            string extensions = ((string)(inValues[1]));
            string languageId = ((string)(inValues[2]));
            return ((ContentServiceSoap)(this)).BeginSolraRexGetFoldersAndDocuments(folderId, extensions, languageId, callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetFoldersAndDocuments(System.IAsyncResult result) {
            OFD[] retVal = ((ContentServiceSoap)(this)).EndSolraRexGetFoldersAndDocuments(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexGetFoldersAndDocumentsAsync(string folderId, string extensions, string languageId) {
            this.SolraRexGetFoldersAndDocumentsAsync(folderId, extensions, languageId, null);
        }
        
        public void SolraRexGetFoldersAndDocumentsAsync(string folderId, string extensions, string languageId, object userState) {
            if ((this.onBeginSolraRexGetFoldersAndDocumentsDelegate == null)) {
                this.onBeginSolraRexGetFoldersAndDocumentsDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexGetFoldersAndDocuments);
            }
            if ((this.onEndSolraRexGetFoldersAndDocumentsDelegate == null)) {
                this.onEndSolraRexGetFoldersAndDocumentsDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexGetFoldersAndDocuments);
            }
            if ((this.onSolraRexGetFoldersAndDocumentsCompletedDelegate == null)) {
                this.onSolraRexGetFoldersAndDocumentsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetFoldersAndDocumentsCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetFoldersAndDocumentsDelegate, new object[] {
                        folderId,
                        extensions,
                        languageId}, this.onEndSolraRexGetFoldersAndDocumentsDelegate, this.onSolraRexGetFoldersAndDocumentsCompletedDelegate, userState);
        }
        
        public OFD SolraRexGetDocument(string folderId, string filename, int language) {
            return base.Channel.SolraRexGetDocument(folderId, filename, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetDocument(string folderId, string filename, int language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetDocument(folderId, filename, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFD EndSolraRexGetDocument(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetDocument(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexGetDocument(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            string filename = ((string)(inValues[1]));
            int language = ((int)(inValues[2]));
            return ((ContentServiceSoap)(this)).BeginSolraRexGetDocument(folderId, filename, language, callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetDocument(System.IAsyncResult result) {
            OFD retVal = ((ContentServiceSoap)(this)).EndSolraRexGetDocument(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexGetDocumentAsync(string folderId, string filename, int language) {
            this.SolraRexGetDocumentAsync(folderId, filename, language, null);
        }
        
        public void SolraRexGetDocumentAsync(string folderId, string filename, int language, object userState) {
            if ((this.onBeginSolraRexGetDocumentDelegate == null)) {
                this.onBeginSolraRexGetDocumentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexGetDocument);
            }
            if ((this.onEndSolraRexGetDocumentDelegate == null)) {
                this.onEndSolraRexGetDocumentDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexGetDocument);
            }
            if ((this.onSolraRexGetDocumentCompletedDelegate == null)) {
                this.onSolraRexGetDocumentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetDocumentCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetDocumentDelegate, new object[] {
                        folderId,
                        filename,
                        language}, this.onEndSolraRexGetDocumentDelegate, this.onSolraRexGetDocumentCompletedDelegate, userState);
        }
        
        public OFD SolraRexGetDocumentByAssetID(string aId, int language) {
            return base.Channel.SolraRexGetDocumentByAssetID(aId, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetDocumentByAssetID(string aId, int language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetDocumentByAssetID(aId, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFD EndSolraRexGetDocumentByAssetID(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetDocumentByAssetID(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexGetDocumentByAssetID(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string aId = ((string)(inValues[0]));
            int language = ((int)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginSolraRexGetDocumentByAssetID(aId, language, callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetDocumentByAssetID(System.IAsyncResult result) {
            OFD retVal = ((ContentServiceSoap)(this)).EndSolraRexGetDocumentByAssetID(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexGetDocumentByAssetIDAsync(string aId, int language) {
            this.SolraRexGetDocumentByAssetIDAsync(aId, language, null);
        }
        
        public void SolraRexGetDocumentByAssetIDAsync(string aId, int language, object userState) {
            if ((this.onBeginSolraRexGetDocumentByAssetIDDelegate == null)) {
                this.onBeginSolraRexGetDocumentByAssetIDDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexGetDocumentByAssetID);
            }
            if ((this.onEndSolraRexGetDocumentByAssetIDDelegate == null)) {
                this.onEndSolraRexGetDocumentByAssetIDDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexGetDocumentByAssetID);
            }
            if ((this.onSolraRexGetDocumentByAssetIDCompletedDelegate == null)) {
                this.onSolraRexGetDocumentByAssetIDCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetDocumentByAssetIDCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetDocumentByAssetIDDelegate, new object[] {
                        aId,
                        language}, this.onEndSolraRexGetDocumentByAssetIDDelegate, this.onSolraRexGetDocumentByAssetIDCompletedDelegate, userState);
        }
        
        public string SolraRexGetDocumentQuicklink(string cId, string fId, string language) {
            return base.Channel.SolraRexGetDocumentQuicklink(cId, fId, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetDocumentQuicklink(string cId, string fId, string language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetDocumentQuicklink(cId, fId, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexGetDocumentQuicklink(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetDocumentQuicklink(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexGetDocumentQuicklink(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string cId = ((string)(inValues[0]));
            string fId = ((string)(inValues[1]));
            string language = ((string)(inValues[2]));
            return ((ContentServiceSoap)(this)).BeginSolraRexGetDocumentQuicklink(cId, fId, language, callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetDocumentQuicklink(System.IAsyncResult result) {
            string retVal = ((ContentServiceSoap)(this)).EndSolraRexGetDocumentQuicklink(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexGetDocumentQuicklinkAsync(string cId, string fId, string language) {
            this.SolraRexGetDocumentQuicklinkAsync(cId, fId, language, null);
        }
        
        public void SolraRexGetDocumentQuicklinkAsync(string cId, string fId, string language, object userState) {
            if ((this.onBeginSolraRexGetDocumentQuicklinkDelegate == null)) {
                this.onBeginSolraRexGetDocumentQuicklinkDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexGetDocumentQuicklink);
            }
            if ((this.onEndSolraRexGetDocumentQuicklinkDelegate == null)) {
                this.onEndSolraRexGetDocumentQuicklinkDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexGetDocumentQuicklink);
            }
            if ((this.onSolraRexGetDocumentQuicklinkCompletedDelegate == null)) {
                this.onSolraRexGetDocumentQuicklinkCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetDocumentQuicklinkCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetDocumentQuicklinkDelegate, new object[] {
                        cId,
                        fId,
                        language}, this.onEndSolraRexGetDocumentQuicklinkDelegate, this.onSolraRexGetDocumentQuicklinkCompletedDelegate, userState);
        }
        
        public string SolraRexGetFileExtensions() {
            return base.Channel.SolraRexGetFileExtensions();
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetFileExtensions(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetFileExtensions(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexGetFileExtensions(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetFileExtensions(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexGetFileExtensions(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return ((ContentServiceSoap)(this)).BeginSolraRexGetFileExtensions(callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetFileExtensions(System.IAsyncResult result) {
            string retVal = ((ContentServiceSoap)(this)).EndSolraRexGetFileExtensions(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexGetFileExtensionsAsync() {
            this.SolraRexGetFileExtensionsAsync(null);
        }
        
        public void SolraRexGetFileExtensionsAsync(object userState) {
            if ((this.onBeginSolraRexGetFileExtensionsDelegate == null)) {
                this.onBeginSolraRexGetFileExtensionsDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexGetFileExtensions);
            }
            if ((this.onEndSolraRexGetFileExtensionsDelegate == null)) {
                this.onEndSolraRexGetFileExtensionsDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexGetFileExtensions);
            }
            if ((this.onSolraRexGetFileExtensionsCompletedDelegate == null)) {
                this.onSolraRexGetFileExtensionsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetFileExtensionsCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetFileExtensionsDelegate, null, this.onEndSolraRexGetFileExtensionsDelegate, this.onSolraRexGetFileExtensionsCompletedDelegate, userState);
        }
        
        public string SolraRexGetSnippet() {
            return base.Channel.SolraRexGetSnippet();
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetSnippet(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetSnippet(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexGetSnippet(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetSnippet(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexGetSnippet(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return ((ContentServiceSoap)(this)).BeginSolraRexGetSnippet(callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetSnippet(System.IAsyncResult result) {
            string retVal = ((ContentServiceSoap)(this)).EndSolraRexGetSnippet(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexGetSnippetAsync() {
            this.SolraRexGetSnippetAsync(null);
        }
        
        public void SolraRexGetSnippetAsync(object userState) {
            if ((this.onBeginSolraRexGetSnippetDelegate == null)) {
                this.onBeginSolraRexGetSnippetDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexGetSnippet);
            }
            if ((this.onEndSolraRexGetSnippetDelegate == null)) {
                this.onEndSolraRexGetSnippetDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexGetSnippet);
            }
            if ((this.onSolraRexGetSnippetCompletedDelegate == null)) {
                this.onSolraRexGetSnippetCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetSnippetCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetSnippetDelegate, null, this.onEndSolraRexGetSnippetDelegate, this.onSolraRexGetSnippetCompletedDelegate, userState);
        }
        
        public string SolraRexGetParentId(string folderId) {
            return base.Channel.SolraRexGetParentId(folderId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetParentId(string folderId, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetParentId(folderId, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexGetParentId(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetParentId(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexGetParentId(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            return ((ContentServiceSoap)(this)).BeginSolraRexGetParentId(folderId, callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetParentId(System.IAsyncResult result) {
            string retVal = ((ContentServiceSoap)(this)).EndSolraRexGetParentId(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexGetParentIdAsync(string folderId) {
            this.SolraRexGetParentIdAsync(folderId, null);
        }
        
        public void SolraRexGetParentIdAsync(string folderId, object userState) {
            if ((this.onBeginSolraRexGetParentIdDelegate == null)) {
                this.onBeginSolraRexGetParentIdDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexGetParentId);
            }
            if ((this.onEndSolraRexGetParentIdDelegate == null)) {
                this.onEndSolraRexGetParentIdDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexGetParentId);
            }
            if ((this.onSolraRexGetParentIdCompletedDelegate == null)) {
                this.onSolraRexGetParentIdCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetParentIdCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetParentIdDelegate, new object[] {
                        folderId}, this.onEndSolraRexGetParentIdDelegate, this.onSolraRexGetParentIdCompletedDelegate, userState);
        }
        
        public string SolraRexUserLogin() {
            return base.Channel.SolraRexUserLogin();
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexUserLogin(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexUserLogin(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexUserLogin(System.IAsyncResult result) {
            return base.Channel.EndSolraRexUserLogin(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexUserLogin(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return ((ContentServiceSoap)(this)).BeginSolraRexUserLogin(callback, asyncState);
        }
        
        private object[] OnEndSolraRexUserLogin(System.IAsyncResult result) {
            string retVal = ((ContentServiceSoap)(this)).EndSolraRexUserLogin(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexUserLoginAsync() {
            this.SolraRexUserLoginAsync(null);
        }
        
        public void SolraRexUserLoginAsync(object userState) {
            if ((this.onBeginSolraRexUserLoginDelegate == null)) {
                this.onBeginSolraRexUserLoginDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexUserLogin);
            }
            if ((this.onEndSolraRexUserLoginDelegate == null)) {
                this.onEndSolraRexUserLoginDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexUserLogin);
            }
            if ((this.onSolraRexUserLoginCompletedDelegate == null)) {
                this.onSolraRexUserLoginCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexUserLoginCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexUserLoginDelegate, null, this.onEndSolraRexUserLoginDelegate, this.onSolraRexUserLoginCompletedDelegate, userState);
        }
        
        public HIS[] SolraRexGetHistory(string id, int language) {
            return base.Channel.SolraRexGetHistory(id, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetHistory(string id, int language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetHistory(id, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public HIS[] EndSolraRexGetHistory(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetHistory(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexGetHistory(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            int language = ((int)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginSolraRexGetHistory(id, language, callback, asyncState);
        }
        
        private object[] OnEndSolraRexGetHistory(System.IAsyncResult result) {
            HIS[] retVal = ((ContentServiceSoap)(this)).EndSolraRexGetHistory(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexGetHistoryAsync(string id, int language) {
            this.SolraRexGetHistoryAsync(id, language, null);
        }
        
        public void SolraRexGetHistoryAsync(string id, int language, object userState) {
            if ((this.onBeginSolraRexGetHistoryDelegate == null)) {
                this.onBeginSolraRexGetHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexGetHistory);
            }
            if ((this.onEndSolraRexGetHistoryDelegate == null)) {
                this.onEndSolraRexGetHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexGetHistory);
            }
            if ((this.onSolraRexGetHistoryCompletedDelegate == null)) {
                this.onSolraRexGetHistoryCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetHistoryCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexGetHistoryDelegate, new object[] {
                        id,
                        language}, this.onEndSolraRexGetHistoryDelegate, this.onSolraRexGetHistoryCompletedDelegate, userState);
        }
        
        public HIS[] SolraRexSearchHistory(string id, string assetId, string searchText, int language) {
            return base.Channel.SolraRexSearchHistory(id, assetId, searchText, language);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexSearchHistory(string id, string assetId, string searchText, int language, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexSearchHistory(id, assetId, searchText, language, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public HIS[] EndSolraRexSearchHistory(System.IAsyncResult result) {
            return base.Channel.EndSolraRexSearchHistory(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexSearchHistory(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            string assetId = ((string)(inValues[1]));
            string searchText = ((string)(inValues[2]));
            int language = ((int)(inValues[3]));
            return ((ContentServiceSoap)(this)).BeginSolraRexSearchHistory(id, assetId, searchText, language, callback, asyncState);
        }
        
        private object[] OnEndSolraRexSearchHistory(System.IAsyncResult result) {
            HIS[] retVal = ((ContentServiceSoap)(this)).EndSolraRexSearchHistory(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexSearchHistoryAsync(string id, string assetId, string searchText, int language) {
            this.SolraRexSearchHistoryAsync(id, assetId, searchText, language, null);
        }
        
        public void SolraRexSearchHistoryAsync(string id, string assetId, string searchText, int language, object userState) {
            if ((this.onBeginSolraRexSearchHistoryDelegate == null)) {
                this.onBeginSolraRexSearchHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexSearchHistory);
            }
            if ((this.onEndSolraRexSearchHistoryDelegate == null)) {
                this.onEndSolraRexSearchHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexSearchHistory);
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
        
        public string SolraRexNewFolder(string id, string title) {
            return base.Channel.SolraRexNewFolder(id, title);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexNewFolder(string id, string title, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexNewFolder(id, title, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexNewFolder(System.IAsyncResult result) {
            return base.Channel.EndSolraRexNewFolder(result);
        }
        
        private System.IAsyncResult OnBeginSolraRexNewFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            string title = ((string)(inValues[1]));
            return ((ContentServiceSoap)(this)).BeginSolraRexNewFolder(id, title, callback, asyncState);
        }
        
        private object[] OnEndSolraRexNewFolder(System.IAsyncResult result) {
            string retVal = ((ContentServiceSoap)(this)).EndSolraRexNewFolder(result);
            return new object[] {
                    retVal};
        }
        
        public void SolraRexNewFolderAsync(string id, string title) {
            this.SolraRexNewFolderAsync(id, title, null);
        }
        
        public void SolraRexNewFolderAsync(string id, string title, object userState) {
            if ((this.onBeginSolraRexNewFolderDelegate == null)) {
                this.onBeginSolraRexNewFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.BeginOperationDelegate(this.OnBeginSolraRexNewFolder);
            }
            if ((this.onEndSolraRexNewFolderDelegate == null)) {
                this.onEndSolraRexNewFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceSoap>.EndOperationDelegate(this.OnEndSolraRexNewFolder);
            }
            if ((this.onSolraRexNewFolderCompletedDelegate == null)) {
                this.onSolraRexNewFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexNewFolderCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexNewFolderDelegate, new object[] {
                        id,
                        title}, this.onEndSolraRexNewFolderDelegate, this.onSolraRexNewFolderCompletedDelegate, userState);
        }
    }
}
