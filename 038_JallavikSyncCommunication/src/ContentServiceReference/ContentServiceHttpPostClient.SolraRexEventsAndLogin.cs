/*
 * A WCF client proxy for the content service, exposing each remote operation in four forms: a
 * blocking call, a Begin/End pair, and an event-based XxxAsync method. Each public wrapper builds
 * a request message from its arguments, passes it through an explicit interface implementation to
 * base.Channel, and returns one field of the response message. The event-based path runs through
 * ClientBase.InvokeAsync using three adapters per operation: OnBegin unpacks an object[] of
 * arguments, OnEnd packs the result back into an object[], and OnCompleted wraps it into typed
 * completion args. Those adapter delegates are cached in instance fields the first time they are
 * needed, and the completion handlers are read from fields such as doLoginCompletedHandler.
 */
namespace Jallavik.Sync.Communication.ContentServiceReference {
    public partial class ContentServiceHttpPostClient : System.ServiceModel.ClientBase<ContentServiceHttpPost>, ContentServiceHttpPost {
        
        /// <summary>
        /// Public completion events for the SolraRex operations. The completion callbacks in this
        /// file invoke handler fields such as doLoginCompletedHandler, not these events.
        /// </summary>
        public event System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs2> SolraRexGetChildDocumentsCompleted;
        
        public event System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs2> SolraRexGetFoldersAndDocumentsCompleted;
        
        public event System.EventHandler<SolraRexGetDocumentCompletedEventArgs2> SolraRexGetDocumentCompleted;
        
        public event System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs2> SolraRexGetDocumentByAssetIDCompleted;
        
        public event System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs2> SolraRexGetDocumentQuicklinkCompleted;
        
        public event System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs2> SolraRexGetFileExtensionsCompleted;
        
        public event System.EventHandler<SolraRexGetSnippetCompletedEventArgs2> SolraRexGetSnippetCompleted;
        
        public event System.EventHandler<SolraRexGetParentIdCompletedEventArgs2> SolraRexGetParentIdCompleted;
        
        public event System.EventHandler<SolraRexUserLoginCompletedEventArgs2> SolraRexUserLoginCompleted;
        
        public event System.EventHandler<SolraRexGetHistoryCompletedEventArgs2> SolraRexGetHistoryCompleted;
        
        public event System.EventHandler<SolraRexSearchHistoryCompletedEventArgs2> SolraRexSearchHistoryCompleted;
        
        public event System.EventHandler<SolraRexNewFolderCompletedEventArgs2> SolraRexNewFolderCompleted;
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLoginResponse1 ContentServiceHttpPost.DoLogin(DoLoginRequest1 request) {
            return base.Channel.DoLogin(request);
        }
        
