/*
 * Calls a content service over WCF: undoing a check-out, publishing content, listing child, forum
 * and favourite content, starting an upload login, removing a task and listing languages.
 * Operations are offered in up to three forms: a blocking call, a Begin/End pair, and an
 * event-based Async method. Blocking calls and Begin/End pairs pack their string arguments into a
 * request object and return one field of the response. The explicit interface members are the only
 * ones here that touch base.Channel, and every public wrapper reaches them by casting this to
 * ContentServiceHttpPost. On the event path, ClientBase.InvokeAsync passes the Async method's
 * object array to an OnBegin method, which unpacks it by index. An OnEnd method then wraps the
 * result in a one-element array, and an OnCompleted method raises the operation's completed event.
 */
namespace Jallavik.Sync.Communication.ContentServiceReference {
    
    public partial class ContentServiceHttpPostClient : System.ServiceModel.ClientBase<ContentServiceHttpPost>, ContentServiceHttpPost {
        
        /// <summary>
        /// Starts an undo of a check-out without blocking. The two strings go into a new
        /// UndoCheckOutRequest1. The cast to ContentServiceHttpPost selects the interface overload
        /// that takes the request object, since this public overload takes strings. The returned
        /// IAsyncResult must later go to EndUndoCheckOut on this same client instance.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginUndoCheckOut(string Id, string language, System.AsyncCallback callback, object asyncState) {
            UndoCheckOutRequest1 inValue = new UndoCheckOutRequest1();
            inValue.Id = Id;
            inValue.language = language;
            return ((ContentServiceHttpPost)(this)).BeginUndoCheckOut(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the channel call and returns the whole response message. It must be an
        /// explicit interface member because the public EndUndoCheckOut below has the same
        /// IAsyncResult parameter and differs only in return type, which C# cannot overload on.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        UndoCheckOutResponse1 ContentServiceHttpPost.EndUndoCheckOut(System.IAsyncResult result) {
            return base.Channel.EndUndoCheckOut(result);
        }
        
