namespace Jallavik.Sync.Communication.ContentServiceReference {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public partial class ContentServiceHttpPostClient : System.ServiceModel.ClientBase<ContentServiceHttpPost>, ContentServiceHttpPost {
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginDoLoginDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndDoLoginDelegate;
        
        private System.Threading.SendOrPostCallback onDoLoginCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginFirePreSyncStrategiesDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndFirePreSyncStrategiesDelegate;
        
        private System.Threading.SendOrPostCallback onFirePreSyncStrategiesCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginDoLogoutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndDoLogoutDelegate;
        
        private System.Threading.SendOrPostCallback onDoLogoutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginGetContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndGetContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginGetFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndGetFolderDelegate;
        
        private System.Threading.SendOrPostCallback onGetFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginGetChildFoldersDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndGetChildFoldersDelegate;
        
        private System.Threading.SendOrPostCallback onGetChildFoldersCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginGetFavoritesFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndGetFavoritesFolderDelegate;
        
        private System.Threading.SendOrPostCallback onGetFavoritesFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginAddContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndAddContentDelegate;
        
        private System.Threading.SendOrPostCallback onAddContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginDeleteContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndDeleteContentDelegate;
        
        private System.Threading.SendOrPostCallback onDeleteContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginDeleteFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndDeleteFolderDelegate;
        
        private System.Threading.SendOrPostCallback onDeleteFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginRenameContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndRenameContentDelegate;
        
        private System.Threading.SendOrPostCallback onRenameContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginApproveContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndApproveContentDelegate;
        
        private System.Threading.SendOrPostCallback onApproveContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginRestoreHistroyDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndRestoreHistroyDelegate;
        
        private System.Threading.SendOrPostCallback onRestoreHistroyCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginDeclineContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndDeclineContentDelegate;
        
        private System.Threading.SendOrPostCallback onDeclineContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginRenameFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndRenameFolderDelegate;
        
        private System.Threading.SendOrPostCallback onRenameFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginMoveContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndMoveContentDelegate;
        
        private System.Threading.SendOrPostCallback onMoveContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginCopyContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndCopyContentDelegate;
        
        private System.Threading.SendOrPostCallback onCopyContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginCheckContentOutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndCheckContentOutDelegate;
        
        private System.Threading.SendOrPostCallback onCheckContentOutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginIsContentCheckedOutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndIsContentCheckedOutDelegate;
        
        private System.Threading.SendOrPostCallback onIsContentCheckedOutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginCanAddToFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndCanAddToFolderDelegate;
        
        private System.Threading.SendOrPostCallback onCanAddToFolderCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginUndoCheckOutDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndUndoCheckOutDelegate;
        
        private System.Threading.SendOrPostCallback onUndoCheckOutCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginPublishContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndPublishContentDelegate;
        
        private System.Threading.SendOrPostCallback onPublishContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginGetChildContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndGetChildContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetChildContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginDoLoginForUploadDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndDoLoginForUploadDelegate;
        
        private System.Threading.SendOrPostCallback onDoLoginForUploadCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginGetForumChildContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndGetForumChildContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetForumChildContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginRemoveTaskDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndRemoveTaskDelegate;
        
        private System.Threading.SendOrPostCallback onRemoveTaskCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginGetFavoritesContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndGetFavoritesContentDelegate;
        
        private System.Threading.SendOrPostCallback onGetFavoritesContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginGetAllLanguagesDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndGetAllLanguagesDelegate;
        
        private System.Threading.SendOrPostCallback onGetAllLanguagesCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexGetAllLanguagesDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexGetAllLanguagesDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetAllLanguagesCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginQuickDeployContentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndQuickDeployContentDelegate;
        
        private System.Threading.SendOrPostCallback onQuickDeployContentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexGetChildFoldersDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexGetChildFoldersDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetChildFoldersCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexGetChildDocumentsDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexGetChildDocumentsDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetChildDocumentsCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexGetFoldersAndDocumentsDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexGetFoldersAndDocumentsDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetFoldersAndDocumentsCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexGetDocumentDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexGetDocumentDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetDocumentCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexGetDocumentByAssetIDDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexGetDocumentByAssetIDDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetDocumentByAssetIDCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexGetDocumentQuicklinkDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexGetDocumentQuicklinkDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetDocumentQuicklinkCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexGetFileExtensionsDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexGetFileExtensionsDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetFileExtensionsCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexGetSnippetDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexGetSnippetDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetSnippetCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexGetParentIdDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexGetParentIdDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetParentIdCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexUserLoginDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexUserLoginDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexUserLoginCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexGetHistoryDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexGetHistoryDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexGetHistoryCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexSearchHistoryDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexSearchHistoryDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexSearchHistoryCompletedDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate onBeginSolraRexNewFolderDelegate;
        
