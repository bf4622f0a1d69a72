/*
 * Adapts a WCF client channel for a content service into three calling styles: blocking calls,
 * Begin/End pairs and event-based XxxAsync calls. Every operation is layered the same way. A
 * public wrapper packs plain arguments into a request message object and casts this to the service
 * interface to reach an explicit implementation, which forwards to base.Channel; the reply message
 * is then unwrapped to a string or an HIS array. On the event-based path, ClientBase.InvokeAsync
 * gets an argument array and three delegates, created on first use and cached in fields. It calls
 * the OnBegin adapter, then OnEnd, then the OnCompleted handler, which raises the public Completed
 * event. Argument arrays are positional, so each XxxAsync method and its OnBegin adapter must
 * agree on the order.
 */
using System.ComponentModel;

namespace Jallavik.Sync.Communication.ContentServiceReference {
    public partial class ContentServiceHttpPostClient : System.ServiceModel.ClientBase<ContentServiceHttpPost>, ContentServiceHttpPost {
        
        /// <summary>
        /// Starts the asset lookup without blocking and returns at once; the result arrives through
        /// the completion delegate, not as a return value. userState goes to InvokeAsync and comes
        /// back as UserState on the completed event args, which lets a caller tell several
        /// overlapping calls apart.
        /// </summary>
        public void SolraRexGetDocumentByAssetIDAsync(string aId, string language, object userState) {
            // Each of the three delegates is built only the first time an instance runs this
            // method and is reused after that, so later calls allocate no new delegates.
            if ((this.onBeginSolraRexGetDocumentByAssetIDDelegate == null)) {
                this.onBeginSolraRexGetDocumentByAssetIDDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexGetDocumentByAssetID);
            }
            if ((this.onEndSolraRexGetDocumentByAssetIDDelegate == null)) {
                this.onEndSolraRexGetDocumentByAssetIDDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexGetDocumentByAssetID);
            }
            if ((this.onSolraRexGetDocumentByAssetIDCompletedDelegate == null)) {
                this.onSolraRexGetDocumentByAssetIDCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetDocumentByAssetIDCompleted);
            }
            // The order of the values in this array is the contract with
            // OnBeginSolraRexGetDocumentByAssetID, which reads them back by position, so aId
            // must stay at index 0 and language at index 1.
            base.InvokeAsync(this.onBeginSolraRexGetDocumentByAssetIDDelegate, new object[] {
                        aId,
                        language}, this.onEndSolraRexGetDocumentByAssetIDDelegate, this.onSolraRexGetDocumentByAssetIDCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit interface implementation, reachable only through a ContentServiceHttpPost
        /// reference, which is why the public wrappers cast this. It does nothing beyond handing
        /// the request message to the channel that ClientBase provides.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexGetDocumentQuicklinkResponse1 ContentServiceHttpPost.SolraRexGetDocumentQuicklink(SolraRexGetDocumentQuicklinkRequest1 request) {
            return base.Channel.SolraRexGetDocumentQuicklink(request);
        }
        
        /// <summary>
        /// Blocking form: packs the three strings into a request message, sends it through the
        /// explicit interface method, waits for the reply and returns the reply's single string
        /// field. A communication fault raised by the channel reaches the caller as an exception.
        /// </summary>
        public string SolraRexGetDocumentQuicklink(string cId, string fId, string language) {
            SolraRexGetDocumentQuicklinkRequest1 inValue = new SolraRexGetDocumentQuicklinkRequest1();
            inValue.cId = cId;
            inValue.fId = fId;
            inValue.language = language;
            // The cast selects the explicit interface method above; the request-object signature
            // is not visible on the class type, so the call would not bind without it.
            SolraRexGetDocumentQuicklinkResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexGetDocumentQuicklink(inValue);
            // @string is the reply's field name escaped as a C# identifier, because string is a
            // keyword.
            return retVal.@string;
        }

        /// <summary>
        /// Forwards the start of the quicklink request straight to the channel; callback and
        /// asyncState are not inspected here.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexGetDocumentQuicklink(SolraRexGetDocumentQuicklinkRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetDocumentQuicklink(request, callback, asyncState);
        }
        
        /// <summary>
        /// Begin/End entry point that builds the same request message as the blocking overload.
        /// EditorBrowsableState.Advanced keeps it out of the default IntelliSense listing, so the
        /// blocking and event-based forms show up first.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetDocumentQuicklink(string cId, string fId, string language, System.AsyncCallback callback, object asyncState) {
            SolraRexGetDocumentQuicklinkRequest1 inValue = new SolraRexGetDocumentQuicklinkRequest1();
            inValue.cId = cId;
            inValue.fId = fId;
            inValue.language = language;
            // The cast routes the call to the explicit interface method, which forwards to the
            // channel. The callback and state pass through unchanged, so the caller must later
            // call EndSolraRexGetDocumentQuicklink with the returned IAsyncResult.
            return ((ContentServiceHttpPost)(this)).BeginSolraRexGetDocumentQuicklink(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the channel call started by the matching Begin. Under the Begin/End pattern, a
        /// fault that happened during the call is thrown here, not in Begin.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexGetDocumentQuicklinkResponse1 ContentServiceHttpPost.EndSolraRexGetDocumentQuicklink(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetDocumentQuicklink(result);
        }
        
        /// <summary>
        /// Public End: unwraps the reply message to its string. It must receive the IAsyncResult
        /// that BeginSolraRexGetDocumentQuicklink returned for the same call.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndSolraRexGetDocumentQuicklink(System.IAsyncResult result) {
            SolraRexGetDocumentQuicklinkResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexGetDocumentQuicklink(result);
            return retVal.@string;
        }
        
        /// <summary>
        /// The inValues array comes from SolraRexGetDocumentQuicklinkAsync. Its length and
        /// order are fixed by that caller, so this method and that array must change together.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetDocumentQuicklink(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string cId = ((string)(inValues[0]));
            string fId = ((string)(inValues[1]));
            string language = ((string)(inValues[2]));
            // Passes on InvokeAsync's own callback and state unchanged, so the framework learns
            // when the channel finishes and can then run OnEndSolraRexGetDocumentQuicklink.
            return this.BeginSolraRexGetDocumentQuicklink(cId, fId, language, callback, asyncState);
        }
        
        /// <summary>
        /// End step for InvokeAsync: finishes the call and wraps the string result in a one-element
        /// array, which InvokeAsync hands to the completed event args as Results. If End throws,
        /// InvokeAsync reports the exception through Error instead of Results.
        /// </summary>
        private object[] OnEndSolraRexGetDocumentQuicklink(System.IAsyncResult result) {
            string retVal = this.EndSolraRexGetDocumentQuicklink(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs when InvokeAsync posts completion back through the SendOrPostCallback, with state
        /// holding the InvokeAsyncCompletedEventArgs that ClientBase built. If no handler is
        /// attached, the result and any error are discarded without notice. Otherwise they are
        /// rewrapped in the operation's own event args type, with Results, Error, Cancelled and
        /// UserState kept as they came.
        /// </summary>
        private void OnSolraRexGetDocumentQuicklinkCompleted(object state) {
            if ((this.SolraRexGetDocumentQuicklinkCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetDocumentQuicklinkCompleted(this, new SolraRexGetDocumentQuicklinkCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload without user state: it passes null, so handlers see a null UserState and cannot
        /// use it to tell concurrent quicklink calls apart.
        /// </summary>
        public void SolraRexGetDocumentQuicklinkAsync(string cId, string fId, string language) {
            this.SolraRexGetDocumentQuicklinkAsync(cId, fId, language, null);
        }
        
        public void SolraRexGetDocumentQuicklinkAsync(string cId, string fId, string language, object userState) {
            // The cached delegates are shared by every call through this instance and hold no
            // per-call data; the arguments and userState travel in each InvokeAsync call instead.
            if ((this.onBeginSolraRexGetDocumentQuicklinkDelegate == null)) {
                this.onBeginSolraRexGetDocumentQuicklinkDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexGetDocumentQuicklink);
            }
            if ((this.onEndSolraRexGetDocumentQuicklinkDelegate == null)) {
                this.onEndSolraRexGetDocumentQuicklinkDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexGetDocumentQuicklink);
            }
            if ((this.onSolraRexGetDocumentQuicklinkCompletedDelegate == null)) {
                this.onSolraRexGetDocumentQuicklinkCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetDocumentQuicklinkCompleted);
            }
            // The array order here must match the indexes read in
            // OnBeginSolraRexGetDocumentQuicklink: cId at 0, fId at 1, language at 2.
            // Reordering either side silently swaps the arguments, because all three are strings
            // and no cast fails.
            base.InvokeAsync(this.onBeginSolraRexGetDocumentQuicklinkDelegate, new object[] {
                        cId,
                        fId,
                        language}, this.onEndSolraRexGetDocumentQuicklinkDelegate, this.onSolraRexGetDocumentQuicklinkCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit interface method for the file-extensions operation, whose request message
        /// carries no fields.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexGetFileExtensionsResponse1 ContentServiceHttpPost.SolraRexGetFileExtensions(SolraRexGetFileExtensionsRequest1 request) {
            return base.Channel.SolraRexGetFileExtensions(request);
        }
        
        /// <summary>
        /// Parameterless blocking call: an empty request message is still built and sent, because
        /// the channel method takes a request object, and only the reply's string field is
        /// returned.
        /// </summary>
        public string SolraRexGetFileExtensions() {
            SolraRexGetFileExtensionsRequest1 inValue = new SolraRexGetFileExtensionsRequest1();
            SolraRexGetFileExtensionsResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexGetFileExtensions(inValue);
            return retVal.@string;
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexGetFileExtensions(SolraRexGetFileExtensionsRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetFileExtensions(request, callback, asyncState);
        }
        
        /// <summary>
        /// Begin form with no operation arguments, only the callback and state the asynchronous
        /// pattern needs.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetFileExtensions(System.AsyncCallback callback, object asyncState) {
            SolraRexGetFileExtensionsRequest1 inValue = new SolraRexGetFileExtensionsRequest1();
            return ((ContentServiceHttpPost)(this)).BeginSolraRexGetFileExtensions(inValue, callback, asyncState);
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexGetFileExtensionsResponse1 ContentServiceHttpPost.EndSolraRexGetFileExtensions(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetFileExtensions(result);
        }
        
        /// <summary>
        /// Returns the reply's single string; pass it the IAsyncResult from
        /// BeginSolraRexGetFileExtensions.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndSolraRexGetFileExtensions(System.IAsyncResult result) {
            SolraRexGetFileExtensionsResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexGetFileExtensions(result);
            return retVal.@string;
        }
        
        private System.IAsyncResult OnBeginSolraRexGetFileExtensions(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginSolraRexGetFileExtensions(callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the string in a one-element array, the shape InvokeAsync hands on as Results to
        /// SolraRexGetFileExtensionsCompletedEventArgs2.
        /// </summary>
        private object[] OnEndSolraRexGetFileExtensions(System.IAsyncResult result) {
            string retVal = this.EndSolraRexGetFileExtensions(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises SolraRexGetFileExtensionsCompleted only when a handler is attached. The null
        /// check keeps an event with no subscribers from throwing NullReferenceException, but it
        /// also means an error reported in e.Error goes nowhere in that case.
        /// </summary>
        private void OnSolraRexGetFileExtensionsCompleted(object state) {
            if ((this.SolraRexGetFileExtensionsCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetFileExtensionsCompleted(this, new SolraRexGetFileExtensionsCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null user state, so the completed event args carry no caller token.
        /// </summary>
        public void SolraRexGetFileExtensionsAsync() {
            this.SolraRexGetFileExtensionsAsync(null);
        }
        
        public void SolraRexGetFileExtensionsAsync(object userState) {
            if ((this.onBeginSolraRexGetFileExtensionsDelegate == null)) {
                this.onBeginSolraRexGetFileExtensionsDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexGetFileExtensions);
            }
            if ((this.onEndSolraRexGetFileExtensionsDelegate == null)) {
                this.onEndSolraRexGetFileExtensionsDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexGetFileExtensions);
            }
            if ((this.onSolraRexGetFileExtensionsCompletedDelegate == null)) {
                this.onSolraRexGetFileExtensionsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetFileExtensionsCompleted);
            }
            // This operation has no parameters, so null is passed as the input array.
            // OnBeginSolraRexGetFileExtensions never reads inValues, so null cannot fail
            // there.
            base.InvokeAsync(this.onBeginSolraRexGetFileExtensionsDelegate, null, this.onEndSolraRexGetFileExtensionsDelegate, this.onSolraRexGetFileExtensionsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit interface method for the snippet operation; like the file-extensions call, its
        /// request message has no fields.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexGetSnippetResponse1 ContentServiceHttpPost.SolraRexGetSnippet(SolraRexGetSnippetRequest1 request) {
            return base.Channel.SolraRexGetSnippet(request);
        }
        
        /// <summary>
        /// Takes no arguments, so an empty request message goes out and only the reply's string
        /// field comes back.
        /// </summary>
        public string SolraRexGetSnippet() {
            SolraRexGetSnippetRequest1 inValue = new SolraRexGetSnippetRequest1();
            SolraRexGetSnippetResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexGetSnippet(inValue);
            return retVal.@string;
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexGetSnippet(SolraRexGetSnippetRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetSnippet(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds an empty snippet request and starts it through the explicit interface; the caller
        /// must later call EndSolraRexGetSnippet with the returned IAsyncResult.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetSnippet(System.AsyncCallback callback, object asyncState) {
            SolraRexGetSnippetRequest1 inValue = new SolraRexGetSnippetRequest1();
            return ((ContentServiceHttpPost)(this)).BeginSolraRexGetSnippet(inValue, callback, asyncState);
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexGetSnippetResponse1 ContentServiceHttpPost.EndSolraRexGetSnippet(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetSnippet(result);
        }
        
        /// <summary>
        /// Completes the snippet call and unwraps the reply to its string; a channel fault from the
        /// call surfaces here.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndSolraRexGetSnippet(System.IAsyncResult result) {
            SolraRexGetSnippetResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexGetSnippet(result);
            return retVal.@string;
        }
        
        /// <summary>
        /// Ignores inValues because the snippet operation takes no arguments.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetSnippet(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginSolraRexGetSnippet(callback, asyncState);
        }
        
        /// <summary>
        /// Returns the snippet string as a one-element array for InvokeAsync to pass on as Results.
        /// </summary>
        private object[] OnEndSolraRexGetSnippet(System.IAsyncResult result) {
            string retVal = this.EndSolraRexGetSnippet(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Rewraps the generic completion args as SolraRexGetSnippetCompletedEventArgs2 and raises
        /// the event only when a handler is attached.
        /// </summary>
        private void OnSolraRexGetSnippetCompleted(object state) {
            if ((this.SolraRexGetSnippetCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetSnippetCompleted(this, new SolraRexGetSnippetCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the snippet call with a null user state.
        /// </summary>
        public void SolraRexGetSnippetAsync() {
            this.SolraRexGetSnippetAsync(null);
        }
        
        public void SolraRexGetSnippetAsync(object userState) {
            if ((this.onBeginSolraRexGetSnippetDelegate == null)) {
                this.onBeginSolraRexGetSnippetDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexGetSnippet);
            }
            if ((this.onEndSolraRexGetSnippetDelegate == null)) {
                this.onEndSolraRexGetSnippetDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexGetSnippet);
            }
            if ((this.onSolraRexGetSnippetCompletedDelegate == null)) {
                this.onSolraRexGetSnippetCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetSnippetCompleted);
            }
            // The null input array matches OnBeginSolraRexGetSnippet, which ignores its
            // inValues.
            base.InvokeAsync(this.onBeginSolraRexGetSnippetDelegate, null, this.onEndSolraRexGetSnippetDelegate, this.onSolraRexGetSnippetCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit interface method for the parent-id operation; it forwards the request message
        /// to the channel unchanged.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexGetParentIdResponse1 ContentServiceHttpPost.SolraRexGetParentId(SolraRexGetParentIdRequest1 request) {
            return base.Channel.SolraRexGetParentId(request);
        }
        
        /// <summary>
        /// Copies the single folder identifier into the request's folderId field and returns the
        /// reply's string as received.
        /// </summary>
        public string SolraRexGetParentId(string folderId) {
            SolraRexGetParentIdRequest1 inValue = new SolraRexGetParentIdRequest1();
            inValue.folderId = folderId;
            SolraRexGetParentIdResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexGetParentId(inValue);
            return retVal.@string;
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexGetParentId(SolraRexGetParentIdRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetParentId(request, callback, asyncState);
        }
        
        /// <summary>
        /// Begin form for the parent-id lookup; it builds the same one-field request message as the
        /// blocking overload.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetParentId(string folderId, System.AsyncCallback callback, object asyncState) {
            SolraRexGetParentIdRequest1 inValue = new SolraRexGetParentIdRequest1();
            inValue.folderId = folderId;
            return ((ContentServiceHttpPost)(this)).BeginSolraRexGetParentId(inValue, callback, asyncState);
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexGetParentIdResponse1 ContentServiceHttpPost.EndSolraRexGetParentId(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetParentId(result);
        }
        
        /// <summary>
        /// Unwraps the parent-id reply to its string; the IAsyncResult must come from
        /// BeginSolraRexGetParentId.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndSolraRexGetParentId(System.IAsyncResult result) {
            SolraRexGetParentIdResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexGetParentId(result);
            return retVal.@string;
        }
        
        /// <summary>
        /// Reads the only argument, at index 0. Casting a null element to string succeeds, so a
        /// null folderId passes into the request unchanged.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetParentId(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            return this.BeginSolraRexGetParentId(folderId, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the parent-id string in a one-element array as the Results for the completed
        /// event.
        /// </summary>
        private object[] OnEndSolraRexGetParentId(System.IAsyncResult result) {
            string retVal = this.EndSolraRexGetParentId(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises SolraRexGetParentIdCompleted only when a handler is attached, carrying the
        /// original error, cancellation flag and user state.
        /// </summary>
        private void OnSolraRexGetParentIdCompleted(object state) {
            if ((this.SolraRexGetParentIdCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetParentIdCompleted(this, new SolraRexGetParentIdCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the parent-id lookup with a null user state.
        /// </summary>
        public void SolraRexGetParentIdAsync(string folderId) {
            this.SolraRexGetParentIdAsync(folderId, null);
        }
        
        public void SolraRexGetParentIdAsync(string folderId, object userState) {
            if ((this.onBeginSolraRexGetParentIdDelegate == null)) {
                this.onBeginSolraRexGetParentIdDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexGetParentId);
            }
            if ((this.onEndSolraRexGetParentIdDelegate == null)) {
                this.onEndSolraRexGetParentIdDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexGetParentId);
            }
            if ((this.onSolraRexGetParentIdCompletedDelegate == null)) {
                this.onSolraRexGetParentIdCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetParentIdCompleted);
            }
            // Wraps folderId in a one-element array; OnBeginSolraRexGetParentId reads it back from
            // index 0.
            base.InvokeAsync(this.onBeginSolraRexGetParentIdDelegate, new object[] {
                        folderId}, this.onEndSolraRexGetParentIdDelegate, this.onSolraRexGetParentIdCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit interface method for the login operation; the request message carries no fields
        /// of its own.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexUserLoginResponse1 ContentServiceHttpPost.SolraRexUserLogin(SolraRexUserLoginRequest1 request) {
            return base.Channel.SolraRexUserLogin(request);
        }
        
        /// <summary>
        /// Sends a login request with no arguments and returns the reply's string. Nothing here
        /// keeps that string, so storing it is up to the caller.
        /// </summary>
        public string SolraRexUserLogin() {
            SolraRexUserLoginRequest1 inValue = new SolraRexUserLoginRequest1();
            SolraRexUserLoginResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexUserLogin(inValue);
            return retVal.@string;
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexUserLogin(SolraRexUserLoginRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexUserLogin(request, callback, asyncState);
        }
        
        /// <summary>
        /// Begin form of the login call; only the callback and state are passed through.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexUserLogin(System.AsyncCallback callback, object asyncState) {
            SolraRexUserLoginRequest1 inValue = new SolraRexUserLoginRequest1();
            return ((ContentServiceHttpPost)(this)).BeginSolraRexUserLogin(inValue, callback, asyncState);
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexUserLoginResponse1 ContentServiceHttpPost.EndSolraRexUserLogin(System.IAsyncResult result) {
            return base.Channel.EndSolraRexUserLogin(result);
        }
        
        /// <summary>
        /// Completes the login call and returns its string; a channel fault from the call is thrown
        /// here.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public string EndSolraRexUserLogin(System.IAsyncResult result) {
            SolraRexUserLoginResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexUserLogin(result);
            return retVal.@string;
        }
        
        /// <summary>
        /// inValues is null because SolraRexUserLoginAsync passes no arguments, so it is left
        /// unread.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexUserLogin(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginSolraRexUserLogin(callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the login reply string in a one-element array for InvokeAsync.
        /// </summary>
        private object[] OnEndSolraRexUserLogin(System.IAsyncResult result) {
            string retVal = this.EndSolraRexUserLogin(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Rewraps the completion args as SolraRexUserLoginCompletedEventArgs2 and raises the event
        /// only when someone subscribes.
        /// </summary>
        private void OnSolraRexUserLoginCompleted(object state) {
            if ((this.SolraRexUserLoginCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexUserLoginCompleted(this, new SolraRexUserLoginCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the login call with a null user state.
        /// </summary>
        public void SolraRexUserLoginAsync() {
            this.SolraRexUserLoginAsync(null);
        }
        
        public void SolraRexUserLoginAsync(object userState) {
            if ((this.onBeginSolraRexUserLoginDelegate == null)) {
                this.onBeginSolraRexUserLoginDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexUserLogin);
            }
            if ((this.onEndSolraRexUserLoginDelegate == null)) {
                this.onEndSolraRexUserLoginDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexUserLogin);
            }
            if ((this.onSolraRexUserLoginCompletedDelegate == null)) {
                this.onSolraRexUserLoginCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexUserLoginCompleted);
            }
            // The null input array matches OnBeginSolraRexUserLogin, which ignores its
            // inValues.
            base.InvokeAsync(this.onBeginSolraRexUserLoginDelegate, null, this.onEndSolraRexUserLoginDelegate, this.onSolraRexUserLoginCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit interface method for the history operation; unlike the string operations, its
        /// reply carries an HIS array.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexGetHistoryResponse1 ContentServiceHttpPost.SolraRexGetHistory(SolraRexGetHistoryRequest1 request) {
            return base.Channel.SolraRexGetHistory(request);
        }
        
        /// <summary>
        /// Puts id and language into the request message and returns the reply's ArrayOfHIS field
        /// as received, with no copy or null check here.
        /// </summary>
        public HIS[] SolraRexGetHistory(string id, string language) {
            SolraRexGetHistoryRequest1 inValue = new SolraRexGetHistoryRequest1();
            inValue.id = id;
            inValue.language = language;
            SolraRexGetHistoryResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexGetHistory(inValue);
            return retVal.ArrayOfHIS;
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexGetHistory(SolraRexGetHistoryRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexGetHistory(request, callback, asyncState);
        }
        
        /// <summary>
        /// Begin form of the history lookup; it builds the same two-field request message as the
        /// blocking overload.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetHistory(string id, string language, System.AsyncCallback callback, object asyncState) {
            SolraRexGetHistoryRequest1 inValue = new SolraRexGetHistoryRequest1();
            inValue.id = id;
            inValue.language = language;
            return ((ContentServiceHttpPost)(this)).BeginSolraRexGetHistory(inValue, callback, asyncState);
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexGetHistoryResponse1 ContentServiceHttpPost.EndSolraRexGetHistory(System.IAsyncResult result) {
            return base.Channel.EndSolraRexGetHistory(result);
        }
        
        /// <summary>
        /// Completes the history call and returns the reply's HIS array.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public HIS[] EndSolraRexGetHistory(System.IAsyncResult result) {
            SolraRexGetHistoryResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexGetHistory(result);
            return retVal.ArrayOfHIS;
        }
        
        /// <summary>
        /// The indexes here mirror the array built in SolraRexGetHistoryAsync. Changing one
        /// side alone leaves the casts valid, because both values are strings.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexGetHistory(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginSolraRexGetHistory(id, language, callback, asyncState);
        }
        
        /// <summary>
        /// Puts the whole HIS array in as one object in a one-element array, so the array itself,
        /// not its items, becomes the single result.
        /// </summary>
        private object[] OnEndSolraRexGetHistory(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.HIS[] retVal = this.EndSolraRexGetHistory(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises SolraRexGetHistoryCompleted only when a handler is attached, wrapping Results,
        /// Error, Cancelled and UserState in SolraRexGetHistoryCompletedEventArgs2.
        /// </summary>
        private void OnSolraRexGetHistoryCompleted(object state) {
            if ((this.SolraRexGetHistoryCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexGetHistoryCompleted(this, new SolraRexGetHistoryCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the history lookup with a null user state.
        /// </summary>
        public void SolraRexGetHistoryAsync(string id, string language) {
            this.SolraRexGetHistoryAsync(id, language, null);
        }
        
        public void SolraRexGetHistoryAsync(string id, string language, object userState) {
            if ((this.onBeginSolraRexGetHistoryDelegate == null)) {
                this.onBeginSolraRexGetHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexGetHistory);
            }
            if ((this.onEndSolraRexGetHistoryDelegate == null)) {
                this.onEndSolraRexGetHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexGetHistory);
            }
            if ((this.onSolraRexGetHistoryCompletedDelegate == null)) {
                this.onSolraRexGetHistoryCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexGetHistoryCompleted);
            }
            // id goes at index 0 and language at index 1, the positions
            // OnBeginSolraRexGetHistory reads. Both are strings, so a swap compiles and runs
            // but sends the wrong values.
            base.InvokeAsync(this.onBeginSolraRexGetHistoryDelegate, new object[] {
                        id,
                        language}, this.onEndSolraRexGetHistoryDelegate, this.onSolraRexGetHistoryCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit interface method for the history search; it forwards the four-field request
        /// message to the channel.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexSearchHistoryResponse1 ContentServiceHttpPost.SolraRexSearchHistory(SolraRexSearchHistoryRequest1 request) {
            return base.Channel.SolraRexSearchHistory(request);
        }
        
        /// <summary>
        /// Copies id, assetId, searchText and language into the request fields of the same names
        /// and returns the reply's HIS array as received.
        /// </summary>
        public HIS[] SolraRexSearchHistory(string id, string assetId, string searchText, string language) {
            SolraRexSearchHistoryRequest1 inValue = new SolraRexSearchHistoryRequest1();
            inValue.id = id;
            inValue.assetId = assetId;
            inValue.searchText = searchText;
            inValue.language = language;
            SolraRexSearchHistoryResponse1 retVal = ((ContentServiceHttpPost)(this)).SolraRexSearchHistory(inValue);
            return retVal.ArrayOfHIS;
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginSolraRexSearchHistory(SolraRexSearchHistoryRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexSearchHistory(request, callback, asyncState);
        }
        
        /// <summary>
        /// Begin form of the history search; it builds the same four-field request message as the
        /// blocking overload.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexSearchHistory(string id, string assetId, string searchText, string language, System.AsyncCallback callback, object asyncState) {
            SolraRexSearchHistoryRequest1 inValue = new SolraRexSearchHistoryRequest1();
            inValue.id = id;
            inValue.assetId = assetId;
            inValue.searchText = searchText;
            inValue.language = language;
            return ((ContentServiceHttpPost)(this)).BeginSolraRexSearchHistory(inValue, callback, asyncState);
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SolraRexSearchHistoryResponse1 ContentServiceHttpPost.EndSolraRexSearchHistory(System.IAsyncResult result) {
            return base.Channel.EndSolraRexSearchHistory(result);
        }
        
        /// <summary>
        /// Completes the history search and returns its HIS array; the IAsyncResult must come from
        /// BeginSolraRexSearchHistory.
        /// </summary>
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        public HIS[] EndSolraRexSearchHistory(System.IAsyncResult result) {
            SolraRexSearchHistoryResponse1 retVal = ((ContentServiceHttpPost)(this)).EndSolraRexSearchHistory(result);
            return retVal.ArrayOfHIS;
        }
        
        /// <summary>
        /// Unpacks four positional strings in the order id, assetId, searchText, language, from the
        /// array that InvokeAsync passes on from the starting call. All four are strings, so a
        /// different order in that array still passes every cast but fills the wrong request
        /// fields.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexSearchHistory(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            string assetId = ((string)(inValues[1]));
            string searchText = ((string)(inValues[2]));
            string language = ((string)(inValues[3]));
            return this.BeginSolraRexSearchHistory(id, assetId, searchText, language, callback, asyncState);
        }
        
        /// <summary>
        /// Puts the search result array in as the single element of the Results array.
        /// </summary>
        private object[] OnEndSolraRexSearchHistory(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.HIS[] retVal = this.EndSolraRexSearchHistory(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises SolraRexSearchHistoryCompleted only when a handler is attached; otherwise the
        /// results and any error are dropped.
        /// </summary>
        private void OnSolraRexSearchHistoryCompleted(object state) {
            if ((this.SolraRexSearchHistoryCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexSearchHistoryCompleted(this, new SolraRexSearchHistoryCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards all four search arguments unchanged, with a null user state, to the overload
        /// that takes userState.
        /// </summary>
        public void SolraRexSearchHistoryAsync(string id, string assetId, string searchText, string language) {
            this.SolraRexSearchHistoryAsync(id, assetId, searchText, language, null);
        }
    }
}
