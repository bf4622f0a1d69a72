/*
 * Lets callers get a folder, its child folders and favourites, and add, delete, rename and approve
 * content through flat string parameters instead of request and response messages. For each
 * operation, a public method packs its arguments into a request object and passes it to an
 * explicit interface method, which forwards it to base.Channel; the public method then unwraps one
 * member of the response. Begin/End pairs do the same around the asynchronous channel calls. The
 * Async methods use the event-based pattern: ClientBase.InvokeAsync calls the cached OnBegin and
 * OnEnd delegates, then posts the OnCompleted callback, which raises the operation's handler with
 * the results and the caller's userState. Warning 1591, for missing XML comments on public
 * members, is off for the whole file and turned back on after the namespace.
 */
#pragma warning disable 1591

namespace Jallavik.Sync.Communication.ContentServiceReference {
    using System;
    using System.Xml.Serialization;
    using System.ComponentModel;
    using System.ServiceModel;
    
    
    public partial class ContentServiceHttpPostClient : System.ServiceModel.ClientBase<ContentServiceHttpPost>, ContentServiceHttpPost {
        
        /// <remarks/>
        public void GetContentAsync(string id, string language, object userState) {
            // Each of the three delegates is created on first use and kept in its field, so later
            // calls reuse the same instance. InvokeAsync needs all three: one starts the call, one
            // collects its results and one reports completion.
            if ((this.onBeginGetContentDelegate == null)) {
                this.onBeginGetContentDelegate = new BeginOperationDelegate(this.OnBeginGetContent);
            }
            if ((this.onEndGetContentDelegate == null)) {
                this.onEndGetContentDelegate = new EndOperationDelegate(this.OnEndGetContent);
            }
            if ((this.onGetContentCompletedDelegate == null)) {
                this.onGetContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentCompleted);
            }
            // The argument array holds id, then language, and the begin delegate reads them back
            // in that order by index, so the two must change together. userState passes unchanged
            // to the completion arguments, which lets a caller tell apart several calls in flight.
            base.InvokeAsync(this.onBeginGetContentDelegate, new object[] {
                        id,
                        language}, this.onEndGetContentDelegate, this.onGetContentCompletedDelegate, userState);
        }