        /// <summary>
        /// Public end half: finishes the call through the explicit member above and reduces the
        /// response to its boolean field. Nothing here catches exceptions, so whatever the channel
        /// throws when ending the call reaches the caller.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndUndoCheckOut(System.IAsyncResult result) {
            UndoCheckOutResponse1 retVal = ((ContentServiceHttpPost)(this)).EndUndoCheckOut(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Begin adapter handed to InvokeAsync. The indices must match the order UndoCheckOutAsync
        /// uses when building the array: Id at 0, language at 1. Both are strings, so swapping them
        /// would still compile and would send the language as the Id.
        /// </summary>
        private System.IAsyncResult OnBeginUndoCheckOut(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginUndoCheckOut(Id, language, callback, asyncState);
        }
        
        /// <summary>
        /// End adapter for InvokeAsync: the bool result is boxed into a one-element array, which
        /// ClientBase later hands to OnUndoCheckOutCompleted as e.Results; a reply of true becomes
        /// { true }.
        /// </summary>
        private object[] OnEndUndoCheckOut(System.IAsyncResult result) {
            bool retVal = this.EndUndoCheckOut(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback posted by InvokeAsync. The state object carries the result array,
        /// any error, the cancelled flag and the caller's userState, and all four are copied into
        /// UndoCheckOutCompletedEventArgs2. The cast only happens when a handler is attached; with
        /// no subscriber, the result and any error are dropped without notice.
        /// </summary>
        private void OnUndoCheckOutCompleted(object state) {
            if ((this.UndoCheckOutCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.UndoCheckOutCompleted(this, new UndoCheckOutCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload without a user state; it forwards null, so handlers of UndoCheckOutCompleted
        /// see a null UserState for calls made this way.
        /// </summary>
        public void UndoCheckOutAsync(string Id, string language) {
            this.UndoCheckOutAsync(Id, language, null);
        }
        
        /// <summary>
        /// Starts the operation and returns at once; the outcome arrives only through
        /// UndoCheckOutCompleted. The begin, end and completion delegates are created on the first
        /// call and kept in instance fields, so later calls on this client reuse the same delegate
        /// objects.
        /// </summary>
        public void UndoCheckOutAsync(string Id, string language, object userState) {
            if ((this.onBeginUndoCheckOutDelegate == null)) {
                this.onBeginUndoCheckOutDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginUndoCheckOut);
            }
            if ((this.onEndUndoCheckOutDelegate == null)) {
                this.onEndUndoCheckOutDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndUndoCheckOut);
            }
            if ((this.onUndoCheckOutCompletedDelegate == null)) {
                this.onUndoCheckOutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnUndoCheckOutCompleted);
            }
            // The object array is the hand-off to OnBeginUndoCheckOut, so its element order is
            // fixed by the indices read there. userState travels untouched to the completed event,
            // which lets a caller tell apart several calls in flight at once.
            base.InvokeAsync(this.onBeginUndoCheckOutDelegate, new object[] {
                        Id,
                        language}, this.onEndUndoCheckOutDelegate, this.onUndoCheckOutCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Synchronous channel call returning the full response message. It is explicit so that the
        /// public PublishContent can keep a string-parameter signature that returns just a bool.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        PublishContentResponse1 ContentServiceHttpPost.PublishContent(PublishContentRequest1 request) {
            return base.Channel.PublishContent(request);
        }
        
        /// <summary>
        /// Blocking publish: the three strings are copied into a PublishContentRequest1 and the
        /// call goes through the explicit interface member. Only the response's boolean is
        /// returned, and channel exceptions are not caught here.
        /// </summary>
        public bool PublishContent(string Id, string FolderId, string language) {
            PublishContentRequest1 inValue = new PublishContentRequest1();
            inValue.Id = Id;
            inValue.FolderId = FolderId;
            inValue.language = language;
            PublishContentResponse1 retVal = ((ContentServiceHttpPost)(this)).PublishContent(inValue);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Explicit begin over the request object; the public string overload below builds the
        /// request and feeds it in here.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginPublishContent(PublishContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginPublishContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Non-blocking publish: builds the same request as PublishContent with Id, FolderId and
        /// language and starts it. The IAsyncResult must be given to EndPublishContent to get the
        /// outcome.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginPublishContent(string Id, string FolderId, string language, System.AsyncCallback callback, object asyncState) {
            PublishContentRequest1 inValue = new PublishContentRequest1();
            inValue.Id = Id;
            inValue.FolderId = FolderId;
            inValue.language = language;
            return ((ContentServiceHttpPost)(this)).BeginPublishContent(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the raw PublishContentResponse1. It is explicit because the public
        /// EndPublishContent shares its parameter list and differs only in return type.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        PublishContentResponse1 ContentServiceHttpPost.EndPublishContent(System.IAsyncResult result) {
            return base.Channel.EndPublishContent(result);
        }
        
        /// <summary>
        /// Ends the publish call and reduces the response to its boolean field, the same value the
        /// blocking PublishContent returns.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndPublishContent(System.IAsyncResult result) {
            PublishContentResponse1 retVal = ((ContentServiceHttpPost)(this)).EndPublishContent(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Unpacks the array built in PublishContentAsync: Id at 0, FolderId at 1, language at 2.
        /// All three are strings, so a reordering on either side compiles and only shows up in what
        /// the service receives.
        /// </summary>
        private System.IAsyncResult OnBeginPublishContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string FolderId = ((string)(inValues[1]));
            string language = ((string)(inValues[2]));
            return this.BeginPublishContent(Id, FolderId, language, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the publish result in a one-element array, which becomes e.Results for
        /// OnPublishContentCompleted.
        /// </summary>
        private object[] OnEndPublishContent(System.IAsyncResult result) {
            bool retVal = this.EndPublishContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Converts the ClientBase completion state into PublishContentCompletedEventArgs2 and
        /// raises PublishContentCompleted. When nothing is subscribed, the result and any error are
        /// discarded.
        /// </summary>
        private void OnPublishContentCompleted(object state) {
            if ((this.PublishContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.PublishContentCompleted(this, new PublishContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that passes a null userState to the full overload.
        /// </summary>
        public void PublishContentAsync(string Id, string FolderId, string language) {
            this.PublishContentAsync(Id, FolderId, language, null);
        }
        
        /// <summary>
        /// Creates the begin, end and completion delegates for publishing on first use and caches
        /// them, then hands them to InvokeAsync. The method returns before the service replies.
        /// </summary>
        public void PublishContentAsync(string Id, string FolderId, string language, object userState) {
            if ((this.onBeginPublishContentDelegate == null)) {
                this.onBeginPublishContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginPublishContent);
            }
            if ((this.onEndPublishContentDelegate == null)) {
                this.onEndPublishContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndPublishContent);
            }
            if ((this.onPublishContentCompletedDelegate == null)) {
                this.onPublishContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnPublishContentCompleted);
            }
            // The order Id, FolderId, language must stay in step with the indices read in
            // OnBeginPublishContent.
            base.InvokeAsync(this.onBeginPublishContentDelegate, new object[] {
                        Id,
                        FolderId,
                        language}, this.onEndPublishContentDelegate, this.onPublishContentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Synchronous child-content call over the channel. It returns the response message, whose
        /// array field the public overload unwraps.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildContentResponse1 ContentServiceHttpPost.GetChildContent(GetChildContentRequest1 request) {
            return base.Channel.GetChildContent(request);
        }
        
        /// <summary>
        /// Blocking query for a folder's child content. The four strings, currentPage included, are
        /// passed on as text with no parsing or checks here. The ChildContentReturn array is
        /// returned as the response holds it, with no null check.
        /// </summary>
        public ChildContentReturn[] GetChildContent(string folderId, string language, string summary, string currentPage) {
            GetChildContentRequest1 inValue = new GetChildContentRequest1();
            inValue.folderId = folderId;
            inValue.language = language;
            inValue.summary = summary;
            inValue.currentPage = currentPage;
            GetChildContentResponse1 retVal = ((ContentServiceHttpPost)(this)).GetChildContent(inValue);
            return retVal.ArrayOfChildContentReturn;
        }
        
        /// <summary>
        /// Explicit begin for the child-content request object; reached from the public string
        /// overload below.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginGetChildContent(GetChildContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetChildContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts a child-content query with the same four fields as GetChildContent; finish it
        /// with EndGetChildContent on the same client.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetChildContent(string folderId, string language, string summary, string currentPage, System.AsyncCallback callback, object asyncState) {
            GetChildContentRequest1 inValue = new GetChildContentRequest1();
            inValue.folderId = folderId;
            inValue.language = language;
            inValue.summary = summary;
            inValue.currentPage = currentPage;
            return ((ContentServiceHttpPost)(this)).BeginGetChildContent(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Explicit end that returns the whole response. It is kept apart from the public end
        /// because only the return type differs.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildContentResponse1 ContentServiceHttpPost.EndGetChildContent(System.IAsyncResult result) {
            return base.Channel.EndGetChildContent(result);
        }
        
        /// <summary>
        /// Finishes the query and returns the ChildContentReturn array field of the response;
        /// exceptions from ending the channel call pass straight through.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ChildContentReturn[] EndGetChildContent(System.IAsyncResult result) {
            GetChildContentResponse1 retVal = ((ContentServiceHttpPost)(this)).EndGetChildContent(result);
            return retVal.ArrayOfChildContentReturn;
        }
        
        /// <summary>
        /// Four-slot unpacking matching GetChildContentAsync: folderId 0, language 1, summary 2,
        /// currentPage 3.
        /// </summary>
        private System.IAsyncResult OnBeginGetChildContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            string summary = ((string)(inValues[2]));
            string currentPage = ((string)(inValues[3]));
            return this.BeginGetChildContent(folderId, language, summary, currentPage, callback, asyncState);
        }
        
        /// <summary>
        /// The whole array result takes a single slot, so e.Results for this operation has length 1
        /// with the ChildContentReturn array at index 0.
        /// </summary>
        private object[] OnEndGetChildContent(System.IAsyncResult result) {
            ChildContentReturn[] retVal = this.EndGetChildContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetChildContentCompleted with the result, error, cancelled flag and userState
        /// taken from the ClientBase state. It does nothing when no handler is attached.
        /// </summary>
        private void OnGetChildContentCompleted(object state) {
            if ((this.GetChildContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetChildContentCompleted(this, new GetChildContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that forwards a null userState.
        /// </summary>
        public void GetChildContentAsync(string folderId, string language, string summary, string currentPage) {
            this.GetChildContentAsync(folderId, language, summary, currentPage, null);
        }
        
        /// <summary>
        /// Event-based child-content query. Its three delegates are built once per client instance
        /// and reused by every later call.
        /// </summary>
        public void GetChildContentAsync(string folderId, string language, string summary, string currentPage, object userState) {
            if ((this.onBeginGetChildContentDelegate == null)) {
                this.onBeginGetChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginGetChildContent);
            }
            if ((this.onEndGetChildContentDelegate == null)) {
                this.onEndGetChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndGetChildContent);
            }
            if ((this.onGetChildContentCompletedDelegate == null)) {
                this.onGetChildContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetChildContentCompleted);
            }
            // Argument order folderId, language, summary, currentPage must match the indices in
            // OnBeginGetChildContent.
            base.InvokeAsync(this.onBeginGetChildContentDelegate, new object[] {
                        folderId,
                        language,
                        summary,
                        currentPage}, this.onEndGetChildContentDelegate, this.onGetChildContentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Synchronous upload-login call over the channel, returning the full response message.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLoginForUploadResponse1 ContentServiceHttpPost.DoLoginForUpload(DoLoginForUploadRequest1 request) {
            return base.Channel.DoLoginForUpload(request);
        }
        
        /// <summary>
        /// Blocking call that sends fileName, folderId and language. Unlike the publish and remove
        /// calls, it returns the LoginUpload object from the response rather than a bool.
        /// </summary>
        public LoginUpload DoLoginForUpload(string fileName, string folderId, string language) {
            DoLoginForUploadRequest1 inValue = new DoLoginForUploadRequest1();
            inValue.fileName = fileName;
            inValue.folderId = folderId;
            inValue.language = language;
            DoLoginForUploadResponse1 retVal = ((ContentServiceHttpPost)(this)).DoLoginForUpload(inValue);
            return retVal.LoginUpload;
        }
        
        /// <summary>
        /// Explicit begin over the upload-login request object.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginDoLoginForUpload(DoLoginForUploadRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDoLoginForUpload(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the upload-login call asynchronously with the same three fields as
        /// DoLoginForUpload; pair it with EndDoLoginForUpload.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDoLoginForUpload(string fileName, string folderId, string language, System.AsyncCallback callback, object asyncState) {
            DoLoginForUploadRequest1 inValue = new DoLoginForUploadRequest1();
            inValue.fileName = fileName;
            inValue.folderId = folderId;
            inValue.language = language;
            return ((ContentServiceHttpPost)(this)).BeginDoLoginForUpload(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Explicit end returning the raw response; it cannot be public alongside
        /// EndDoLoginForUpload since only the return type differs.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLoginForUploadResponse1 ContentServiceHttpPost.EndDoLoginForUpload(System.IAsyncResult result) {
            return base.Channel.EndDoLoginForUpload(result);
        }
        
        /// <summary>
        /// Completes the call and returns the response's LoginUpload field.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public LoginUpload EndDoLoginForUpload(System.IAsyncResult result) {
            DoLoginForUploadResponse1 retVal = ((ContentServiceHttpPost)(this)).EndDoLoginForUpload(result);
            return retVal.LoginUpload;
        }
        
        /// <summary>
        /// Slot order fileName 0, folderId 1, language 2, matching the array DoLoginForUploadAsync
        /// builds.
        /// </summary>
        private System.IAsyncResult OnBeginDoLoginForUpload(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string fileName = ((string)(inValues[0]));
            string folderId = ((string)(inValues[1]));
            string language = ((string)(inValues[2]));
            return this.BeginDoLoginForUpload(fileName, folderId, language, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the LoginUpload object in a one-element array for the completion handler.
        /// </summary>
        private object[] OnEndDoLoginForUpload(System.IAsyncResult result) {
            LoginUpload retVal = this.EndDoLoginForUpload(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Builds DoLoginForUploadCompletedEventArgs2 from the ClientBase state and raises
        /// DoLoginForUploadCompleted. Without a subscriber, the outcome is dropped.
        /// </summary>
        private void OnDoLoginForUploadCompleted(object state) {
            if ((this.DoLoginForUploadCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.DoLoginForUploadCompleted(this, new DoLoginForUploadCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that forwards a null userState.
        /// </summary>
        public void DoLoginForUploadAsync(string fileName, string folderId, string language) {
            this.DoLoginForUploadAsync(fileName, folderId, language, null);
        }
        
        /// <summary>
        /// Lazily creates and caches the three upload-login delegates, then starts the call and
        /// returns without waiting.
        /// </summary>
        public void DoLoginForUploadAsync(string fileName, string folderId, string language, object userState) {
            if ((this.onBeginDoLoginForUploadDelegate == null)) {
                this.onBeginDoLoginForUploadDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginDoLoginForUpload);
            }
            if ((this.onEndDoLoginForUploadDelegate == null)) {
                this.onEndDoLoginForUploadDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndDoLoginForUpload);
            }
            if ((this.onDoLoginForUploadCompletedDelegate == null)) {
                this.onDoLoginForUploadCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDoLoginForUploadCompleted);
            }
            // Order fileName, folderId, language is what OnBeginDoLoginForUpload reads by index.
            base.InvokeAsync(this.onBeginDoLoginForUploadDelegate, new object[] {
                        fileName,
                        folderId,
                        language}, this.onEndDoLoginForUploadDelegate, this.onDoLoginForUploadCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Synchronous forum child-content call over the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetForumChildContentResponse1 ContentServiceHttpPost.GetForumChildContent(GetForumChildContentRequest1 request) {
            return base.Channel.GetForumChildContent(request);
        }
        
        /// <summary>
        /// Blocking forum listing. It has the same shape as GetChildContent, but the third string
        /// is type instead of summary, and the result is the ForumContentReturn array from the
        /// response.
        /// </summary>
        public ForumContentReturn[] GetForumChildContent(string folderId, string language, string type, string currentPage) {
            GetForumChildContentRequest1 inValue = new GetForumChildContentRequest1();
            inValue.folderId = folderId;
            inValue.language = language;
            inValue.type = type;
            inValue.currentPage = currentPage;
            GetForumChildContentResponse1 retVal = ((ContentServiceHttpPost)(this)).GetForumChildContent(inValue);
            return retVal.ArrayOfForumContentReturn;
        }
        
        /// <summary>
        /// Explicit begin over the forum request object.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginGetForumChildContent(GetForumChildContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetForumChildContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts a forum listing with the same four fields as GetForumChildContent; finish it with
        /// EndGetForumChildContent.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetForumChildContent(string folderId, string language, string type, string currentPage, System.AsyncCallback callback, object asyncState) {
            GetForumChildContentRequest1 inValue = new GetForumChildContentRequest1();
            inValue.folderId = folderId;
            inValue.language = language;
            inValue.type = type;
            inValue.currentPage = currentPage;
            return ((ContentServiceHttpPost)(this)).BeginGetForumChildContent(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Explicit end returning the whole forum response message.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetForumChildContentResponse1 ContentServiceHttpPost.EndGetForumChildContent(System.IAsyncResult result) {
            return base.Channel.EndGetForumChildContent(result);
        }
        
        /// <summary>
        /// Finishes the forum call and returns the ForumContentReturn array field.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ForumContentReturn[] EndGetForumChildContent(System.IAsyncResult result) {
            GetForumChildContentResponse1 retVal = ((ContentServiceHttpPost)(this)).EndGetForumChildContent(result);
            return retVal.ArrayOfForumContentReturn;
        }
        
        /// <summary>
        /// Slots are folderId 0, language 1, type 2, currentPage 3; the third slot here is type,
        /// where the child-content adapter reads summary.
        /// </summary>
        private System.IAsyncResult OnBeginGetForumChildContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            string type = ((string)(inValues[2]));
            string currentPage = ((string)(inValues[3]));
            return this.BeginGetForumChildContent(folderId, language, type, currentPage, callback, asyncState);
        }
        
        /// <summary>
        /// Puts the forum array into the single slot of the results array.
        /// </summary>
        private object[] OnEndGetForumChildContent(System.IAsyncResult result) {
            ForumContentReturn[] retVal = this.EndGetForumChildContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetForumChildContentCompleted from the ClientBase completion state, or does
        /// nothing if no handler is attached.
        /// </summary>
        private void OnGetForumChildContentCompleted(object state) {
            if ((this.GetForumChildContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetForumChildContentCompleted(this, new GetForumChildContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that forwards a null userState.
        /// </summary>
        public void GetForumChildContentAsync(string folderId, string language, string type, string currentPage) {
            this.GetForumChildContentAsync(folderId, language, type, currentPage, null);
        }
        
        /// <summary>
        /// Event-based forum listing with lazily created, cached delegates; it returns before the
        /// reply arrives.
        /// </summary>
        public void GetForumChildContentAsync(string folderId, string language, string type, string currentPage, object userState) {
            if ((this.onBeginGetForumChildContentDelegate == null)) {
                this.onBeginGetForumChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginGetForumChildContent);
            }
            if ((this.onEndGetForumChildContentDelegate == null)) {
                this.onEndGetForumChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndGetForumChildContent);
            }
            if ((this.onGetForumChildContentCompletedDelegate == null)) {
                this.onGetForumChildContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetForumChildContentCompleted);
            }
            // Array order folderId, language, type, currentPage must match
            // OnBeginGetForumChildContent.
            base.InvokeAsync(this.onBeginGetForumChildContentDelegate, new object[] {
                        folderId,
                        language,
                        type,
                        currentPage}, this.onEndGetForumChildContentDelegate, this.onGetForumChildContentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Synchronous task-removal call over the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RemoveTaskResponse1 ContentServiceHttpPost.RemoveTask(RemoveTaskRequest1 request) {
            return base.Channel.RemoveTask(request);
        }
        
        /// <summary>
        /// Blocking task removal: only a taskId is sent, and the response's boolean is returned.
        /// </summary>
        public bool RemoveTask(string taskId) {
            RemoveTaskRequest1 inValue = new RemoveTaskRequest1();
            inValue.taskId = taskId;
            RemoveTaskResponse1 retVal = ((ContentServiceHttpPost)(this)).RemoveTask(inValue);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Explicit begin over the task-removal request object.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginRemoveTask(RemoveTaskRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRemoveTask(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts a task removal asynchronously; pair it with EndRemoveTask.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRemoveTask(string taskId, System.AsyncCallback callback, object asyncState) {
            RemoveTaskRequest1 inValue = new RemoveTaskRequest1();
            inValue.taskId = taskId;
            return ((ContentServiceHttpPost)(this)).BeginRemoveTask(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Explicit end returning the raw RemoveTaskResponse1.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RemoveTaskResponse1 ContentServiceHttpPost.EndRemoveTask(System.IAsyncResult result) {
            return base.Channel.EndRemoveTask(result);
        }
        
        /// <summary>
        /// Finishes the removal and returns the response's boolean field.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndRemoveTask(System.IAsyncResult result) {
            RemoveTaskResponse1 retVal = ((ContentServiceHttpPost)(this)).EndRemoveTask(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Single-slot unpacking: taskId is the only element of the array.
        /// </summary>
        private System.IAsyncResult OnBeginRemoveTask(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string taskId = ((string)(inValues[0]));
            return this.BeginRemoveTask(taskId, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the removal result into a one-element array for the completion handler.
        /// </summary>
        private object[] OnEndRemoveTask(System.IAsyncResult result) {
            bool retVal = this.EndRemoveTask(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises RemoveTaskCompleted from the ClientBase state; the result is dropped when nothing
        /// is subscribed.
        /// </summary>
        private void OnRemoveTaskCompleted(object state) {
            if ((this.RemoveTaskCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.RemoveTaskCompleted(this, new RemoveTaskCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that forwards a null userState.
        /// </summary>
        public void RemoveTaskAsync(string taskId) {
            this.RemoveTaskAsync(taskId, null);
        }
        
        /// <summary>
        /// Event-based task removal; the three delegates are created on first use and reused
        /// afterwards.
        /// </summary>
        public void RemoveTaskAsync(string taskId, object userState) {
            if ((this.onBeginRemoveTaskDelegate == null)) {
                this.onBeginRemoveTaskDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginRemoveTask);
            }
            if ((this.onEndRemoveTaskDelegate == null)) {
                this.onEndRemoveTaskDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndRemoveTask);
            }
            if ((this.onRemoveTaskCompletedDelegate == null)) {
                this.onRemoveTaskCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRemoveTaskCompleted);
            }
            // A one-element array carries taskId to OnBeginRemoveTask.
            base.InvokeAsync(this.onBeginRemoveTaskDelegate, new object[] {
                        taskId}, this.onEndRemoveTaskDelegate, this.onRemoveTaskCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Synchronous favourites call over the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFavoritesContentResponse1 ContentServiceHttpPost.GetFavoritesContent(GetFavoritesContentRequest1 request) {
            return base.Channel.GetFavoritesContent(request);
        }
        
        /// <summary>
        /// Blocking favourites lookup. contentList is sent as a single string, and the result
        /// reuses the ChildContentReturn array type of GetChildContent. Unlike that call, there is
        /// no currentPage argument.
        /// </summary>
        public ChildContentReturn[] GetFavoritesContent(string contentList, string language, string summary) {
            GetFavoritesContentRequest1 inValue = new GetFavoritesContentRequest1();
            inValue.contentList = contentList;
            inValue.language = language;
            inValue.summary = summary;
            GetFavoritesContentResponse1 retVal = ((ContentServiceHttpPost)(this)).GetFavoritesContent(inValue);
            return retVal.ArrayOfChildContentReturn;
        }
        
        /// <summary>
        /// Explicit begin over the favourites request object.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginGetFavoritesContent(GetFavoritesContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetFavoritesContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts a favourites lookup with the same three fields as GetFavoritesContent; finish it
        /// with EndGetFavoritesContent.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetFavoritesContent(string contentList, string language, string summary, System.AsyncCallback callback, object asyncState) {
            GetFavoritesContentRequest1 inValue = new GetFavoritesContentRequest1();
            inValue.contentList = contentList;
            inValue.language = language;
            inValue.summary = summary;
            return ((ContentServiceHttpPost)(this)).BeginGetFavoritesContent(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Explicit end returning the raw favourites response.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFavoritesContentResponse1 ContentServiceHttpPost.EndGetFavoritesContent(System.IAsyncResult result) {
            return base.Channel.EndGetFavoritesContent(result);
        }
        
        /// <summary>
        /// Finishes the lookup and returns the ChildContentReturn array field of the response.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ChildContentReturn[] EndGetFavoritesContent(System.IAsyncResult result) {
            GetFavoritesContentResponse1 retVal = ((ContentServiceHttpPost)(this)).EndGetFavoritesContent(result);
            return retVal.ArrayOfChildContentReturn;
        }
        
        /// <summary>
        /// Slots are contentList 0, language 1, summary 2, matching GetFavoritesContentAsync.
        /// </summary>
        private System.IAsyncResult OnBeginGetFavoritesContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string contentList = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            string summary = ((string)(inValues[2]));
            return this.BeginGetFavoritesContent(contentList, language, summary, callback, asyncState);
        }
        
        /// <summary>
        /// Puts the favourites array into the single slot of the results array.
        /// </summary>
        private object[] OnEndGetFavoritesContent(System.IAsyncResult result) {
            ChildContentReturn[] retVal = this.EndGetFavoritesContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetFavoritesContentCompleted from the ClientBase state when a handler is
        /// attached.
        /// </summary>
        private void OnGetFavoritesContentCompleted(object state) {
            if ((this.GetFavoritesContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetFavoritesContentCompleted(this, new GetFavoritesContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that forwards a null userState.
        /// </summary>
        public void GetFavoritesContentAsync(string contentList, string language, string summary) {
            this.GetFavoritesContentAsync(contentList, language, summary, null);
        }
        
        /// <summary>
        /// Event-based favourites lookup with lazily created, cached delegates.
        /// </summary>
        public void GetFavoritesContentAsync(string contentList, string language, string summary, object userState) {
            if ((this.onBeginGetFavoritesContentDelegate == null)) {
                this.onBeginGetFavoritesContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginGetFavoritesContent);
            }
            if ((this.onEndGetFavoritesContentDelegate == null)) {
                this.onEndGetFavoritesContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndGetFavoritesContent);
            }
            if ((this.onGetFavoritesContentCompletedDelegate == null)) {
                this.onGetFavoritesContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetFavoritesContentCompleted);
            }
            // Order contentList, language, summary must match OnBeginGetFavoritesContent.
            base.InvokeAsync(this.onBeginGetFavoritesContentDelegate, new object[] {
                        contentList,
                        language,
                        summary}, this.onEndGetFavoritesContentDelegate, this.onGetFavoritesContentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Synchronous language-list call over the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllLanguagesResponse1 ContentServiceHttpPost.GetAllLanguages(GetAllLanguagesRequest1 request) {
            return base.Channel.GetAllLanguages(request);
        }
        
        /// <summary>
        /// Takes no arguments, yet an empty GetAllLanguagesRequest1 is still built and sent,
        /// because the interface operation is declared over a request message.
        /// </summary>
        public LanguageData[] GetAllLanguages() {
            GetAllLanguagesRequest1 inValue = new GetAllLanguagesRequest1();
            GetAllLanguagesResponse1 retVal = ((ContentServiceHttpPost)(this)).GetAllLanguages(inValue);
            return retVal.ArrayOfLanguageData;
        }
        
        /// <summary>
        /// Explicit begin over the empty language request.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginGetAllLanguages(GetAllLanguagesRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAllLanguages(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the language listing asynchronously with a new empty request; pair it with
        /// EndGetAllLanguages.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAllLanguages(System.AsyncCallback callback, object asyncState) {
            GetAllLanguagesRequest1 inValue = new GetAllLanguagesRequest1();
            return ((ContentServiceHttpPost)(this)).BeginGetAllLanguages(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Explicit end returning the raw GetAllLanguagesResponse1.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllLanguagesResponse1 ContentServiceHttpPost.EndGetAllLanguages(System.IAsyncResult result) {
            return base.Channel.EndGetAllLanguages(result);
        }
        
        /// <summary>
        /// Finishes the call and returns the LanguageData array field of the response.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public LanguageData[] EndGetAllLanguages(System.IAsyncResult result) {
            GetAllLanguagesResponse1 retVal = ((ContentServiceHttpPost)(this)).EndGetAllLanguages(result);
            return retVal.ArrayOfLanguageData;
        }
        
        /// <summary>
        /// inValues is never read here, which is why GetAllLanguagesAsync can pass null instead of
        /// an array.
        /// </summary>
        private System.IAsyncResult OnBeginGetAllLanguages(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginGetAllLanguages(callback, asyncState);
        }
        
        /// <summary>
        /// Puts the LanguageData array into the single slot of the results array.
        /// </summary>
        private object[] OnEndGetAllLanguages(System.IAsyncResult result) {
            LanguageData[] retVal = this.EndGetAllLanguages(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetAllLanguagesCompleted from the ClientBase state; the outcome is dropped when
        /// nothing is subscribed.
        /// </summary>
        private void OnGetAllLanguagesCompleted(object state) {
            if ((this.GetAllLanguagesCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAllLanguagesCompleted(this, new GetAllLanguagesCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that forwards a null userState.
        /// </summary>
        public void GetAllLanguagesAsync() {
            this.GetAllLanguagesAsync(null);
        }
        
        /// <summary>
        /// Event-based language listing; the three delegates are created on the first call and kept
        /// for reuse.
        /// </summary>
        public void GetAllLanguagesAsync(object userState) {
            if ((this.onBeginGetAllLanguagesDelegate == null)) {
                this.onBeginGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginGetAllLanguages);
            }
            if ((this.onEndGetAllLanguagesDelegate == null)) {
                this.onEndGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndGetAllLanguages);
            }
            if ((this.onGetAllLanguagesCompletedDelegate == null)) {
                this.onGetAllLanguagesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAllLanguagesCompleted);
            }
            // null is passed as the argument array, which works only because
            // OnBeginGetAllLanguages never reads it. Adding a parameter to this operation would
            // need an array here and matching reads there.
            base.InvokeAsync(this.onBeginGetAllLanguagesDelegate, null, this.onEndGetAllLanguagesDelegate, this.onGetAllLanguagesCompletedDelegate, userState);
        }
    }
}
