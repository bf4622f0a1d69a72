/*
 * Client-side calls to a content web service. Most operations here are offered in three calling
 * styles that all end in the same channel call. A synchronous method copies its arguments into a
 * request message object and calls an explicit interface method, which forwards to the channel
 * that ClientBase supplies. It then returns the single result field of the response. The Begin/End
 * pair does the same packing but splits the call into the IAsyncResult pattern. The Async methods
 * use the event-based pattern: they hand a positional argument array to ClientBase.InvokeAsync,
 * which calls an OnBegin adapter to unpack it and an OnEnd adapter to wrap the result, then calls
 * a completion callback that raises the matching Completed event.
 */
namespace Jallavik.DbSync.Framework.ContentWebService
{
    using System;
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.Xml.Schema;
    using System.ComponentModel;
    using System.ServiceModel;
    using System.CodeDom.Compiler;
    
    public partial class ContentSoapClient : System.ServiceModel.ClientBase<ContentSoap>, ContentSoap {
        
        /// <summary>
        /// Starts a GetContentState call in the event-based style and returns at once. The outcome
        /// arrives later through the handlers bound to the three delegate fields checked below, and
        /// userState is carried through untouched so the caller can tell overlapping calls apart.
        /// </summary>
        public void GetContentStateAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, object userState) {
            // Each delegate is built only while its field is still null, so repeated calls on the
            // same client reuse one instance of each instead of allocating three new delegates
            // every time.
            if ((this.onBeginGetContentStateDelegate == null)) {
                this.onBeginGetContentStateDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginGetContentState);
            }
            if ((this.onEndGetContentStateDelegate == null)) {
                this.onEndGetContentStateDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndGetContentState);
            }
            if ((this.onGetContentStateCompletedDelegate == null)) {
                this.onGetContentStateCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentStateCompleted);
            }
            // The argument array is positional: index 0 holds the authentication header, 1 the
            // request info and 2 the content id boxed as a long. The begin delegate has to read
            // the slots back in exactly this order.
            this.InvokeAsync(this.onBeginGetContentStateDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID}, this.onEndGetContentStateDelegate, this.onGetContentStateCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Hands the wrapped request straight to the channel, and this is where the synchronous
        /// status call reaches the wire. It is marked Advanced so IntelliSense can hide it, because
        /// callers use the flattened overload below.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentStatusResponse ContentSoap.GetContentStatus(GetContentStatusRequest request) {
            return base.Channel.GetContentStatus(request);
        }
        
        /// <summary>
        /// Blocking status query. The three arguments are copied into a GetContentStatusRequest,
        /// the thread waits for the reply, and only the GetContentStatusResult string is returned.
        /// Exceptions raised by the channel propagate to the caller unchanged.
        /// </summary>
        public string GetContentStatus(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID) {
            GetContentStatusRequest inValue = new GetContentStatusRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            // The cast to ContentSoap is needed because the request-taking method is implemented
            // explicitly and cannot be reached through the class type. Without the cast, no
            // overload on this class accepts a GetContentStatusRequest, so the call would not
            // compile.
            GetContentStatusResponse retVal = ((ContentSoap)(this)).GetContentStatus(inValue);
            return retVal.GetContentStatusResult;
        }
        
        /// <summary>
        /// Starts the call on the channel and returns its IAsyncResult. That same object must later
        /// go to EndGetContentStatus on this client to collect the reply.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginGetContentStatus(GetContentStatusRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContentStatus(request, callback, asyncState);
        }
        
        /// <summary>
        /// Begin half of the IAsyncResult pattern. It packs the request exactly as the synchronous
        /// method does, so both paths send identical data. The callback fires when the reply is
        /// ready, and asyncState comes back on the IAsyncResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContentStatus(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, System.AsyncCallback callback, object asyncState) {
            GetContentStatusRequest inValue = new GetContentStatusRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            return ((ContentSoap)(this)).BeginGetContentStatus(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Finishes the channel call and yields the raw response wrapper. Faults returned by the
        /// service surface when this is called.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentStatusResponse ContentSoap.EndGetContentStatus(System.IAsyncResult result) {
            return base.Channel.EndGetContentStatus(result);
        }
        
        /// <summary>
        /// Reduces the response wrapper to the bare status string, so Begin/End callers get the
        /// same return type as the synchronous method.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndGetContentStatus(System.IAsyncResult result) {
            GetContentStatusResponse retVal = ((ContentSoap)(this)).EndGetContentStatus(result);
            return retVal.GetContentStatusResult;
        }
        
        /// <summary>
        /// Adapter with the shape ClientBase expects for a begin delegate: it turns the positional
        /// array back into typed values. The unboxing casts need exact types, so slot 2 must hold a
        /// boxed long; a boxed int there would throw InvalidCastException.
        /// </summary>
        private System.IAsyncResult OnBeginGetContentStatus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            return this.BeginGetContentStatus(AuthenticationHeader, RequestInfoParameters, ContentID, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the single string result in a one-element array. InvokeAsync later hands that
        /// array to the completion callback as Results.
        /// </summary>
        private object[] OnEndGetContentStatus(System.IAsyncResult result) {
            string retVal = this.EndGetContentStatus(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs after the call finishes. InvokeAsync posts it through the synchronization context
        /// captured when the call started, so in a UI application the handler runs on that thread.
        /// With no subscriber, the result or error is simply dropped.
        /// </summary>
        private void OnGetContentStatusCompleted(object state) {
            if ((this.GetContentStatusCompleted != null)) {
                // state is the InvokeAsyncCompletedEventArgs built by ClientBase. Its Results
                // array is the one OnEndGetContentStatus returned, and Error is filled in when the
                // call failed.
                ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetContentStatusCompleted(this, new GetContentStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that passes a null userState. A handler cannot tell two calls
        /// started this way apart by their state.
        /// </summary>
        public void GetContentStatusAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID) {
            this.GetContentStatusAsync(AuthenticationHeader, RequestInfoParameters, ContentID, null);
        }
        
        /// <summary>
        /// Event-based entry point. The three cached delegates bind this call to
        /// OnBeginGetContentStatus, OnEndGetContentStatus and OnGetContentStatusCompleted, which
        /// run in that order.
        /// </summary>
        public void GetContentStatusAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, object userState) {
            if ((this.onBeginGetContentStatusDelegate == null)) {
                this.onBeginGetContentStatusDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginGetContentStatus);
            }
            if ((this.onEndGetContentStatusDelegate == null)) {
                this.onEndGetContentStatusDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndGetContentStatus);
            }
            if ((this.onGetContentStatusCompletedDelegate == null)) {
                this.onGetContentStatusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentStatusCompleted);
            }
            // The order of this array is the contract with OnBeginGetContentStatus, which reads
            // slots 0, 1 and 2. Changing one side without the other breaks the casts there at run
            // time, not at compile time.
            this.InvokeAsync(this.onBeginGetContentStatusDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID}, this.onEndGetContentStatusDelegate, this.onGetContentStatusCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends the domain request over the channel and returns the response wrapper, which
        /// carries its answer in GetDomainResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetDomainResponse ContentSoap.GetDomain(GetDomainRequest request) {
            return base.Channel.GetDomain(request);
        }
        
        /// <summary>
        /// Blocking domain lookup for one content id. For example, ContentID 42 produces a request
        /// with the two passed objects and 42, and the method returns whatever string the response
        /// holds in GetDomainResult.
        /// </summary>
        public string GetDomain(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID) {
            GetDomainRequest inValue = new GetDomainRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            // Goes through the interface cast for the same reason as the status call: the
            // request-taking GetDomain exists only as an explicit implementation.
            GetDomainResponse retVal = ((ContentSoap)(this)).GetDomain(inValue);
            return retVal.GetDomainResult;
        }
        
        /// <summary>
        /// Channel-level begin for the domain lookup. The caller owns the returned IAsyncResult and
        /// must end it through EndGetDomain.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginGetDomain(GetDomainRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetDomain(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds the same three-field request as the synchronous GetDomain before starting the
        /// call, so both styles put identical data on the wire.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetDomain(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, System.AsyncCallback callback, object asyncState) {
            GetDomainRequest inValue = new GetDomainRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            return ((ContentSoap)(this)).BeginGetDomain(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the channel call. The response wrapper it returns is only unwrapped by the
        /// public EndGetDomain.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetDomainResponse ContentSoap.EndGetDomain(System.IAsyncResult result) {
            return base.Channel.EndGetDomain(result);
        }
        
        /// <summary>
        /// Returns just the domain string, matching the synchronous method's result type.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndGetDomain(System.IAsyncResult result) {
            GetDomainResponse retVal = ((ContentSoap)(this)).EndGetDomain(result);
            return retVal.GetDomainResult;
        }
        
        /// <summary>
        /// Rebuilds typed arguments from the InvokeAsync array. The positions mirror
        /// GetDomainAsync: header first, request info second and the boxed long content id last.
        /// </summary>
        private System.IAsyncResult OnBeginGetDomain(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            return this.BeginGetDomain(AuthenticationHeader, RequestInfoParameters, ContentID, callback, asyncState);
        }
        
        /// <summary>
        /// One-element result array. GetDomainCompletedEventArgs receives it as Results.
        /// </summary>
        private object[] OnEndGetDomain(System.IAsyncResult result) {
            string retVal = this.EndGetDomain(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback for GetDomainAsync. It forwards the error, cancellation flag and
        /// userState unchanged, so a failed call still raises the event, with Error set rather than
        /// a result.
        /// </summary>
        private void OnGetDomainCompleted(object state) {
            if ((this.GetDomainCompleted != null)) {
                ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetDomainCompleted(this, new GetDomainCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState to the full overload below.
        /// </summary>
        public void GetDomainAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID) {
            this.GetDomainAsync(AuthenticationHeader, RequestInfoParameters, ContentID, null);
        }
        
        /// <summary>
        /// Creates its three delegates on the first call and reuses them afterwards, the same way
        /// as the other Async methods.
        /// </summary>
        public void GetDomainAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, object userState) {
            if ((this.onBeginGetDomainDelegate == null)) {
                this.onBeginGetDomainDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginGetDomain);
            }
            if ((this.onEndGetDomainDelegate == null)) {
                this.onEndGetDomainDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndGetDomain);
            }
            if ((this.onGetDomainCompletedDelegate == null)) {
                this.onGetDomainCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetDomainCompleted);
            }
            // Slot order is header, request info, content id, which is the order OnBeginGetDomain
            // unpacks.
            this.InvokeAsync(this.onBeginGetDomainDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID}, this.onEndGetDomainDelegate, this.onGetDomainCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards the move request to the channel. The response wrapper carries a ContentData
        /// rather than a scalar.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        MoveContentToFolderResponse ContentSoap.MoveContentToFolder(MoveContentToFolderRequest request) {
            return base.Channel.MoveContentToFolder(request);
        }
        
        /// <summary>
        /// Synchronous move. Unlike the other operations here, ContentID is a string, and
        /// ContentLanguage is also a string while FolderID stays a long. All three are copied into
        /// the request, and the ContentData from the response is returned.
        /// </summary>
        public ContentData MoveContentToFolder(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, string ContentID, string ContentLanguage, long FolderID) {
            MoveContentToFolderRequest inValue = new MoveContentToFolderRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderID = FolderID;
            // The ContentData returned here is whatever object the response deserialized into
            // MoveContentToFolderResult.
            MoveContentToFolderResponse retVal = ((ContentSoap)(this)).MoveContentToFolder(inValue);
            return retVal.MoveContentToFolderResult;
        }
        
        /// <summary>
        /// Starts the move on the channel. The IAsyncResult must be completed through
        /// EndMoveContentToFolder.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginMoveContentToFolder(MoveContentToFolderRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginMoveContentToFolder(request, callback, asyncState);
        }
        
        /// <summary>
        /// Takes five call arguments plus callback and state, and fills the request fields in the
        /// same order as the synchronous move.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginMoveContentToFolder(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, string ContentID, string ContentLanguage, long FolderID, System.AsyncCallback callback, object asyncState) {
            MoveContentToFolderRequest inValue = new MoveContentToFolderRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderID = FolderID;
            return ((ContentSoap)(this)).BeginMoveContentToFolder(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the channel call and yields the raw move response.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        MoveContentToFolderResponse ContentSoap.EndMoveContentToFolder(System.IAsyncResult result) {
            return base.Channel.EndMoveContentToFolder(result);
        }
        
        /// <summary>
        /// Unwraps the moved item's ContentData so Begin/End callers get the same type as the
        /// synchronous method.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndMoveContentToFolder(System.IAsyncResult result) {
            MoveContentToFolderResponse retVal = ((ContentSoap)(this)).EndMoveContentToFolder(result);
            return retVal.MoveContentToFolderResult;
        }
        
        /// <summary>
        /// Unpacks five slots. For inValues {header, info, "17", lang, 5L}, ContentID becomes "17"
        /// and FolderID 5. A null in a string slot casts without error, but a null in slot 4
        /// throws, because unboxing null to long fails.
        /// </summary>
        private System.IAsyncResult OnBeginMoveContentToFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            string ContentID = ((string)(inValues[2]));
            string ContentLanguage = ((string)(inValues[3]));
            long FolderID = ((long)(inValues[4]));
            return this.BeginMoveContentToFolder(AuthenticationHeader, RequestInfoParameters, ContentID, ContentLanguage, FolderID, callback, asyncState);
        }
        
        /// <summary>
        /// Places the ContentData result in a one-element array for the completion arguments.
        /// </summary>
        private object[] OnEndMoveContentToFolder(System.IAsyncResult result) {
            ContentData retVal = this.EndMoveContentToFolder(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback for MoveContentToFolderAsync. It raises the event only when a
        /// handler is attached, passing the error, cancellation flag and userState through.
        /// </summary>
        private void OnMoveContentToFolderCompleted(object state) {
            if ((this.MoveContentToFolderCompleted != null)) {
                ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.MoveContentToFolderCompleted(this, new MoveContentToFolderCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState to the full overload below.
        /// </summary>
        public void MoveContentToFolderAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, string ContentID, string ContentLanguage, long FolderID) {
            this.MoveContentToFolderAsync(AuthenticationHeader, RequestInfoParameters, ContentID, ContentLanguage, FolderID, null);
        }
        
        /// <summary>
        /// Event-based move. The delegate fields are filled lazily and reused on later calls.
        /// </summary>
        public void MoveContentToFolderAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, string ContentID, string ContentLanguage, long FolderID, object userState) {
            if ((this.onBeginMoveContentToFolderDelegate == null)) {
                this.onBeginMoveContentToFolderDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginMoveContentToFolder);
            }
            if ((this.onEndMoveContentToFolderDelegate == null)) {
                this.onEndMoveContentToFolderDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndMoveContentToFolder);
            }
            if ((this.onMoveContentToFolderCompletedDelegate == null)) {
                this.onMoveContentToFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnMoveContentToFolderCompleted);
            }
            // Five-slot order: header, request info, string content id, string language, boxed
            // long folder id. OnBeginMoveContentToFolder relies on these exact positions and
            // types.
            this.InvokeAsync(this.onBeginMoveContentToFolderDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID,
                        ContentLanguage,
                        FolderID}, this.onEndMoveContentToFolderDelegate, this.onMoveContentToFolderCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends the publish request over the channel and returns the wrapper holding the bool
        /// result.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        PublishContentResponse ContentSoap.PublishContent(PublishContentRequest request) {
            return base.Channel.PublishContent(request);
        }
        
        /// <summary>
        /// Blocking publish. All eight arguments, including the string DontCreateTask and the
        /// optional-looking TaskTitle, are copied into the request unchanged, and the method
        /// returns the service's bool result.
        /// </summary>
        public bool PublishContent(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long FolderID, int ContentLanguage, string DontCreateTask, long UserID, string TaskTitle) {
            PublishContentRequest inValue = new PublishContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            inValue.ContentLanguage = ContentLanguage;
            inValue.DontCreateTask = DontCreateTask;
            inValue.UserID = UserID;
            inValue.TaskTitle = TaskTitle;
            // The interface cast reaches the explicit request-taking PublishContent. The bool
            // result is the only part of the response passed back.
            PublishContentResponse retVal = ((ContentSoap)(this)).PublishContent(inValue);
            return retVal.PublishContentResult;
        }
        
        /// <summary>
        /// Starts the publish call on the channel. The caller must finish it with EndPublishContent
        /// on this client.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginPublishContent(PublishContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginPublishContent(request, callback, asyncState);
        }

        /// <summary>
        /// Fills the request in the same field order as the synchronous publish, then starts the
        /// call with the given callback and state.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginPublishContent(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long FolderID, int ContentLanguage, string DontCreateTask, long UserID, string TaskTitle, System.AsyncCallback callback, object asyncState) {
            PublishContentRequest inValue = new PublishContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            inValue.ContentLanguage = ContentLanguage;
            inValue.DontCreateTask = DontCreateTask;
            inValue.UserID = UserID;
            inValue.TaskTitle = TaskTitle;
            return ((ContentSoap)(this)).BeginPublishContent(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the channel call and returns the publish response wrapper.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        PublishContentResponse ContentSoap.EndPublishContent(System.IAsyncResult result) {
            return base.Channel.EndPublishContent(result);
        }
        
        /// <summary>
        /// Returns only the bool carried by the response, matching the synchronous publish.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndPublishContent(System.IAsyncResult result) {
            PublishContentResponse retVal = ((ContentSoap)(this)).EndPublishContent(result);
            return retVal.PublishContentResult;
        }
        
        /// <summary>
        /// Unpacks eight slots with exact types: longs at 2, 3 and 6, an int at 4, and strings at 5
        /// and 7. If slot 4 held a boxed long instead of an int, the cast would throw
        /// InvalidCastException even when the value fits in an int.
        /// </summary>
        private System.IAsyncResult OnBeginPublishContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            long FolderID = ((long)(inValues[3]));
            int ContentLanguage = ((int)(inValues[4]));
            string DontCreateTask = ((string)(inValues[5]));
            long UserID = ((long)(inValues[6]));
            string TaskTitle = ((string)(inValues[7]));
            return this.BeginPublishContent(AuthenticationHeader, RequestInfoParameters, ContentID, FolderID, ContentLanguage, DontCreateTask, UserID, TaskTitle, callback, asyncState);
        }
        
        /// <summary>
        /// The bool result is boxed into a one-element array for PublishContentCompletedEventArgs.
        /// </summary>
        private object[] OnEndPublishContent(System.IAsyncResult result) {
            bool retVal = this.EndPublishContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback for PublishContentAsync. It copies the results, error, cancellation
        /// flag and userState into the publish-specific event arguments.
        /// </summary>
        private void OnPublishContentCompleted(object state) {
            if ((this.PublishContentCompleted != null)) {
                ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.PublishContentCompleted(this, new PublishContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState to the nine-argument overload.
        /// </summary>
        public void PublishContentAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long FolderID, int ContentLanguage, string DontCreateTask, long UserID, string TaskTitle) {
            this.PublishContentAsync(AuthenticationHeader, RequestInfoParameters, ContentID, FolderID, ContentLanguage, DontCreateTask, UserID, TaskTitle, null);
        }
        
        /// <summary>
        /// Event-based publish. It caches the begin, end and completion delegates the first time
        /// and reuses them on later calls.
        /// </summary>
        public void PublishContentAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long FolderID, int ContentLanguage, string DontCreateTask, long UserID, string TaskTitle, object userState) {
            if ((this.onBeginPublishContentDelegate == null)) {
                this.onBeginPublishContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginPublishContent);
            }
            if ((this.onEndPublishContentDelegate == null)) {
                this.onEndPublishContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndPublishContent);
            }
            if ((this.onPublishContentCompletedDelegate == null)) {
                this.onPublishContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnPublishContentCompleted);
            }
            // Eight-slot order, which OnBeginPublishContent reads by index: header, info, content
            // id, folder id, int language, DontCreateTask, user id, task title.
            this.InvokeAsync(this.onBeginPublishContentDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID,
                        FolderID,
                        ContentLanguage,
                        DontCreateTask,
                        UserID,
                        TaskTitle}, this.onEndPublishContentDelegate, this.onPublishContentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards the rename request to the channel. The response carries the renamed item as
        /// ContentData.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RenameContentResponse ContentSoap.RenameContent(RenameContentRequest request) {
            return base.Channel.RenameContent(request);
        }
        
        /// <summary>
        /// Synchronous rename. It sends the content id and new title and returns the ContentData
        /// from the response.
        /// </summary>
        public ContentData RenameContent(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, string Title) {
            RenameContentRequest inValue = new RenameContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.Title = Title;
            // The rename goes through the explicit interface method, the same route every
            // synchronous call in this class takes.
            RenameContentResponse retVal = ((ContentSoap)(this)).RenameContent(inValue);
            return retVal.RenameContentResult;
        }
        
        /// <summary>
        /// Starts the rename on the channel. The IAsyncResult must be handed to EndRenameContent.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginRenameContent(RenameContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRenameContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Packs content id and title into the request just as the synchronous rename does, then
        /// begins the call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRenameContent(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, string Title, System.AsyncCallback callback, object asyncState) {
            RenameContentRequest inValue = new RenameContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.Title = Title;
            return ((ContentSoap)(this)).BeginRenameContent(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the channel call for the rename and returns the response wrapper.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RenameContentResponse ContentSoap.EndRenameContent(System.IAsyncResult result) {
            return base.Channel.EndRenameContent(result);
        }
        
        /// <summary>
        /// Unwraps the renamed ContentData for Begin/End callers.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndRenameContent(System.IAsyncResult result) {
            RenameContentResponse retVal = ((ContentSoap)(this)).EndRenameContent(result);
            return retVal.RenameContentResult;
        }
        
        /// <summary>
        /// Unpacks four slots: a boxed long content id at 2 and the title string at 3. A null title
        /// passes through the string cast unchanged.
        /// </summary>
        private System.IAsyncResult OnBeginRenameContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            string Title = ((string)(inValues[3]));
            return this.BeginRenameContent(AuthenticationHeader, RequestInfoParameters, ContentID, Title, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the ContentData result in a one-element array.
        /// </summary>
        private object[] OnEndRenameContent(System.IAsyncResult result) {
            ContentData retVal = this.EndRenameContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback for RenameContentAsync. It builds RenameContentCompletedEventArgs
        /// only when a handler is attached.
        /// </summary>
        private void OnRenameContentCompleted(object state) {
            if ((this.RenameContentCompleted != null)) {
                ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.RenameContentCompleted(this, new RenameContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState to the five-argument overload.
        /// </summary>
        public void RenameContentAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, string Title) {
            this.RenameContentAsync(AuthenticationHeader, RequestInfoParameters, ContentID, Title, null);
        }
        
        /// <summary>
        /// Event-based rename, using the same lazy delegate setup as the other Async methods.
        /// </summary>
        public void RenameContentAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, string Title, object userState) {
            if ((this.onBeginRenameContentDelegate == null)) {
                this.onBeginRenameContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginRenameContent);
            }
            if ((this.onEndRenameContentDelegate == null)) {
                this.onEndRenameContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndRenameContent);
            }
            if ((this.onRenameContentCompletedDelegate == null)) {
                this.onRenameContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRenameContentCompleted);
            }
            // Slot order is header, request info, content id, title, matching the indexes read in
            // OnBeginRenameContent.
            this.InvokeAsync(this.onBeginRenameContentDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID,
                        Title}, this.onEndRenameContentDelegate, this.onRenameContentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards the delete submission to the channel. The response holds a bool result.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SubmitForDeleteResponse ContentSoap.SubmitForDelete(SubmitForDeleteRequest request) {
            return base.Channel.SubmitForDelete(request);
        }
        
        /// <summary>
        /// Synchronous delete submission for a content id and folder id. It returns the service's
        /// bool answer.
        /// </summary>
        public bool SubmitForDelete(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long FolderID) {
            SubmitForDeleteRequest inValue = new SubmitForDeleteRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            SubmitForDeleteResponse retVal = ((ContentSoap)(this)).SubmitForDelete(inValue);
            return retVal.SubmitForDeleteResult;
        }
        
        /// <summary>
        /// Starts the delete submission on the channel. The caller ends it with EndSubmitForDelete.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginSubmitForDelete(SubmitForDeleteRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSubmitForDelete(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds the two-id request exactly as the synchronous method does before beginning the
        /// call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSubmitForDelete(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long FolderID, System.AsyncCallback callback, object asyncState) {
            SubmitForDeleteRequest inValue = new SubmitForDeleteRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            return ((ContentSoap)(this)).BeginSubmitForDelete(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the channel call and yields the delete-submission response wrapper.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SubmitForDeleteResponse ContentSoap.EndSubmitForDelete(System.IAsyncResult result) {
            return base.Channel.EndSubmitForDelete(result);
        }
        
        /// <summary>
        /// Returns only the bool result, matching the synchronous method.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndSubmitForDelete(System.IAsyncResult result) {
            SubmitForDeleteResponse retVal = ((ContentSoap)(this)).EndSubmitForDelete(result);
            return retVal.SubmitForDeleteResult;
        }
        
        /// <summary>
        /// Unpacks two boxed longs from slots 2 and 3. Their order matters, because swapping
        /// content id and folder id would still cast cleanly but send the wrong values.
        /// </summary>
        private System.IAsyncResult OnBeginSubmitForDelete(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            long FolderID = ((long)(inValues[3]));
            return this.BeginSubmitForDelete(AuthenticationHeader, RequestInfoParameters, ContentID, FolderID, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the bool result into a one-element array for SubmitForDeleteCompletedEventArgs.
        /// </summary>
        private object[] OnEndSubmitForDelete(System.IAsyncResult result) {
            bool retVal = this.EndSubmitForDelete(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback for SubmitForDeleteAsync. It passes the error, cancellation flag and
        /// userState through to subscribers.
        /// </summary>
        private void OnSubmitForDeleteCompleted(object state) {
            if ((this.SubmitForDeleteCompleted != null)) {
                ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.SubmitForDeleteCompleted(this, new SubmitForDeleteCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState to the full overload below.
        /// </summary>
        public void SubmitForDeleteAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long FolderID) {
            this.SubmitForDeleteAsync(AuthenticationHeader, RequestInfoParameters, ContentID, FolderID, null);
        }
        
        /// <summary>
        /// Event-based delete submission. Its three delegates are built once per client and reused
        /// on later calls.
        /// </summary>
        public void SubmitForDeleteAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long FolderID, object userState) {
            if ((this.onBeginSubmitForDeleteDelegate == null)) {
                this.onBeginSubmitForDeleteDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginSubmitForDelete);
            }
            if ((this.onEndSubmitForDeleteDelegate == null)) {
                this.onEndSubmitForDeleteDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndSubmitForDelete);
            }
            if ((this.onSubmitForDeleteCompletedDelegate == null)) {
                this.onSubmitForDeleteCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSubmitForDeleteCompleted);
            }
            // Both ids are boxed as longs in slots 2 and 3. OnBeginSubmitForDelete reads them back
            // in that order, content id first.
            this.InvokeAsync(this.onBeginSubmitForDeleteDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID,
                        FolderID}, this.onEndSubmitForDeleteDelegate, this.onSubmitForDeleteCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards the undo-checkout request to the channel. The response carries a bool result.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        UndoCheckoutResponse ContentSoap.UndoCheckout(UndoCheckoutRequest request) {
            return base.Channel.UndoCheckout(request);
        }
        
        /// <summary>
        /// Blocking undo of a checkout for one content id. It returns the bool from
        /// UndoCheckoutResult.
        /// </summary>
        public bool UndoCheckout(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID) {
            UndoCheckoutRequest inValue = new UndoCheckoutRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            UndoCheckoutResponse retVal = ((ContentSoap)(this)).UndoCheckout(inValue);
            return retVal.UndoCheckoutResult;
        }
        
        /// <summary>
        /// Starts the undo-checkout call on the channel. The returned IAsyncResult identifies the
        /// call when it is completed.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginUndoCheckout(UndoCheckoutRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginUndoCheckout(request, callback, asyncState);
        }
        
        /// <summary>
        /// Packs the single content id with the header and request info, the same way the
        /// synchronous UndoCheckout does, before beginning the call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginUndoCheckout(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, System.AsyncCallback callback, object asyncState) {
            UndoCheckoutRequest inValue = new UndoCheckoutRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            return ((ContentSoap)(this)).BeginUndoCheckout(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the undo-checkout call on the channel and returns the raw response wrapper,
        /// whose UndoCheckoutResult holds the bool.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        UndoCheckoutResponse ContentSoap.EndUndoCheckout(System.IAsyncResult result) {
            return base.Channel.EndUndoCheckout(result);
        }
    }
}
