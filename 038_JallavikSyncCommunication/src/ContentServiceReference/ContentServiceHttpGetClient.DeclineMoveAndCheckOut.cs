namespace Jallavik.Sync.Communication.ContentServiceReference {
    
    public partial class ContentServiceHttpGetClient : System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>, Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet {
        
    /// <summary>
    /// This is the explicit implementation of the contract's message-style Begin, and it only
    /// forwards to the channel. The public overload below takes plain arguments, builds the request
    /// and calls back into this method.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginRestoreHistroy(Jallavik.Sync.Communication.ContentServiceReference.RestoreHistroyRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRestoreHistroy(request, callback, asyncState);
        }
        
        /// <summary>
        /// EditorBrowsable Advanced hides this member from IntelliSense when advanced members are
        /// filtered out. It stays public and callable.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRestoreHistroy(string Id, string HistoryId, System.AsyncCallback callback, object asyncState) {
            // A new request wrapper is built for each call, so values from an earlier call never
            // carry over.
            Jallavik.Sync.Communication.ContentServiceReference.RestoreHistroyRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.RestoreHistroyRequest();
            inValue.Id = Id;
            inValue.HistoryId = HistoryId;
            // Casting this to the contract interface is the only way to reach the explicit
            // implementation. On the class type, only the plain-argument overloads are visible.
            return ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).BeginRestoreHistroy(inValue, callback, asyncState);
        }

    /// <summary>
    /// The reply is returned as the whole wrapper. The public EndRestoreHistroy below reduces it to
    /// the bool.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.RestoreHistroyResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndRestoreHistroy(System.IAsyncResult result) {
            return base.Channel.EndRestoreHistroy(result);
        }
        
        /// <summary>
        /// This must be given the IAsyncResult returned by BeginRestoreHistroy on this client.
        /// Service faults and communication errors are thrown here, not from Begin.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndRestoreHistroy(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.RestoreHistroyResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).EndRestoreHistroy(result);
            // The reply wrapper carries the service's result in a field named boolean, and only
            // that value reaches the caller.
            return retVal.boolean;
        }
        
        /// <summary>
        /// InvokeAsync calls this method through onBeginRestoreHistroyDelegate. It is the bridge
        /// from the untyped argument array to the typed Begin overload.
        /// </summary>
        private System.IAsyncResult OnBeginRestoreHistroy(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // The arguments are unpacked by position, so this must stay in step with the array
            // built in RestoreHistroyAsync. Both values are strings, so a swapped order raises no
            // cast error and goes unnoticed.
            string Id = ((string)(inValues[0]));
            string HistoryId = ((string)(inValues[1]));
            return this.BeginRestoreHistroy(Id, HistoryId, callback, asyncState);
        }
        
        /// <summary>
        /// The single bool is wrapped so InvokeAsync can carry it as e.Results. A reply of false is
        /// a normal result, not an error.
        /// </summary>
        private object[] OnEndRestoreHistroy(System.IAsyncResult result) {
            bool retVal = this.EndRestoreHistroy(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// InvokeAsync posts this callback through the SynchronizationContext captured when the
        /// call started. When the call starts on a UI thread, Completed handlers run on that
        /// thread.
        /// </summary>
        private void OnRestoreHistroyCompleted(object state) {
            // If no handler is attached, the outcome is dropped, and so is any error in e.Error. A
            // fire-and-forget call then gives no sign that it failed.
            if ((this.restoreHistroyCompleted != null)) {
                // ClientBase passes its InvokeAsyncCompletedEventArgs as the state object. Any
                // other state would make this cast throw.
                System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                // Error and Cancelled are passed through unchanged, so a handler has to check them
                // before it trusts the result taken from e.Results.
                this.restoreHistroyCompleted(this, new Jallavik.Sync.Communication.ContentServiceReference.RestoreHistroyCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// This overload passes a null user state. Callers that start several calls at once then
        /// cannot tell them apart in the Completed handler.
        /// </summary>
        public void RestoreHistroyAsync(string Id, string HistoryId) {
            this.RestoreHistroyAsync(Id, HistoryId, null);
        }
        
        /// <summary>
        /// userState comes back unchanged as UserState in the Completed event args. It is the only
        /// link between a start call and its completion.
        /// </summary>
        public void RestoreHistroyAsync(string Id, string HistoryId, object userState) {
            // The three delegates are built on first use and cached in fields, so later calls
            // reuse them instead of allocating new ones. There is no lock. If two first calls
            // race, each builds an equivalent delegate and either one can be kept.
            if ((this.onBeginRestoreHistroyDelegate == null)) {
                this.onBeginRestoreHistroyDelegate = new BeginOperationDelegate(this.OnBeginRestoreHistroy);
            }
            if ((this.onEndRestoreHistroyDelegate == null)) {
                this.onEndRestoreHistroyDelegate = new EndOperationDelegate(this.OnEndRestoreHistroy);
            }
            if ((this.onRestoreHistroyCompletedDelegate == null)) {
                this.onRestoreHistroyCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRestoreHistroyCompleted);
            }
            // InvokeAsync calls the Begin delegate with this array and hands the Begin result to
            // the End delegate. The object[] that the End delegate returns reaches the completion
            // callback as e.Results. The order here must match the indexes read in
            // OnBeginRestoreHistroy, with Id at 0 and HistoryId at 1. Swapping the two still
            // compiles and type-checks, but the history id would then be sent as the content id.
            base.InvokeAsync(this.onBeginRestoreHistroyDelegate, new object[] {
                        Id,
                        HistoryId}, this.onEndRestoreHistroyDelegate, this.onRestoreHistroyCompletedDelegate, userState);
        }

    /// <summary>
    /// This explicit contract member forwards the request wrapper to the channel. The public
    /// DeclineContent(Id, language) goes through it.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.DeclineContentResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.DeclineContent(Jallavik.Sync.Communication.ContentServiceReference.DeclineContentRequest request) {
            return base.Channel.DeclineContent(request);
        }
        
        /// <summary>
        /// This blocks until the service replies. Faults and communication errors are thrown as
        /// exceptions rather than returned as false, so false means the service answered no.
        /// </summary>
        public bool DeclineContent(string Id, string language) {
            Jallavik.Sync.Communication.ContentServiceReference.DeclineContentRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.DeclineContentRequest();
            inValue.Id = Id;
            inValue.language = language;
            // The cast to the contract interface reaches the explicit member above.
            Jallavik.Sync.Communication.ContentServiceReference.DeclineContentResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).DeclineContent(inValue);
            return retVal.boolean;
        }
        
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginDeclineContent(Jallavik.Sync.Communication.ContentServiceReference.DeclineContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeclineContent(request, callback, asyncState);
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDeclineContent(string Id, string language, System.AsyncCallback callback, object asyncState) {
            Jallavik.Sync.Communication.ContentServiceReference.DeclineContentRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.DeclineContentRequest();
            inValue.Id = Id;
            inValue.language = language;
            // Casting this to the contract interface reaches the explicit BeginDeclineContent.
            return ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).BeginDeclineContent(inValue, callback, asyncState);
        }

    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.DeclineContentResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndDeclineContent(System.IAsyncResult result) {
            return base.Channel.EndDeclineContent(result);
        }
        
        /// <summary>
        /// This must be given the IAsyncResult from BeginDeclineContent on this client. Errors from
        /// the call surface here.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDeclineContent(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.DeclineContentResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).EndDeclineContent(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginDeclineContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // This reads the array built in DeclineContentAsync by position: Id at 0, language at
            // 1.
            string Id = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginDeclineContent(Id, language, callback, asyncState);
        }
        
        private object[] OnEndDeclineContent(System.IAsyncResult result) {
            // The bool is boxed into a one-element array for e.Results.
            bool retVal = this.EndDeclineContent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnDeclineContentCompleted(object state) {
            // Without a handler, the result and any error are discarded.
            if ((this.declineContentCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.declineContentCompleted(this, new Jallavik.Sync.Communication.ContentServiceReference.DeclineContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void DeclineContentAsync(string Id, string language) {
            this.DeclineContentAsync(Id, language, null);
        }
        
        /// <summary>
        /// The delegates are cached on first use, as in RestoreHistroyAsync. The array order below
        /// must match OnBeginDeclineContent.
        /// </summary>
        public void DeclineContentAsync(string Id, string language, object userState) {
            if ((this.onBeginDeclineContentDelegate == null)) {
                this.onBeginDeclineContentDelegate = new BeginOperationDelegate(this.OnBeginDeclineContent);
            }
            if ((this.onEndDeclineContentDelegate == null)) {
                this.onEndDeclineContentDelegate = new EndOperationDelegate(this.OnEndDeclineContent);
            }
            if ((this.onDeclineContentCompletedDelegate == null)) {
                this.onDeclineContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeclineContentCompleted);
            }
            // The order is Id, then language. Swapping them still compiles and type-checks, but
            // the wrong values are sent.
            base.InvokeAsync(this.onBeginDeclineContentDelegate, new object[] {
                        Id,
                        language}, this.onEndDeclineContentDelegate, this.onDeclineContentCompletedDelegate, userState);
        }

    /// <summary>
    /// This forwards the RenameFolderRequest wrapper straight to the channel.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.RenameFolderResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.RenameFolder(Jallavik.Sync.Communication.ContentServiceReference.RenameFolderRequest request) {
            return base.Channel.RenameFolder(request);
        }
        
        /// <summary>
        /// Id and Title are copied into the request as given, with no trimming or checks on this
        /// side. The result is the service's bool.
        /// </summary>
        public bool RenameFolder(string Id, string Title) {
            Jallavik.Sync.Communication.ContentServiceReference.RenameFolderRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.RenameFolderRequest();
            inValue.Id = Id;
            inValue.Title = Title;
            Jallavik.Sync.Communication.ContentServiceReference.RenameFolderResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).RenameFolder(inValue);
            return retVal.boolean;
        }
        
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginRenameFolder(Jallavik.Sync.Communication.ContentServiceReference.RenameFolderRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRenameFolder(request, callback, asyncState);
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRenameFolder(string Id, string Title, System.AsyncCallback callback, object asyncState) {
            Jallavik.Sync.Communication.ContentServiceReference.RenameFolderRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.RenameFolderRequest();
            inValue.Id = Id;
            inValue.Title = Title;
            return ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).BeginRenameFolder(inValue, callback, asyncState);
        }

    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.RenameFolderResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndRenameFolder(System.IAsyncResult result) {
            return base.Channel.EndRenameFolder(result);
        }
        
        /// <summary>
        /// This must be given the IAsyncResult from BeginRenameFolder. Errors from the call are
        /// thrown here.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndRenameFolder(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.RenameFolderResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).EndRenameFolder(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginRenameFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // The indexes must match the array in RenameFolderAsync: Id at 0, Title at 1.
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
            // If no handler is attached, the outcome and any error are dropped.
            if ((this.renameFolderCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.renameFolderCompleted(this, new Jallavik.Sync.Communication.ContentServiceReference.RenameFolderCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void RenameFolderAsync(string Id, string Title) {
            this.RenameFolderAsync(Id, Title, null);
        }
        
        /// <summary>
        /// The three delegates are built once and reused, with no lock. A race only builds
        /// equivalent delegates.
        /// </summary>
        public void RenameFolderAsync(string Id, string Title, object userState) {
            if ((this.onBeginRenameFolderDelegate == null)) {
                this.onBeginRenameFolderDelegate = new BeginOperationDelegate(this.OnBeginRenameFolder);
            }
            if ((this.onEndRenameFolderDelegate == null)) {
                this.onEndRenameFolderDelegate = new EndOperationDelegate(this.OnEndRenameFolder);
            }
            if ((this.onRenameFolderCompletedDelegate == null)) {
                this.onRenameFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRenameFolderCompleted);
            }
            // The order Id, Title is the contract between this array and OnBeginRenameFolder.
            base.InvokeAsync(this.onBeginRenameFolderDelegate, new object[] {
                        Id,
                        Title}, this.onEndRenameFolderDelegate, this.onRenameFolderCompletedDelegate, userState);
        }

    /// <summary>
    /// This forwards the MoveContentRequest to the channel. The reply wraps a ContentData rather
    /// than a bool.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.MoveContentResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.MoveContent(Jallavik.Sync.Communication.ContentServiceReference.MoveContentRequest request) {
            return base.Channel.MoveContent(request);
        }
        
        /// <summary>
        /// This returns the ContentData object from the reply as received, without copying or
        /// checking it. What it holds is whatever the service sent back.
        /// </summary>
        public Jallavik.Sync.Communication.ContentServiceReference.ContentData MoveContent(string Id, string Folder) {
            Jallavik.Sync.Communication.ContentServiceReference.MoveContentRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.MoveContentRequest();
            inValue.Id = Id;
            inValue.Folder = Folder;
            Jallavik.Sync.Communication.ContentServiceReference.MoveContentResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).MoveContent(inValue);
            return retVal.ContentData;
        }
        
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginMoveContent(Jallavik.Sync.Communication.ContentServiceReference.MoveContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginMoveContent(request, callback, asyncState);
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginMoveContent(string Id, string Folder, System.AsyncCallback callback, object asyncState) {
            Jallavik.Sync.Communication.ContentServiceReference.MoveContentRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.MoveContentRequest();
            inValue.Id = Id;
            inValue.Folder = Folder;
            return ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).BeginMoveContent(inValue, callback, asyncState);
        }

    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.MoveContentResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndMoveContent(System.IAsyncResult result) {
            return base.Channel.EndMoveContent(result);
        }
        
        /// <summary>
        /// This must be given the IAsyncResult from BeginMoveContent. Errors are thrown here, and
        /// the ContentData is unwrapped from the reply.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public Jallavik.Sync.Communication.ContentServiceReference.ContentData EndMoveContent(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.MoveContentResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).EndMoveContent(result);
            return retVal.ContentData;
        }
        
        private System.IAsyncResult OnBeginMoveContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // The indexes must match MoveContentAsync: Id at 0, Folder at 1.
            string Id = ((string)(inValues[0]));
            string Folder = ((string)(inValues[1]));
            return this.BeginMoveContent(Id, Folder, callback, asyncState);
        }
        
        /// <summary>
        /// Unlike the bool operations, the single entry in e.Results here is a ContentData
        /// reference.
        /// </summary>
        private object[] OnEndMoveContent(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.ContentData retVal = this.EndMoveContent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnMoveContentCompleted(object state) {
            // If no handler is attached, the moved content's data and any error are discarded.
            if ((this.moveContentCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.moveContentCompleted(this, new Jallavik.Sync.Communication.ContentServiceReference.MoveContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void MoveContentAsync(string Id, string Folder) {
            this.MoveContentAsync(Id, Folder, null);
        }
        
        /// <summary>
        /// The delegates are cached on first use, as in the other Async methods.
        /// </summary>
        public void MoveContentAsync(string Id, string Folder, object userState) {
            if ((this.onBeginMoveContentDelegate == null)) {
                this.onBeginMoveContentDelegate = new BeginOperationDelegate(this.OnBeginMoveContent);
            }
            if ((this.onEndMoveContentDelegate == null)) {
                this.onEndMoveContentDelegate = new EndOperationDelegate(this.OnEndMoveContent);
            }
            if ((this.onMoveContentCompletedDelegate == null)) {
                this.onMoveContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnMoveContentCompleted);
            }
            // The order Id, Folder must match OnBeginMoveContent. Both are strings, so a swap is
            // not caught.
            base.InvokeAsync(this.onBeginMoveContentDelegate, new object[] {
                        Id,
                        Folder}, this.onEndMoveContentDelegate, this.onMoveContentCompletedDelegate, userState);
        }

    /// <summary>
    /// This forwards the CopyContentRequest to the channel. Like MoveContent, the reply wraps a
    /// ContentData.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.CopyContentResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.CopyContent(Jallavik.Sync.Communication.ContentServiceReference.CopyContentRequest request) {
            return base.Channel.CopyContent(request);
        }
        
        /// <summary>
        /// This takes the same Id and Folder pair as MoveContent, but calls the CopyContent
        /// operation. The returned ContentData comes from the service's reply.
        /// </summary>
        public Jallavik.Sync.Communication.ContentServiceReference.ContentData CopyContent(string Id, string Folder) {
            Jallavik.Sync.Communication.ContentServiceReference.CopyContentRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.CopyContentRequest();
            inValue.Id = Id;
            inValue.Folder = Folder;
            Jallavik.Sync.Communication.ContentServiceReference.CopyContentResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).CopyContent(inValue);
            return retVal.ContentData;
        }
        
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginCopyContent(Jallavik.Sync.Communication.ContentServiceReference.CopyContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCopyContent(request, callback, asyncState);
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCopyContent(string Id, string Folder, System.AsyncCallback callback, object asyncState) {
            Jallavik.Sync.Communication.ContentServiceReference.CopyContentRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.CopyContentRequest();
            inValue.Id = Id;
            inValue.Folder = Folder;
            return ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).BeginCopyContent(inValue, callback, asyncState);
        }

    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.CopyContentResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndCopyContent(System.IAsyncResult result) {
            return base.Channel.EndCopyContent(result);
        }
        
        /// <summary>
        /// This must be given the IAsyncResult from BeginCopyContent. Errors surface here.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public Jallavik.Sync.Communication.ContentServiceReference.ContentData EndCopyContent(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.CopyContentResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).EndCopyContent(result);
            return retVal.ContentData;
        }
        
        private System.IAsyncResult OnBeginCopyContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // The indexes must match CopyContentAsync: Id at 0, Folder at 1.
            string Id = ((string)(inValues[0]));
            string Folder = ((string)(inValues[1]));
            return this.BeginCopyContent(Id, Folder, callback, asyncState);
        }
        
        /// <summary>
        /// This wraps the returned ContentData as the only entry of e.Results.
        /// </summary>
        private object[] OnEndCopyContent(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.ContentData retVal = this.EndCopyContent(result);
            return new object[] {
                    retVal};
        }
        
        private void OnCopyContentCompleted(object state) {
            // If no handler is attached, the result and any error are dropped.
            if ((this.copyContentCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.copyContentCompleted(this, new Jallavik.Sync.Communication.ContentServiceReference.CopyContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void CopyContentAsync(string Id, string Folder) {
            this.CopyContentAsync(Id, Folder, null);
        }
        
        /// <summary>
        /// The delegates are built once and reused across calls.
        /// </summary>
        public void CopyContentAsync(string Id, string Folder, object userState) {
            if ((this.onBeginCopyContentDelegate == null)) {
                this.onBeginCopyContentDelegate = new BeginOperationDelegate(this.OnBeginCopyContent);
            }
            if ((this.onEndCopyContentDelegate == null)) {
                this.onEndCopyContentDelegate = new EndOperationDelegate(this.OnEndCopyContent);
            }
            if ((this.onCopyContentCompletedDelegate == null)) {
                this.onCopyContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCopyContentCompleted);
            }
            // The order Id, Folder must match OnBeginCopyContent.
            base.InvokeAsync(this.onBeginCopyContentDelegate, new object[] {
                        Id,
                        Folder}, this.onEndCopyContentDelegate, this.onCopyContentCompletedDelegate, userState);
        }

    /// <summary>
    /// This forwards the CheckContentOutRequest to the channel.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.CheckContentOutResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.CheckContentOut(Jallavik.Sync.Communication.ContentServiceReference.CheckContentOutRequest request) {
            return base.Channel.CheckContentOut(request);
        }
        
        /// <summary>
        /// This blocks until the reply arrives. The bool comes from the service, and transport or
        /// fault errors are thrown instead.
        /// </summary>
        public bool CheckContentOut(string Id, string language) {
            Jallavik.Sync.Communication.ContentServiceReference.CheckContentOutRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.CheckContentOutRequest();
            inValue.Id = Id;
            inValue.language = language;
            Jallavik.Sync.Communication.ContentServiceReference.CheckContentOutResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).CheckContentOut(inValue);
            return retVal.boolean;
        }
        
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginCheckContentOut(Jallavik.Sync.Communication.ContentServiceReference.CheckContentOutRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCheckContentOut(request, callback, asyncState);
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCheckContentOut(string Id, string language, System.AsyncCallback callback, object asyncState) {
            Jallavik.Sync.Communication.ContentServiceReference.CheckContentOutRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.CheckContentOutRequest();
            inValue.Id = Id;
            inValue.language = language;
            return ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).BeginCheckContentOut(inValue, callback, asyncState);
        }

    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.CheckContentOutResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndCheckContentOut(System.IAsyncResult result) {
            return base.Channel.EndCheckContentOut(result);
        }
        
        /// <summary>
        /// This must be given the IAsyncResult from BeginCheckContentOut. Errors are thrown here.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndCheckContentOut(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.CheckContentOutResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).EndCheckContentOut(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginCheckContentOut(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // The indexes must match CheckContentOutAsync: Id at 0, language at 1.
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
            // If no handler is attached, the result and any error are discarded.
            if ((this.checkContentOutCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.checkContentOutCompleted(this, new Jallavik.Sync.Communication.ContentServiceReference.CheckContentOutCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void CheckContentOutAsync(string Id, string language) {
            this.CheckContentOutAsync(Id, language, null);
        }
        
        /// <summary>
        /// The delegates are cached on first use, with no lock. A race only builds equivalent
        /// delegates.
        /// </summary>
        public void CheckContentOutAsync(string Id, string language, object userState) {
            if ((this.onBeginCheckContentOutDelegate == null)) {
                this.onBeginCheckContentOutDelegate = new BeginOperationDelegate(this.OnBeginCheckContentOut);
            }
            if ((this.onEndCheckContentOutDelegate == null)) {
                this.onEndCheckContentOutDelegate = new EndOperationDelegate(this.OnEndCheckContentOut);
            }
            if ((this.onCheckContentOutCompletedDelegate == null)) {
                this.onCheckContentOutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCheckContentOutCompleted);
            }
            // The order Id, language must match OnBeginCheckContentOut.
            base.InvokeAsync(this.onBeginCheckContentOutDelegate, new object[] {
                        Id,
                        language}, this.onEndCheckContentOutDelegate, this.onCheckContentOutCompletedDelegate, userState);
        }

    /// <summary>
    /// This forwards the IsContentCheckedOutRequest to the channel.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.IsContentCheckedOutResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.IsContentCheckedOut(Jallavik.Sync.Communication.ContentServiceReference.IsContentCheckedOutRequest request) {
            return base.Channel.IsContentCheckedOut(request);
        }
        
        /// <summary>
        /// This takes only the content id, with no language, unlike CheckContentOut and
        /// UndoCheckOut.
        /// </summary>
        public bool IsContentCheckedOut(string Id) {
            Jallavik.Sync.Communication.ContentServiceReference.IsContentCheckedOutRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.IsContentCheckedOutRequest();
            inValue.Id = Id;
            Jallavik.Sync.Communication.ContentServiceReference.IsContentCheckedOutResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).IsContentCheckedOut(inValue);
            return retVal.boolean;
        }
        
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginIsContentCheckedOut(Jallavik.Sync.Communication.ContentServiceReference.IsContentCheckedOutRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginIsContentCheckedOut(request, callback, asyncState);
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginIsContentCheckedOut(string Id, System.AsyncCallback callback, object asyncState) {
            Jallavik.Sync.Communication.ContentServiceReference.IsContentCheckedOutRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.IsContentCheckedOutRequest();
            inValue.Id = Id;
            return ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).BeginIsContentCheckedOut(inValue, callback, asyncState);
        }

    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.IsContentCheckedOutResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndIsContentCheckedOut(System.IAsyncResult result) {
            return base.Channel.EndIsContentCheckedOut(result);
        }
        
        /// <summary>
        /// This must be given the IAsyncResult from BeginIsContentCheckedOut. Errors surface here.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndIsContentCheckedOut(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.IsContentCheckedOutResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).EndIsContentCheckedOut(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginIsContentCheckedOut(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // The array has one element, so only index 0 is read.
            string Id = ((string)(inValues[0]));
            return this.BeginIsContentCheckedOut(Id, callback, asyncState);
        }
        
        private object[] OnEndIsContentCheckedOut(System.IAsyncResult result) {
            bool retVal = this.EndIsContentCheckedOut(result);
            return new object[] {
                    retVal};
        }
        
        private void OnIsContentCheckedOutCompleted(object state) {
            // If no handler is attached, the answer and any error are dropped.
            if ((this.isContentCheckedOutCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.isContentCheckedOutCompleted(this, new Jallavik.Sync.Communication.ContentServiceReference.IsContentCheckedOutCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void IsContentCheckedOutAsync(string Id) {
            this.IsContentCheckedOutAsync(Id, null);
        }
        
        /// <summary>
        /// The delegates are built once and reused.
        /// </summary>
        public void IsContentCheckedOutAsync(string Id, object userState) {
            if ((this.onBeginIsContentCheckedOutDelegate == null)) {
                this.onBeginIsContentCheckedOutDelegate = new BeginOperationDelegate(this.OnBeginIsContentCheckedOut);
            }
            if ((this.onEndIsContentCheckedOutDelegate == null)) {
                this.onEndIsContentCheckedOutDelegate = new EndOperationDelegate(this.OnEndIsContentCheckedOut);
            }
            if ((this.onIsContentCheckedOutCompletedDelegate == null)) {
                this.onIsContentCheckedOutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnIsContentCheckedOutCompleted);
            }
            // This is a one-element array holding only Id, matching OnBeginIsContentCheckedOut.
            base.InvokeAsync(this.onBeginIsContentCheckedOutDelegate, new object[] {
                        Id}, this.onEndIsContentCheckedOutDelegate, this.onIsContentCheckedOutCompletedDelegate, userState);
        }

    /// <summary>
    /// This forwards the CanAddToFolderRequest to the channel.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.CanAddToFolderResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.CanAddToFolder(Jallavik.Sync.Communication.ContentServiceReference.CanAddToFolderRequest request) {
            return base.Channel.CanAddToFolder(request);
        }
        
        /// <summary>
        /// The request field is folderId. This asks about a folder rather than a content item, and
        /// the bool is the service's answer.
        /// </summary>
        public bool CanAddToFolder(string folderId) {
            Jallavik.Sync.Communication.ContentServiceReference.CanAddToFolderRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.CanAddToFolderRequest();
            inValue.folderId = folderId;
            Jallavik.Sync.Communication.ContentServiceReference.CanAddToFolderResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).CanAddToFolder(inValue);
            return retVal.boolean;
        }
        
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginCanAddToFolder(Jallavik.Sync.Communication.ContentServiceReference.CanAddToFolderRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCanAddToFolder(request, callback, asyncState);
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCanAddToFolder(string folderId, System.AsyncCallback callback, object asyncState) {
            Jallavik.Sync.Communication.ContentServiceReference.CanAddToFolderRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.CanAddToFolderRequest();
            inValue.folderId = folderId;
            return ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).BeginCanAddToFolder(inValue, callback, asyncState);
        }

    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.CanAddToFolderResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndCanAddToFolder(System.IAsyncResult result) {
            return base.Channel.EndCanAddToFolder(result);
        }
        
        /// <summary>
        /// This must be given the IAsyncResult from BeginCanAddToFolder. Errors are thrown here.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndCanAddToFolder(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.CanAddToFolderResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).EndCanAddToFolder(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginCanAddToFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // This reads the single entry placed by CanAddToFolderAsync.
            string folderId = ((string)(inValues[0]));
            return this.BeginCanAddToFolder(folderId, callback, asyncState);
        }
        
        private object[] OnEndCanAddToFolder(System.IAsyncResult result) {
            bool retVal = this.EndCanAddToFolder(result);
            return new object[] {
                    retVal};
        }
        
        private void OnCanAddToFolderCompleted(object state) {
            // If no handler is attached, the answer and any error are discarded.
            if ((this.canAddToFolderCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.canAddToFolderCompleted(this, new Jallavik.Sync.Communication.ContentServiceReference.CanAddToFolderCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void CanAddToFolderAsync(string folderId) {
            this.CanAddToFolderAsync(folderId, null);
        }
        
        /// <summary>
        /// The delegates are cached on first use, as in the other Async methods.
        /// </summary>
        public void CanAddToFolderAsync(string folderId, object userState) {
            if ((this.onBeginCanAddToFolderDelegate == null)) {
                this.onBeginCanAddToFolderDelegate = new BeginOperationDelegate(this.OnBeginCanAddToFolder);
            }
            if ((this.onEndCanAddToFolderDelegate == null)) {
                this.onEndCanAddToFolderDelegate = new EndOperationDelegate(this.OnEndCanAddToFolder);
            }
            if ((this.onCanAddToFolderCompletedDelegate == null)) {
                this.onCanAddToFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCanAddToFolderCompleted);
            }
            // This is a one-element array holding folderId, matching OnBeginCanAddToFolder.
            base.InvokeAsync(this.onBeginCanAddToFolderDelegate, new object[] {
                        folderId}, this.onEndCanAddToFolderDelegate, this.onCanAddToFolderCompletedDelegate, userState);
        }

    /// <summary>
    /// This forwards the UndoCheckOutRequest to the channel.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.UndoCheckOutResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.UndoCheckOut(Jallavik.Sync.Communication.ContentServiceReference.UndoCheckOutRequest request) {
            return base.Channel.UndoCheckOut(request);
        }
        
        /// <summary>
        /// This takes the same Id and language pair as CheckContentOut. The bool is the service's
        /// reply, and failures are thrown rather than returned as false.
        /// </summary>
        public bool UndoCheckOut(string Id, string language) {
            Jallavik.Sync.Communication.ContentServiceReference.UndoCheckOutRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.UndoCheckOutRequest();
            inValue.Id = Id;
            inValue.language = language;
            Jallavik.Sync.Communication.ContentServiceReference.UndoCheckOutResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).UndoCheckOut(inValue);
            return retVal.boolean;
        }
        
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.BeginUndoCheckOut(Jallavik.Sync.Communication.ContentServiceReference.UndoCheckOutRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginUndoCheckOut(request, callback, asyncState);
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginUndoCheckOut(string Id, string language, System.AsyncCallback callback, object asyncState) {
            Jallavik.Sync.Communication.ContentServiceReference.UndoCheckOutRequest inValue = new Jallavik.Sync.Communication.ContentServiceReference.UndoCheckOutRequest();
            inValue.Id = Id;
            inValue.language = language;
            return ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).BeginUndoCheckOut(inValue, callback, asyncState);
        }

    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.UndoCheckOutResponse Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet.EndUndoCheckOut(System.IAsyncResult result) {
            return base.Channel.EndUndoCheckOut(result);
        }
        
        /// <summary>
        /// This must be given the IAsyncResult from BeginUndoCheckOut on this client. Service
        /// faults surface here, and only the boolean field of the reply is returned.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndUndoCheckOut(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.UndoCheckOutResponse retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet)(this)).EndUndoCheckOut(result);
            return retVal.boolean;
        }
    }
}
