/*
 * Wraps a WCF service contract in a client proxy that offers three calling styles for each content
 * operation: blocking calls, Begin/End pairs in the IAsyncResult pattern, and event-based XAsync
 * methods that raise a Completed event. Public overloads take flat string arguments, pack them
 * into a request message object, send it through the explicit interface implementation to
 * base.Channel, and return one field of the response message. The event-based path runs XAsync,
 * then InvokeAsync, then OnBeginX, which unpacks an object array by position and calls BeginX; on
 * completion it runs EndX through OnEndX, which repacks the result into a one-element array, and
 * OnXCompleted raises the typed event. Each operation's delegate fields are created on the first
 * XAsync call and reused by later calls on the same client.
 */
namespace Jallavik.Sync.Communication.ContentServiceReference {
    using System;
    using System.ComponentModel;
    using System.Xml.Serialization;

    
    public partial class ContentServiceHttpGetClient : System.ServiceModel.ClientBase<ContentServiceHttpGet>, ContentServiceHttpGet {
        
        /// <summary>
        /// Unpacks the positional array built by UndoCheckOutAsync: index 0 is Id and index 1 is
        /// language. The two places must keep the same order, or the arguments swap without any
        /// error. A non-string element throws InvalidCastException here. The returned IAsyncResult
        /// is what InvokeAsync later hands to OnEndUndoCheckOut.
        /// </summary>
        private System.IAsyncResult OnBeginUndoCheckOut(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginUndoCheckOut(Id, language, callback, asyncState);
        }
        
