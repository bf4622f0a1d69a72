namespace Jallavik.DbSync.Framework.ContentWebService {
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class ContentSoapClient : System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>, Jallavik.DbSync.Framework.ContentWebService.ContentSoap {
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginCheckOutContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndCheckOutContentDelegate;
        
        private System.Threading.SendOrPostCallback onCheckOutContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginSaveContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndSaveContentDelegate;
        
        private System.Threading.SendOrPostCallback onSaveContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginCopyContentToFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndCopyContentToFolderDelegate;
        
        private System.Threading.SendOrPostCallback onCopyContentToFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginAddContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndAddContentDelegate;
        
        private System.Threading.SendOrPostCallback onAddContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginAddContent1Delegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndAddContent1Delegate;
        
        private System.Threading.SendOrPostCallback onAddContent1CompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginAddContent2Delegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndAddContent2Delegate;
        
        private System.Threading.SendOrPostCallback onAddContent2CompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginAddContent3Delegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndAddContent3Delegate;
        
        private System.Threading.SendOrPostCallback onAddContent3CompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginAddContent4Delegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndAddContent4Delegate;
        
        private System.Threading.SendOrPostCallback onAddContent4CompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetContentForEditingDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetContentForEditingDelegate;
        
        private System.Threading.SendOrPostCallback onGetContentForEditingCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginDeleteContentItemDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndDeleteContentItemDelegate;
        
        private System.Threading.SendOrPostCallback onDeleteContentItemCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetAddViewLanguageDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetAddViewLanguageDelegate;
        
        private System.Threading.SendOrPostCallback onGetAddViewLanguageCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetAllCommentsDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetAllCommentsDelegate;
        
        private System.Threading.SendOrPostCallback onGetAllCommentsCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetAllTemplatesDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetAllTemplatesDelegate;
        
        private System.Threading.SendOrPostCallback onGetAllTemplatesCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginUpdateContentMetaDataDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndUpdateContentMetaDataDelegate;
        
        private System.Threading.SendOrPostCallback onUpdateContentMetaDataCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetAllUnassignedItemApprovalsDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetAllUnassignedItemApprovalsDelegate;

        private System.Threading.SendOrPostCallback onGetAllUnassignedItemApprovalsCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetChildContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetChildContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetChildContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetChildContent1Delegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetChildContent1Delegate;
        
        private System.Threading.SendOrPostCallback onGetChildContent1CompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetContentByHistoryDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetContentByHistoryDelegate;
        
        private System.Threading.SendOrPostCallback onGetContentByHistoryCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetContentStateDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetContentStateDelegate;
        
        private System.Threading.SendOrPostCallback onGetContentStateCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetContentStatusDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetContentStatusDelegate;
        
        private System.Threading.SendOrPostCallback onGetContentStatusCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginGetDomainDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndGetDomainDelegate;
        
        private System.Threading.SendOrPostCallback onGetDomainCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginMoveContentToFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndMoveContentToFolderDelegate;
        
        private System.Threading.SendOrPostCallback onMoveContentToFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginPublishContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndPublishContentDelegate;
        
        private System.Threading.SendOrPostCallback onPublishContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginRenameContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndRenameContentDelegate;
        
        private System.Threading.SendOrPostCallback onRenameContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginSubmitForDeleteDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndSubmitForDeleteDelegate;
        
        private System.Threading.SendOrPostCallback onSubmitForDeleteCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginUndoCheckoutDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndUndoCheckoutDelegate;
        
        private System.Threading.SendOrPostCallback onUndoCheckoutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginNotifySubscriptionForSynchronizedContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndNotifySubscriptionForSynchronizedContentDelegate;
        
        private System.Threading.SendOrPostCallback onNotifySubscriptionForSynchronizedContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate onBeginNotifySubscriptionForSynchronizedContentByTypeDelegate;
        
        private System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate onEndNotifySubscriptionForSynchronizedContentByTypeDelegate;
        
        private System.Threading.SendOrPostCallback onNotifySubscriptionForSynchronizedContentByTypeCompletedDelegate;

        public event System.EventHandler<CheckOutContentCompletedEventArgs> CheckOutContentCompleted;

        public event System.EventHandler<SaveContentCompletedEventArgs> SaveContentCompleted;

        public event System.EventHandler<CopyContentToFolderCompletedEventArgs> CopyContentToFolderCompleted;

        public event System.EventHandler<AddContentCompletedEventArgs> AddContentCompleted;

        public event System.EventHandler<AddContent1CompletedEventArgs> AddContent1Completed;

        public event System.EventHandler<AddContent2CompletedEventArgs> AddContent2Completed;

        public event System.EventHandler<AddContent3CompletedEventArgs> AddContent3Completed;

        public event System.EventHandler<AddContent4CompletedEventArgs> AddContent4Completed;

        public event System.EventHandler<GetContentForEditingCompletedEventArgs> GetContentForEditingCompleted;

        public event System.EventHandler<DeleteContentItemCompletedEventArgs> DeleteContentItemCompleted;

        public event System.EventHandler<GetAddViewLanguageCompletedEventArgs> GetAddViewLanguageCompleted;

        public event System.EventHandler<GetAllCommentsCompletedEventArgs> GetAllCommentsCompleted;

        public event System.EventHandler<GetAllTemplatesCompletedEventArgs> GetAllTemplatesCompleted;

        public event System.EventHandler<UpdateContentMetaDataCompletedEventArgs> UpdateContentMetaDataCompleted;

        public event System.EventHandler<GetAllUnassignedItemApprovalsCompletedEventArgs> GetAllUnassignedItemApprovalsCompleted;

        public event System.EventHandler<GetChildContentCompletedEventArgs> GetChildContentCompleted;

        public event System.EventHandler<GetChildContent1CompletedEventArgs> GetChildContent1Completed;

        public event System.EventHandler<GetContentCompletedEventArgs> GetContentCompleted;

        public event System.EventHandler<GetContentByHistoryCompletedEventArgs> GetContentByHistoryCompleted;

        public event System.EventHandler<GetContentStateCompletedEventArgs> GetContentStateCompleted;

        public event System.EventHandler<GetContentStatusCompletedEventArgs> GetContentStatusCompleted;

        public event System.EventHandler<GetDomainCompletedEventArgs> GetDomainCompleted;

        public event System.EventHandler<MoveContentToFolderCompletedEventArgs> MoveContentToFolderCompleted;

        public event System.EventHandler<PublishContentCompletedEventArgs> PublishContentCompleted;

        public event System.EventHandler<RenameContentCompletedEventArgs> RenameContentCompleted;

        public event System.EventHandler<SubmitForDeleteCompletedEventArgs> SubmitForDeleteCompleted;

        public event System.EventHandler<UndoCheckoutCompletedEventArgs> UndoCheckoutCompleted;

        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> NotifySubscriptionForSynchronizedContentCompleted;

        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> NotifySubscriptionForSynchronizedContentByTypeCompleted;

        
        public ContentSoapClient() {
        }

        public ContentSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public ContentSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ContentSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ContentSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
    }
}