        private System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate onEndSolraRexNewFolderDelegate;
        
        private System.Threading.SendOrPostCallback onSolraRexNewFolderCompletedDelegate;
        
        private System.EventHandler<DoLoginCompletedEventArgs2> doLoginCompletedHandler;
        
        private System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> firePreSyncStrategiesCompletedHandler;
        
        private System.EventHandler<DoLogoutCompletedEventArgs2> doLogoutCompletedHandler;
        
        private System.EventHandler<GetContentCompletedEventArgs2> getContentCompletedHandler;
        
        private System.EventHandler<GetFolderCompletedEventArgs2> getFolderCompletedHandler;
        
        private System.EventHandler<GetChildFoldersCompletedEventArgs2> getChildFoldersCompletedHandler;
        
        private System.EventHandler<GetFavoritesFolderCompletedEventArgs2> getFavoritesFolderCompletedHandler;
        
        private System.EventHandler<AddContentCompletedEventArgs2> addContentCompletedHandler;
        
        private System.EventHandler<DeleteContentCompletedEventArgs2> deleteContentCompletedHandler;
        
        private System.EventHandler<DeleteFolderCompletedEventArgs2> deleteFolderCompletedHandler;
        
        private System.EventHandler<RenameContentCompletedEventArgs2> renameContentCompletedHandler;
        
        private System.EventHandler<ApproveContentCompletedEventArgs2> approveContentCompletedHandler;
        
        private System.EventHandler<RestoreHistroyCompletedEventArgs2> restoreHistroyCompletedHandler;
        
        private System.EventHandler<DeclineContentCompletedEventArgs2> declineContentCompletedHandler;
        
        private System.EventHandler<RenameFolderCompletedEventArgs2> renameFolderCompletedHandler;
        
        private System.EventHandler<MoveContentCompletedEventArgs2> moveContentCompletedHandler;
        
        private System.EventHandler<CopyContentCompletedEventArgs2> copyContentCompletedHandler;
        
        private System.EventHandler<CheckContentOutCompletedEventArgs2> checkContentOutCompletedHandler;
        
        private System.EventHandler<IsContentCheckedOutCompletedEventArgs2> isContentCheckedOutCompletedHandler;
        
        private System.EventHandler<CanAddToFolderCompletedEventArgs2> canAddToFolderCompletedHandler;
        
        private System.EventHandler<UndoCheckOutCompletedEventArgs2> undoCheckOutCompletedHandler;
        
        private System.EventHandler<PublishContentCompletedEventArgs2> publishContentCompletedHandler;
        
        private System.EventHandler<GetChildContentCompletedEventArgs2> getChildContentCompletedHandler;
        
        private System.EventHandler<DoLoginForUploadCompletedEventArgs2> doLoginForUploadCompletedHandler;
        
        private System.EventHandler<GetForumChildContentCompletedEventArgs2> getForumChildContentCompletedHandler;
        
        private System.EventHandler<RemoveTaskCompletedEventArgs2> removeTaskCompletedHandler;
        
        private System.EventHandler<GetFavoritesContentCompletedEventArgs2> getFavoritesContentCompletedHandler;
        
        private System.EventHandler<GetAllLanguagesCompletedEventArgs2> getAllLanguagesCompletedHandler;
        
        private System.EventHandler<SolraRexGetAllLanguagesCompletedEventArgs2> solraRexGetAllLanguagesCompletedHandler;
        
        private System.EventHandler<QuickDeployContentCompletedEventArgs2> quickDeployContentCompletedHandler;
        
        private System.EventHandler<SolraRexGetChildFoldersCompletedEventArgs2> solraRexGetChildFoldersCompletedHandler;
        
        private System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs2> solraRexGetChildDocumentsCompletedHandler;
        
        private System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs2> solraRexGetFoldersAndDocumentsCompletedHandler;
        
        private System.EventHandler<SolraRexGetDocumentCompletedEventArgs2> solraRexGetDocumentCompletedHandler;
        