        /// <summary>
        /// InvokeAsync calls this once the operation finishes. An exception thrown by
        /// EndUndoCheckOut is caught by ClientBase and reported through the completed args' Error
        /// instead of a result. The bool is boxed into a one-element array because InvokeAsync
        /// carries results as an object array, which reaches OnUndoCheckOutCompleted as e.Results.
        /// </summary>
        private object[] OnEndUndoCheckOut(System.IAsyncResult result) {
            bool retVal = this.EndUndoCheckOut(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs as the SendOrPostCallback that InvokeAsync posts when the call ends, so its state
        /// is the InvokeAsyncCompletedEventArgs that ClientBase builds. If no handler is attached
        /// to undoCheckOutCompleted, the result and any error are dropped silently.
        /// </summary>
        private void OnUndoCheckOutCompleted(object state) {
            if ((this.undoCheckOutCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                // Copies Results, Error, Cancelled and UserState into the typed args, so handlers
                // see the same array that OnEndUndoCheckOut built.
                this.undoCheckOutCompleted(this, new UndoCheckOutCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState, so handlers cannot tell overlapping UndoCheckOut calls apart by
        /// UserState.
        /// </summary>
        public void UndoCheckOutAsync(string Id, string language) {
            this.UndoCheckOutAsync(Id, language, null);
        }
        
        /// <summary>
        /// Each of the three delegates is created only when its field is still null and is then
        /// kept, so the first call builds all three and later calls reuse them. The checks are
        /// independent, so a field that is somehow null is rebuilt without replacing the others.
        /// </summary>
        public void UndoCheckOutAsync(string Id, string language, object userState) {
            if ((this.onBeginUndoCheckOutDelegate == null)) {
                this.onBeginUndoCheckOutDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginUndoCheckOut);
            }
            if ((this.onEndUndoCheckOutDelegate == null)) {
                this.onEndUndoCheckOutDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndUndoCheckOut);
            }
            if ((this.onUndoCheckOutCompletedDelegate == null)) {
                this.onUndoCheckOutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnUndoCheckOutCompleted);
            }
            // The array order (Id, language) is the contract that OnBeginUndoCheckOut reads back
            // by index. userState passes through unchanged to the completed event's UserState.
            this.InvokeAsync(this.onBeginUndoCheckOutDelegate, new object[] {
                        Id,
                        language}, this.onEndUndoCheckOutDelegate, this.onUndoCheckOutCompletedDelegate, userState);
        }
        /// <summary>
        /// This explicit interface member forwards the request message to the channel that
        /// ClientBase manages. It can only be reached through a ContentServiceHttpGet reference.
        /// The Advanced editor-browsable state hides it from default IntelliSense listings.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        PublishContentResponse ContentServiceHttpGet.PublishContent(PublishContentRequest request) {
            return base.Channel.PublishContent(request);
        }

        /// <summary>
        /// Copies the three strings into a PublishContentRequest field by field, with no null or
        /// format checks here. The call blocks until the channel answers, and faults or transport
        /// exceptions propagate to the caller.
        /// </summary>
        public bool PublishContent(string Id, string FolderId, string language) {
            PublishContentRequest req = new PublishContentRequest();
            req.Id = Id;
            req.FolderId = FolderId;
            req.language = language;
            // The cast to the interface is what reaches the explicit implementation. Without it,
            // the call would bind to the public overloads, none of which takes a
            // PublishContentRequest.
            PublishContentResponse retVal = ((ContentServiceHttpGet)(this)).PublishContent(req);
            // Only the boolean field of the response is returned. If the channel returned a null
            // response, this dereference throws NullReferenceException.
            return retVal.boolean;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginPublishContent(PublishContentRequest request, System.AsyncCallback callback, object asyncState) {
            // callback and asyncState are passed on unchanged, so the callback later receives an
            // IAsyncResult whose AsyncState is the caller's object.
            return base.Channel.BeginPublishContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginPublishContent(string Id, string FolderId, string language, System.AsyncCallback callback, object asyncState) {
            PublishContentRequest req = new PublishContentRequest();
            req.Id = Id;
            req.FolderId = FolderId;
            req.language = language;
            return ((ContentServiceHttpGet)(this)).BeginPublishContent(req, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        PublishContentResponse ContentServiceHttpGet.EndPublishContent(System.IAsyncResult result) {
            // Completes the channel-level call for the IAsyncResult that BeginPublishContent
            // returned. A result from a different operation is not valid here.
            return base.Channel.EndPublishContent(result);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndPublishContent(System.IAsyncResult result) {
            PublishContentResponse retVal = ((ContentServiceHttpGet)(this)).EndPublishContent(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Reads index 0 as Id, 1 as FolderId and 2 as language, matching PublishContentAsync. For
        /// example, PublishContentAsync("7", "3", "en") yields inValues {"7", "3", "en"}, so
        /// FolderId becomes "3".
        /// </summary>
        private System.IAsyncResult OnBeginPublishContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string FolderId = ((string)(inValues[1]));
            string language = ((string)(inValues[2]));
            return this.BeginPublishContent(Id, FolderId, language, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the unwrapped bool as element 0 of the results array, which becomes e.Results in
        /// OnPublishContentCompleted.
        /// </summary>
        private object[] OnEndPublishContent(System.IAsyncResult result) {
            bool retVal = this.EndPublishContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises publishContentCompleted on the posted callback. With no subscriber, the outcome
        /// of the call, including an error, is not surfaced anywhere.
        /// </summary>
        private void OnPublishContentCompleted(object state) {
            if ((this.publishContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.publishContentCompleted(this, new PublishContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that forwards with a null userState.
        /// </summary>
        public void PublishContentAsync(string Id, string FolderId, string language) {
            this.PublishContentAsync(Id, FolderId, language, null);
        }
        
        /// <summary>
        /// Lazily creates the begin, end and completed delegates in their fields on first use, then
        /// hands them with the packed arguments to InvokeAsync.
        /// </summary>
        public void PublishContentAsync(string Id, string FolderId, string language, object userState) {
            if ((this.onBeginPublishContentDelegate == null)) {
                this.onBeginPublishContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginPublishContent);
            }
            if ((this.onEndPublishContentDelegate == null)) {
                this.onEndPublishContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndPublishContent);
            }
            if ((this.onPublishContentCompletedDelegate == null)) {
                this.onPublishContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnPublishContentCompleted);
            }
            // The order Id, FolderId, language must stay in step with the indexes read in
            // OnBeginPublishContent.
            this.InvokeAsync(this.onBeginPublishContentDelegate, new object[] {
                        Id,
                        FolderId,
                        language}, this.onEndPublishContentDelegate, this.onPublishContentCompletedDelegate, userState);
        }
        /// <summary>
        /// Forwards the GetChildContent request message unchanged to the channel. The public
        /// overloads reach it only through the interface cast.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildContentResponse ContentServiceHttpGet.GetChildContent(GetChildContentRequest request) {
            return base.Channel.GetChildContent(request);
        }

        /// <summary>
        /// All four arguments, including currentPage, travel as strings and are not parsed or
        /// validated here. The array field of the response is returned as it stands, with no empty
        /// array put in place of null, so callers should handle both.
        /// </summary>
        public ChildContentReturn[] GetChildContent(string folderId, string language, string summary, string currentPage) {
            GetChildContentRequest req = new GetChildContentRequest();
            req.folderId = folderId;
            req.language = language;
            req.summary = summary;
            req.currentPage = currentPage;
            // The interface cast selects the explicit implementation above, which performs the
            // actual channel call.
            GetChildContentResponse retVal = ((ContentServiceHttpGet)(this)).GetChildContent(req);
            return retVal.ArrayOfChildContentReturn;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginGetChildContent(GetChildContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetChildContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetChildContent(string folderId, string language, string summary, string currentPage, System.AsyncCallback callback, object asyncState) {
            GetChildContentRequest req = new GetChildContentRequest();
            req.folderId = folderId;
            req.language = language;
            req.summary = summary;
            req.currentPage = currentPage;
            return ((ContentServiceHttpGet)(this)).BeginGetChildContent(req, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildContentResponse ContentServiceHttpGet.EndGetChildContent(System.IAsyncResult result) {
            // Completes the channel call for an IAsyncResult obtained from BeginGetChildContent.
            return base.Channel.EndGetChildContent(result);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ChildContentReturn[] EndGetChildContent(System.IAsyncResult result) {
            GetChildContentResponse retVal = ((ContentServiceHttpGet)(this)).EndGetChildContent(result);
            return retVal.ArrayOfChildContentReturn;
        }
        
        /// <summary>
        /// Reads folderId, language, summary and currentPage from indexes 0 to 3. For example,
        /// GetChildContentAsync("12", "en", "s", "1") gives currentPage = "1" from index 3.
        /// Reordering either side silently mixes up the arguments.
        /// </summary>
        private System.IAsyncResult OnBeginGetChildContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            string summary = ((string)(inValues[2]));
            string currentPage = ((string)(inValues[3]));
            return this.BeginGetChildContent(folderId, language, summary, currentPage, callback, asyncState);
        }
        
        /// <summary>
        /// Puts the returned array, which may be null, as the sole element of the results array.
        /// </summary>
        private object[] OnEndGetChildContent(System.IAsyncResult result) {
            ChildContentReturn[] retVal = this.EndGetChildContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises getChildContentCompleted with the typed args when a handler is attached;
        /// otherwise nothing happens.
        /// </summary>
        private void OnGetChildContentCompleted(object state) {
            if ((this.getChildContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.getChildContentCompleted(this, new GetChildContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void GetChildContentAsync(string folderId, string language, string summary, string currentPage) {
            this.GetChildContentAsync(folderId, language, summary, currentPage, null);
        }
        
        /// <summary>
        /// Each delegate field is filled once per client instance and then reused across
        /// GetChildContentAsync calls.
        /// </summary>
        public void GetChildContentAsync(string folderId, string language, string summary, string currentPage, object userState) {
            if ((this.onBeginGetChildContentDelegate == null)) {
                this.onBeginGetChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginGetChildContent);
            }
            if ((this.onEndGetChildContentDelegate == null)) {
                this.onEndGetChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndGetChildContent);
            }
            if ((this.onGetChildContentCompletedDelegate == null)) {
                this.onGetChildContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetChildContentCompleted);
            }
            // The packing order must match OnBeginGetChildContent's index reads.
            this.InvokeAsync(this.onBeginGetChildContentDelegate, new object[] {
                        folderId,
                        language,
                        summary,
                        currentPage}, this.onEndGetChildContentDelegate, this.onGetChildContentCompletedDelegate, userState);
        }
        /// <summary>
        /// Forwards the DoLoginForUpload request message to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLoginForUploadResponse ContentServiceHttpGet.DoLoginForUpload(DoLoginForUploadRequest request) {
            return base.Channel.DoLoginForUpload(request);
        }

        /// <summary>
        /// Packs fileName, folderId and language into the request and blocks for the reply. The
        /// LoginUpload object from the response is returned as it stands, so a null field comes
        /// back as null.
        /// </summary>
        public LoginUpload DoLoginForUpload(string fileName, string folderId, string language) {
            DoLoginForUploadRequest req = new DoLoginForUploadRequest();
            req.fileName = fileName;
            req.folderId = folderId;
            req.language = language;
            // The cast reaches the explicit member, because no public overload accepts the request
            // type.
            DoLoginForUploadResponse retVal = ((ContentServiceHttpGet)(this)).DoLoginForUpload(req);
            return retVal.LoginUpload;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginDoLoginForUpload(DoLoginForUploadRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDoLoginForUpload(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDoLoginForUpload(string fileName, string folderId, string language, System.AsyncCallback callback, object asyncState) {
            DoLoginForUploadRequest req = new DoLoginForUploadRequest();
            req.fileName = fileName;
            req.folderId = folderId;
            req.language = language;
            return ((ContentServiceHttpGet)(this)).BeginDoLoginForUpload(req, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLoginForUploadResponse ContentServiceHttpGet.EndDoLoginForUpload(System.IAsyncResult result) {
            // Completes the channel call for the matching Begin result.
            return base.Channel.EndDoLoginForUpload(result);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public LoginUpload EndDoLoginForUpload(System.IAsyncResult result) {
            DoLoginForUploadResponse retVal = ((ContentServiceHttpGet)(this)).EndDoLoginForUpload(result);
            return retVal.LoginUpload;
        }
        
        /// <summary>
        /// Index 0 is fileName, index 1 is folderId and index 2 is language, the same order
        /// DoLoginForUploadAsync packs. An out-of-order array would pass a folder value as the file
        /// name without complaint.
        /// </summary>
        private System.IAsyncResult OnBeginDoLoginForUpload(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string fileName = ((string)(inValues[0]));
            string folderId = ((string)(inValues[1]));
            string language = ((string)(inValues[2]));
            return this.BeginDoLoginForUpload(fileName, folderId, language, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the LoginUpload into a one-element results array.
        /// </summary>
        private object[] OnEndDoLoginForUpload(System.IAsyncResult result) {
            LoginUpload retVal = this.EndDoLoginForUpload(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises doLoginForUploadCompleted only when a handler exists; without one, the login
        /// result is discarded.
        /// </summary>
        private void OnDoLoginForUploadCompleted(object state) {
            if ((this.doLoginForUploadCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.doLoginForUploadCompleted(this, new DoLoginForUploadCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void DoLoginForUploadAsync(string fileName, string folderId, string language) {
            this.DoLoginForUploadAsync(fileName, folderId, language, null);
        }
        
        /// <summary>
        /// Creates the three delegates on first use and keeps them in their fields.
        /// </summary>
        public void DoLoginForUploadAsync(string fileName, string folderId, string language, object userState) {
            if ((this.onBeginDoLoginForUploadDelegate == null)) {
                this.onBeginDoLoginForUploadDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginDoLoginForUpload);
            }
            if ((this.onEndDoLoginForUploadDelegate == null)) {
                this.onEndDoLoginForUploadDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndDoLoginForUpload);
            }
            if ((this.onDoLoginForUploadCompletedDelegate == null)) {
                this.onDoLoginForUploadCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDoLoginForUploadCompleted);
            }
            // The order fileName, folderId, language is the one OnBeginDoLoginForUpload reads
            // back.
            this.InvokeAsync(this.onBeginDoLoginForUploadDelegate, new object[] {
                        fileName,
                        folderId,
                        language}, this.onEndDoLoginForUploadDelegate, this.onDoLoginForUploadCompletedDelegate, userState);
        }
        /// <summary>
        /// Forwards the GetForumChildContent request message unchanged to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetForumChildContentResponse ContentServiceHttpGet.GetForumChildContent(GetForumChildContentRequest request) {
            return base.Channel.GetForumChildContent(request);
        }
        
        /// <summary>
        /// Same shape as GetChildContent, except the third argument is type instead of summary and
        /// the result is ForumContentReturn[]. The array is returned unchanged, so it may be null.
        /// </summary>
        public ForumContentReturn[] GetForumChildContent(string folderId, string language, string type, string currentPage) {
            GetForumChildContentRequest req = new GetForumChildContentRequest();
            req.folderId = folderId;
            req.language = language;
            req.type = type;
            req.currentPage = currentPage;
            // The interface cast is required to reach the explicit implementation that talks to
            // the channel.
            GetForumChildContentResponse retVal = ((ContentServiceHttpGet)(this)).GetForumChildContent(req);
            return retVal.ArrayOfForumContentReturn;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginGetForumChildContent(GetForumChildContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetForumChildContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetForumChildContent(string folderId, string language, string type, string currentPage, System.AsyncCallback callback, object asyncState) {
            GetForumChildContentRequest req = new GetForumChildContentRequest();
            req.folderId = folderId;
            req.language = language;
            req.type = type;
            req.currentPage = currentPage;
            return ((ContentServiceHttpGet)(this)).BeginGetForumChildContent(req, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetForumChildContentResponse ContentServiceHttpGet.EndGetForumChildContent(System.IAsyncResult result) {
            // Completes the channel call for the matching Begin result.
            return base.Channel.EndGetForumChildContent(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ForumContentReturn[] EndGetForumChildContent(System.IAsyncResult result) {
            GetForumChildContentResponse retVal = ((ContentServiceHttpGet)(this)).EndGetForumChildContent(result);
            return retVal.ArrayOfForumContentReturn;
        }
        
        /// <summary>
        /// Reads folderId, language, type and currentPage from indexes 0 to 3, in the same order
        /// GetForumChildContentAsync packs them.
        /// </summary>
        private System.IAsyncResult OnBeginGetForumChildContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            string type = ((string)(inValues[2]));
            string currentPage = ((string)(inValues[3]));
            return this.BeginGetForumChildContent(folderId, language, type, currentPage, callback, asyncState);
        }
        
        /// <summary>
        /// Places the forum array as element 0 of the results passed to the completed callback.
        /// </summary>
        private object[] OnEndGetForumChildContent(System.IAsyncResult result) {
            ForumContentReturn[] retVal = this.EndGetForumChildContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises getForumChildContentCompleted with the typed args if anyone is subscribed.
        /// </summary>
        private void OnGetForumChildContentCompleted(object state) {
            if ((this.getForumChildContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.getForumChildContentCompleted(this, new GetForumChildContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void GetForumChildContentAsync(string folderId, string language, string type, string currentPage) {
            this.GetForumChildContentAsync(folderId, language, type, currentPage, null);
        }
        
        /// <summary>
        /// Lazily builds and caches the begin, end and completion delegates for this operation.
        /// </summary>
        public void GetForumChildContentAsync(string folderId, string language, string type, string currentPage, object userState) {
            if ((this.onBeginGetForumChildContentDelegate == null)) {
                this.onBeginGetForumChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginGetForumChildContent);
            }
            if ((this.onEndGetForumChildContentDelegate == null)) {
                this.onEndGetForumChildContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndGetForumChildContent);
            }
            if ((this.onGetForumChildContentCompletedDelegate == null)) {
                this.onGetForumChildContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetForumChildContentCompleted);
            }
            // The order folderId, language, type, currentPage must match
            // OnBeginGetForumChildContent.
            this.InvokeAsync(this.onBeginGetForumChildContentDelegate, new object[] {
                        folderId,
                        language,
                        type,
                        currentPage}, this.onEndGetForumChildContentDelegate, this.onGetForumChildContentCompletedDelegate, userState);
        }
        /// <summary>
        /// Forwards the RemoveTask request message unchanged to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RemoveTaskResponse ContentServiceHttpGet.RemoveTask(RemoveTaskRequest request) {
            return base.Channel.RemoveTask(request);
        }
        
        /// <summary>
        /// Sends the single taskId and returns the response's boolean. The value is passed through
        /// without checks, and a null response throws on the dereference.
        /// </summary>
        public bool RemoveTask(string taskId) {
            RemoveTaskRequest req = new RemoveTaskRequest();
            req.taskId = taskId;
            RemoveTaskResponse retVal = ((ContentServiceHttpGet)(this)).RemoveTask(req);
            return retVal.boolean;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginRemoveTask(RemoveTaskRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRemoveTask(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRemoveTask(string taskId, System.AsyncCallback callback, object asyncState) {
            RemoveTaskRequest req = new RemoveTaskRequest();
            req.taskId = taskId;
            return ((ContentServiceHttpGet)(this)).BeginRemoveTask(req, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RemoveTaskResponse ContentServiceHttpGet.EndRemoveTask(System.IAsyncResult result) {
            // Completes the channel call for the matching Begin result.
            return base.Channel.EndRemoveTask(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndRemoveTask(System.IAsyncResult result) {
            RemoveTaskResponse retVal = ((ContentServiceHttpGet)(this)).EndRemoveTask(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Only index 0 is read, so any extra elements in inValues are ignored.
        /// </summary>
        private System.IAsyncResult OnBeginRemoveTask(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string taskId = ((string)(inValues[0]));
            return this.BeginRemoveTask(taskId, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the bool as the only result element.
        /// </summary>
        private object[] OnEndRemoveTask(System.IAsyncResult result) {
            bool retVal = this.EndRemoveTask(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises removeTaskCompleted when at least one handler is attached.
        /// </summary>
        private void OnRemoveTaskCompleted(object state) {
            if ((this.removeTaskCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.removeTaskCompleted(this, new RemoveTaskCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void RemoveTaskAsync(string taskId) {
            this.RemoveTaskAsync(taskId, null);
        }
        
        /// <summary>
        /// The three delegate fields are filled on the first call and reused after that.
        /// </summary>
        public void RemoveTaskAsync(string taskId, object userState) {
            if ((this.onBeginRemoveTaskDelegate == null)) {
                this.onBeginRemoveTaskDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginRemoveTask);
            }
            if ((this.onEndRemoveTaskDelegate == null)) {
                this.onEndRemoveTaskDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndRemoveTask);
            }
            if ((this.onRemoveTaskCompletedDelegate == null)) {
                this.onRemoveTaskCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRemoveTaskCompleted);
            }
            // The single-element array carries taskId, which OnBeginRemoveTask reads at index 0.
            this.InvokeAsync(this.onBeginRemoveTaskDelegate, new object[] {
                        taskId}, this.onEndRemoveTaskDelegate, this.onRemoveTaskCompletedDelegate, userState);
        }
        /// <summary>
        /// Forwards the GetFavoritesContent request message unchanged to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFavoritesContentResponse ContentServiceHttpGet.GetFavoritesContent(GetFavoritesContentRequest request) {
            return base.Channel.GetFavoritesContent(request);
        }
        
        /// <summary>
        /// contentList is sent as one string and not split or checked here. The result uses the
        /// same ChildContentReturn element type as GetChildContent and is returned unchanged, so it
        /// may be null.
        /// </summary>
        public ChildContentReturn[] GetFavoritesContent(string contentList, string language, string summary) {
            GetFavoritesContentRequest req = new GetFavoritesContentRequest();
            req.contentList = contentList;
            req.language = language;
            req.summary = summary;
            // The interface cast selects the explicit member that performs the channel call.
            GetFavoritesContentResponse retVal = ((ContentServiceHttpGet)(this)).GetFavoritesContent(req);
            return retVal.ArrayOfChildContentReturn;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginGetFavoritesContent(GetFavoritesContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetFavoritesContent(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetFavoritesContent(string contentList, string language, string summary, System.AsyncCallback callback, object asyncState) {
            GetFavoritesContentRequest req = new GetFavoritesContentRequest();
            req.contentList = contentList;
            req.language = language;
            req.summary = summary;
            return ((ContentServiceHttpGet)(this)).BeginGetFavoritesContent(req, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFavoritesContentResponse ContentServiceHttpGet.EndGetFavoritesContent(System.IAsyncResult result) {
            // Completes the channel call for the matching Begin result.
            return base.Channel.EndGetFavoritesContent(result);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ChildContentReturn[] EndGetFavoritesContent(System.IAsyncResult result) {
            GetFavoritesContentResponse retVal = ((ContentServiceHttpGet)(this)).EndGetFavoritesContent(result);
            return retVal.ArrayOfChildContentReturn;
        }
        
        /// <summary>
        /// Reads contentList, language and summary from indexes 0 to 2, matching
        /// GetFavoritesContentAsync.
        /// </summary>
        private System.IAsyncResult OnBeginGetFavoritesContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string contentList = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            string summary = ((string)(inValues[2]));
            return this.BeginGetFavoritesContent(contentList, language, summary, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the array as the sole results element.
        /// </summary>
        private object[] OnEndGetFavoritesContent(System.IAsyncResult result) {
            ChildContentReturn[] retVal = this.EndGetFavoritesContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises getFavoritesContentCompleted only if a handler is attached.
        /// </summary>
        private void OnGetFavoritesContentCompleted(object state) {
            if ((this.getFavoritesContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.getFavoritesContentCompleted(this, new GetFavoritesContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void GetFavoritesContentAsync(string contentList, string language, string summary) {
            this.GetFavoritesContentAsync(contentList, language, summary, null);
        }
        
        /// <summary>
        /// Creates each delegate once and reuses it on later calls from the same client.
        /// </summary>
        public void GetFavoritesContentAsync(string contentList, string language, string summary, object userState) {
            if ((this.onBeginGetFavoritesContentDelegate == null)) {
                this.onBeginGetFavoritesContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginGetFavoritesContent);
            }
            if ((this.onEndGetFavoritesContentDelegate == null)) {
                this.onEndGetFavoritesContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndGetFavoritesContent);
            }
            if ((this.onGetFavoritesContentCompletedDelegate == null)) {
                this.onGetFavoritesContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetFavoritesContentCompleted);
            }
            // Packing order contentList, language, summary is what OnBeginGetFavoritesContent
            // depends on.
            this.InvokeAsync(this.onBeginGetFavoritesContentDelegate, new object[] {
                        contentList,
                        language,
                        summary}, this.onEndGetFavoritesContentDelegate, this.onGetFavoritesContentCompletedDelegate, userState);
        }
        /// <summary>
        /// Forwards the GetAllLanguages request message unchanged to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllLanguagesResponse ContentServiceHttpGet.GetAllLanguages(GetAllLanguagesRequest request) {
            return base.Channel.GetAllLanguages(request);
        }
        
        /// <summary>
        /// Takes no arguments, but still sends a fresh, empty request object, because the contract
        /// is message-based. The language array from the response is returned unchanged.
        /// </summary>
        public LanguageData[] GetAllLanguages() {
            GetAllLanguagesRequest req = new GetAllLanguagesRequest();
            GetAllLanguagesResponse retVal = ((ContentServiceHttpGet)(this)).GetAllLanguages(req);
            return retVal.ArrayOfLanguageData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginGetAllLanguages(GetAllLanguagesRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAllLanguages(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAllLanguages(System.AsyncCallback callback, object asyncState) {
            GetAllLanguagesRequest req = new GetAllLanguagesRequest();
            return ((ContentServiceHttpGet)(this)).BeginGetAllLanguages(req, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllLanguagesResponse ContentServiceHttpGet.EndGetAllLanguages(System.IAsyncResult result) {
            // Completes the channel call for the matching Begin result.
            return base.Channel.EndGetAllLanguages(result);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public LanguageData[] EndGetAllLanguages(System.IAsyncResult result) {
            GetAllLanguagesResponse retVal = ((ContentServiceHttpGet)(this)).EndGetAllLanguages(result);
            return retVal.ArrayOfLanguageData;
        }
        
        /// <summary>
        /// inValues is ignored. GetAllLanguagesAsync passes null for it, so reading any element
        /// here would throw NullReferenceException.
        /// </summary>
        private System.IAsyncResult OnBeginGetAllLanguages(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginGetAllLanguages(callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the language array as element 0 of the results.
        /// </summary>
        private object[] OnEndGetAllLanguages(System.IAsyncResult result) {
            LanguageData[] retVal = this.EndGetAllLanguages(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises getAllLanguagesCompleted with the typed args if subscribed.
        /// </summary>
        private void OnGetAllLanguagesCompleted(object state) {
            if ((this.getAllLanguagesCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.getAllLanguagesCompleted(this, new GetAllLanguagesCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void GetAllLanguagesAsync() {
            this.GetAllLanguagesAsync(null);
        }
        
        /// <summary>
        /// Lazily builds and caches the three delegates for this operation.
        /// </summary>
        public void GetAllLanguagesAsync(object userState) {
            if ((this.onBeginGetAllLanguagesDelegate == null)) {
                this.onBeginGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginGetAllLanguages);
            }
            if ((this.onEndGetAllLanguagesDelegate == null)) {
                this.onEndGetAllLanguagesDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndGetAllLanguages);
            }
            if ((this.onGetAllLanguagesCompletedDelegate == null)) {
                this.onGetAllLanguagesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAllLanguagesCompleted);
            }
            // Passes null rather than an argument array, which works only because
            // OnBeginGetAllLanguages never touches inValues.
            this.InvokeAsync(this.onBeginGetAllLanguagesDelegate, null, this.onEndGetAllLanguagesDelegate, this.onGetAllLanguagesCompletedDelegate, userState);
        }
        /// <summary>
        /// Forwards the SolraRexGetAllLanguages request message unchanged to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SolraRexGetAllLanguagesResponse ContentServiceHttpGet.SolraRexGetAllLanguages(SolraRexGetAllLanguagesRequest request) {
            return base.Channel.SolraRexGetAllLanguages(request);
        }
        
        /// <summary>
        /// Sends an empty request and returns the response's ArrayOfLD as it stands, including
        /// null.
        /// </summary>
        public LD[] SolraRexGetAllLanguages() {
            SolraRexGetAllLanguagesRequest req = new SolraRexGetAllLanguagesRequest();
            SolraRexGetAllLanguagesResponse retVal = ((ContentServiceHttpGet)(this)).SolraRexGetAllLanguages(req);
            return retVal.ArrayOfLD;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginSolraRexGetAllLanguages(SolraRexGetAllLanguagesRequest request, System.AsyncCallback callback, object asyncState) {
            // Starts the channel-level asynchronous call with the caller's callback and state
            // unchanged.
            return base.Channel.BeginSolraRexGetAllLanguages(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexGetAllLanguages(System.AsyncCallback callback, object asyncState) {
            SolraRexGetAllLanguagesRequest req = new SolraRexGetAllLanguagesRequest();
            return ((ContentServiceHttpGet)(this)).BeginSolraRexGetAllLanguages(req, callback, asyncState);
        }
    }
}
