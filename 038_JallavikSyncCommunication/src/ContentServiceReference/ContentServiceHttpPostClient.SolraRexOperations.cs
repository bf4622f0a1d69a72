/*
 * Wraps the service operations of a WCF client so callers pass plain parameters. Each operation
 * comes in three styles: a blocking call, a Begin/End pair, and an Async method with a Completed
 * event. The blocking and Begin paths copy arguments into a new request message, reach the
 * explicit interface member that hands it to base.Channel, and return the response's payload
 * field. The Async path caches three delegates in fields and passes an argument array to
 * ClientBase.InvokeAsync. InvokeAsync calls the OnBegin adapter, which unpacks the array, then the
 * OnEnd adapter, which wraps the result, and then posts the OnCompleted method that raises the
 * Completed event.
 */
namespace Jallavik.Sync.Communication.ContentServiceReference {
    public partial class ContentServiceHttpPostClient : System.ServiceModel.ClientBase<ContentServiceHttpPost>, ContentServiceHttpPost {
        
        /// <summary>
        /// Explicit interface member that passes the request message unchanged to the channel proxy
        /// created by ClientBase, which serializes it and performs the call. The public overload
        /// below is the usual entry point, and the Advanced editor state can hide this member from
        /// IntelliSense lists.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetAllLanguagesResponse1 ContentServiceHttpPost.SolraRexGetAllLanguages(SolraRexGetAllLanguagesRequest1 request) {
            return base.Channel.SolraRexGetAllLanguages(request);
        }
        
        /// <summary>
        /// Blocking call. There are no inputs, so the request message is sent empty, and the thread
        /// waits until the reply arrives or the channel throws. Nothing here catches that
        /// exception. The result is the response's ArrayOfLD field, returned directly with no
        /// checks.
        /// </summary>
        public LD[] SolraRexGetAllLanguages() {
            SolraRexGetAllLanguagesRequest1 inValue = new SolraRexGetAllLanguagesRequest1();
            // The cast to the interface is what selects the explicit implementation that takes the
            // wrapped request message. Calling this.SolraRexGetAllLanguages without it would bind
            // to this parameterless overload and recurse forever. The same cast pattern in every
            // wrapper below exists for the same reason.
            SolraRexGetAllLanguagesResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexGetAllLanguages(inValue);
            return retVal.ArrayOfLD;
        }
        
