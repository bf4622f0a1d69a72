namespace Jallavik.Sync.Communication.ContentServiceReference {
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class ContentServiceHttpGetClient : System.ServiceModel.ClientBase<ContentServiceHttpGet>, ContentServiceHttpGet {
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginDoLoginDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndDoLoginDelegate;
        
        private System.Threading.SendOrPostCallback onDoLoginCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginFirePreSyncStrategiesDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndFirePreSyncStrategiesDelegate;
        
        private System.Threading.SendOrPostCallback onFirePreSyncStrategiesCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginDoLogoutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndDoLogoutDelegate;
        
        private System.Threading.SendOrPostCallback onDoLogoutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginGetContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndGetContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginGetFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndGetFolderDelegate;
        
        private System.Threading.SendOrPostCallback onGetFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginGetChildFoldersDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndGetChildFoldersDelegate;
        
        private System.Threading.SendOrPostCallback onGetChildFoldersCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginGetFavoritesFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndGetFavoritesFolderDelegate;
        
        private System.Threading.SendOrPostCallback onGetFavoritesFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginAddContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndAddContentDelegate;
        
        private System.Threading.SendOrPostCallback onAddContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginDeleteContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndDeleteContentDelegate;
        
        private System.Threading.SendOrPostCallback onDeleteContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginDeleteFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndDeleteFolderDelegate;
        
        private System.Threading.SendOrPostCallback onDeleteFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginRenameContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndRenameContentDelegate;
        
        private System.Threading.SendOrPostCallback onRenameContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginApproveContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndApproveContentDelegate;
        
        private System.Threading.SendOrPostCallback onApproveContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginRestoreHistroyDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndRestoreHistroyDelegate;
        
        private System.Threading.SendOrPostCallback onRestoreHistroyCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginDeclineContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndDeclineContentDelegate;
        
        private System.Threading.SendOrPostCallback onDeclineContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginRenameFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndRenameFolderDelegate;
        
        private System.Threading.SendOrPostCallback onRenameFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginMoveContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndMoveContentDelegate;
        
        private System.Threading.SendOrPostCallback onMoveContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginCopyContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndCopyContentDelegate;
        
        private System.Threading.SendOrPostCallback onCopyContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginCheckContentOutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndCheckContentOutDelegate;
        
        private System.Threading.SendOrPostCallback onCheckContentOutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginIsContentCheckedOutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndIsContentCheckedOutDelegate;
        
        private System.Threading.SendOrPostCallback onIsContentCheckedOutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginCanAddToFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndCanAddToFolderDelegate;
        
        private System.Threading.SendOrPostCallback onCanAddToFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginUndoCheckOutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndUndoCheckOutDelegate;
        
        private System.Threading.SendOrPostCallback onUndoCheckOutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginPublishContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndPublishContentDelegate;
        
        private System.Threading.SendOrPostCallback onPublishContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginGetChildContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndGetChildContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetChildContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginDoLoginForUploadDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndDoLoginForUploadDelegate;
        
        private System.Threading.SendOrPostCallback onDoLoginForUploadCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginGetForumChildContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndGetForumChildContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetForumChildContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginRemoveTaskDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndRemoveTaskDelegate;
        
        private System.Threading.SendOrPostCallback onRemoveTaskCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginGetFavoritesContentDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndGetFavoritesContentDelegate;

        private System.Threading.SendOrPostCallback onGetFavoritesContentCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginGetAllLanguagesDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndGetAllLanguagesDelegate;

        private System.Threading.SendOrPostCallback onGetAllLanguagesCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexGetAllLanguagesDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexGetAllLanguagesDelegate;

        private System.Threading.SendOrPostCallback onSolraRexGetAllLanguagesCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginQuickDeployContentDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndQuickDeployContentDelegate;

        private System.Threading.SendOrPostCallback onQuickDeployContentCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexGetChildFoldersDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexGetChildFoldersDelegate;

        private System.Threading.SendOrPostCallback onSolraRexGetChildFoldersCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexGetChildDocumentsDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexGetChildDocumentsDelegate;

        private System.Threading.SendOrPostCallback onSolraRexGetChildDocumentsCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexGetFoldersAndDocumentsDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexGetFoldersAndDocumentsDelegate;

        private System.Threading.SendOrPostCallback onSolraRexGetFoldersAndDocumentsCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexGetDocumentDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexGetDocumentDelegate;

        private System.Threading.SendOrPostCallback onSolraRexGetDocumentCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexGetDocumentByAssetIDDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexGetDocumentByAssetIDDelegate;

        private System.Threading.SendOrPostCallback onSolraRexGetDocumentByAssetIDCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexGetDocumentQuicklinkDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexGetDocumentQuicklinkDelegate;

        private System.Threading.SendOrPostCallback onSolraRexGetDocumentQuicklinkCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexGetFileExtensionsDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexGetFileExtensionsDelegate;

        private System.Threading.SendOrPostCallback onSolraRexGetFileExtensionsCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexGetSnippetDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexGetSnippetDelegate;

        private System.Threading.SendOrPostCallback onSolraRexGetSnippetCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexGetParentIdDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexGetParentIdDelegate;

        private System.Threading.SendOrPostCallback onSolraRexGetParentIdCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexUserLoginDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexUserLoginDelegate;

        private System.Threading.SendOrPostCallback onSolraRexUserLoginCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexGetHistoryDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexGetHistoryDelegate;

        private System.Threading.SendOrPostCallback onSolraRexGetHistoryCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexSearchHistoryDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexSearchHistoryDelegate;

        private System.Threading.SendOrPostCallback onSolraRexSearchHistoryCompletedDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate onBeginSolraRexNewFolderDelegate;

        private System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate onEndSolraRexNewFolderDelegate;

        private System.Threading.SendOrPostCallback onSolraRexNewFolderCompletedDelegate;

        public ContentServiceHttpGetClient() {
        }
        
        public ContentServiceHttpGetClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public ContentServiceHttpGetClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ContentServiceHttpGetClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ContentServiceHttpGetClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public event System.EventHandler<DoLoginCompletedEventArgs1> DoLoginCompleted;
        
        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> FirePreSyncStrategiesCompleted;
        
        public event System.EventHandler<DoLogoutCompletedEventArgs1> DoLogoutCompleted;
        
        public event System.EventHandler<GetContentCompletedEventArgs1> GetContentCompleted;
        
        public event System.EventHandler<GetFolderCompletedEventArgs1> GetFolderCompleted;
        
        public event System.EventHandler<GetChildFoldersCompletedEventArgs1> GetChildFoldersCompleted;
        
        public event System.EventHandler<GetFavoritesFolderCompletedEventArgs1> GetFavoritesFolderCompleted;
        
        public event System.EventHandler<AddContentCompletedEventArgs1> AddContentCompleted;
    }
}
