/*
 * Wraps a set of remote content-service operations so callers can pass plain strings and get back
 * arrays, single objects, a bool or a string instead of request and response message objects. Each
 * operation has up to three calling styles: a blocking call, a Begin/End pair built on
 * IAsyncResult, and an event-based Async method. Explicit interface members forward the message
 * objects to base.Channel; the public wrappers build a request from their arguments, call the
 * explicit member through an interface cast, and unwrap one field of the response. The Async
 * methods hand ClientBase.InvokeAsync three delegates, cached in per-operation fields, that start
 * the call, finish it and raise the matching completed event.
 */
namespace Jallavik.Sync.Communication.ContentServiceReference {
    public partial class ContentServiceHttpGetClient : System.ServiceModel.ClientBase<ContentServiceHttpGet>, ContentServiceHttpGet {
        /// <summary>
        /// Explicit interface member: it is reachable only through a ContentServiceHttpGet
        /// reference and hands the raw response message straight back from the channel, unchanged.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetAllLanguagesResponse ContentServiceHttpGet.EndSolraRexGetAllLanguages(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetAllLanguages(result);
        }
        
        /// <summary>
        /// Public End method for the all-languages call, taking the IAsyncResult returned by the
        /// matching Begin call. It returns only the ArrayOfLD field, so callers never handle the
        /// response message.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public LD[] EndSolraRexGetAllLanguages(System.IAsyncResult result) {
            // The interface cast is required here: this public method and the explicit member take
            // the same single IAsyncResult parameter and differ only in return type. A plain
            // this.EndSolraRexGetAllLanguages(result) would bind back to this method and recurse
            // until the stack overflows.
            SolraRexGetAllLanguagesResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexGetAllLanguages(result);
            return retVal.ArrayOfLD;
        }
        
        /// <summary>
        /// Begin adapter for InvokeAsync. The all-languages call has no arguments, and
        /// SolraRexGetAllLanguagesAsync passes null for inValues, so this adapter must not read
        /// inValues; it passes only the callback and state through.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetAllLanguages(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginSolraRexGetAllLanguages(callback, asyncState);
        }
        
        /// <summary>
        /// End adapter for InvokeAsync. It packs the single result into a one-element array because
        /// InvokeAsync carries results as object[], and that array is what reaches the completed
        /// handler as e.Results.
        /// </summary>
        private object[] OnEndSolraRexGetAllLanguages(System.IAsyncResult result) {
            LD[] retVal = this.EndSolraRexGetAllLanguages(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback that InvokeAsync posts through the synchronization context captured
        /// when the Async call started, so handlers usually run on the caller's thread, such as a
        /// UI thread. With no subscriber the result, and any error the call raised, are dropped
        /// silently.
        /// </summary>
        private void OnSolraRexGetAllLanguagesCompleted(object state) {
            if ((this.solraRexGetAllLanguagesCompleted != null)) {
                // The state is always the InvokeAsyncCompletedEventArgs built by ClientBase.
                // Results, Error, Cancelled and UserState are copied into the operation-specific
                // event args unchanged.
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexGetAllLanguagesCompleted(this, new SolraRexGetAllLanguagesCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that starts the call with a null userState. Callers then cannot
        /// tell overlapping calls apart in the completed event.
        /// </summary>
        public void SolraRexGetAllLanguagesAsync() {
            this.SolraRexGetAllLanguagesAsync(null);
        }
        
        /// <summary>
        /// Event-based entry point. It returns at once, and the result arrives later through the
        /// completed event. The three delegates are created on first use and kept in fields, so
        /// later calls on the same client reuse them instead of allocating new ones.
        /// </summary>
        public void SolraRexGetAllLanguagesAsync(object userState) {
            if ((this.onBeginSolraRexGetAllLanguagesDelegate == null)) {
                this.onBeginSolraRexGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexGetAllLanguages);
            }
            if ((this.onEndSolraRexGetAllLanguagesDelegate == null)) {
                this.onEndSolraRexGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexGetAllLanguages);
            }
            if ((this.onSolraRexGetAllLanguagesCompletedDelegate == null)) {
                this.onSolraRexGetAllLanguagesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetAllLanguagesCompleted);
            }
            // Null is passed as inValues because this operation takes no arguments, which matches
            // OnBeginSolraRexGetAllLanguages never reading the array.
            base.InvokeAsync(this.onBeginSolraRexGetAllLanguagesDelegate, null, this.onEndSolraRexGetAllLanguagesDelegate, this.onSolraRexGetAllLanguagesCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking explicit member for quick deploy. It sends the request message over the channel
        /// and waits for the response message.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        QuickDeployContentResponse ContentServiceHttpGet.QuickDeployContent(QuickDeployContentRequest request) {
            return base.Channel.QuickDeployContent(request);
        }
        
        /// <summary>
        /// Blocking wrapper: it fills a request with the contentIDs string exactly as given,
        /// without splitting or validating it, and returns the service's boolean answer.
        /// </summary>
        public bool QuickDeployContent(string contentIDs) {
            QuickDeployContentRequest inValue = new QuickDeployContentRequest();
            inValue.contentIDs = contentIDs;
            // Unlike the all-languages End method, the signatures differ here, but the explicit
            // member still has to be called through the interface cast because it has no public
            // name on the class.
            QuickDeployContentResponse retVal = ((ContentServiceHttpGet)(this)).QuickDeployContent(inValue);
            // Only the boolean field of the response is returned; any other data the response
            // message might carry is discarded.
            return retVal.boolean;
        }
        
        /// <summary>
        /// Starts quick deploy on the channel without blocking. The returned IAsyncResult must
        /// later be passed to EndQuickDeployContent to get the result or any fault.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginQuickDeployContent(QuickDeployContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginQuickDeployContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds the same request as the blocking wrapper, then starts the call through the
        /// explicit Begin member. The callback and asyncState reach the channel untouched.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginQuickDeployContent(string contentIDs, System.AsyncCallback callback, object asyncState) {
            QuickDeployContentRequest inValue = new QuickDeployContentRequest();
            inValue.contentIDs = contentIDs;
            return ((ContentServiceHttpGet)(this)).BeginQuickDeployContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        QuickDeployContentResponse ContentServiceHttpGet.EndQuickDeployContent(System.IAsyncResult result) {
            return base.Channel.EndQuickDeployContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndQuickDeployContent(System.IAsyncResult result) {
            QuickDeployContentResponse retVal = ((ContentServiceHttpGet)(this)).EndQuickDeployContent(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// The contentIDs string sits at index 0 because QuickDeployContentAsync packs it there;
        /// the cast assumes that layout.
        /// </summary>
        private System.IAsyncResult OnBeginQuickDeployContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string contentIDs = ((string)(inValues[0]));
            return this.BeginQuickDeployContent(contentIDs, callback, asyncState);
        }
        
        /// <summary>
        /// The bool is boxed into a one-element object array so InvokeAsync can carry it to the
        /// completed handler as e.Results[0].
        /// </summary>
        private object[] OnEndQuickDeployContent(System.IAsyncResult result) {
            bool retVal = this.EndQuickDeployContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises quickDeployContentCompleted on the captured context. Subscribers must inspect
        /// Error before using the result, because a failed call still arrives through this path.
        /// </summary>
        private void OnQuickDeployContentCompleted(object state) {
            if ((this.quickDeployContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.quickDeployContentCompleted(this, new QuickDeployContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload that starts quick deploy with no userState.
        /// </summary>
        public void QuickDeployContentAsync(string contentIDs) {
            this.QuickDeployContentAsync(contentIDs, null);
        }
        
        /// <summary>
        /// Event-based quick deploy; delegate caching works as in SolraRexGetAllLanguagesAsync.
        /// </summary>
        public void QuickDeployContentAsync(string contentIDs, object userState) {
            if ((this.onBeginQuickDeployContentDelegate == null)) {
                this.onBeginQuickDeployContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginQuickDeployContent);
            }
            if ((this.onEndQuickDeployContentDelegate == null)) {
                this.onEndQuickDeployContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndQuickDeployContent);
            }
            if ((this.onQuickDeployContentCompletedDelegate == null)) {
                this.onQuickDeployContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnQuickDeployContentCompleted);
            }
            // The one-element inValues array carries contentIDs to OnBeginQuickDeployContent. Its
            // position must stay in step with the index read there.
            base.InvokeAsync(this.onBeginQuickDeployContentDelegate, new object[] {
                        contentIDs}, this.onEndQuickDeployContentDelegate, this.onQuickDeployContentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking explicit member for the child-folder lookup, forwarded to the channel
        /// unchanged.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetChildFoldersResponse ContentServiceHttpGet.SolraRexGetChildFolders(SolraRexGetChildFoldersRequest request) {
            return base.Channel.SolraRexGetChildFolders(request);
        }
        
        /// <summary>
        /// Wraps folderId into a request and returns the ArrayOfOFR field of the response as is.
        /// </summary>
        public OFR[] SolraRexGetChildFolders(string folderId) {
            SolraRexGetChildFoldersRequest inValue = new SolraRexGetChildFoldersRequest();
            inValue.folderId = folderId;
            SolraRexGetChildFoldersResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexGetChildFolders(inValue);
            return retVal.ArrayOfOFR;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginSolraRexGetChildFolders(SolraRexGetChildFoldersRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetChildFolders(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetChildFolders(string folderId, System.AsyncCallback callback, object asyncState) {
            SolraRexGetChildFoldersRequest inValue = new SolraRexGetChildFoldersRequest();
            inValue.folderId = folderId;
            return ((ContentServiceHttpGet)(this)).BeginSolraRexGetChildFolders(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetChildFoldersResponse ContentServiceHttpGet.EndSolraRexGetChildFolders(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetChildFolders(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFR[] EndSolraRexGetChildFolders(System.IAsyncResult result) {
            SolraRexGetChildFoldersResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexGetChildFolders(result);
            return retVal.ArrayOfOFR;
        }
        
        /// <summary>
        /// Reads folderId from index 0, where SolraRexGetChildFoldersAsync placed it.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetChildFolders(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            return this.BeginSolraRexGetChildFolders(folderId, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the OFR array so the completed handler receives it as the first element of
        /// e.Results.
        /// </summary>
        private object[] OnEndSolraRexGetChildFolders(System.IAsyncResult result) {
            OFR[] retVal = this.EndSolraRexGetChildFolders(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises solraRexGetChildFoldersCompleted when there is a subscriber; otherwise the
        /// outcome is discarded.
        /// </summary>
        private void OnSolraRexGetChildFoldersCompleted(object state) {
            if ((this.solraRexGetChildFoldersCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexGetChildFoldersCompleted(this, new SolraRexGetChildFoldersCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload with a null userState.
        /// </summary>
        public void SolraRexGetChildFoldersAsync(string folderId) {
            this.SolraRexGetChildFoldersAsync(folderId, null);
        }
        
        /// <summary>
        /// Event-based child-folder lookup with lazily cached begin, end and completed delegates.
        /// </summary>
        public void SolraRexGetChildFoldersAsync(string folderId, object userState) {
            if ((this.onBeginSolraRexGetChildFoldersDelegate == null)) {
                this.onBeginSolraRexGetChildFoldersDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexGetChildFolders);
            }
            if ((this.onEndSolraRexGetChildFoldersDelegate == null)) {
                this.onEndSolraRexGetChildFoldersDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexGetChildFolders);
            }
            if ((this.onSolraRexGetChildFoldersCompletedDelegate == null)) {
                this.onSolraRexGetChildFoldersCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetChildFoldersCompleted);
            }
            // The folderId is packed as the only element of inValues, matching the read in
            // OnBeginSolraRexGetChildFolders.
            base.InvokeAsync(this.onBeginSolraRexGetChildFoldersDelegate, new object[] {
                        folderId}, this.onEndSolraRexGetChildFoldersDelegate, this.onSolraRexGetChildFoldersCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking explicit member for the child-document lookup.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetChildDocumentsResponse ContentServiceHttpGet.SolraRexGetChildDocuments(SolraRexGetChildDocumentsRequest request) {
            return base.Channel.SolraRexGetChildDocuments(request);
        }
        
        /// <summary>
        /// Copies folderId and extensions into the request unchanged and returns ArrayOfODR. The
        /// extensions string goes to the service as given and is not parsed here.
        /// </summary>
        public ODR[] SolraRexGetChildDocuments(string folderId, string extensions) {
            SolraRexGetChildDocumentsRequest inValue = new SolraRexGetChildDocumentsRequest();
            inValue.folderId = folderId;
            inValue.extensions = extensions;
            SolraRexGetChildDocumentsResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexGetChildDocuments(inValue);
            return retVal.ArrayOfODR;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginSolraRexGetChildDocuments(SolraRexGetChildDocumentsRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetChildDocuments(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetChildDocuments(string folderId, string extensions, System.AsyncCallback callback, object asyncState) {
            SolraRexGetChildDocumentsRequest inValue = new SolraRexGetChildDocumentsRequest();
            inValue.folderId = folderId;
            inValue.extensions = extensions;
            return ((ContentServiceHttpGet)(this)).BeginSolraRexGetChildDocuments(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetChildDocumentsResponse ContentServiceHttpGet.EndSolraRexGetChildDocuments(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetChildDocuments(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ODR[] EndSolraRexGetChildDocuments(System.IAsyncResult result) {
            SolraRexGetChildDocumentsResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexGetChildDocuments(result);
            return retVal.ArrayOfODR;
        }
        
        /// <summary>
        /// Argument order is positional: index 0 is folderId and index 1 is extensions, exactly as
        /// SolraRexGetChildDocumentsAsync packs them. Because both are strings, a swap would
        /// compile and silently send each value in the other's field.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetChildDocuments(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            string extensions = ((string)(inValues[1]));
            return this.BeginSolraRexGetChildDocuments(folderId, extensions, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the ODR array into a one-element array for InvokeAsync.
        /// </summary>
        private object[] OnEndSolraRexGetChildDocuments(System.IAsyncResult result) {
            ODR[] retVal = this.EndSolraRexGetChildDocuments(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises solraRexGetChildDocumentsCompleted with the results, error, cancel flag and user
        /// state passed through from ClientBase.
        /// </summary>
        private void OnSolraRexGetChildDocumentsCompleted(object state) {
            if ((this.solraRexGetChildDocumentsCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexGetChildDocumentsCompleted(this, new SolraRexGetChildDocumentsCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload with a null userState.
        /// </summary>
        public void SolraRexGetChildDocumentsAsync(string folderId, string extensions) {
            this.SolraRexGetChildDocumentsAsync(folderId, extensions, null);
        }
        
        /// <summary>
        /// Event-based child-document lookup; its delegates are cached per client like those of the
        /// other operations.
        /// </summary>
        public void SolraRexGetChildDocumentsAsync(string folderId, string extensions, object userState) {
            if ((this.onBeginSolraRexGetChildDocumentsDelegate == null)) {
                this.onBeginSolraRexGetChildDocumentsDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexGetChildDocuments);
            }
            if ((this.onEndSolraRexGetChildDocumentsDelegate == null)) {
                this.onEndSolraRexGetChildDocumentsDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexGetChildDocuments);
            }
            if ((this.onSolraRexGetChildDocumentsCompletedDelegate == null)) {
                this.onSolraRexGetChildDocumentsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetChildDocumentsCompleted);
            }
            // Packs folderId then extensions. This order must match the indices read in
            // OnBeginSolraRexGetChildDocuments.
            base.InvokeAsync(this.onBeginSolraRexGetChildDocumentsDelegate, new object[] {
                        folderId,
                        extensions}, this.onEndSolraRexGetChildDocumentsDelegate, this.onSolraRexGetChildDocumentsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking explicit member for the combined folder and document listing.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetFoldersAndDocumentsResponse ContentServiceHttpGet.SolraRexGetFoldersAndDocuments(SolraRexGetFoldersAndDocumentsRequest request) {
            return base.Channel.SolraRexGetFoldersAndDocuments(request);
        }
        
        /// <summary>
        /// Sets folderId, extensions and languageId on the request and returns ArrayOfOFD. Each
        /// string is sent as given.
        /// </summary>
        public OFD[] SolraRexGetFoldersAndDocuments(string folderId, string extensions, string languageId) {
            SolraRexGetFoldersAndDocumentsRequest inValue = new SolraRexGetFoldersAndDocumentsRequest();
            inValue.folderId = folderId;
            inValue.extensions = extensions;
            inValue.languageId = languageId;
            SolraRexGetFoldersAndDocumentsResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexGetFoldersAndDocuments(inValue);
            return retVal.ArrayOfOFD;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginSolraRexGetFoldersAndDocuments(SolraRexGetFoldersAndDocumentsRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetFoldersAndDocuments(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetFoldersAndDocuments(string folderId, string extensions, string languageId, System.AsyncCallback callback, object asyncState) {
            SolraRexGetFoldersAndDocumentsRequest inValue = new SolraRexGetFoldersAndDocumentsRequest();
            inValue.folderId = folderId;
            inValue.extensions = extensions;
            inValue.languageId = languageId;
            return ((ContentServiceHttpGet)(this)).BeginSolraRexGetFoldersAndDocuments(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetFoldersAndDocumentsResponse ContentServiceHttpGet.EndSolraRexGetFoldersAndDocuments(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetFoldersAndDocuments(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFD[] EndSolraRexGetFoldersAndDocuments(System.IAsyncResult result) {
            SolraRexGetFoldersAndDocumentsResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexGetFoldersAndDocuments(result);
            return retVal.ArrayOfOFD;
        }
        
        /// <summary>
        /// Worked example: SolraRexGetFoldersAndDocumentsAsync("f1", "pdf", "en") packs {"f1",
        /// "pdf", "en"}, so this adapter reads folderId = "f1", extensions = "pdf" and languageId =
        /// "en". Changing the order on either side shifts every value into the wrong field without
        /// a compile error.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetFoldersAndDocuments(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            string extensions = ((string)(inValues[1]));
            string languageId = ((string)(inValues[2]));
            return this.BeginSolraRexGetFoldersAndDocuments(folderId, extensions, languageId, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the OFD array as the single element of the results InvokeAsync delivers.
        /// </summary>
        private object[] OnEndSolraRexGetFoldersAndDocuments(System.IAsyncResult result) {
            OFD[] retVal = this.EndSolraRexGetFoldersAndDocuments(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises solraRexGetFoldersAndDocumentsCompleted on the captured context when it has a
        /// subscriber.
        /// </summary>
        private void OnSolraRexGetFoldersAndDocumentsCompleted(object state) {
            if ((this.solraRexGetFoldersAndDocumentsCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexGetFoldersAndDocumentsCompleted(this, new SolraRexGetFoldersAndDocumentsCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload with a null userState.
        /// </summary>
        public void SolraRexGetFoldersAndDocumentsAsync(string folderId, string extensions, string languageId) {
            this.SolraRexGetFoldersAndDocumentsAsync(folderId, extensions, languageId, null);
        }
        
        /// <summary>
        /// Event-based combined listing with lazily created, cached delegates.
        /// </summary>
        public void SolraRexGetFoldersAndDocumentsAsync(string folderId, string extensions, string languageId, object userState) {
            if ((this.onBeginSolraRexGetFoldersAndDocumentsDelegate == null)) {
                this.onBeginSolraRexGetFoldersAndDocumentsDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexGetFoldersAndDocuments);
            }
            if ((this.onEndSolraRexGetFoldersAndDocumentsDelegate == null)) {
                this.onEndSolraRexGetFoldersAndDocumentsDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexGetFoldersAndDocuments);
            }
            if ((this.onSolraRexGetFoldersAndDocumentsCompletedDelegate == null)) {
                this.onSolraRexGetFoldersAndDocumentsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetFoldersAndDocumentsCompleted);
            }
            // The three arguments are packed in the order folderId, extensions, languageId,
            // matching indices 0, 1 and 2 in the Begin adapter.
            base.InvokeAsync(this.onBeginSolraRexGetFoldersAndDocumentsDelegate, new object[] {
                        folderId,
                        extensions,
                        languageId}, this.onEndSolraRexGetFoldersAndDocumentsDelegate, this.onSolraRexGetFoldersAndDocumentsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking explicit member for fetching a single document.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetDocumentResponse ContentServiceHttpGet.SolraRexGetDocument(SolraRexGetDocumentRequest request) {
            return base.Channel.SolraRexGetDocument(request);
        }
        
        /// <summary>
        /// Fills folderId, filename and language on the request. Unlike the listing calls, it
        /// returns a single OFD taken from the response's OFD field rather than an array.
        /// </summary>
        public OFD SolraRexGetDocument(string folderId, string filename, string language) {
            SolraRexGetDocumentRequest inValue = new SolraRexGetDocumentRequest();
            inValue.folderId = folderId;
            inValue.filename = filename;
            inValue.language = language;
            SolraRexGetDocumentResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexGetDocument(inValue);
            return retVal.OFD;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginSolraRexGetDocument(SolraRexGetDocumentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetDocument(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetDocument(string folderId, string filename, string language, System.AsyncCallback callback, object asyncState) {
            SolraRexGetDocumentRequest inValue = new SolraRexGetDocumentRequest();
            inValue.folderId = folderId;
            inValue.filename = filename;
            inValue.language = language;
            return ((ContentServiceHttpGet)(this)).BeginSolraRexGetDocument(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetDocumentResponse ContentServiceHttpGet.EndSolraRexGetDocument(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetDocument(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFD EndSolraRexGetDocument(System.IAsyncResult result) {
            SolraRexGetDocumentResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexGetDocument(result);
            return retVal.OFD;
        }
        
        /// <summary>
        /// Reads folderId, filename and language from indices 0 to 2, matching the order
        /// SolraRexGetDocumentAsync uses.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetDocument(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            string filename = ((string)(inValues[1]));
            string language = ((string)(inValues[2]));
            return this.BeginSolraRexGetDocument(folderId, filename, language, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the single OFD into a one-element array, so e.Results[0] holds the document.
        /// </summary>
        private object[] OnEndSolraRexGetDocument(System.IAsyncResult result) {
            OFD retVal = this.EndSolraRexGetDocument(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises solraRexGetDocumentCompleted when there is a subscriber.
        /// </summary>
        private void OnSolraRexGetDocumentCompleted(object state) {
            if ((this.solraRexGetDocumentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexGetDocumentCompleted(this, new SolraRexGetDocumentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload with a null userState.
        /// </summary>
        public void SolraRexGetDocumentAsync(string folderId, string filename, string language) {
            this.SolraRexGetDocumentAsync(folderId, filename, language, null);
        }
        
        /// <summary>
        /// Event-based single-document fetch with cached delegates.
        /// </summary>
        public void SolraRexGetDocumentAsync(string folderId, string filename, string language, object userState) {
            if ((this.onBeginSolraRexGetDocumentDelegate == null)) {
                this.onBeginSolraRexGetDocumentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexGetDocument);
            }
            if ((this.onEndSolraRexGetDocumentDelegate == null)) {
                this.onEndSolraRexGetDocumentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexGetDocument);
            }
            if ((this.onSolraRexGetDocumentCompletedDelegate == null)) {
                this.onSolraRexGetDocumentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetDocumentCompleted);
            }
            // Packs folderId, filename and language in the order OnBeginSolraRexGetDocument
            // expects.
            base.InvokeAsync(this.onBeginSolraRexGetDocumentDelegate, new object[] {
                        folderId,
                        filename,
                        language}, this.onEndSolraRexGetDocumentDelegate, this.onSolraRexGetDocumentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking explicit member for fetching a document by aId.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetDocumentByAssetIDResponse ContentServiceHttpGet.SolraRexGetDocumentByAssetID(SolraRexGetDocumentByAssetIDRequest request) {
            return base.Channel.SolraRexGetDocumentByAssetID(request);
        }
        
        /// <summary>
        /// Copies aId and language into the request as given and returns the single OFD from the
        /// response.
        /// </summary>
        public OFD SolraRexGetDocumentByAssetID(string aId, string language) {
            SolraRexGetDocumentByAssetIDRequest inValue = new SolraRexGetDocumentByAssetIDRequest();
            inValue.aId = aId;
            inValue.language = language;
            SolraRexGetDocumentByAssetIDResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexGetDocumentByAssetID(inValue);
            return retVal.OFD;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginSolraRexGetDocumentByAssetID(SolraRexGetDocumentByAssetIDRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetDocumentByAssetID(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetDocumentByAssetID(string aId, string language, System.AsyncCallback callback, object asyncState) {
            SolraRexGetDocumentByAssetIDRequest inValue = new SolraRexGetDocumentByAssetIDRequest();
            inValue.aId = aId;
            inValue.language = language;
            return ((ContentServiceHttpGet)(this)).BeginSolraRexGetDocumentByAssetID(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetDocumentByAssetIDResponse ContentServiceHttpGet.EndSolraRexGetDocumentByAssetID(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetDocumentByAssetID(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public OFD EndSolraRexGetDocumentByAssetID(System.IAsyncResult result) {
            SolraRexGetDocumentByAssetIDResponse retVal = ((ContentServiceHttpGet)(this)).EndSolraRexGetDocumentByAssetID(result);
            return retVal.OFD;
        }
        
        /// <summary>
        /// Reads aId from index 0 and language from index 1. The packing in
        /// SolraRexGetDocumentByAssetIDAsync must keep that order.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetDocumentByAssetID(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string aId = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginSolraRexGetDocumentByAssetID(aId, language, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the OFD for transport through InvokeAsync.
        /// </summary>
        private object[] OnEndSolraRexGetDocumentByAssetID(System.IAsyncResult result) {
            OFD retVal = this.EndSolraRexGetDocumentByAssetID(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises solraRexGetDocumentByAssetIDCompleted when a handler is attached; otherwise the
        /// result is discarded.
        /// </summary>
        private void OnSolraRexGetDocumentByAssetIDCompleted(object state) {
            if ((this.solraRexGetDocumentByAssetIDCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.solraRexGetDocumentByAssetIDCompleted(this, new SolraRexGetDocumentByAssetIDCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload with a null userState.
        /// </summary>
        public void SolraRexGetDocumentByAssetIDAsync(string aId, string language) {
            this.SolraRexGetDocumentByAssetIDAsync(aId, language, null);
        }
        
        /// <summary>
        /// Event-based aId lookup with lazily cached begin, end and completed delegates.
        /// </summary>
        public void SolraRexGetDocumentByAssetIDAsync(string aId, string language, object userState) {
            if ((this.onBeginSolraRexGetDocumentByAssetIDDelegate == null)) {
                this.onBeginSolraRexGetDocumentByAssetIDDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginSolraRexGetDocumentByAssetID);
            }
            if ((this.onEndSolraRexGetDocumentByAssetIDDelegate == null)) {
                this.onEndSolraRexGetDocumentByAssetIDDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndSolraRexGetDocumentByAssetID);
            }
            if ((this.onSolraRexGetDocumentByAssetIDCompletedDelegate == null)) {
                this.onSolraRexGetDocumentByAssetIDCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetDocumentByAssetIDCompleted);
            }
            // Packs aId then language, matching OnBeginSolraRexGetDocumentByAssetID.
            base.InvokeAsync(this.onBeginSolraRexGetDocumentByAssetIDDelegate, new object[] {
                        aId,
                        language}, this.onEndSolraRexGetDocumentByAssetIDDelegate, this.onSolraRexGetDocumentByAssetIDCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Blocking explicit member for the quicklink request.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetDocumentQuicklinkResponse ContentServiceHttpGet.SolraRexGetDocumentQuicklink(SolraRexGetDocumentQuicklinkRequest request) {
            return base.Channel.SolraRexGetDocumentQuicklink(request);
        }
        
        /// <summary>
        /// Sets cId, fId and language on the request and returns a single string from the response.
        /// </summary>
        public string SolraRexGetDocumentQuicklink(string cId, string fId, string language) {
            SolraRexGetDocumentQuicklinkRequest inValue = new SolraRexGetDocumentQuicklinkRequest();
            inValue.cId = cId;
            inValue.fId = fId;
            inValue.language = language;
            SolraRexGetDocumentQuicklinkResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexGetDocumentQuicklink(inValue);
            // The response field is named string, a C# keyword, so the @ prefix is needed to use
            // it as an identifier.
            return retVal.@string;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginSolraRexGetDocumentQuicklink(SolraRexGetDocumentQuicklinkRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetDocumentQuicklink(request, callback, asyncState);
        }
    }
}