        private System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs2> solraRexGetDocumentByAssetIDCompletedHandler;
        
        private System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs2> solraRexGetDocumentQuicklinkCompletedHandler;
        
        private System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs2> solraRexGetFileExtensionsCompletedHandler;
        
        private System.EventHandler<SolraRexGetSnippetCompletedEventArgs2> solraRexGetSnippetCompletedHandler;
        
        private System.EventHandler<SolraRexGetParentIdCompletedEventArgs2> solraRexGetParentIdCompletedHandler;
        
        private System.EventHandler<SolraRexUserLoginCompletedEventArgs2> solraRexUserLoginCompletedHandler;
        
        private System.EventHandler<SolraRexGetHistoryCompletedEventArgs2> solraRexGetHistoryCompletedHandler;
        
        private System.EventHandler<SolraRexSearchHistoryCompletedEventArgs2> solraRexSearchHistoryCompletedHandler;
        
        private System.EventHandler<SolraRexNewFolderCompletedEventArgs2> solraRexNewFolderCompletedHandler;
        
        public ContentServiceHttpPostClient() {
        }
        
        public ContentServiceHttpPostClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public ContentServiceHttpPostClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ContentServiceHttpPostClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ContentServiceHttpPostClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public event System.EventHandler<DoLoginCompletedEventArgs2> DoLoginCompleted {
            add {
                System.EventHandler<DoLoginCompletedEventArgs2> original = this.doLoginCompletedHandler;
                System.EventHandler<DoLoginCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<DoLoginCompletedEventArgs2> combined = ((System.EventHandler<DoLoginCompletedEventArgs2>)(System.Delegate.Combine(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<DoLoginCompletedEventArgs2>>(ref this.doLoginCompletedHandler, combined, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
            remove {
                System.EventHandler<DoLoginCompletedEventArgs2> original = this.doLoginCompletedHandler;
                System.EventHandler<DoLoginCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<DoLoginCompletedEventArgs2> reduced = ((System.EventHandler<DoLoginCompletedEventArgs2>)(System.Delegate.Remove(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<DoLoginCompletedEventArgs2>>(ref this.doLoginCompletedHandler, reduced, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
        }
        
        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> FirePreSyncStrategiesCompleted {
            add {
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> original = this.firePreSyncStrategiesCompletedHandler;
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> comparand;
                do {
                    comparand = original;
                    System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> combined = ((System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs>>(ref this.firePreSyncStrategiesCompletedHandler, combined, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
            remove {
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> original = this.firePreSyncStrategiesCompletedHandler;
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> comparand;
                do {
                    comparand = original;
                    System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> reduced = ((System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs>>(ref this.firePreSyncStrategiesCompletedHandler, reduced, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
        }
        
        public event System.EventHandler<DoLogoutCompletedEventArgs2> DoLogoutCompleted {
            add {
                System.EventHandler<DoLogoutCompletedEventArgs2> original = this.doLogoutCompletedHandler;
                System.EventHandler<DoLogoutCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<DoLogoutCompletedEventArgs2> combined = ((System.EventHandler<DoLogoutCompletedEventArgs2>)(System.Delegate.Combine(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<DoLogoutCompletedEventArgs2>>(ref this.doLogoutCompletedHandler, combined, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
            remove {
                System.EventHandler<DoLogoutCompletedEventArgs2> original = this.doLogoutCompletedHandler;
                System.EventHandler<DoLogoutCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<DoLogoutCompletedEventArgs2> reduced = ((System.EventHandler<DoLogoutCompletedEventArgs2>)(System.Delegate.Remove(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<DoLogoutCompletedEventArgs2>>(ref this.doLogoutCompletedHandler, reduced, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
        }
        
        public event System.EventHandler<GetContentCompletedEventArgs2> GetContentCompleted {
            add {
                System.EventHandler<GetContentCompletedEventArgs2> original = this.getContentCompletedHandler;
                System.EventHandler<GetContentCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<GetContentCompletedEventArgs2> combined = ((System.EventHandler<GetContentCompletedEventArgs2>)(System.Delegate.Combine(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<GetContentCompletedEventArgs2>>(ref this.getContentCompletedHandler, combined, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
            remove {
                System.EventHandler<GetContentCompletedEventArgs2> original = this.getContentCompletedHandler;
                System.EventHandler<GetContentCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<GetContentCompletedEventArgs2> reduced = ((System.EventHandler<GetContentCompletedEventArgs2>)(System.Delegate.Remove(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<GetContentCompletedEventArgs2>>(ref this.getContentCompletedHandler, reduced, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
        }
        
        public event System.EventHandler<GetFolderCompletedEventArgs2> GetFolderCompleted {
            add {
                System.EventHandler<GetFolderCompletedEventArgs2> original = this.getFolderCompletedHandler;
                System.EventHandler<GetFolderCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<GetFolderCompletedEventArgs2> combined = ((System.EventHandler<GetFolderCompletedEventArgs2>)(System.Delegate.Combine(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<GetFolderCompletedEventArgs2>>(ref this.getFolderCompletedHandler, combined, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
            remove {
                System.EventHandler<GetFolderCompletedEventArgs2> original = this.getFolderCompletedHandler;
                System.EventHandler<GetFolderCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<GetFolderCompletedEventArgs2> reduced = ((System.EventHandler<GetFolderCompletedEventArgs2>)(System.Delegate.Remove(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<GetFolderCompletedEventArgs2>>(ref this.getFolderCompletedHandler, reduced, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
        }
        
        public event System.EventHandler<GetChildFoldersCompletedEventArgs2> GetChildFoldersCompleted {
            add {
                System.EventHandler<GetChildFoldersCompletedEventArgs2> original = this.getChildFoldersCompletedHandler;
                System.EventHandler<GetChildFoldersCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<GetChildFoldersCompletedEventArgs2> combined = ((System.EventHandler<GetChildFoldersCompletedEventArgs2>)(System.Delegate.Combine(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<GetChildFoldersCompletedEventArgs2>>(ref this.getChildFoldersCompletedHandler, combined, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
            remove {
                System.EventHandler<GetChildFoldersCompletedEventArgs2> original = this.getChildFoldersCompletedHandler;
                System.EventHandler<GetChildFoldersCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<GetChildFoldersCompletedEventArgs2> reduced = ((System.EventHandler<GetChildFoldersCompletedEventArgs2>)(System.Delegate.Remove(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<GetChildFoldersCompletedEventArgs2>>(ref this.getChildFoldersCompletedHandler, reduced, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
        }
        
        public event System.EventHandler<GetFavoritesFolderCompletedEventArgs2> GetFavoritesFolderCompleted {
            add {
                System.EventHandler<GetFavoritesFolderCompletedEventArgs2> original = this.getFavoritesFolderCompletedHandler;
                System.EventHandler<GetFavoritesFolderCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<GetFavoritesFolderCompletedEventArgs2> combined = ((System.EventHandler<GetFavoritesFolderCompletedEventArgs2>)(System.Delegate.Combine(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<GetFavoritesFolderCompletedEventArgs2>>(ref this.getFavoritesFolderCompletedHandler, combined, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
            remove {
                System.EventHandler<GetFavoritesFolderCompletedEventArgs2> original = this.getFavoritesFolderCompletedHandler;
                System.EventHandler<GetFavoritesFolderCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<GetFavoritesFolderCompletedEventArgs2> reduced = ((System.EventHandler<GetFavoritesFolderCompletedEventArgs2>)(System.Delegate.Remove(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<GetFavoritesFolderCompletedEventArgs2>>(ref this.getFavoritesFolderCompletedHandler, reduced, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
        }
        
        public event System.EventHandler<AddContentCompletedEventArgs2> AddContentCompleted {
            add {
                System.EventHandler<AddContentCompletedEventArgs2> original = this.addContentCompletedHandler;
                System.EventHandler<AddContentCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<AddContentCompletedEventArgs2> combined = ((System.EventHandler<AddContentCompletedEventArgs2>)(System.Delegate.Combine(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<AddContentCompletedEventArgs2>>(ref this.addContentCompletedHandler, combined, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
            remove {
                System.EventHandler<AddContentCompletedEventArgs2> original = this.addContentCompletedHandler;
                System.EventHandler<AddContentCompletedEventArgs2> comparand;
                do {
                    comparand = original;
                    System.EventHandler<AddContentCompletedEventArgs2> reduced = ((System.EventHandler<AddContentCompletedEventArgs2>)(System.Delegate.Remove(comparand, value)));
                    original = System.Threading.Interlocked.CompareExchange<System.EventHandler<AddContentCompletedEventArgs2>>(ref this.addContentCompletedHandler, reduced, comparand);
                }
                while ((object.ReferenceEquals(original, comparand) != true));
            }
        }
    }
}