        /// <summary>
        /// Starts the call without waiting. The channel invokes callback when the reply is ready,
        /// and the returned IAsyncResult must later go to EndSolraRexGetAllLanguages to collect the
        /// result or the error.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexGetAllLanguages(SolraRexGetAllLanguagesRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetAllLanguages(request, callback, asyncState);
        }
        
        /// <summary>
        /// Public Begin half of the pair, building the same empty request as the blocking call.
        /// Callers keep the returned IAsyncResult and hand it to EndSolraRexGetAllLanguages, often
        /// from inside callback.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetAllLanguages(System.AsyncCallback callback, object asyncState) {
            SolraRexGetAllLanguagesRequest1 inValue = new SolraRexGetAllLanguagesRequest1();
            return ((ContentServiceHttpPost)(this)).BeginSolraRexGetAllLanguages(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the call on the channel. Under the Begin/End pattern, a failure reported with
        /// the reply is raised here rather than at Begin, so callers catch it around the End call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetAllLanguagesResponse1 ContentServiceHttpPost.EndSolraRexGetAllLanguages(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetAllLanguages(result);
        }
        
        /// <summary>
        /// Unwraps the response message to its ArrayOfLD field. Call this once per Begin, with the
        /// IAsyncResult that Begin returned.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public LD[] EndSolraRexGetAllLanguages(System.IAsyncResult result) {
            SolraRexGetAllLanguagesResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexGetAllLanguages(result);
            return retVal.ArrayOfLD;
        }
        
        /// <summary>
        /// Adapter with the shape that ClientBase.BeginOperationDelegate requires. InvokeAsync
        /// supplies callback and asyncState, and they are passed through unchanged so ClientBase
        /// can run its own completion logic when the reply arrives.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetAllLanguages(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginSolraRexGetAllLanguages(callback, asyncState);
        }
        
        /// <summary>
        /// Adapter for ClientBase.EndOperationDelegate, called by InvokeAsync when the call
        /// finishes. An exception thrown by End here is caught by ClientBase and reported as the
        /// Error of the completed args, so it never reaches the caller. The one-element array
        /// becomes e.Results, with the language array at index 0.
        /// </summary>
        private object[] OnEndSolraRexGetAllLanguages(System.IAsyncResult result) {
            LD[] retVal = this.EndSolraRexGetAllLanguages(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs as the SendOrPostCallback that InvokeAsync posts through the AsyncOperation it
        /// creates. A call started on a thread with a synchronization context, such as a UI thread,
        /// therefore has its event raised back on that thread. state is the
        /// InvokeAsyncCompletedEventArgs that ClientBase filled with the results, error,
        /// cancellation flag and user state.
        /// </summary>
        private void OnSolraRexGetAllLanguagesCompleted(object state) {
            // With no subscriber, the result and any error are dropped without notice.
            if ((this.SolraRexGetAllLanguagesCompleted != null)) {
                ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs e = ((ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs)(state));
                // The generic args are rewrapped in the operation's own event args type, with
                // Results, Error, Cancelled and UserState passed through unchanged.
                this.SolraRexGetAllLanguagesCompleted(this, new ContentServiceReference.SolraRexGetAllLanguagesCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that forwards with a null user state.
        /// </summary>
        public void SolraRexGetAllLanguagesAsync() {
            this.SolraRexGetAllLanguagesAsync(null);
        }

        /// <summary>
        /// Event-based asynchronous pattern entry point. It returns at once, and the result arrives
        /// via SolraRexGetAllLanguagesCompleted. A userState that stays distinct per call lets a
        /// handler match overlapping requests.
        /// </summary>
        public void SolraRexGetAllLanguagesAsync(object userState) {
            // The three delegates are created on the first async call and reused afterwards. The
            // null checks take no lock, so concurrent first calls may each build one. The last
            // assignment stays, and the instances are equivalent because they wrap the same
            // methods.
            if ((this.onBeginSolraRexGetAllLanguagesDelegate == null)) {
                this.onBeginSolraRexGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexGetAllLanguages);
            }
            if ((this.onEndSolraRexGetAllLanguagesDelegate == null)) {
                this.onEndSolraRexGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexGetAllLanguages);
            }
            if ((this.onSolraRexGetAllLanguagesCompletedDelegate == null)) {
                this.onSolraRexGetAllLanguagesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetAllLanguagesCompleted);
            }
            // The null argument array is deliberate because this operation takes no inputs.
            // OnBeginSolraRexGetAllLanguages never reads inValues, so passing an empty array
            // instead would change nothing. Adding a parameter later means adding it both here and
            // in the unpacking step.
            base.InvokeAsync(this.onBeginSolraRexGetAllLanguagesDelegate, null, this.onEndSolraRexGetAllLanguagesDelegate, this.onSolraRexGetAllLanguagesCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit member for QuickDeployContent, forwarding the wrapped request to base.Channel
        /// like the other explicit members.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        QuickDeployContentResponse1 ContentServiceHttpPost.QuickDeployContent(QuickDeployContentRequest1 request) {
            return base.Channel.QuickDeployContent(request);
        }
        
        /// <summary>
        /// contentIDs is placed in the request as given. This method does not split, trim or check
        /// it, and a null value goes into the message as null. The response's boolean field is
        /// handed back without interpretation.
        /// </summary>
        public bool QuickDeployContent(string contentIDs) {
            QuickDeployContentRequest1 inValue = new QuickDeployContentRequest1();
            inValue.contentIDs = contentIDs;
            QuickDeployContentResponse1 retVal = ((ContentServiceHttpPost)(this)).QuickDeployContent(inValue);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Begin half for QuickDeployContent, which starts the channel call and returns at once.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginQuickDeployContent(QuickDeployContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginQuickDeployContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Packs contentIDs into a request the same way as the blocking call, so both styles send
        /// identical messages.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginQuickDeployContent(string contentIDs, System.AsyncCallback callback, object asyncState) {
            QuickDeployContentRequest1 inValue = new QuickDeployContentRequest1();
            inValue.contentIDs = contentIDs;
            return ((ContentServiceHttpPost)(this)).BeginQuickDeployContent(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Ends the deploy call on the channel, and any error carried by the reply is raised here.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        QuickDeployContentResponse1 ContentServiceHttpPost.EndQuickDeployContent(System.IAsyncResult result) {
            return base.Channel.EndQuickDeployContent(result);
        }
        
        /// <summary>
        /// Returns only the boolean field, so no other part of the response message reaches the
        /// caller.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndQuickDeployContent(System.IAsyncResult result) {
            QuickDeployContentResponse1 retVal = ((ContentServiceHttpPost)(this)).EndQuickDeployContent(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// inValues[0] is the contentIDs packed by QuickDeployContentAsync. A null element casts to
        /// a null string without error, while a non-string element would throw
        /// InvalidCastException.
        /// </summary>
        private System.IAsyncResult OnBeginQuickDeployContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string contentIDs = ((string)(inValues[0]));
            return this.BeginQuickDeployContent(contentIDs, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the bool into the one-element results array, where it is read back at index 0.
        /// </summary>
        private object[] OnEndQuickDeployContent(System.IAsyncResult result) {
            bool retVal = this.EndQuickDeployContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Same dispatch as the other completion handlers: nothing happens unless
        /// QuickDeployContentCompleted has a subscriber.
        /// </summary>
        private void OnQuickDeployContentCompleted(object state) {
            if ((this.QuickDeployContentCompleted != null)) {
                ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs e = ((ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs)(state));
                this.QuickDeployContentCompleted(this, new ContentServiceReference.QuickDeployContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void QuickDeployContentAsync(string contentIDs) {
            this.QuickDeployContentAsync(contentIDs, null);
        }

        /// <summary>
        /// Starts the deploy in the event-based style and returns immediately. The boolean arrives
        /// later through QuickDeployContentCompleted.
        /// </summary>
        public void QuickDeployContentAsync(string contentIDs, object userState) {
            if ((this.onBeginQuickDeployContentDelegate == null)) {
                this.onBeginQuickDeployContentDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginQuickDeployContent);
            }
            if ((this.onEndQuickDeployContentDelegate == null)) {
                this.onEndQuickDeployContentDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndQuickDeployContent);
            }
            if ((this.onQuickDeployContentCompletedDelegate == null)) {
                this.onQuickDeployContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnQuickDeployContentCompleted);
            }
            // The array holds contentIDs alone at index 0, matching OnBeginQuickDeployContent.
            base.InvokeAsync(this.onBeginQuickDeployContentDelegate, new object[] {
                        contentIDs}, this.onEndQuickDeployContentDelegate, this.onQuickDeployContentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit channel forwarding for the child-folder lookup.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetChildFoldersResponse1 ContentServiceHttpPost.SolraRexGetChildFolders(SolraRexGetChildFoldersRequest1 request) {
            return base.Channel.SolraRexGetChildFolders(request);
        }
        
        /// <summary>
        /// Blocking child-folder lookup. folderId goes into the request unchanged, and the
        /// response's ArrayOfOFR field is returned as received.
        /// </summary>
        public OFR[] SolraRexGetChildFolders(string folderId) {
            SolraRexGetChildFoldersRequest1 inValue = new SolraRexGetChildFoldersRequest1();
            inValue.folderId = folderId;
            SolraRexGetChildFoldersResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexGetChildFolders(inValue);
            return retVal.ArrayOfOFR;
        }
        
        /// <summary>
        /// Starts the folder lookup on the channel. The returned IAsyncResult ties this call to its
        /// matching End.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexGetChildFolders(SolraRexGetChildFoldersRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetChildFolders(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds the request from folderId exactly as the blocking overload does, then starts the
        /// call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetChildFolders(string folderId, System.AsyncCallback callback, object asyncState) {
            SolraRexGetChildFoldersRequest1 inValue = new SolraRexGetChildFoldersRequest1();
            inValue.folderId = folderId;
            return ((ContentServiceHttpPost)(this)).BeginSolraRexGetChildFolders(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the channel call for the folder lookup.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetChildFoldersResponse1 ContentServiceHttpPost.EndSolraRexGetChildFolders(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetChildFolders(result);
        }
        
        /// <summary>
        /// Unwraps ArrayOfOFR. Pass it the IAsyncResult from BeginSolraRexGetChildFolders.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFR[] EndSolraRexGetChildFolders(System.IAsyncResult result) {
            SolraRexGetChildFoldersResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexGetChildFolders(result);
            return retVal.ArrayOfOFR;
        }
        
        /// <summary>
        /// InvokeAsync calls this synchronously on the thread that called
        /// SolraRexGetChildFoldersAsync, before that method returns.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetChildFolders(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // This reads back the one value packed by SolraRexGetChildFoldersAsync.
            string folderId = ((string)(inValues[0]));
            return this.BeginSolraRexGetChildFolders(folderId, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the folder array as the single results element for the completed args.
        /// </summary>
        private object[] OnEndSolraRexGetChildFolders(System.IAsyncResult result) {
            OFR[] retVal = this.EndSolraRexGetChildFolders(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises SolraRexGetChildFoldersCompleted with the results posted by InvokeAsync, but only
        /// if there is a subscriber.
        /// </summary>
        private void OnSolraRexGetChildFoldersCompleted(object state) {
            if ((this.SolraRexGetChildFoldersCompleted != null)) {
                ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs e = ((ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetChildFoldersCompleted(this, new ContentServiceReference.SolraRexGetChildFoldersCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SolraRexGetChildFoldersAsync(string folderId) {
            this.SolraRexGetChildFoldersAsync(folderId, null);
        }

        /// <summary>
        /// Several lookups may be in flight at once, because the cached delegates hold no per-call
        /// state. Each call's own userState travels with it to the completed args.
        /// </summary>
        public void SolraRexGetChildFoldersAsync(string folderId, object userState) {
            if ((this.onBeginSolraRexGetChildFoldersDelegate == null)) {
                this.onBeginSolraRexGetChildFoldersDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexGetChildFolders);
            }
            if ((this.onEndSolraRexGetChildFoldersDelegate == null)) {
                this.onEndSolraRexGetChildFoldersDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexGetChildFolders);
            }
            if ((this.onSolraRexGetChildFoldersCompletedDelegate == null)) {
                this.onSolraRexGetChildFoldersCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetChildFoldersCompleted);
            }
            // This is the single argument at index 0, read by OnBeginSolraRexGetChildFolders.
            base.InvokeAsync(this.onBeginSolraRexGetChildFoldersDelegate, new object[] {
                        folderId}, this.onEndSolraRexGetChildFoldersDelegate, this.onSolraRexGetChildFoldersCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit channel forwarding for the child-document lookup.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetChildDocumentsResponse1 ContentServiceHttpPost.SolraRexGetChildDocuments(SolraRexGetChildDocumentsRequest1 request) {
            return base.Channel.SolraRexGetChildDocuments(request);
        }
        
        /// <summary>
        /// folderId and extensions go into separate named request fields, so unlike in the async
        /// path their order cannot be confused here. The extensions string is sent as given, and
        /// this code does not parse it.
        /// </summary>
        public ODR[] SolraRexGetChildDocuments(string folderId, string extensions) {
            SolraRexGetChildDocumentsRequest1 inValue = new SolraRexGetChildDocumentsRequest1();
            inValue.folderId = folderId;
            inValue.extensions = extensions;
            SolraRexGetChildDocumentsResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexGetChildDocuments(inValue);
            return retVal.ArrayOfODR;
        }
        
        /// <summary>
        /// Starts the document lookup on the channel and returns without waiting for the reply.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexGetChildDocuments(SolraRexGetChildDocumentsRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetChildDocuments(request, callback, asyncState);
        }
        
        /// <summary>
        /// Packs both strings the same way as the blocking call, then hands off to the explicit
        /// Begin member.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetChildDocuments(string folderId, string extensions, System.AsyncCallback callback, object asyncState) {
            SolraRexGetChildDocumentsRequest1 inValue = new SolraRexGetChildDocumentsRequest1();
            inValue.folderId = folderId;
            inValue.extensions = extensions;
            return ((ContentServiceHttpPost)(this)).BeginSolraRexGetChildDocuments(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the document lookup on the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetChildDocumentsResponse1 ContentServiceHttpPost.EndSolraRexGetChildDocuments(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetChildDocuments(result);
        }
        
        /// <summary>
        /// Unwraps ArrayOfODR from the completed response.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ODR[] EndSolraRexGetChildDocuments(System.IAsyncResult result) {
            SolraRexGetChildDocumentsResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexGetChildDocuments(result);
            return retVal.ArrayOfODR;
        }
        
        private System.IAsyncResult OnBeginSolraRexGetChildDocuments(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Indexes 0 and 1 must follow the array order in SolraRexGetChildDocumentsAsync.
            string folderId = ((string)(inValues[0]));
            string extensions = ((string)(inValues[1]));
            return this.BeginSolraRexGetChildDocuments(folderId, extensions, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the document array in the single-element results array.
        /// </summary>
        private object[] OnEndSolraRexGetChildDocuments(System.IAsyncResult result) {
            ODR[] retVal = this.EndSolraRexGetChildDocuments(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises SolraRexGetChildDocumentsCompleted on the posted context when it has a handler.
        /// </summary>
        private void OnSolraRexGetChildDocumentsCompleted(object state) {
            if ((this.SolraRexGetChildDocumentsCompleted != null)) {
                ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs e = ((ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetChildDocumentsCompleted(this, new ContentServiceReference.SolraRexGetChildDocumentsCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SolraRexGetChildDocumentsAsync(string folderId, string extensions) {
            this.SolraRexGetChildDocumentsAsync(folderId, extensions, null);
        }

        /// <summary>
        /// Event-based document lookup, with both strings carried through the argument array built
        /// below.
        /// </summary>
        public void SolraRexGetChildDocumentsAsync(string folderId, string extensions, object userState) {
            if ((this.onBeginSolraRexGetChildDocumentsDelegate == null)) {
                this.onBeginSolraRexGetChildDocumentsDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexGetChildDocuments);
            }
            if ((this.onEndSolraRexGetChildDocumentsDelegate == null)) {
                this.onEndSolraRexGetChildDocumentsDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexGetChildDocuments);
            }
            if ((this.onSolraRexGetChildDocumentsCompletedDelegate == null)) {
                this.onSolraRexGetChildDocumentsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetChildDocumentsCompleted);
            }
            // folderId must stay at index 0 and extensions at index 1, because
            // OnBeginSolraRexGetChildDocuments casts them back by position. Swapping them still
            // compiles, since both are strings, but it silently sends the folder id as the
            // extension filter.
            base.InvokeAsync(this.onBeginSolraRexGetChildDocumentsDelegate, new object[] {
                        folderId,
                        extensions}, this.onEndSolraRexGetChildDocumentsDelegate, this.onSolraRexGetChildDocumentsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit channel forwarding for the combined folders and documents lookup.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetFoldersAndDocumentsResponse1 ContentServiceHttpPost.SolraRexGetFoldersAndDocuments(SolraRexGetFoldersAndDocumentsRequest1 request) {
            return base.Channel.SolraRexGetFoldersAndDocuments(request);
        }
        
        /// <summary>
        /// The three strings go into three named request fields, so folderId, extensions and
        /// languageId keep their roles whatever the call order. The result is the response's
        /// ArrayOfOFD field.
        /// </summary>
        public OFD[] SolraRexGetFoldersAndDocuments(string folderId, string extensions, string languageId) {
            SolraRexGetFoldersAndDocumentsRequest1 inValue = new SolraRexGetFoldersAndDocumentsRequest1();
            inValue.folderId = folderId;
            inValue.extensions = extensions;
            inValue.languageId = languageId;
            SolraRexGetFoldersAndDocumentsResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexGetFoldersAndDocuments(inValue);
            return retVal.ArrayOfOFD;
        }
        
        /// <summary>
        /// Starts the combined lookup on the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexGetFoldersAndDocuments(SolraRexGetFoldersAndDocumentsRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetFoldersAndDocuments(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds the same three-field request as the blocking overload before starting the call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetFoldersAndDocuments(string folderId, string extensions, string languageId, System.AsyncCallback callback, object asyncState) {
            SolraRexGetFoldersAndDocumentsRequest1 inValue = new SolraRexGetFoldersAndDocumentsRequest1();
            inValue.folderId = folderId;
            inValue.extensions = extensions;
            inValue.languageId = languageId;
            return ((ContentServiceHttpPost)(this)).BeginSolraRexGetFoldersAndDocuments(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Ends the combined lookup on the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetFoldersAndDocumentsResponse1 ContentServiceHttpPost.EndSolraRexGetFoldersAndDocuments(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetFoldersAndDocuments(result);
        }
        
        /// <summary>
        /// Unwraps ArrayOfOFD from the completed response.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFD[] EndSolraRexGetFoldersAndDocuments(System.IAsyncResult result) {
            SolraRexGetFoldersAndDocumentsResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexGetFoldersAndDocuments(result);
            return retVal.ArrayOfOFD;
        }
        
        private System.IAsyncResult OnBeginSolraRexGetFoldersAndDocuments(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Positions 0 to 2 mirror the array built in SolraRexGetFoldersAndDocumentsAsync.
            string folderId = ((string)(inValues[0]));
            string extensions = ((string)(inValues[1]));
            string languageId = ((string)(inValues[2]));
            return this.BeginSolraRexGetFoldersAndDocuments(folderId, extensions, languageId, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the OFD array as results element 0 for the completed args.
        /// </summary>
        private object[] OnEndSolraRexGetFoldersAndDocuments(System.IAsyncResult result) {
            OFD[] retVal = this.EndSolraRexGetFoldersAndDocuments(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises SolraRexGetFoldersAndDocumentsCompleted if it has a subscriber, otherwise it does
        /// nothing.
        /// </summary>
        private void OnSolraRexGetFoldersAndDocumentsCompleted(object state) {
            if ((this.SolraRexGetFoldersAndDocumentsCompleted != null)) {
                ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs e = ((ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetFoldersAndDocumentsCompleted(this, new ContentServiceReference.SolraRexGetFoldersAndDocumentsCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SolraRexGetFoldersAndDocumentsAsync(string folderId, string extensions, string languageId) {
            this.SolraRexGetFoldersAndDocumentsAsync(folderId, extensions, languageId, null);
        }

        /// <summary>
        /// Event-based combined lookup. The result arrives through
        /// SolraRexGetFoldersAndDocumentsCompleted.
        /// </summary>
        public void SolraRexGetFoldersAndDocumentsAsync(string folderId, string extensions, string languageId, object userState) {
            if ((this.onBeginSolraRexGetFoldersAndDocumentsDelegate == null)) {
                this.onBeginSolraRexGetFoldersAndDocumentsDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexGetFoldersAndDocuments);
            }
            if ((this.onEndSolraRexGetFoldersAndDocumentsDelegate == null)) {
                this.onEndSolraRexGetFoldersAndDocumentsDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexGetFoldersAndDocuments);
            }
            if ((this.onSolraRexGetFoldersAndDocumentsCompletedDelegate == null)) {
                this.onSolraRexGetFoldersAndDocumentsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetFoldersAndDocumentsCompleted);
            }
            // The positions here are folderId 0, extensions 1 and languageId 2, and they must
            // match OnBeginSolraRexGetFoldersAndDocuments. All three are strings, so a reordering
            // is not caught at compile time or by the cast.
            base.InvokeAsync(this.onBeginSolraRexGetFoldersAndDocumentsDelegate, new object[] {
                        folderId,
                        extensions,
                        languageId}, this.onEndSolraRexGetFoldersAndDocumentsDelegate, this.onSolraRexGetFoldersAndDocumentsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit channel forwarding for the single-document lookup.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetDocumentResponse1 ContentServiceHttpPost.SolraRexGetDocument(SolraRexGetDocumentRequest1 request) {
            return base.Channel.SolraRexGetDocument(request);
        }
        
        /// <summary>
        /// This request names its field language, while the combined lookup uses languageId, so
        /// each request type keeps its own field names. The response's OFD field is a single object
        /// rather than an array.
        /// </summary>
        public OFD SolraRexGetDocument(string folderId, string filename, string language) {
            SolraRexGetDocumentRequest1 inValue = new SolraRexGetDocumentRequest1();
            inValue.folderId = folderId;
            inValue.filename = filename;
            inValue.language = language;
            SolraRexGetDocumentResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexGetDocument(inValue);
            return retVal.OFD;
        }
        
        /// <summary>
        /// Starts the single-document lookup on the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexGetDocument(SolraRexGetDocumentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetDocument(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds the request from folderId, filename and language before starting the call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetDocument(string folderId, string filename, string language, System.AsyncCallback callback, object asyncState) {
            SolraRexGetDocumentRequest1 inValue = new SolraRexGetDocumentRequest1();
            inValue.folderId = folderId;
            inValue.filename = filename;
            inValue.language = language;
            return ((ContentServiceHttpPost)(this)).BeginSolraRexGetDocument(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the single-document lookup on the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetDocumentResponse1 ContentServiceHttpPost.EndSolraRexGetDocument(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetDocument(result);
        }
        
        /// <summary>
        /// Unwraps the single OFD field from the completed response.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFD EndSolraRexGetDocument(System.IAsyncResult result) {
            SolraRexGetDocumentResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexGetDocument(result);
            return retVal.OFD;
        }
        
        private System.IAsyncResult OnBeginSolraRexGetDocument(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // The three casts rely on the argument order in SolraRexGetDocumentAsync.
            string folderId = ((string)(inValues[0]));
            string filename = ((string)(inValues[1]));
            string language = ((string)(inValues[2]));
            return this.BeginSolraRexGetDocument(folderId, filename, language, callback, asyncState);
        }
        
        /// <summary>
        /// Even a single OFD is wrapped in an array, because EndOperationDelegate must return
        /// object[].
        /// </summary>
        private object[] OnEndSolraRexGetDocument(System.IAsyncResult result) {
            OFD retVal = this.EndSolraRexGetDocument(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises SolraRexGetDocumentCompleted with the posted results when it has a subscriber.
        /// </summary>
        private void OnSolraRexGetDocumentCompleted(object state) {
            if ((this.SolraRexGetDocumentCompleted != null)) {
                ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs e = ((ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetDocumentCompleted(this, new ContentServiceReference.SolraRexGetDocumentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void SolraRexGetDocumentAsync(string folderId, string filename, string language) {
            this.SolraRexGetDocumentAsync(folderId, filename, language, null);
        }

        /// <summary>
        /// Event-based single-document lookup. The OFD result arrives through
        /// SolraRexGetDocumentCompleted.
        /// </summary>
        public void SolraRexGetDocumentAsync(string folderId, string filename, string language, object userState) {
            if ((this.onBeginSolraRexGetDocumentDelegate == null)) {
                this.onBeginSolraRexGetDocumentDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexGetDocument);
            }
            if ((this.onEndSolraRexGetDocumentDelegate == null)) {
                this.onEndSolraRexGetDocumentDelegate = new System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexGetDocument);
            }
            if ((this.onSolraRexGetDocumentCompletedDelegate == null)) {
                this.onSolraRexGetDocumentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetDocumentCompleted);
            }
            // The positions here are folderId 0, filename 1 and language 2, matched by
            // OnBeginSolraRexGetDocument. As with the other string-only operations, a reorder
            // compiles and the wrong values go to the server.
            base.InvokeAsync(this.onBeginSolraRexGetDocumentDelegate, new object[] {
                        folderId,
                        filename,
                        language}, this.onEndSolraRexGetDocumentDelegate, this.onSolraRexGetDocumentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit channel forwarding for the lookup keyed by aId.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetDocumentByAssetIDResponse1 ContentServiceHttpPost.SolraRexGetDocumentByAssetID(SolraRexGetDocumentByAssetIDRequest1 request) {
            return base.Channel.SolraRexGetDocumentByAssetID(request);
        }
        
        /// <summary>
        /// Looks up by aId and language rather than by folder and filename. Both strings go into
        /// the request as given.
        /// </summary>
        public OFD SolraRexGetDocumentByAssetID(string aId, string language) {
            SolraRexGetDocumentByAssetIDRequest1 inValue = new SolraRexGetDocumentByAssetIDRequest1();
            inValue.aId = aId;
            inValue.language = language;
            SolraRexGetDocumentByAssetIDResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexGetDocumentByAssetID(inValue);
            // This is the same single-OFD unwrapping as SolraRexGetDocument, so the null result
            // applies here as well.
            return retVal.OFD;
        }
        
        /// <summary>
        /// Starts the aId lookup on the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexGetDocumentByAssetID(SolraRexGetDocumentByAssetIDRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetDocumentByAssetID(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds the aId and language request as in the blocking overload, then starts the call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetDocumentByAssetID(string aId, string language, System.AsyncCallback callback, object asyncState) {
            SolraRexGetDocumentByAssetIDRequest1 inValue = new SolraRexGetDocumentByAssetIDRequest1();
            inValue.aId = aId;
            inValue.language = language;
            return ((ContentServiceHttpPost)(this)).BeginSolraRexGetDocumentByAssetID(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the aId lookup on the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetDocumentByAssetIDResponse1 ContentServiceHttpPost.EndSolraRexGetDocumentByAssetID(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetDocumentByAssetID(result);
        }
        
        /// <summary>
        /// Unwraps the single OFD from the completed response.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFD EndSolraRexGetDocumentByAssetID(System.IAsyncResult result) {
            SolraRexGetDocumentByAssetIDResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexGetDocumentByAssetID(result);
            return retVal.OFD;
        }
        
        /// <summary>
        /// Unpacks aId from index 0 and language from index 1. Both are strings, so the casts
        /// cannot catch a swapped order in the array that the async entry point builds.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetDocumentByAssetID(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string aId = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginSolraRexGetDocumentByAssetID(aId, language, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the OFD as the single results element.
        /// </summary>
        private object[] OnEndSolraRexGetDocumentByAssetID(System.IAsyncResult result) {
            OFD retVal = this.EndSolraRexGetDocumentByAssetID(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises SolraRexGetDocumentByAssetIDCompleted with the posted results when it has a
        /// handler.
        /// </summary>
        private void OnSolraRexGetDocumentByAssetIDCompleted(object state) {
            if ((this.SolraRexGetDocumentByAssetIDCompleted != null)) {
                ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs e = ((ContentServiceReference.ContentServiceHttpPostClient.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetDocumentByAssetIDCompleted(this, new ContentServiceReference.SolraRexGetDocumentByAssetIDCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// The user state is null, so overlapping lookups cannot be distinguished in
        /// SolraRexGetDocumentByAssetIDCompleted.
        /// </summary>
        public void SolraRexGetDocumentByAssetIDAsync(string aId, string language) {
            this.SolraRexGetDocumentByAssetIDAsync(aId, language, null);
        }
    }
}