        /// <summary>
        /// Blocks until the service replies. The request carries no fields, and the reply's boolean
        /// field becomes the return value.
        /// </summary>
        public bool DoLogin() {
            DoLoginRequest1 inValue = new DoLoginRequest1();
            // The cast is required because the message-based DoLogin is implemented explicitly;
            // this.DoLogin(inValue) would not resolve to it.
            DoLoginResponse1 retVal = ((ContentServiceHttpPost)(this)).DoLogin(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginDoLogin(DoLoginRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDoLogin(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDoLogin(System.AsyncCallback callback, object asyncState) {
            DoLoginRequest1 inValue = new DoLoginRequest1();
            return ((ContentServiceHttpPost)(this)).BeginDoLogin(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLoginResponse1 ContentServiceHttpPost.EndDoLogin(System.IAsyncResult result) {
            return base.Channel.EndDoLogin(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDoLogin(System.IAsyncResult result) {
            DoLoginResponse1 retVal = ((ContentServiceHttpPost)(this)).EndDoLogin(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// inValues is ignored because DoLogin takes no arguments; DoLoginAsync passes null for it.
        /// </summary>
        private System.IAsyncResult OnBeginDoLogin(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginDoLogin(callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the bool into a one-element array. InvokeAsync later exposes that array as
        /// e.Results, which DoLoginCompletedEventArgs2 receives.
        /// </summary>
        private object[] OnEndDoLogin(System.IAsyncResult result) {
            bool retVal = this.EndDoLogin(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// InvokeAsync posts this callback through the synchronization context captured when the
        /// call started, with an InvokeAsyncCompletedEventArgs as state. If no handler is set, the
        /// result and any error are silently dropped.
        /// </summary>
        private void OnDoLoginCompleted(object state) {
            if ((this.doLoginCompletedHandler != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.doLoginCompletedHandler(this, new DoLoginCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Same as the overload below with no userState, so handlers cannot tell overlapping calls
        /// apart by state.
        /// </summary>
        public void DoLoginAsync() {
            this.DoLoginAsync(null);
        }
        
        public void DoLoginAsync(object userState) {
            // Each adapter delegate is created only on the first call and then reused from its
            // field by every later call on this instance.
            if ((this.onBeginDoLoginDelegate == null)) {
                this.onBeginDoLoginDelegate = new BeginOperationDelegate(this.OnBeginDoLogin);
            }
            if ((this.onEndDoLoginDelegate == null)) {
                this.onEndDoLoginDelegate = new EndOperationDelegate(this.OnEndDoLogin);
            }
            if ((this.onDoLoginCompletedDelegate == null)) {
                this.onDoLoginCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDoLoginCompleted);
            }
            // The arguments slot is null because OnBeginDoLogin reads nothing from it.
            base.InvokeAsync(this.onBeginDoLoginDelegate, null, this.onEndDoLoginDelegate, this.onDoLoginCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        FirePreSyncStrategiesResponse1 ContentServiceHttpPost.FirePreSyncStrategies(FirePreSyncStrategiesRequest1 request) {
            return base.Channel.FirePreSyncStrategies(request);
        }
        
        /// <summary>
        /// The response is fetched but not used, since the operation returns nothing. A failed call
        /// still throws here.
        /// </summary>
        public void FirePreSyncStrategies() {
            FirePreSyncStrategiesRequest1 inValue = new FirePreSyncStrategiesRequest1();
            FirePreSyncStrategiesResponse1 retVal = ((ContentServiceHttpPost)(this)).FirePreSyncStrategies(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginFirePreSyncStrategies(FirePreSyncStrategiesRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginFirePreSyncStrategies(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginFirePreSyncStrategies(System.AsyncCallback callback, object asyncState) {
            FirePreSyncStrategiesRequest1 inValue = new FirePreSyncStrategiesRequest1();
            return ((ContentServiceHttpPost)(this)).BeginFirePreSyncStrategies(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        FirePreSyncStrategiesResponse1 ContentServiceHttpPost.EndFirePreSyncStrategies(System.IAsyncResult result) {
            return base.Channel.EndFirePreSyncStrategies(result);
        }
        
        /// <summary>
        /// Called only to finish the call and surface any error; the response message is discarded.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public void EndFirePreSyncStrategies(System.IAsyncResult result) {
            ((ContentServiceHttpPost)(this)).EndFirePreSyncStrategies(result);
        }
        
        private System.IAsyncResult OnBeginFirePreSyncStrategies(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginFirePreSyncStrategies(callback, asyncState);
        }
        
        /// <summary>
        /// Returns null because there is no result. The completion callback therefore builds plain
        /// AsyncCompletedEventArgs and never reads e.Results.
        /// </summary>
        private object[] OnEndFirePreSyncStrategies(System.IAsyncResult result) {
            this.EndFirePreSyncStrategies(result);
            return null;
        }
        
        private void OnFirePreSyncStrategiesCompleted(object state) {
            if ((this.firePreSyncStrategiesCompletedHandler != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                // Only the error, cancel flag and user state are forwarded; there is no typed
                // result object for this operation.
                this.firePreSyncStrategiesCompletedHandler(this, new System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void FirePreSyncStrategiesAsync() {
            this.FirePreSyncStrategiesAsync(null);
        }
        
        /// <summary>
        /// Same lazy caching of the three adapter delegates as DoLoginAsync, but using this
        /// operation's own fields.
        /// </summary>
        public void FirePreSyncStrategiesAsync(object userState) {
            if ((this.onBeginFirePreSyncStrategiesDelegate == null)) {
                this.onBeginFirePreSyncStrategiesDelegate = new BeginOperationDelegate(this.OnBeginFirePreSyncStrategies);
            }
            if ((this.onEndFirePreSyncStrategiesDelegate == null)) {
                this.onEndFirePreSyncStrategiesDelegate = new EndOperationDelegate(this.OnEndFirePreSyncStrategies);
            }
            if ((this.onFirePreSyncStrategiesCompletedDelegate == null)) {
                this.onFirePreSyncStrategiesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnFirePreSyncStrategiesCompleted);
            }
            base.InvokeAsync(this.onBeginFirePreSyncStrategiesDelegate, null, this.onEndFirePreSyncStrategiesDelegate, this.onFirePreSyncStrategiesCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLogoutResponse1 ContentServiceHttpPost.DoLogout(DoLogoutRequest1 request) {
            return base.Channel.DoLogout(request);
        }
        
        /// <summary>
        /// Mirrors DoLogin: it sends an empty request and returns the boolean field of the reply.
        /// </summary>
        public bool DoLogout() {
            DoLogoutRequest1 inValue = new DoLogoutRequest1();
            DoLogoutResponse1 retVal = ((ContentServiceHttpPost)(this)).DoLogout(inValue);
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginDoLogout(DoLogoutRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDoLogout(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDoLogout(System.AsyncCallback callback, object asyncState) {
            // The empty request is built here so that callers of the public Begin overload supply
            // only the callback and state.
            DoLogoutRequest1 inValue = new DoLogoutRequest1();
            return ((ContentServiceHttpPost)(this)).BeginDoLogout(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLogoutResponse1 ContentServiceHttpPost.EndDoLogout(System.IAsyncResult result) {
            return base.Channel.EndDoLogout(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDoLogout(System.IAsyncResult result) {
            DoLogoutResponse1 retVal = ((ContentServiceHttpPost)(this)).EndDoLogout(result);
            return retVal.boolean;
        }
        
        private System.IAsyncResult OnBeginDoLogout(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginDoLogout(callback, asyncState);
        }
        
        /// <summary>
        /// One-element array holding the bool, read later as e.Results by
        /// DoLogoutCompletedEventArgs2.
        /// </summary>
        private object[] OnEndDoLogout(System.IAsyncResult result) {
            bool retVal = this.EndDoLogout(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs on the captured synchronization context. It does nothing if no logout handler has
        /// been assigned.
        /// </summary>
        private void OnDoLogoutCompleted(object state) {
            if ((this.doLogoutCompletedHandler != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.doLogoutCompletedHandler(this, new DoLogoutCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void DoLogoutAsync() {
            this.DoLogoutAsync(null);
        }
        
        /// <summary>
        /// First use creates and caches the logout adapters. Null arguments are passed because
        /// logout sends no parameters.
        /// </summary>
        public void DoLogoutAsync(object userState) {
            if ((this.onBeginDoLogoutDelegate == null)) {
                this.onBeginDoLogoutDelegate = new BeginOperationDelegate(this.OnBeginDoLogout);
            }
            if ((this.onEndDoLogoutDelegate == null)) {
                this.onEndDoLogoutDelegate = new EndOperationDelegate(this.OnEndDoLogout);
            }
            if ((this.onDoLogoutCompletedDelegate == null)) {
                this.onDoLogoutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDoLogoutCompleted);
            }
            base.InvokeAsync(this.onBeginDoLogoutDelegate, null, this.onEndDoLogoutDelegate, this.onDoLogoutCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentResponse1 ContentServiceHttpPost.GetContent(GetContentRequest1 request) {
            return base.Channel.GetContent(request);
        }
        
        /// <summary>
        /// Copies id and language into the request message unchanged, with no validation, so nulls
        /// or empty strings go to the service as they are. The reply's ContentReturn is returned as
        /// is.
        /// </summary>
        public Jallavik.Sync.Communication.ContentServiceReference.ContentReturn GetContent(string id, string language) {
            GetContentRequest1 inValue = new GetContentRequest1();
            inValue.id = id;
            inValue.language = language;
            GetContentResponse1 retVal = ((ContentServiceHttpPost)(this)).GetContent(inValue);
            return retVal.ContentReturn;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginGetContent(GetContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContent(string id, string language, System.AsyncCallback callback, object asyncState) {
            GetContentRequest1 inValue = new GetContentRequest1();
            inValue.id = id;
            inValue.language = language;
            return ((ContentServiceHttpPost)(this)).BeginGetContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentResponse1 ContentServiceHttpPost.EndGetContent(System.IAsyncResult result) {
            return base.Channel.EndGetContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentReturn EndGetContent(System.IAsyncResult result) {
            GetContentResponse1 retVal = ((ContentServiceHttpPost)(this)).EndGetContent(result);
            return retVal.ContentReturn;
        }
        
        /// <summary>
        /// The argument array is positional: index 0 is the id and index 1 is the language. For
        /// example, { "42", "en" } sends id "42" in language "en". Packing them in the other order
        /// would swap the two fields without any error, and an array shorter than two elements
        /// throws IndexOutOfRangeException.
        /// </summary>
        private System.IAsyncResult OnBeginGetContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginGetContent(id, language, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the ContentReturn in a one-element array that becomes e.Results for
        /// GetContentCompletedEventArgs2.
        /// </summary>
        private object[] OnEndGetContent(System.IAsyncResult result) {
            ContentReturn retVal = this.EndGetContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// The state is cast directly to InvokeAsyncCompletedEventArgs, which holds when the call
        /// comes from InvokeAsync. The typed args are then built from Results, Error, Cancelled and
        /// UserState.
        /// </summary>
        private void OnGetContentCompleted(object state) {
            if ((this.getContentCompletedHandler != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.getContentCompletedHandler(this, new GetContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Delegates to the three-argument overload with a null userState, so the same id and
        /// language reach OnBeginGetContent through the argument array.
        /// </summary>
        public void GetContentAsync(string id, string language) {
            this.GetContentAsync(id, language, null);
        }
    }
}