        /// <summary>
        /// Explicit interface implementation, reachable only through the ContentServiceHttpPost
        /// type. It sends the whole request message over the channel and returns the whole response
        /// message. The attribute hides it from IntelliSense under default editor settings.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFolderResponse1 ContentServiceHttpPost.GetFolder(GetFolderRequest1 request) {
            return base.Channel.GetFolder(request);
        }
        
        /// <remarks/>
        public FolderReturn GetFolder(string id, string root) {
            // Copies the two flat arguments into a request message as given; nothing here checks
            // them for null or empty values.
            GetFolderRequest1 inValue = new GetFolderRequest1();
            inValue.id = id;
            inValue.root = root;
            // The cast is required because the message-based GetFolder is an explicit interface
            // member. Only a call through the interface type reaches it instead of this string
            // overload. The call blocks until the channel returns or throws.
            GetFolderResponse1 retVal = ((ContentServiceHttpPost)(this)).GetFolder(inValue);
            // Only the FolderReturn member of the response message reaches the caller.
            return retVal.FolderReturn;
        }
        
        /// <summary>
        /// Starts the channel call without blocking. callback runs when the operation finishes, and
        /// asyncState rides along on the returned IAsyncResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginGetFolder(GetFolderRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetFolder(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds the same request as the synchronous GetFolder and starts it. The returned
        /// IAsyncResult must later be handed to EndGetFolder to get the folder or see any fault.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetFolder(string id, string root, System.AsyncCallback callback, object asyncState) {
            GetFolderRequest1 inValue = new GetFolderRequest1();
            inValue.id = id;
            inValue.root = root;
            return ((ContentServiceHttpPost)(this)).BeginGetFolder(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes a call started with BeginGetFolder. A service or transport fault surfaces here
        /// as an exception rather than at the begin step.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFolderResponse1 ContentServiceHttpPost.EndGetFolder(System.IAsyncResult result) {
            return base.Channel.EndGetFolder(result);
        }
        
        /// <summary>
        /// Waits for the call named by result if it is still running, then unwraps FolderReturn the
        /// same way the synchronous GetFolder does.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public FolderReturn EndGetFolder(System.IAsyncResult result) {
            GetFolderResponse1 retVal = ((ContentServiceHttpPost)(this)).EndGetFolder(result);
            return retVal.FolderReturn;
        }
        
        /// <summary>
        /// InvokeAsync calls this adapter with the array packed in GetFolderAsync: index 0 is id
        /// and index 1 is root. Both are strings, so swapping the packing order would still compile
        /// and would silently send root as id.
        /// </summary>
        private System.IAsyncResult OnBeginGetFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            string root = ((string)(inValues[1]));
            return this.BeginGetFolder(id, root, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the single result in a one-element array. InvokeAsync stores this array as the
        /// Results of its completion arguments, so Results[0] holds the folder.
        /// </summary>
        private object[] OnEndGetFolder(System.IAsyncResult result) {
            FolderReturn retVal = this.EndGetFolder(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs through the posted SendOrPostCallback, so it executes on the synchronization
        /// context that InvokeAsync captured, such as a UI thread. If no handler is attached, the
        /// result and any error are discarded.
        /// </summary>
        private void OnGetFolderCompleted(object state) {
            if ((this.getFolderCompletedHandler != null)) {
                // state is the InvokeAsyncCompletedEventArgs that InvokeAsync builds for this
                // call. When the begin or end step threw, its Error carries that exception.
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                // Copies results, error, cancellation flag and user state into the operation's own
                // arguments type, then raises the handler with this client as sender.
                this.getFolderCompletedHandler(this, new GetFolderCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void GetFolderAsync(string id, string root) {
            // Passes a null userState. A caller that starts overlapping GetFolder calls needs the
            // other overload to match each completion to its call.
            this.GetFolderAsync(id, root, null);
        }
        
        /// <remarks/>
        public void GetFolderAsync(string id, string root, object userState) {
            // Same lazy caching as in GetContentAsync, here binding the GetFolder adapters so
            // InvokeAsync can start, finish and report this operation.
            if ((this.onBeginGetFolderDelegate == null)) {
                this.onBeginGetFolderDelegate = new BeginOperationDelegate(this.OnBeginGetFolder);
            }
            if ((this.onEndGetFolderDelegate == null)) {
                this.onEndGetFolderDelegate = new EndOperationDelegate(this.OnEndGetFolder);
            }
            if ((this.onGetFolderCompletedDelegate == null)) {
                this.onGetFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetFolderCompleted);
            }
            // Returns at once. The folder, and any failure of the call, arrive later only through
            // the completed handler, not as a return value of this method.
            base.InvokeAsync(this.onBeginGetFolderDelegate, new object[] {
                        id,
                        root}, this.onEndGetFolderDelegate, this.onGetFolderCompletedDelegate, userState);
        }

        /// <summary>
        /// Message-level GetChildFolders that passes the request straight to the channel; callers
        /// normally use the string overload below instead.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildFoldersResponse1 ContentServiceHttpPost.GetChildFolders(GetChildFoldersRequest1 request) {
            return base.Channel.GetChildFolders(request);
        }
        
        /// <remarks/>
        public FolderReturn[] GetChildFolders(string folderId) {
            // Only folderId goes into the request; the value is passed as given.
            GetChildFoldersRequest1 inValue = new GetChildFoldersRequest1();
            inValue.folderId = folderId;
            GetChildFoldersResponse1 retVal = ((ContentServiceHttpPost)(this)).GetChildFolders(inValue);
            // Returns the response's array member as is, so the caller receives whatever array the
            // response carries.
            return retVal.ArrayOfFolderReturn;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginGetChildFolders(GetChildFoldersRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetChildFolders(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds the child-folder request and starts it. EndGetChildFolders must be called with
        /// the returned IAsyncResult to obtain the array.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetChildFolders(string folderId, System.AsyncCallback callback, object asyncState) {
            GetChildFoldersRequest1 inValue = new GetChildFoldersRequest1();
            inValue.folderId = folderId;
            return ((ContentServiceHttpPost)(this)).BeginGetChildFolders(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildFoldersResponse1 ContentServiceHttpPost.EndGetChildFolders(System.IAsyncResult result) {
            return base.Channel.EndGetChildFolders(result);
        }
        
        /// <summary>
        /// Finishes the call and unwraps ArrayOfFolderReturn exactly as the synchronous version
        /// does. Faults are thrown here.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public FolderReturn[] EndGetChildFolders(System.IAsyncResult result) {
            GetChildFoldersResponse1 retVal = ((ContentServiceHttpPost)(this)).EndGetChildFolders(result);
            return retVal.ArrayOfFolderReturn;
        }
        
        /// <summary>
        /// Reads folderId from index 0, the only element that GetChildFoldersAsync packs.
        /// </summary>
        private System.IAsyncResult OnBeginGetChildFolders(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderId = ((string)(inValues[0]));
            return this.BeginGetChildFolders(folderId, callback, asyncState);
        }
        
        /// <summary>
        /// The whole array becomes the single element, so Results has length one however many
        /// folders came back. For example, three child folders give Results[0] as a three-element
        /// FolderReturn array.
        /// </summary>
        private object[] OnEndGetChildFolders(System.IAsyncResult result) {
            FolderReturn[] retVal = this.EndGetChildFolders(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises getChildFoldersCompletedHandler on the captured context. Nothing happens when no
        /// handler is set.
        /// </summary>
        private void OnGetChildFoldersCompleted(object state) {
            if ((this.getChildFoldersCompletedHandler != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.getChildFoldersCompletedHandler(this, new GetChildFoldersCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void GetChildFoldersAsync(string folderId) {
            // Convenience overload with a null userState.
            this.GetChildFoldersAsync(folderId, null);
        }
        
        /// <remarks/>
        public void GetChildFoldersAsync(string folderId, object userState) {
            if ((this.onBeginGetChildFoldersDelegate == null)) {
                this.onBeginGetChildFoldersDelegate = new BeginOperationDelegate(this.OnBeginGetChildFolders);
            }
            if ((this.onEndGetChildFoldersDelegate == null)) {
                this.onEndGetChildFoldersDelegate = new EndOperationDelegate(this.OnEndGetChildFolders);
            }
            if ((this.onGetChildFoldersCompletedDelegate == null)) {
                this.onGetChildFoldersCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetChildFoldersCompleted);
            }
            // A one-element argument array matches the single index read in
            // OnBeginGetChildFolders.
            base.InvokeAsync(this.onBeginGetChildFoldersDelegate, new object[] {
                        folderId}, this.onEndGetChildFoldersDelegate, this.onGetChildFoldersCompletedDelegate, userState);
        }

        /// <summary>
        /// Message-level GetFavoritesFolder, forwarded unchanged to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFavoritesFolderResponse1 ContentServiceHttpPost.GetFavoritesFolder(GetFavoritesFolderRequest1 request) {
            return base.Channel.GetFavoritesFolder(request);
        }
        
        /// <remarks/>
        public FolderData[] GetFavoritesFolder(string folderList) {
            // folderList goes into the request as one string; it is not split or parsed on this
            // side.
            GetFavoritesFolderRequest1 inValue = new GetFavoritesFolderRequest1();
            inValue.folderList = folderList;
            GetFavoritesFolderResponse1 retVal = ((ContentServiceHttpPost)(this)).GetFavoritesFolder(inValue);
            // Unlike GetFolder and GetChildFolders, this returns FolderData elements, taken from
            // ArrayOfFolderData.
            return retVal.ArrayOfFolderData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginGetFavoritesFolder(GetFavoritesFolderRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetFavoritesFolder(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the favourites request without blocking. The matching EndGetFavoritesFolder call
        /// returns the FolderData array.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetFavoritesFolder(string folderList, System.AsyncCallback callback, object asyncState) {
            GetFavoritesFolderRequest1 inValue = new GetFavoritesFolderRequest1();
            inValue.folderList = folderList;
            return ((ContentServiceHttpPost)(this)).BeginGetFavoritesFolder(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFavoritesFolderResponse1 ContentServiceHttpPost.EndGetFavoritesFolder(System.IAsyncResult result) {
            return base.Channel.EndGetFavoritesFolder(result);
        }
        
        /// <summary>
        /// Unwraps ArrayOfFolderData from the completed response; a fault raised by the call is
        /// thrown here.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public FolderData[] EndGetFavoritesFolder(System.IAsyncResult result) {
            GetFavoritesFolderResponse1 retVal = ((ContentServiceHttpPost)(this)).EndGetFavoritesFolder(result);
            return retVal.ArrayOfFolderData;
        }
        
        /// <summary>
        /// Reads the single folderList string from index 0 of the array packed by
        /// GetFavoritesFolderAsync.
        /// </summary>
        private System.IAsyncResult OnBeginGetFavoritesFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string folderList = ((string)(inValues[0]));
            return this.BeginGetFavoritesFolder(folderList, callback, asyncState);
        }
        
        /// <summary>
        /// Puts the FolderData array in a one-element result array, so Results[0] is the array
        /// itself.
        /// </summary>
        private object[] OnEndGetFavoritesFolder(System.IAsyncResult result) {
            FolderData[] retVal = this.EndGetFavoritesFolder(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Forwards the outcome to getFavoritesFolderCompletedHandler when one is attached,
        /// converting the generic completion arguments first.
        /// </summary>
        private void OnGetFavoritesFolderCompleted(object state) {
            if ((this.getFavoritesFolderCompletedHandler != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.getFavoritesFolderCompletedHandler(this, new GetFavoritesFolderCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void GetFavoritesFolderAsync(string folderList) {
            // Starts the call with a null userState.
            this.GetFavoritesFolderAsync(folderList, null);
        }
        
        /// <remarks/>
        public void GetFavoritesFolderAsync(string folderList, object userState) {
            if ((this.onBeginGetFavoritesFolderDelegate == null)) {
                this.onBeginGetFavoritesFolderDelegate = new BeginOperationDelegate(this.OnBeginGetFavoritesFolder);
            }
            if ((this.onEndGetFavoritesFolderDelegate == null)) {
                this.onEndGetFavoritesFolderDelegate = new EndOperationDelegate(this.OnEndGetFavoritesFolder);
            }
            if ((this.onGetFavoritesFolderCompletedDelegate == null)) {
                this.onGetFavoritesFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetFavoritesFolderCompleted);
            }
            // Returns immediately; the favourites list is delivered through the completed handler.
            base.InvokeAsync(this.onBeginGetFavoritesFolderDelegate, new object[] {
                        folderList}, this.onEndGetFavoritesFolderDelegate, this.onGetFavoritesFolderCompletedDelegate, userState);
        }

        /// <summary>
        /// Message-level AddContent that forwards the full request to the channel and returns the
        /// full response.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        AddContentResponse1 ContentServiceHttpPost.AddContent(AddContentRequest1 request) {
            return base.Channel.AddContent(request);
        }
        
        /// <remarks/>
        public bool AddContent(string title, string comment, string html, string summary, string FolderId, string ContentID) {
            // Fills all six request members from the parameters one to one; no value is checked or
            // transformed here.
            AddContentRequest1 inValue = new AddContentRequest1();
            inValue.title = title;
            inValue.comment = comment;
            inValue.html = html;
            inValue.summary = summary;
            inValue.FolderId = FolderId;
            inValue.ContentID = ContentID;
            // The cast reaches the explicit interface member, as in GetFolder; the call blocks
            // until the service answers.
            AddContentResponse1 retVal = ((ContentServiceHttpPost)(this)).AddContent(inValue);
            // Only the boolean member of the response is returned. A transport or service fault
            // throws instead of yielding false.
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginAddContent(AddContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginAddContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds the same six-field request as AddContent and starts it. The result is read with
        /// EndAddContent.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAddContent(string title, string comment, string html, string summary, string FolderId, string ContentID, System.AsyncCallback callback, object asyncState) {
            AddContentRequest1 inValue = new AddContentRequest1();
            inValue.title = title;
            inValue.comment = comment;
            inValue.html = html;
            inValue.summary = summary;
            inValue.FolderId = FolderId;
            inValue.ContentID = ContentID;
            return ((ContentServiceHttpPost)(this)).BeginAddContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        AddContentResponse1 ContentServiceHttpPost.EndAddContent(System.IAsyncResult result) {
            return base.Channel.EndAddContent(result);
        }
        
        /// <summary>
        /// Completes the add and returns the response's boolean; faults are thrown here.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndAddContent(System.IAsyncResult result) {
            AddContentResponse1 retVal = ((ContentServiceHttpPost)(this)).EndAddContent(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Unpacks, by position, the array from AddContentAsync: 0 title, 1 comment, 2 html, 3
        /// summary, 4 FolderId, 5 ContentID. All six are strings, so any reordering on either side
        /// would compile and, for example, send the html body as the summary.
        /// </summary>
        private System.IAsyncResult OnBeginAddContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string title = ((string)(inValues[0]));
            string comment = ((string)(inValues[1]));
            string html = ((string)(inValues[2]));
            string summary = ((string)(inValues[3]));
            string FolderId = ((string)(inValues[4]));
            string ContentID = ((string)(inValues[5]));
            return this.BeginAddContent(title, comment, html, summary, FolderId, ContentID, callback, asyncState);
        }
        
        /// <summary>
        /// The bool is boxed into the one-element result array, so Results[0] holds a boxed bool.
        /// </summary>
        private object[] OnEndAddContent(System.IAsyncResult result) {
            bool retVal = this.EndAddContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises addContentCompletedHandler on the captured context when it is set. With no
        /// handler, the outcome of the add is lost.
        /// </summary>
        private void OnAddContentCompleted(object state) {
            if ((this.addContentCompletedHandler != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.addContentCompletedHandler(this, new AddContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void AddContentAsync(string title, string comment, string html, string summary, string FolderId, string ContentID) {
            // Convenience overload that passes a null userState.
            this.AddContentAsync(title, comment, html, summary, FolderId, ContentID, null);
        }
        
        /// <remarks/>
        public void AddContentAsync(string title, string comment, string html, string summary, string FolderId, string ContentID, object userState) {
            if ((this.onBeginAddContentDelegate == null)) {
                this.onBeginAddContentDelegate = new BeginOperationDelegate(this.OnBeginAddContent);
            }
            if ((this.onEndAddContentDelegate == null)) {
                this.onEndAddContentDelegate = new EndOperationDelegate(this.OnEndAddContent);
            }
            if ((this.onAddContentCompletedDelegate == null)) {
                this.onAddContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAddContentCompleted);
            }
            // The array order here must match the six indices read in OnBeginAddContent.
            base.InvokeAsync(this.onBeginAddContentDelegate, new object[] {
                        title,
                        comment,
                        html,
                        summary,
                        FolderId,
                        ContentID}, this.onEndAddContentDelegate, this.onAddContentCompletedDelegate, userState);
        }

        /// <summary>
        /// Message-level DeleteContent forwarded to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeleteContentResponse1 ContentServiceHttpPost.DeleteContent(DeleteContentRequest1 request) {
            return base.Channel.DeleteContent(request);
        }
        
        /// <remarks/>
        public bool DeleteContent(string Id, string fId) {
            // Both identifiers go into the request as given.
            DeleteContentRequest1 inValue = new DeleteContentRequest1();
            inValue.Id = Id;
            inValue.fId = fId;
            DeleteContentResponse1 retVal = ((ContentServiceHttpPost)(this)).DeleteContent(inValue);
            // The service's boolean answer is returned; a failed call throws rather than returning
            // false.
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginDeleteContent(DeleteContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeleteContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the delete without blocking; EndDeleteContent yields the boolean.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDeleteContent(string Id, string fId, System.AsyncCallback callback, object asyncState) {
            DeleteContentRequest1 inValue = new DeleteContentRequest1();
            inValue.Id = Id;
            inValue.fId = fId;
            return ((ContentServiceHttpPost)(this)).BeginDeleteContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeleteContentResponse1 ContentServiceHttpPost.EndDeleteContent(System.IAsyncResult result) {
            return base.Channel.EndDeleteContent(result);
        }
        
        /// <summary>
        /// Completes the delete and returns the response's boolean.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDeleteContent(System.IAsyncResult result) {
            DeleteContentResponse1 retVal = ((ContentServiceHttpPost)(this)).EndDeleteContent(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Index 0 is Id and index 1 is fId, in the order DeleteContentAsync packs them.
        /// </summary>
        private System.IAsyncResult OnBeginDeleteContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string fId = ((string)(inValues[1]));
            return this.BeginDeleteContent(Id, fId, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the boolean into the single-element result array.
        /// </summary>
        private object[] OnEndDeleteContent(System.IAsyncResult result) {
            bool retVal = this.EndDeleteContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Reads the DeleteContentCompleted member directly rather than a separate handler field,
        /// as the folder and AddContent operations do. In both cases, no subscriber means the
        /// outcome is dropped.
        /// </summary>
        private void OnDeleteContentCompleted(object state) {
            if ((this.DeleteContentCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.DeleteContentCompleted(this, new DeleteContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void DeleteContentAsync(string Id, string fId) {
            // Starts the delete with a null userState.
            this.DeleteContentAsync(Id, fId, null);
        }
        
        /// <remarks/>
        public void DeleteContentAsync(string Id, string fId, object userState) {
            if ((this.onBeginDeleteContentDelegate == null)) {
                this.onBeginDeleteContentDelegate = new BeginOperationDelegate(this.OnBeginDeleteContent);
            }
            if ((this.onEndDeleteContentDelegate == null)) {
                this.onEndDeleteContentDelegate = new EndOperationDelegate(this.OnEndDeleteContent);
            }
            if ((this.onDeleteContentCompletedDelegate == null)) {
                this.onDeleteContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeleteContentCompleted);
            }
            // The argument array order, Id then fId, must stay in step with OnBeginDeleteContent.
            base.InvokeAsync(this.onBeginDeleteContentDelegate, new object[] {
                        Id,
                        fId}, this.onEndDeleteContentDelegate, this.onDeleteContentCompletedDelegate, userState);
        }

        /// <summary>
        /// Message-level DeleteFolder forwarded to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeleteFolderResponse1 ContentServiceHttpPost.DeleteFolder(DeleteFolderRequest1 request) {
            return base.Channel.DeleteFolder(request);
        }
        
        /// <remarks/>
        public bool DeleteFolder(string Id) {
            // Only the folder Id is sent.
            DeleteFolderRequest1 inValue = new DeleteFolderRequest1();
            inValue.Id = Id;
            DeleteFolderResponse1 retVal = ((ContentServiceHttpPost)(this)).DeleteFolder(inValue);
            // Returns the boolean from the response; exceptions from the channel propagate to the
            // caller.
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginDeleteFolder(DeleteFolderRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeleteFolder(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the folder delete; pass the returned IAsyncResult to EndDeleteFolder.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDeleteFolder(string Id, System.AsyncCallback callback, object asyncState) {
            DeleteFolderRequest1 inValue = new DeleteFolderRequest1();
            inValue.Id = Id;
            return ((ContentServiceHttpPost)(this)).BeginDeleteFolder(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeleteFolderResponse1 ContentServiceHttpPost.EndDeleteFolder(System.IAsyncResult result) {
            return base.Channel.EndDeleteFolder(result);
        }
        
        /// <summary>
        /// Completes the folder delete and unwraps its boolean.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDeleteFolder(System.IAsyncResult result) {
            DeleteFolderResponse1 retVal = ((ContentServiceHttpPost)(this)).EndDeleteFolder(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Reads the single Id from index 0.
        /// </summary>
        private System.IAsyncResult OnBeginDeleteFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            return this.BeginDeleteFolder(Id, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the boolean result as Results[0].
        /// </summary>
        private object[] OnEndDeleteFolder(System.IAsyncResult result) {
            bool retVal = this.EndDeleteFolder(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises DeleteFolderCompleted when it has subscribers; otherwise the outcome is
        /// discarded.
        /// </summary>
        private void OnDeleteFolderCompleted(object state) {
            if ((this.DeleteFolderCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.DeleteFolderCompleted(this, new DeleteFolderCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void DeleteFolderAsync(string Id) {
            // Starts the folder delete with a null userState.
            this.DeleteFolderAsync(Id, null);
        }
        
        /// <remarks/>
        public void DeleteFolderAsync(string Id, object userState) {
            if ((this.onBeginDeleteFolderDelegate == null)) {
                this.onBeginDeleteFolderDelegate = new BeginOperationDelegate(this.OnBeginDeleteFolder);
            }
            if ((this.onEndDeleteFolderDelegate == null)) {
                this.onEndDeleteFolderDelegate = new EndOperationDelegate(this.OnEndDeleteFolder);
            }
            if ((this.onDeleteFolderCompletedDelegate == null)) {
                this.onDeleteFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeleteFolderCompleted);
            }
            // A one-element array matching the single read in OnBeginDeleteFolder.
            base.InvokeAsync(this.onBeginDeleteFolderDelegate, new object[] {
                        Id}, this.onEndDeleteFolderDelegate, this.onDeleteFolderCompletedDelegate, userState);
        }

        /// <summary>
        /// Message-level RenameContent forwarded to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RenameContentResponse1 ContentServiceHttpPost.RenameContent(RenameContentRequest1 request) {
            return base.Channel.RenameContent(request);
        }
        
        /// <remarks/>
        public ContentData RenameContent(string Id, string Title) {
            // Sends the content Id together with the new Title.
            RenameContentRequest1 inValue = new RenameContentRequest1();
            inValue.Id = Id;
            inValue.Title = Title;
            RenameContentResponse1 retVal = ((ContentServiceHttpPost)(this)).RenameContent(inValue);
            // Returns the ContentData member of the response rather than a success flag.
            return retVal.ContentData;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginRenameContent(RenameContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRenameContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the rename; EndRenameContent returns the ContentData.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRenameContent(string Id, string Title, System.AsyncCallback callback, object asyncState) {
            RenameContentRequest1 inValue = new RenameContentRequest1();
            inValue.Id = Id;
            inValue.Title = Title;
            return ((ContentServiceHttpPost)(this)).BeginRenameContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RenameContentResponse1 ContentServiceHttpPost.EndRenameContent(System.IAsyncResult result) {
            return base.Channel.EndRenameContent(result);
        }
        
        /// <summary>
        /// Completes the rename and unwraps ContentData; faults are thrown here.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndRenameContent(System.IAsyncResult result) {
            RenameContentResponse1 retVal = ((ContentServiceHttpPost)(this)).EndRenameContent(result);
            return retVal.ContentData;
        }
        
        /// <summary>
        /// Index 0 is Id and index 1 is Title, matching RenameContentAsync.
        /// </summary>
        private System.IAsyncResult OnBeginRenameContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string Title = ((string)(inValues[1]));
            return this.BeginRenameContent(Id, Title, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the returned ContentData as the single element of Results.
        /// </summary>
        private object[] OnEndRenameContent(System.IAsyncResult result) {
            ContentData retVal = this.EndRenameContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises RenameContentCompleted on the captured context when it has subscribers.
        /// </summary>
        private void OnRenameContentCompleted(object state) {
            if ((this.RenameContentCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.RenameContentCompleted(this, new RenameContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void RenameContentAsync(string Id, string Title) {
            // Starts the rename with a null userState.
            this.RenameContentAsync(Id, Title, null);
        }
        
        /// <remarks/>
        public void RenameContentAsync(string Id, string Title, object userState) {
            if ((this.onBeginRenameContentDelegate == null)) {
                this.onBeginRenameContentDelegate = new BeginOperationDelegate(this.OnBeginRenameContent);
            }
            if ((this.onEndRenameContentDelegate == null)) {
                this.onEndRenameContentDelegate = new EndOperationDelegate(this.OnEndRenameContent);
            }
            if ((this.onRenameContentCompletedDelegate == null)) {
                this.onRenameContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRenameContentCompleted);
            }
            // Both strings share one type, so swapping Id and Title here, or in
            // OnBeginRenameContent, would compile and rename the wrong item.
            base.InvokeAsync(this.onBeginRenameContentDelegate, new object[] {
                        Id,
                        Title}, this.onEndRenameContentDelegate, this.onRenameContentCompletedDelegate, userState);
        }

        /// <summary>
        /// Message-level ApproveContent forwarded to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ApproveContentResponse1 ContentServiceHttpPost.ApproveContent(ApproveContentRequest1 request) {
            return base.Channel.ApproveContent(request);
        }
        
        /// <remarks/>
        public bool ApproveContent(string Id, string language) {
            // Sends the content Id and the language to approve it in.
            ApproveContentRequest1 inValue = new ApproveContentRequest1();
            inValue.Id = Id;
            inValue.language = language;
            ApproveContentResponse1 retVal = ((ContentServiceHttpPost)(this)).ApproveContent(inValue);
            // Returns the response's boolean; channel faults throw.
            return retVal.boolean;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpPost.BeginApproveContent(ApproveContentRequest1 request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginApproveContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the approval; EndApproveContent yields the boolean.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginApproveContent(string Id, string language, System.AsyncCallback callback, object asyncState) {
            ApproveContentRequest1 inValue = new ApproveContentRequest1();
            inValue.Id = Id;
            inValue.language = language;
            return ((ContentServiceHttpPost)(this)).BeginApproveContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ApproveContentResponse1 ContentServiceHttpPost.EndApproveContent(System.IAsyncResult result) {
            return base.Channel.EndApproveContent(result);
        }
        
        /// <summary>
        /// Completes the approval and unwraps its boolean.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndApproveContent(System.IAsyncResult result) {
            ApproveContentResponse1 retVal = ((ContentServiceHttpPost)(this)).EndApproveContent(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Index 0 is Id and index 1 is language, as packed by ApproveContentAsync.
        /// </summary>
        private System.IAsyncResult OnBeginApproveContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string Id = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginApproveContent(Id, language, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the boolean as the one element of Results.
        /// </summary>
        private object[] OnEndApproveContent(System.IAsyncResult result) {
            bool retVal = this.EndApproveContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises ApproveContentCompleted when it has subscribers; otherwise the result is dropped.
        /// </summary>
        private void OnApproveContentCompleted(object state) {
            if ((this.ApproveContentCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.ApproveContentCompleted(this, new ApproveContentCompletedEventArgs2(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void ApproveContentAsync(string Id, string language) {
            // Starts the approval with a null userState.
            this.ApproveContentAsync(Id, language, null);
        }
        
        /// <remarks/>
        public void ApproveContentAsync(string Id, string language, object userState) {
            if ((this.onBeginApproveContentDelegate == null)) {
                this.onBeginApproveContentDelegate = new BeginOperationDelegate(this.OnBeginApproveContent);
            }
            if ((this.onEndApproveContentDelegate == null)) {
                this.onEndApproveContentDelegate = new EndOperationDelegate(this.OnEndApproveContent);
            }
            if ((this.onApproveContentCompletedDelegate == null)) {
                this.onApproveContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnApproveContentCompleted);
            }
            // Returns at once; the approval result and any error reach the caller only through
            // ApproveContentCompleted.
            base.InvokeAsync(this.onBeginApproveContentDelegate, new object[] {
                        Id,
                        language}, this.onEndApproveContentDelegate, this.onApproveContentCompletedDelegate, userState);
        }
    }
}

#pragma warning restore 1591
