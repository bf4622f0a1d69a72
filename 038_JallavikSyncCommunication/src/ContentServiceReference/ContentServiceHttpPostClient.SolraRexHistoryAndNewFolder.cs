/*
 * Extends the WCF ClientBase client with the SolraRexSearchHistory and SolraRexNewFolder
 * operations. SolraRexNewFolder is offered three ways: a blocking call, a Begin/End pair, and an
 * event-based Async method. Each way wraps id and title in a SolraRexNewFolderRequest1 message and
 * reads the answer from the @string field of the response. In the event-based path, InvokeAsync
 * calls OnBegin, which unpacks the argument array into Begin. It then calls OnEnd, which packs the
 * reply string into an array. Finally the completed callback raises SolraRexNewFolderCompleted
 * with that array as its results.
 */
namespace Jallavik.Sync.Communication.ContentServiceReference {
    
    
    public partial class ContentServiceHttpPostClient : System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost>, Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost {
        
        /// <summary>
        /// The three delegates are created on the first call and cached in fields for later calls.
        /// InvokeAsync passes id, assetId, searchText and language in that order to the begin
        /// delegate, then sends the end result and userState to the completion callback.
        /// </summary>
        public void SolraRexSearchHistoryAsync(string id, string assetId, string searchText, string language, object userState) {
            if ((this.onBeginSolraRexSearchHistoryDelegate == null)) {
                this.onBeginSolraRexSearchHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexSearchHistory);
            }
            if ((this.onEndSolraRexSearchHistoryDelegate == null)) {
                this.onEndSolraRexSearchHistoryDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexSearchHistory);
            }
            if ((this.onSolraRexSearchHistoryCompletedDelegate == null)) {
                this.onSolraRexSearchHistoryCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexSearchHistoryCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexSearchHistoryDelegate, new object[] {
                        id,
                        assetId,
                        searchText,
                        language}, this.onEndSolraRexSearchHistoryDelegate, this.onSolraRexSearchHistoryCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit interface member that sends the request message unchanged over the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.SolraRexNewFolderResponse1 Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost.SolraRexNewFolder(Jallavik.Sync.Communication.ContentServiceReference.SolraRexNewFolderRequest1 request) {
            return base.Channel.SolraRexNewFolder(request);
        }
        
        public string SolraRexNewFolder(string id, string title) {
            Jallavik.Sync.Communication.ContentServiceReference.SolraRexNewFolderRequest1 inValue = new Jallavik.Sync.Communication.ContentServiceReference.SolraRexNewFolderRequest1();
            inValue.id = id;
            inValue.title = title;
            // The message-based overload is implemented explicitly, so it can only be reached
            // through the interface type, not through the class itself.
            Jallavik.Sync.Communication.ContentServiceReference.SolraRexNewFolderResponse1 retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost)(this)).SolraRexNewFolder(inValue);
            return retVal.@string;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost.BeginSolraRexNewFolder(Jallavik.Sync.Communication.ContentServiceReference.SolraRexNewFolderRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSolraRexNewFolder(request, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSolraRexNewFolder(string id, string title, System.AsyncCallback callback, object asyncState) {
            Jallavik.Sync.Communication.ContentServiceReference.SolraRexNewFolderRequest1 inValue = new Jallavik.Sync.Communication.ContentServiceReference.SolraRexNewFolderRequest1();
            inValue.id = id;
            inValue.title = title;
            return ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost)(this)).BeginSolraRexNewFolder(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.Sync.Communication.ContentServiceReference.SolraRexNewFolderResponse1 Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost.EndSolraRexNewFolder(System.IAsyncResult result) {
            return base.Channel.EndSolraRexNewFolder(result);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string EndSolraRexNewFolder(System.IAsyncResult result) {
            Jallavik.Sync.Communication.ContentServiceReference.SolraRexNewFolderResponse1 retVal = ((Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpPost)(this)).EndSolraRexNewFolder(result);
            return retVal.@string;
        }
        
        /// <summary>
        /// Indexes 0 and 1 must match the id, title order of the array built in
        /// SolraRexNewFolderAsync, or the values are swapped or the cast fails.
        /// </summary>
        private System.IAsyncResult OnBeginSolraRexNewFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            string title = ((string)(inValues[1]));
            return this.BeginSolraRexNewFolder(id, title, callback, asyncState);
        }
        
        /// <summary>
        /// The single element returned here becomes e.Results when the completed callback runs.
        /// </summary>
        private object[] OnEndSolraRexNewFolder(System.IAsyncResult result) {
            string retVal = this.EndSolraRexNewFolder(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// state is the InvokeAsyncCompletedEventArgs prepared by InvokeAsync. When no handler is
        /// attached, nothing is raised and the result is not delivered anywhere.
        /// </summary>
        private void OnSolraRexNewFolderCompleted(object state) {
            if ((this.SolraRexNewFolderCompleted != null)) {
                System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpPost>.InvokeAsyncCompletedEventArgs)(state));
                this.SolraRexNewFolderCompleted(this, new SolraRexNewFolderCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes null as userState, so the completed event carries no caller state for this call.
        /// </summary>
        public void SolraRexNewFolderAsync(string id, string title) {
            this.SolraRexNewFolderAsync(id, title, null);
        }
        
        /// <summary>
        /// Uses the same lazy delegate setup as the search-history call. The argument array order
        /// id, title is what OnBeginSolraRexNewFolder reads by position.
        /// </summary>
        public void SolraRexNewFolderAsync(string id, string title, object userState) {
            if ((this.onBeginSolraRexNewFolderDelegate == null)) {
                this.onBeginSolraRexNewFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.BeginOperationDelegate(this.OnBeginSolraRexNewFolder);
            }
            if ((this.onEndSolraRexNewFolderDelegate == null)) {
                this.onEndSolraRexNewFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpPost>.EndOperationDelegate(this.OnEndSolraRexNewFolder);
            }
            if ((this.onSolraRexNewFolderCompletedDelegate == null)) {
                this.onSolraRexNewFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexNewFolderCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexNewFolderDelegate, new object[] {
                        id,
                        title}, this.onEndSolraRexNewFolderDelegate, this.onSolraRexNewFolderCompletedDelegate, userState);
        }
    }
}
