namespace Jallavik.Sync.Communication.ContentServiceReference {
    using System;
    using System.Diagnostics;
    using System.ComponentModel;
    using System.Xml.Serialization;
    using System.ServiceModel;
    
    
    /// <summary>
    /// Generated proxy class for CMS.svc service.
    /// </summary>
    public partial class ContentServiceHttpPostClient : System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>, ContentServiceReference.ContentServiceHttpPost {
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.RestoreHistroyResponse1 ContentServiceReference.ContentServiceHttpPost.RestoreHistroy(ContentServiceReference.RestoreHistroyRequest1 request) {
            return base.Channel.RestoreHistroy(request);
        }
        
        public bool RestoreHistroy(string Id, string HistoryId) {
            ContentServiceReference.RestoreHistroyRequest1 inValue = new ContentServiceReference.RestoreHistroyRequest1();
            inValue.Id = Id;
            inValue.HistoryId = HistoryId;
            ContentServiceReference.RestoreHistroyResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).RestoreHistroy(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceReference.ContentServiceHttpPost.BeginRestoreHistroy(ContentServiceReference.RestoreHistroyRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRestoreHistroy(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRestoreHistroy(string Id, string HistoryId, System.AsyncCallback callback, object asyncState) {
            ContentServiceReference.RestoreHistroyRequest1 inValue = new ContentServiceReference.RestoreHistroyRequest1();
            inValue.Id = Id;
            inValue.HistoryId = HistoryId;
            return ((ContentServiceReference.ContentServiceHttpPost)(this)).BeginRestoreHistroy(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.RestoreHistroyResponse1 ContentServiceReference.ContentServiceHttpPost.EndRestoreHistroy(System.IAsyncResult result) {
            return base.Channel.EndRestoreHistroy(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndRestoreHistroy(System.IAsyncResult result) {
            ContentServiceReference.RestoreHistroyResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).EndRestoreHistroy(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginRestoreHistroy(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string HistoryId = ((string)(inValues[1]));
            return this.BeginRestoreHistroy(Id, HistoryId, callback, asyncState);
        }
        
        private object[] OnEndRestoreHistroy(System.IAsyncResult result) {
            bool retVal = this.EndRestoreHistroy(result);
            return new object[] {
                    retVal};
        }
        
        private void OnRestoreHistroyCompleted(object state) {
            if ((this.RestoreHistroyCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.RestoreHistroyCompleted(this, new ContentServiceReference.RestoreHistroyCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Restores a content history version.
        /// </summary>
        /// <param name="Id">Content id number.</param>
        /// <param name="HistoryId">Id of the history version to restore.</param>
        public  void RestoreHistroyAsync(string Id, string HistoryId) {
            this.RestoreHistroyAsync(Id, HistoryId, null);
        }
        
        /// <summary>
        /// Restores a content history version.
        /// </summary>
        /// <param name="Id">Content id number.</param>
        /// <param name="HistoryId">Id of the history version to restore.</param>
        /// <param name="userState">Optional. User defined object.</param>
        public  void RestoreHistroyAsync(string Id, string HistoryId, object userState) {
            if ((this.onBeginRestoreHistroyDelegate == null)) {
                this.onBeginRestoreHistroyDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginRestoreHistroy);
            }
            if ((this.onEndRestoreHistroyDelegate == null)) {
                this.onEndRestoreHistroyDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndRestoreHistroy);
            }
            if ((this.onRestoreHistroyCompletedDelegate == null)) {
                this.onRestoreHistroyCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRestoreHistroyCompleted);
            }
            base.InvokeAsync(this.onBeginRestoreHistroyDelegate, new object[] {
                        Id,
                        HistoryId}, this.onEndRestoreHistroyDelegate, this.onRestoreHistroyCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.DeclineContentResponse1 ContentServiceReference.ContentServiceHttpPost.DeclineContent(ContentServiceReference.DeclineContentRequest1 request) {
            return base.Channel.DeclineContent(request);
        }
        
        /// <summary>
        /// Declines content workflow for a specified content and language ID.
        /// </summary>
        /// <param name="Id">Content id number.</param>
        /// <param name="language">Content language.</param>
        public  bool DeclineContent(string Id, string language) {
            ContentServiceReference.DeclineContentRequest1 inValue = new ContentServiceReference.DeclineContentRequest1();
            inValue.Id = Id;
            inValue.language = language;
            ContentServiceReference.DeclineContentResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).DeclineContent(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceReference.ContentServiceHttpPost.BeginDeclineContent(ContentServiceReference.DeclineContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeclineContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDeclineContent(string Id, string language, System.AsyncCallback callback, object asyncState) {
            ContentServiceReference.DeclineContentRequest1 inValue = new ContentServiceReference.DeclineContentRequest1();
            inValue.Id = Id;
            inValue.language = language;
            return ((ContentServiceReference.ContentServiceHttpPost)(this)).BeginDeclineContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.DeclineContentResponse1 ContentServiceReference.ContentServiceHttpPost.EndDeclineContent(System.IAsyncResult result) {
            return base.Channel.EndDeclineContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDeclineContent(System.IAsyncResult result) {
            ContentServiceReference.DeclineContentResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).EndDeclineContent(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginDeclineContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginDeclineContent(Id, language, callback, asyncState);
        }
        
        private object[] OnEndDeclineContent(System.IAsyncResult result) {
            bool retVal = this.EndDeclineContent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnDeclineContentCompleted(object state) {
            if ((this.DeclineContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.DeclineContentCompleted(this, new ContentServiceReference.DeclineContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Declines content workflow for a specified content and language ID.
        /// </summary>
        /// <param name="Id">Content id number.</param>
        /// <param name="language">Content language.</param>
        public  void DeclineContentAsync(string Id, string language) {
            this.DeclineContentAsync(Id, language, null);
        }
        
        /// <summary>
        /// Declines content workflow for a specified content and language ID.
        /// </summary>
        /// <param name="Id">Content id number.</param>
        /// <param name="language">Content language.</param>
        /// <param name="userState">Optional. User defined object.</param>
        public  void DeclineContentAsync(string Id, string language, object userState) {
            if ((this.onBeginDeclineContentDelegate == null)) {
                this.onBeginDeclineContentDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginDeclineContent);
            }
            if ((this.onEndDeclineContentDelegate == null)) {
                this.onEndDeclineContentDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndDeclineContent);
            }
            if ((this.onDeclineContentCompletedDelegate == null)) {
                this.onDeclineContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeclineContentCompleted);
            }
            base.InvokeAsync(this.onBeginDeclineContentDelegate, new object[] {
                        Id,
                        language}, this.onEndDeclineContentDelegate, this.onDeclineContentCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.RenameFolderResponse1 ContentServiceReference.ContentServiceHttpPost.RenameFolder(ContentServiceReference.RenameFolderRequest1 request) {
            return base.Channel.RenameFolder(request);
        }
        
        /// <summary>
        /// Renames a folder.
        /// </summary>
        /// <param name="Id">The Id of the folder to rename.</param>
        /// <param name="Title">The new name of the folder.</param>
        public  bool RenameFolder(string Id, string Title) {
            ContentServiceReference.RenameFolderRequest1 inValue = new ContentServiceReference.RenameFolderRequest1();
            inValue.Id = Id;
            inValue.Title = Title;
            ContentServiceReference.RenameFolderResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).RenameFolder(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceReference.ContentServiceHttpPost.BeginRenameFolder(ContentServiceReference.RenameFolderRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRenameFolder(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRenameFolder(string Id, string Title, System.AsyncCallback callback, object asyncState) {
            ContentServiceReference.RenameFolderRequest1 inValue = new ContentServiceReference.RenameFolderRequest1();
            inValue.Id = Id;
            inValue.Title = Title;
            return ((ContentServiceReference.ContentServiceHttpPost)(this)).BeginRenameFolder(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.RenameFolderResponse1 ContentServiceReference.ContentServiceHttpPost.EndRenameFolder(System.IAsyncResult result) {
            return base.Channel.EndRenameFolder(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndRenameFolder(System.IAsyncResult result) {
            ContentServiceReference.RenameFolderResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).EndRenameFolder(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginRenameFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string Title = ((string)(inValues[1]));
            return this.BeginRenameFolder(Id, Title, callback, asyncState);
        }
        
        private object[] OnEndRenameFolder(System.IAsyncResult result) {
            bool retVal = this.EndRenameFolder(result);
            return new object[] {
                    retVal};
        }
        
        private void OnRenameFolderCompleted(object state) {
            if ((this.RenameFolderCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.RenameFolderCompleted(this, new ContentServiceReference.RenameFolderCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Renames a folder.
        /// </summary>
        /// <param name="Id">The Id of the folder to rename.</param>
        /// <param name="Title">The new name of the folder.</param>
        public  void RenameFolderAsync(string Id, string Title) {
            this.RenameFolderAsync(Id, Title, null);
        }
        
        /// <summary>
        /// Renames a folder.
        /// </summary>
        /// <param name="Id">The Id of the folder to rename.</param>
        /// <param name="Title">The new name of the folder.</param>
        /// <param name="userState">Optional. User defined object.</param>
        public  void RenameFolderAsync(string Id, string Title, object userState) {
            if ((this.onBeginRenameFolderDelegate == null)) {
                this.onBeginRenameFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginRenameFolder);
            }
            if ((this.onEndRenameFolderDelegate == null)) {
                this.onEndRenameFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndRenameFolder);
            }
            if ((this.onRenameFolderCompletedDelegate == null)) {
                this.onRenameFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRenameFolderCompleted);
            }
            base.InvokeAsync(this.onBeginRenameFolderDelegate, new object[] {
                        Id,
                        Title}, this.onEndRenameFolderDelegate, this.onRenameFolderCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.MoveContentResponse1 ContentServiceReference.ContentServiceHttpPost.MoveContent(ContentServiceReference.MoveContentRequest1 request) {
            return base.Channel.MoveContent(request);
        }
        
        /// <summary>
        /// Moves content to another folder.
        /// </summary>
        /// <param name="Id">Content Id number.</param>
        /// <param name="Folder">Folder to move the content to.</param>
        public  ContentServiceReference.ContentData MoveContent(string Id, string Folder) {
            ContentServiceReference.MoveContentRequest1 inValue = new ContentServiceReference.MoveContentRequest1();
            inValue.Id = Id;
            inValue.Folder = Folder;
            ContentServiceReference.MoveContentResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).MoveContent(inValue);
            return retVal.ContentData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceReference.ContentServiceHttpPost.BeginMoveContent(ContentServiceReference.MoveContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginMoveContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginMoveContent(string Id, string Folder, System.AsyncCallback callback, object asyncState) {
            ContentServiceReference.MoveContentRequest1 inValue = new ContentServiceReference.MoveContentRequest1();
            inValue.Id = Id;
            inValue.Folder = Folder;
            return ((ContentServiceReference.ContentServiceHttpPost)(this)).BeginMoveContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.MoveContentResponse1 ContentServiceReference.ContentServiceHttpPost.EndMoveContent(System.IAsyncResult result) {
            return base.Channel.EndMoveContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentServiceReference.ContentData EndMoveContent(System.IAsyncResult result) {
            ContentServiceReference.MoveContentResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).EndMoveContent(result);
            return retVal.ContentData;
        }
        
        private System.IAsyncResult OnBeginMoveContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string Folder = ((string)(inValues[1]));
            return this.BeginMoveContent(Id, Folder, callback, asyncState);
        }
        
        private object[] OnEndMoveContent(System.IAsyncResult result) {
            ContentServiceReference.ContentData retVal = this.EndMoveContent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnMoveContentCompleted(object state) {
            if ((this.MoveContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.MoveContentCompleted(this, new ContentServiceReference.MoveContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Moves content to another folder.
        /// </summary>
        /// <param name="Id">Content Id number.</param>
        /// <param name="Folder">Folder to move the content to.</param>
        public  void MoveContentAsync(string Id, string Folder) {
            this.MoveContentAsync(Id, Folder, null);
        }
        
        /// <summary>
        /// Moves content to another folder.
        /// </summary>
        /// <param name="Id">Content Id number.</param>
        /// <param name="Folder">Folder to move the content to.</param>
        /// <param name="userState">Optional. User defined object.</param>
        public  void MoveContentAsync(string Id, string Folder, object userState) {
            if ((this.onBeginMoveContentDelegate == null)) {
                this.onBeginMoveContentDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginMoveContent);
            }
            if ((this.onEndMoveContentDelegate == null)) {
                this.onEndMoveContentDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndMoveContent);
            }
            if ((this.onMoveContentCompletedDelegate == null)) {
                this.onMoveContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnMoveContentCompleted);
            }
            base.InvokeAsync(this.onBeginMoveContentDelegate, new object[] {
                        Id,
                        Folder}, this.onEndMoveContentDelegate, this.onMoveContentCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.CopyContentResponse1 ContentServiceReference.ContentServiceHttpPost.CopyContent(ContentServiceReference.CopyContentRequest1 request) {
            return base.Channel.CopyContent(request);
        }
        
        /// <summary>
        /// Copies content to a new folder.
        /// </summary>
        /// <param name="Id">Id of the content to copy.</param>
        /// <param name="Folder">Id of the folder to copy the content to.</param>
        public  ContentServiceReference.ContentData CopyContent(string Id, string Folder) {
            ContentServiceReference.CopyContentRequest1 inValue = new ContentServiceReference.CopyContentRequest1();
            inValue.Id = Id;
            inValue.Folder = Folder;
            ContentServiceReference.CopyContentResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).CopyContent(inValue);
            return retVal.ContentData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceReference.ContentServiceHttpPost.BeginCopyContent(ContentServiceReference.CopyContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCopyContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCopyContent(string Id, string Folder, System.AsyncCallback callback, object asyncState) {
            ContentServiceReference.CopyContentRequest1 inValue = new ContentServiceReference.CopyContentRequest1();
            inValue.Id = Id;
            inValue.Folder = Folder;
            return ((ContentServiceReference.ContentServiceHttpPost)(this)).BeginCopyContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.CopyContentResponse1 ContentServiceReference.ContentServiceHttpPost.EndCopyContent(System.IAsyncResult result) {
            return base.Channel.EndCopyContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentServiceReference.ContentData EndCopyContent(System.IAsyncResult result) {
            ContentServiceReference.CopyContentResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).EndCopyContent(result);
            return retVal.ContentData;
        }
        
        private System.IAsyncResult OnBeginCopyContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string Folder = ((string)(inValues[1]));
            return this.BeginCopyContent(Id, Folder, callback, asyncState);
        }
        
        private object[] OnEndCopyContent(System.IAsyncResult result) {
            ContentServiceReference.ContentData retVal = this.EndCopyContent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnCopyContentCompleted(object state) {
            if ((this.CopyContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.CopyContentCompleted(this, new ContentServiceReference.CopyContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Copies content to a new folder.
        /// </summary>
        /// <param name="Id">Id of the content to copy.</param>
        /// <param name="Folder">Id of the folder to copy the content to.</param>
        public  void CopyContentAsync(string Id, string Folder) {
            this.CopyContentAsync(Id, Folder, null);
        }
        
        /// <summary>
        /// Copies content to a new folder.
        /// </summary>
        /// <param name="Id">Id of the content to copy.</param>
        /// <param name="Folder">Id of the folder to copy the content to.</param>
        /// <param name="userState">Optional. User defined object.</param>
        public  void CopyContentAsync(string Id, string Folder, object userState) {
            if ((this.onBeginCopyContentDelegate == null)) {
                this.onBeginCopyContentDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginCopyContent);
            }
            if ((this.onEndCopyContentDelegate == null)) {
                this.onEndCopyContentDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndCopyContent);
            }
            if ((this.onCopyContentCompletedDelegate == null)) {
                this.onCopyContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCopyContentCompleted);
            }
            base.InvokeAsync(this.onBeginCopyContentDelegate, new object[] {
                        Id,
                        Folder}, this.onEndCopyContentDelegate, this.onCopyContentCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.CheckContentOutResponse1 ContentServiceReference.ContentServiceHttpPost.CheckContentOut(ContentServiceReference.CheckContentOutRequest1 request) {
            return base.Channel.CheckContentOut(request);
        }
        
        /// <summary>
        /// Checks-out content. Check IsContentCheckedOut method to see if content is being worked on.
        /// </summary>
        /// <param name="Id">Content Id number.</param>
        /// <param name="language">Language of the content to check out.</param>
        public  bool CheckContentOut(string Id, string language) {
            ContentServiceReference.CheckContentOutRequest1 inValue = new ContentServiceReference.CheckContentOutRequest1();
            inValue.Id = Id;
            inValue.language = language;
            ContentServiceReference.CheckContentOutResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).CheckContentOut(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceReference.ContentServiceHttpPost.BeginCheckContentOut(ContentServiceReference.CheckContentOutRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCheckContentOut(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCheckContentOut(string Id, string language, System.AsyncCallback callback, object asyncState) {
            ContentServiceReference.CheckContentOutRequest1 inValue = new ContentServiceReference.CheckContentOutRequest1();
            inValue.Id = Id;
            inValue.language = language;
            return ((ContentServiceReference.ContentServiceHttpPost)(this)).BeginCheckContentOut(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.CheckContentOutResponse1 ContentServiceReference.ContentServiceHttpPost.EndCheckContentOut(System.IAsyncResult result) {
            return base.Channel.EndCheckContentOut(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndCheckContentOut(System.IAsyncResult result) {
            ContentServiceReference.CheckContentOutResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).EndCheckContentOut(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginCheckContentOut(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginCheckContentOut(Id, language, callback, asyncState);
        }
        
        private object[] OnEndCheckContentOut(System.IAsyncResult result) {
            bool retVal = this.EndCheckContentOut(result);
            return new object[] {
                    retVal};
        }
        
        private void OnCheckContentOutCompleted(object state) {
            if ((this.CheckContentOutCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.CheckContentOutCompleted(this, new ContentServiceReference.CheckContentOutCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Checks-out content. Check IsContentCheckedOut method to see if content is being worked on.
        /// </summary>
        /// <param name="Id">Content Id number.</param>
        /// <param name="language">Language of the content to check out.</param>
        public  void CheckContentOutAsync(string Id, string language) {
            this.CheckContentOutAsync(Id, language, null);
        }
        
        /// <summary>
        /// Checks-out content. Check IsContentCheckedOut method to see if content is being worked on.
        /// </summary>
        /// <param name="Id">Content Id number.</param>
        /// <param name="language">Language of the content to check out.</param>
        /// <param name="userState">Optional. User defined object.</param>
        public  void CheckContentOutAsync(string Id, string language, object userState) {
            if ((this.onBeginCheckContentOutDelegate == null)) {
                this.onBeginCheckContentOutDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginCheckContentOut);
            }
            if ((this.onEndCheckContentOutDelegate == null)) {
                this.onEndCheckContentOutDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndCheckContentOut);
            }
            if ((this.onCheckContentOutCompletedDelegate == null)) {
                this.onCheckContentOutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCheckContentOutCompleted);
            }
            base.InvokeAsync(this.onBeginCheckContentOutDelegate, new object[] {
                        Id,
                        language}, this.onEndCheckContentOutDelegate, this.onCheckContentOutCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.IsContentCheckedOutResponse1 ContentServiceReference.ContentServiceHttpPost.IsContentCheckedOut(ContentServiceReference.IsContentCheckedOutRequest1 request) {
            return base.Channel.IsContentCheckedOut(request);
        }
        
        /// <summary>
        /// Determines if content is checked-out.
        /// </summary>
        /// <param name="Id">Content Id number.</param>
        public  bool IsContentCheckedOut(string Id) {
            ContentServiceReference.IsContentCheckedOutRequest1 inValue = new ContentServiceReference.IsContentCheckedOutRequest1();
            inValue.Id = Id;
            ContentServiceReference.IsContentCheckedOutResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).IsContentCheckedOut(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceReference.ContentServiceHttpPost.BeginIsContentCheckedOut(ContentServiceReference.IsContentCheckedOutRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIsContentCheckedOut(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIsContentCheckedOut(string Id, System.AsyncCallback callback, object asyncState) {
            ContentServiceReference.IsContentCheckedOutRequest1 inValue = new ContentServiceReference.IsContentCheckedOutRequest1();
            inValue.Id = Id;
            return ((ContentServiceReference.ContentServiceHttpPost)(this)).BeginIsContentCheckedOut(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.IsContentCheckedOutResponse1 ContentServiceReference.ContentServiceHttpPost.EndIsContentCheckedOut(System.IAsyncResult result) {
            return base.Channel.EndIsContentCheckedOut(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndIsContentCheckedOut(System.IAsyncResult result) {
            ContentServiceReference.IsContentCheckedOutResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).EndIsContentCheckedOut(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginIsContentCheckedOut(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            return this.BeginIsContentCheckedOut(Id, callback, asyncState);
        }
        
        private object[] OnEndIsContentCheckedOut(System.IAsyncResult result) {
            bool retVal = this.EndIsContentCheckedOut(result);
            return new object[] {
                    retVal};
        }
        
        private void OnIsContentCheckedOutCompleted(object state) {
            if ((this.IsContentCheckedOutCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.IsContentCheckedOutCompleted(this, new ContentServiceReference.IsContentCheckedOutCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Determines if content is checked-out.
        /// </summary>
        /// <param name="Id">Content Id number.</param>
        public  void IsContentCheckedOutAsync(string Id) {
            this.IsContentCheckedOutAsync(Id, null);
        }
        
        /// <summary>
        /// Determines if content is checked-out.
        /// </summary>
        /// <param name="Id">Content Id number.</param>
        /// <param name="userState">Optional. User defined object.</param>
        public  void IsContentCheckedOutAsync(string Id, object userState) {
            if ((this.onBeginIsContentCheckedOutDelegate == null)) {
                this.onBeginIsContentCheckedOutDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginIsContentCheckedOut);
            }
            if ((this.onEndIsContentCheckedOutDelegate == null)) {
                this.onEndIsContentCheckedOutDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndIsContentCheckedOut);
            }
            if ((this.onIsContentCheckedOutCompletedDelegate == null)) {
                this.onIsContentCheckedOutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIsContentCheckedOutCompleted);
            }
            base.InvokeAsync(this.onBeginIsContentCheckedOutDelegate, new object[] {
                        Id}, this.onEndIsContentCheckedOutDelegate, this.onIsContentCheckedOutCompletedDelegate, userState);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.CanAddToFolderResponse1 ContentServiceReference.ContentServiceHttpPost.CanAddToFolder(ContentServiceReference.CanAddToFolderRequest1 request) {
            return base.Channel.CanAddToFolder(request);
        }
        
        /// <summary>
        /// Determines if the user has permission to add content to the folder.
        /// </summary>
        /// <param name="folderId">Folder Id number.</param>
        public  bool CanAddToFolder(string folderId) {
            ContentServiceReference.CanAddToFolderRequest1 inValue = new ContentServiceReference.CanAddToFolderRequest1();
            inValue.folderId = folderId;
            ContentServiceReference.CanAddToFolderResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).CanAddToFolder(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceReference.ContentServiceHttpPost.BeginCanAddToFolder(ContentServiceReference.CanAddToFolderRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCanAddToFolder(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCanAddToFolder(string folderId, System.AsyncCallback callback, object asyncState) {
            ContentServiceReference.CanAddToFolderRequest1 inValue = new ContentServiceReference.CanAddToFolderRequest1();
            inValue.folderId = folderId;
            return ((ContentServiceReference.ContentServiceHttpPost)(this)).BeginCanAddToFolder(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.CanAddToFolderResponse1 ContentServiceReference.ContentServiceHttpPost.EndCanAddToFolder(System.IAsyncResult result) {
            return base.Channel.EndCanAddToFolder(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndCanAddToFolder(System.IAsyncResult result) {
            ContentServiceReference.CanAddToFolderResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).EndCanAddToFolder(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginCanAddToFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            return this.BeginCanAddToFolder(folderId, callback, asyncState);
        }
        
        private object[] OnEndCanAddToFolder(System.IAsyncResult result) {
            bool retVal = this.EndCanAddToFolder(result);
            return new object[] {
                    retVal};
        }
        
        private void OnCanAddToFolderCompleted(object state) {
            if ((this.CanAddToFolderCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.CanAddToFolderCompleted(this, new ContentServiceReference.CanAddToFolderCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Determines if the user has permission to add content to the folder.
        /// </summary>
        /// <param name="folderId">Folder Id number.</param>
        public  void CanAddToFolderAsync(string folderId) {
            this.CanAddToFolderAsync(folderId, null);
        }
        
        /// <summary>
        /// Determines if the user has permission to add content to the folder.
        /// </summary>
        /// <param name="folderId">Folder Id number.</param>
        /// <param name="userState">Optional. User defined object.</param>
        public  void CanAddToFolderAsync(string folderId, object userState) {
            if ((this.onBeginCanAddToFolderDelegate == null)) {
                this.onBeginCanAddToFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginCanAddToFolder);
            }
            if ((this.onEndCanAddToFolderDelegate == null)) {
                this.onEndCanAddToFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndCanAddToFolder);
            }
            if ((this.onCanAddToFolderCompletedDelegate == null)) {
                this.onCanAddToFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCanAddToFolderCompleted);
            }
            base.InvokeAsync(this.onBeginCanAddToFolderDelegate, new object[] {
                        folderId}, this.onEndCanAddToFolderDelegate, this.onCanAddToFolderCompletedDelegate, userState);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ContentServiceReference.UndoCheckOutResponse1 ContentServiceReference.ContentServiceHttpPost.UndoCheckOut(ContentServiceReference.UndoCheckOutRequest1 request) {
            return base.Channel.UndoCheckOut(request);
        }
        
        /// <summary>
        /// Undo check-out content.
        /// </summary>
        /// <param name="Id">Content Id number.</param>
        /// <param name="language">Language of the content to undo check-out.</param>
        public  bool UndoCheckOut(string Id, string language) {
            ContentServiceReference.UndoCheckOutRequest1 inValue = new ContentServiceReference.UndoCheckOutRequest1();
            inValue.Id = Id;
            inValue.language = language;
            ContentServiceReference.UndoCheckOutResponse1 retVal = ((ContentServiceReference.ContentServiceHttpPost)(this)).UndoCheckOut(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceReference.ContentServiceHttpPost.BeginUndoCheckOut(ContentServiceReference.UndoCheckOutRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginUndoCheckOut(request, callback, asyncState);
        }
    }
}
