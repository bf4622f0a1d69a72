/*
 * Gives callers a WCF client for a remote content service, with operations to get content,
 * folders, child folders and favorites, and to add, delete, rename, approve and restore content.
 * Most operations come in three styles: a blocking call, a Begin/End pair, and an event-based
 * Async method. Each public method packs its arguments into a request message object and sends it
 * through an explicit interface implementation that forwards to the channel owned by ClientBase.
 * The single payload field of the response message is then handed back. The event style goes
 * through ClientBase.InvokeAsync, which chains an OnBegin helper, an OnEnd helper and an
 * On...Completed helper whose delegates are created on first use and cached in fields.
 */
namespace Jallavik.Sync.Communication.ContentServiceReference
{
    /// <summary>
    /// Defines methods that work with the Jallavik content service.
    /// </summary>
    public partial class ContentServiceHttpGetClient : System.ServiceModel.ClientBase<ContentServiceHttpGet>, ContentServiceHttpGet
    {
        /// <summary>
        /// Gets the content specified by ID.
        /// </summary>
        public void GetContentAsync(string id, string language, object userState)
        {
            // The three delegates are created the first time this method runs on a client instance
            // and kept in fields, so later calls reuse them instead of allocating new ones.
            if ((this.onBeginGetContentDelegate == null))
            {
                this.onBeginGetContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginGetContent);
            }
            if ((this.onEndGetContentDelegate == null))
            {
                this.onEndGetContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndGetContent);
            }
            if ((this.onGetContentCompletedDelegate == null))
            {
                this.onGetContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentCompleted);
            }
            // InvokeAsync calls the begin delegate with this array, runs the end delegate when the
            // channel call finishes, and posts the completed callback through the synchronization
            // context captured for this call; id sits at index 0 and language at index 1, the
            // order the begin helper reads them in.
            base.InvokeAsync(this.onBeginGetContentDelegate, new object[] {
                        id,
                        language}, this.onEndGetContentDelegate, this.onGetContentCompletedDelegate, userState);
        }

        /// <summary>
        /// Implementation code for the operation 'GetFolder'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFolderResponse ContentServiceHttpGet.GetFolder(GetFolderRequest request)
        {
            // Reachable only through the interface type; the request message goes straight to the
            // channel proxy that ClientBase opens for the configured endpoint, and any exception
            // from the remote call propagates to the caller with no handling here.
            return base.Channel.GetFolder(request);
        }

        /// <summary>
        /// Gets the specified folder.
        /// </summary>
        public FolderReturn GetFolder(string id, string root)
        {
            // The arguments are copied into the request message as given, with no check for null
            // or empty values before they are sent.
            GetFolderRequest inValue = new GetFolderRequest();
            inValue.id = id;
            inValue.root = root;
            // The cast to the interface is required because the message-based GetFolder is an
            // explicit implementation; without it the call would look only at this string overload
            // and not compile.
            GetFolderResponse retVal = ((ContentServiceHttpGet)(this)).GetFolder(inValue);
            // Only the FolderReturn field of the response is passed back, with no null check, so a
            // response without that field gives the caller null.
            return retVal.FolderReturn;
        }

        /// <summary>
        /// Implementation code for the operation 'GetFolder'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginGetFolder(GetFolderRequest request, System.AsyncCallback callback, object asyncState)
        {
            // Starts the channel's asynchronous call and returns its IAsyncResult, which must
            // later be passed to EndGetFolder to obtain the response message.
            return base.Channel.BeginGetFolder(request, callback, asyncState);
        }

        /// <summary>
        /// Gets the specified folder by ID.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetFolder(string id, string root, System.AsyncCallback callback, object asyncState)
        {
            // The request message is built exactly as in the synchronous GetFolder, so both styles
            // send the same id and root fields.
            GetFolderRequest inValue = new GetFolderRequest();
            inValue.id = id;
            inValue.root = root;
            // The callback and asyncState pass through untouched, so the caller's callback
            // receives an IAsyncResult whose AsyncState is the object given here.
            return ((ContentServiceHttpGet)(this)).BeginGetFolder(inValue, callback, asyncState);
        }

        /// <summary>
        /// Implementation code for the operation 'GetFolder'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFolderResponse ContentServiceHttpGet.EndGetFolder(System.IAsyncResult result)
        {
            // Completes the channel call begun by BeginGetFolder; an exception raised while the
            // call was in flight is thrown at this point.
            return base.Channel.EndGetFolder(result);
        }

        /// <summary>
        /// Gets the specified folder by ID.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public FolderReturn EndGetFolder(System.IAsyncResult result)
        {
            // Unwraps the response the same way as the synchronous GetFolder, so the Begin/End
            // style yields the same FolderReturn value.
            GetFolderResponse retVal = ((ContentServiceHttpGet)(this)).EndGetFolder(result);
            return retVal.FolderReturn;
        }

        /// <summary>
        /// InvokeAsync passes the array built in GetFolderAsync, so index 0 must hold id and index
        /// 1 root; an element that is not a string would throw InvalidCastException, while null
        /// passes the cast.
        /// </summary>
        private System.IAsyncResult OnBeginGetFolder(object[] inValues, System.AsyncCallback callback, object asyncState)
        {
            string id = ((string)(inValues[0]));
            string root = ((string)(inValues[1]));
            return this.BeginGetFolder(id, root, callback, asyncState);
        }

        /// <summary>
        /// The FolderReturn is wrapped in a one-element array, which ClientBase stores as Results
        /// of the completed-event arguments; if EndGetFolder throws, ClientBase records the
        /// exception as Error instead.
        /// </summary>
        private object[] OnEndGetFolder(System.IAsyncResult result)
        {
            FolderReturn retVal = this.EndGetFolder(result);
            return new object[] {
                    retVal};
        }

        /// <summary>
        /// Runs through the synchronization context that InvokeAsync captured when GetFolderAsync
        /// was called, not on the thread where the channel call finished.
        /// </summary>
        private void OnGetFolderCompleted(object state)
        {
            // With no subscriber the outcome, including any Error, is dropped without building
            // event arguments.
            if ((this.GetFolderCompleted != null))
            {
                // The state is the InvokeAsyncCompletedEventArgs that ClientBase creates for this
                // call, so the cast holds whenever this method is reached through InvokeAsync.
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                // Results, Error, Cancelled and UserState are copied into the operation-specific
                // arguments; when Error is set the Results array from OnEndGetFolder was never
                // produced.
                this.GetFolderCompleted(this, new GetFolderCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Gets the specified folder by ID.
        /// </summary>
        public void GetFolderAsync(string id, string root)
        {
            // Passes null as userState, so the completed event gives handlers no token to tell
            // overlapping GetFolder calls apart.
            this.GetFolderAsync(id, root, null);
        }

        /// <summary>
        /// Gets the specified folder by ID.
        /// </summary>
        public void GetFolderAsync(string id, string root, object userState)
        {
            // Cached delegates for GetFolder, created once per client instance and reused on every
            // later GetFolderAsync call.
            if ((this.onBeginGetFolderDelegate == null))
            {
                this.onBeginGetFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginGetFolder);
            }
            if ((this.onEndGetFolderDelegate == null))
            {
                this.onEndGetFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndGetFolder);
            }
            if ((this.onGetFolderCompletedDelegate == null))
            {
                this.onGetFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetFolderCompleted);
            }
            // id is packed at index 0 and root at index 1; OnBeginGetFolder reads the same
            // indexes, so changing the order here without changing it there would swap the two
            // values sent to the service.
            base.InvokeAsync(this.onBeginGetFolderDelegate, new object[] {
                        id,
                        root}, this.onEndGetFolderDelegate, this.onGetFolderCompletedDelegate, userState);
        }

        /// <summary>
        /// Implementation code for the operation 'GetChildFolders'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildFoldersResponse ContentServiceHttpGet.GetChildFolders(GetChildFoldersRequest request)
        {
            // Forwards the child-folder request message to the channel and returns the raw
            // response message unchanged.
            return base.Channel.GetChildFolders(request);
        }

        /// <summary>
        /// Gets the specified folder's child folders by ID.
        /// </summary>
        public FolderReturn[] GetChildFolders(string folderId)
        {
            // Only folderId is carried in the request; the response's ArrayOfFolderReturn comes
            // back as received, so it may be null or empty depending on the service.
            GetChildFoldersRequest inValue = new GetChildFoldersRequest();
            inValue.folderId = folderId;
            // Same interface cast as in GetFolder, needed to reach the explicit message-based
            // implementation from this overload.
            GetChildFoldersResponse retVal = ((ContentServiceHttpGet)(this)).GetChildFolders(inValue);
            return retVal.ArrayOfFolderReturn;
        }

        /// <summary>
        /// Implementation code for the operation 'GetChildFolders'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginGetChildFolders(GetChildFoldersRequest request, System.AsyncCallback callback, object asyncState)
        {
            // Starts the asynchronous child-folder call on the channel; the IAsyncResult returned
            // must be given to EndGetChildFolders.
            return base.Channel.BeginGetChildFolders(request, callback, asyncState);
        }

        /// <summary>
        /// Gets the specified folder's child folders by ID.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetChildFolders(string folderId, System.AsyncCallback callback, object asyncState)
        {
            GetChildFoldersRequest inValue = new GetChildFoldersRequest();
            inValue.folderId = folderId;
            // The callback and asyncState are handed to the channel unchanged, so completion is
            // signalled the way the channel chooses, not on a captured context.
            return ((ContentServiceHttpGet)(this)).BeginGetChildFolders(inValue, callback, asyncState);
        }

        /// <summary>
        /// Implementation code for the operation 'GetChildFolders'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildFoldersResponse ContentServiceHttpGet.EndGetChildFolders(System.IAsyncResult result)
        {
            // Finishes the channel call and returns the whole response message; any error from the
            // remote call is raised here.
            return base.Channel.EndGetChildFolders(result);
        }

        /// <summary>
        /// Gets the specified folder's child folders by ID.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public FolderReturn[] EndGetChildFolders(System.IAsyncResult result)
        {
            // Takes the array field from the response, matching what the synchronous
            // GetChildFolders returns.
            GetChildFoldersResponse retVal = ((ContentServiceHttpGet)(this)).EndGetChildFolders(result);
            return retVal.ArrayOfFolderReturn;
        }

        private System.IAsyncResult OnBeginGetChildFolders(object[] inValues, System.AsyncCallback callback, object asyncState)
        {
            // Index 0 of the array from GetChildFoldersAsync holds folderId, the only argument
            // this operation packs.
            string folderId = ((string)(inValues[0]));
            return this.BeginGetChildFolders(folderId, callback, asyncState);
        }

        private object[] OnEndGetChildFolders(System.IAsyncResult result)
        {
            // The FolderReturn array itself becomes the single element of the Results array, so a
            // null array yields a one-element array holding null.
            FolderReturn[] retVal = this.EndGetChildFolders(result);
            return new object[] {
                    retVal};
        }

        private void OnGetChildFoldersCompleted(object state)
        {
            // Event arguments are built only when a handler is attached to
            // GetChildFoldersCompleted.
            if ((this.GetChildFoldersCompleted != null))
            {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                // Errors and cancellation reach handlers only through these arguments, because the
                // asynchronous path reports rather than throws them.
                this.GetChildFoldersCompleted(this, new GetChildFoldersCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Gets the specified folder's child folders by ID.
        /// </summary>
        public void GetChildFoldersAsync(string folderId)
        {
            // Delegates to the overload below with a null userState.
            this.GetChildFoldersAsync(folderId, null);
        }

        /// <summary>
        /// Gets the specified folder's child folders by ID.
        /// </summary>
        public void GetChildFoldersAsync(string folderId, object userState)
        {
            // The delegate fields are filled on the first call only; afterwards each call goes
            // straight to InvokeAsync.
            if ((this.onBeginGetChildFoldersDelegate == null))
            {
                this.onBeginGetChildFoldersDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginGetChildFolders);
            }
            if ((this.onEndGetChildFoldersDelegate == null))
            {
                this.onEndGetChildFoldersDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndGetChildFolders);
            }
            if ((this.onGetChildFoldersCompletedDelegate == null))
            {
                this.onGetChildFoldersCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetChildFoldersCompleted);
            }
            // A one-element array holding folderId, read back at index 0 by
            // OnBeginGetChildFolders.
            base.InvokeAsync(this.onBeginGetChildFoldersDelegate, new object[] {
                        folderId}, this.onEndGetChildFoldersDelegate, this.onGetChildFoldersCompletedDelegate, userState);
        }

        /// <summary>
        /// Implementation code for the operation 'GetFavoritesFolder'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFavoritesFolderResponse ContentServiceHttpGet.GetFavoritesFolder(GetFavoritesFolderRequest request)
        {
            // Forwards the favorites request message to the channel proxy and returns its response
            // message.
            return base.Channel.GetFavoritesFolder(request);
        }

        /// <summary>
        /// Gets the specified folders.
        /// </summary>
        public FolderData[] GetFavoritesFolder(string folderList)
        {
            // folderList is sent as one string in the request; any splitting of it into several
            // folders happens on the service side, not in this client.
            GetFavoritesFolderRequest inValue = new GetFavoritesFolderRequest();
            inValue.folderList = folderList;
            GetFavoritesFolderResponse retVal = ((ContentServiceHttpGet)(this)).GetFavoritesFolder(inValue);
            // The FolderData array from the response is returned as received, with no copying or
            // null check.
            return retVal.ArrayOfFolderData;
        }

        /// <summary>
        /// Implementation code for the operation 'GetFavoritesFolder'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginGetFavoritesFolder(GetFavoritesFolderRequest request, System.AsyncCallback callback, object asyncState)
        {
            // Begins the asynchronous favorites call; pair it with EndGetFavoritesFolder using the
            // returned IAsyncResult.
            return base.Channel.BeginGetFavoritesFolder(request, callback, asyncState);
        }

        /// <summary>
        /// Gets the specified folders.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetFavoritesFolder(string folderList, System.AsyncCallback callback, object asyncState)
        {
            GetFavoritesFolderRequest inValue = new GetFavoritesFolderRequest();
            inValue.folderList = folderList;
            // Builds the same request as the synchronous overload and starts it through the
            // explicit interface member.
            return ((ContentServiceHttpGet)(this)).BeginGetFavoritesFolder(inValue, callback, asyncState);
        }

        /// <summary>
        /// Implementation code for the operation 'GetFavoritesFolder'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetFavoritesFolderResponse ContentServiceHttpGet.EndGetFavoritesFolder(System.IAsyncResult result)
        {
            // Ends the channel call and returns the response message; a failed remote call throws
            // here.
            return base.Channel.EndGetFavoritesFolder(result);
        }

        /// <summary>
        /// Gets the specified folders.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public FolderData[] EndGetFavoritesFolder(System.IAsyncResult result)
        {
            // Unwraps ArrayOfFolderData, matching the synchronous GetFavoritesFolder.
            GetFavoritesFolderResponse retVal = ((ContentServiceHttpGet)(this)).EndGetFavoritesFolder(result);
            return retVal.ArrayOfFolderData;
        }

        private System.IAsyncResult OnBeginGetFavoritesFolder(object[] inValues, System.AsyncCallback callback, object asyncState)
        {
            // The array from GetFavoritesFolderAsync carries folderList at index 0.
            string folderList = ((string)(inValues[0]));
            return this.BeginGetFavoritesFolder(folderList, callback, asyncState);
        }

        private object[] OnEndGetFavoritesFolder(System.IAsyncResult result)
        {
            // The FolderData array is wrapped as the sole element of the Results array for the
            // completed event.
            FolderData[] retVal = this.EndGetFavoritesFolder(result);
            return new object[] {
                    retVal};
        }

        private void OnGetFavoritesFolderCompleted(object state)
        {
            // Raises GetFavoritesFolderCompleted only when a handler is attached; otherwise the
            // result is discarded.
            if ((this.GetFavoritesFolderCompleted != null))
            {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.GetFavoritesFolderCompleted(this, new GetFavoritesFolderCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Gets the specified folders.
        /// </summary>
        public void GetFavoritesFolderAsync(string folderList)
        {
            // Uses a null userState, so handlers cannot tell concurrent favorites requests apart.
            this.GetFavoritesFolderAsync(folderList, null);
        }

        /// <summary>
        /// Gets the specified folders.
        /// </summary>
        public void GetFavoritesFolderAsync(string folderList, object userState)
        {
            // First call creates and caches the favorites delegates; later calls reuse them.
            if ((this.onBeginGetFavoritesFolderDelegate == null))
            {
                this.onBeginGetFavoritesFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginGetFavoritesFolder);
            }
            if ((this.onEndGetFavoritesFolderDelegate == null))
            {
                this.onEndGetFavoritesFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndGetFavoritesFolder);
            }
            if ((this.onGetFavoritesFolderCompletedDelegate == null))
            {
                this.onGetFavoritesFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetFavoritesFolderCompleted);
            }
            // folderList is the only element, at index 0 as OnBeginGetFavoritesFolder expects.
            base.InvokeAsync(this.onBeginGetFavoritesFolderDelegate, new object[] {
                        folderList}, this.onEndGetFavoritesFolderDelegate, this.onGetFavoritesFolderCompletedDelegate, userState);
        }

        /// <summary>
        /// Implementation code for the operation 'AddContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        AddContentResponse ContentServiceHttpGet.AddContent(AddContentRequest request)
        {
            // Forwards the add request to the channel and returns the raw response message.
            return base.Channel.AddContent(request);
        }

        /// <summary>
        /// Addes content to the specified folder (One per language).
        /// </summary>
        public bool AddContent(string title, string comment, string html, string summary, string FolderId, string ContentID)
        {
            // All six arguments are copied into the request message with no validation.
            AddContentRequest inValue = new AddContentRequest();
            inValue.title = title;
            // The @ prefix only lets a member named comment be used as a C# identifier; the field
            // sent is still comment.
            inValue.@comment = comment;
            inValue.html = html;
            inValue.summary = summary;
            inValue.FolderId = FolderId;
            inValue.ContentID = ContentID;
            AddContentResponse retVal = ((ContentServiceHttpGet)(this)).AddContent(inValue);
            // The service's success flag is read from the boolean field of the response; the @
            // prefix is needed because boolean is a C# keyword.
            return retVal.@boolean;
        }

        /// <summary>
        /// Implementation code for the operation 'AddContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginAddContent(AddContentRequest request, System.AsyncCallback callback, object asyncState)
        {
            // Starts the asynchronous add call on the channel and returns the IAsyncResult to give
            // to EndAddContent.
            return base.Channel.BeginAddContent(request, callback, asyncState);
        }

        /// <summary>
        /// Addes content to the specified folder (One per language).
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAddContent(string title, string comment, string html, string summary, string FolderId, string ContentID, System.AsyncCallback callback, object asyncState)
        {
            // Builds the same six-field request as the synchronous AddContent so both styles send
            // identical messages.
            AddContentRequest inValue = new AddContentRequest();
            inValue.title = title;
            inValue.@comment = comment;
            inValue.html = html;
            inValue.summary = summary;
            inValue.FolderId = FolderId;
            inValue.ContentID = ContentID;
            return ((ContentServiceHttpGet)(this)).BeginAddContent(inValue, callback, asyncState);
        }

        /// <summary>
        /// Implementation code for the operation 'AddContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        AddContentResponse ContentServiceHttpGet.EndAddContent(System.IAsyncResult result)
        {
            // Completes the add call and returns the response message; errors from the remote call
            // are thrown here.
            return base.Channel.EndAddContent(result);
        }

        /// <summary>
        /// Addes content to the specified folder (One per language).
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndAddContent(System.IAsyncResult result)
        {
            // Returns the same boolean field as the synchronous AddContent.
            AddContentResponse retVal = ((ContentServiceHttpGet)(this)).EndAddContent(result);
            return retVal.@boolean;
        }

        /// <summary>
        /// The six values are read back by position, so their order must match AddContentAsync.
        /// </summary>
        private System.IAsyncResult OnBeginAddContent(object[] inValues, System.AsyncCallback callback, object asyncState)
        {
            string title = ((string)(inValues[0]));
            string comment = ((string)(inValues[1]));
            string html = ((string)(inValues[2]));
            string summary = ((string)(inValues[3]));
            string FolderId = ((string)(inValues[4]));
            string ContentID = ((string)(inValues[5]));
            // With inValues of title, comment, html, summary, FolderId and ContentID, indexes 0 to
            // 5 map to the same-named parameters; moving html to index 0 in AddContentAsync would
            // send it as the title here.
            return this.BeginAddContent(title, comment, html, summary, FolderId, ContentID, callback, asyncState);
        }

        private object[] OnEndAddContent(System.IAsyncResult result)
        {
            // The boolean is boxed into the one-element Results array that the completed event
            // receives.
            bool retVal = this.EndAddContent(result);
            return new object[] {
                    retVal};
        }

        private void OnAddContentCompleted(object state)
        {
            // AddContentCompleted is raised only when a handler is attached; with none, a failed
            // add goes unreported on this path.
            if ((this.AddContentCompleted != null))
            {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.AddContentCompleted(this, new AddContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Addes content to the specified folder (One per language).
        /// </summary>
        public void AddContentAsync(string title, string comment, string html, string summary, string FolderId, string ContentID)
        {
            // Passes null as userState for the seven-argument overload.
            this.AddContentAsync(title, comment, html, summary, FolderId, ContentID, null);
        }

        /// <summary>
        /// Addes content to the specified folder (One per language).
        /// </summary>
        public void AddContentAsync(string title, string comment, string html, string summary, string FolderId, string ContentID, object userState)
        {
            // Caches the three AddContent delegates on first use, one set per client instance.
            if ((this.onBeginAddContentDelegate == null))
            {
                this.onBeginAddContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginAddContent);
            }
            if ((this.onEndAddContentDelegate == null))
            {
                this.onEndAddContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndAddContent);
            }
            if ((this.onAddContentCompletedDelegate == null))
            {
                this.onAddContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAddContentCompleted);
            }
            // The six values are packed at indexes 0 to 5 in the order OnBeginAddContent reads
            // them.
            base.InvokeAsync(this.onBeginAddContentDelegate, new object[] {
                        title,
                        comment,
                        html,
                        summary,
                        FolderId,
                        ContentID}, this.onEndAddContentDelegate, this.onAddContentCompletedDelegate, userState);
        }

        /// <summary>
        /// Implementation code for the operation 'DeleteContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeleteContentResponse ContentServiceHttpGet.DeleteContent(DeleteContentRequest request)
        {
            // Forwards the delete-content request message to the channel proxy.
            return base.Channel.DeleteContent(request);
        }

        /// <summary>
        /// Deletes content.
        /// </summary>
        public bool DeleteContent(string Id, string fId)
        {
            // Id and fId are sent together in one request as given.
            DeleteContentRequest inValue = new DeleteContentRequest();
            inValue.Id = Id;
            inValue.fId = fId;
            DeleteContentResponse retVal = ((ContentServiceHttpGet)(this)).DeleteContent(inValue);
            // Returns the boolean field of the response as the result of the delete.
            return retVal.@boolean;
        }

        /// <summary>
        /// Implementation code for the operation 'DeleteContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginDeleteContent(DeleteContentRequest request, System.AsyncCallback callback, object asyncState)
        {
            // Starts the asynchronous delete-content call; the IAsyncResult must go to
            // EndDeleteContent.
            return base.Channel.BeginDeleteContent(request, callback, asyncState);
        }

        /// <summary>
        /// Deletes content.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDeleteContent(string Id, string fId, System.AsyncCallback callback, object asyncState)
        {
            DeleteContentRequest inValue = new DeleteContentRequest();
            inValue.Id = Id;
            inValue.fId = fId;
            // Builds the same two-field request as the synchronous DeleteContent and starts it
            // through the interface.
            return ((ContentServiceHttpGet)(this)).BeginDeleteContent(inValue, callback, asyncState);
        }

        /// <summary>
        /// Implementation code for the operation 'DeleteContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeleteContentResponse ContentServiceHttpGet.EndDeleteContent(System.IAsyncResult result)
        {
            // Finishes the channel call; errors from the remote delete surface here.
            return base.Channel.EndDeleteContent(result);
        }

        /// <summary>
        /// Deletes content.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDeleteContent(System.IAsyncResult result)
        {
            // Unwraps the boolean the same way as the synchronous DeleteContent.
            DeleteContentResponse retVal = ((ContentServiceHttpGet)(this)).EndDeleteContent(result);
            return retVal.@boolean;
        }

        private System.IAsyncResult OnBeginDeleteContent(object[] inValues, System.AsyncCallback callback, object asyncState)
        {
            // Id is read from index 0 and fId from index 1, the order DeleteContentAsync uses.
            string Id = ((string)(inValues[0]));
            string fId = ((string)(inValues[1]));
            return this.BeginDeleteContent(Id, fId, callback, asyncState);
        }

        private object[] OnEndDeleteContent(System.IAsyncResult result)
        {
            // The boolean becomes the single element of Results for the completed event.
            bool retVal = this.EndDeleteContent(result);
            return new object[] {
                    retVal};
        }

        private void OnDeleteContentCompleted(object state)
        {
            // The completion is reported through deleteContentCompleted, and only when it is not
            // null.
            if ((this.deleteContentCompleted != null))
            {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                // Builds DeleteContentCompletedEventArgs1 from the ClientBase arguments and
                // invokes deleteContentCompleted with this client as sender.
                this.deleteContentCompleted(this, new DeleteContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Deletes content.
        /// </summary>
        public void DeleteContentAsync(string Id, string fId)
        {
            // Supplies a null userState to the three-argument overload.
            this.DeleteContentAsync(Id, fId, null);
        }

        /// <summary>
        /// Deletes content.
        /// </summary>
        public void DeleteContentAsync(string Id, string fId, object userState)
        {
            // The DeleteContent delegates are created once and reused for later calls on this
            // client.
            if ((this.onBeginDeleteContentDelegate == null))
            {
                this.onBeginDeleteContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginDeleteContent);
            }
            if ((this.onEndDeleteContentDelegate == null))
            {
                this.onEndDeleteContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndDeleteContent);
            }
            if ((this.onDeleteContentCompletedDelegate == null))
            {
                this.onDeleteContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeleteContentCompleted);
            }
            // Id then fId, matching the indexes read by OnBeginDeleteContent.
            base.InvokeAsync(this.onBeginDeleteContentDelegate, new object[] {
                        Id,
                        fId}, this.onEndDeleteContentDelegate, this.onDeleteContentCompletedDelegate, userState);
        }

        /// <summary>
        /// Implementation code for the operation 'DeleteFolder'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeleteFolderResponse ContentServiceHttpGet.DeleteFolder(DeleteFolderRequest request)
        {
            // Forwards the delete-folder request to the channel and returns its response message.
            return base.Channel.DeleteFolder(request);
        }

        /// <summary>
        /// Deletes folder.
        /// </summary>
        public bool DeleteFolder(string Id)
        {
            // Only the folder Id goes into the request; what happens to the folder's content is
            // decided by the service.
            DeleteFolderRequest inValue = new DeleteFolderRequest();
            inValue.Id = Id;
            DeleteFolderResponse retVal = ((ContentServiceHttpGet)(this)).DeleteFolder(inValue);
            // The boolean field of the response is returned as the outcome of the delete.
            return retVal.@boolean;
        }

        /// <summary>
        /// Implementation code for the operation 'DeleteFolder'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginDeleteFolder(DeleteFolderRequest request, System.AsyncCallback callback, object asyncState)
        {
            // Begins the asynchronous folder delete; pair it with EndDeleteFolder.
            return base.Channel.BeginDeleteFolder(request, callback, asyncState);
        }

        /// <summary>
        /// Deletes folder.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDeleteFolder(string Id, System.AsyncCallback callback, object asyncState)
        {
            DeleteFolderRequest inValue = new DeleteFolderRequest();
            inValue.Id = Id;
            // Starts the same single-field request as the synchronous DeleteFolder through the
            // explicit member.
            return ((ContentServiceHttpGet)(this)).BeginDeleteFolder(inValue, callback, asyncState);
        }

        /// <summary>
        /// Implementation code for the operation 'DeleteFolder'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeleteFolderResponse ContentServiceHttpGet.EndDeleteFolder(System.IAsyncResult result)
        {
            // Completes the folder delete and returns the response; failures are thrown here.
            return base.Channel.EndDeleteFolder(result);
        }

        /// <summary>
        /// Deletes folder.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDeleteFolder(System.IAsyncResult result)
        {
            // Returns the same boolean as the synchronous DeleteFolder.
            DeleteFolderResponse retVal = ((ContentServiceHttpGet)(this)).EndDeleteFolder(result);
            return retVal.@boolean;
        }

        private System.IAsyncResult OnBeginDeleteFolder(object[] inValues, System.AsyncCallback callback, object asyncState)
        {
            // The array from DeleteFolderAsync holds Id at index 0.
            string Id = ((string)(inValues[0]));
            return this.BeginDeleteFolder(Id, callback, asyncState);
        }

        private object[] OnEndDeleteFolder(System.IAsyncResult result)
        {
            // Wraps the boolean as the sole element of Results for the completed event.
            bool retVal = this.EndDeleteFolder(result);
            return new object[] {
                    retVal};
        }

        private void OnDeleteFolderCompleted(object state)
        {
            // The outcome goes to deleteFolderCompleted only when that handler is not null.
            if ((this.deleteFolderCompleted != null))
            {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.deleteFolderCompleted(this, new DeleteFolderCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Deletes folder.
        /// </summary>
        public void DeleteFolderAsync(string Id)
        {
            // Passes null as userState to the two-argument overload.
            this.DeleteFolderAsync(Id, null);
        }

        /// <summary>
        /// Deletes folder.
        /// </summary>
        public void DeleteFolderAsync(string Id, object userState)
        {
            // The DeleteFolder delegates are filled in on first use and kept for reuse.
            if ((this.onBeginDeleteFolderDelegate == null))
            {
                this.onBeginDeleteFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginDeleteFolder);
            }
            if ((this.onEndDeleteFolderDelegate == null))
            {
                this.onEndDeleteFolderDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndDeleteFolder);
            }
            if ((this.onDeleteFolderCompletedDelegate == null))
            {
                this.onDeleteFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeleteFolderCompleted);
            }
            // Id alone, at index 0, as OnBeginDeleteFolder expects.
            base.InvokeAsync(this.onBeginDeleteFolderDelegate, new object[] {
                        Id}, this.onEndDeleteFolderDelegate, this.onDeleteFolderCompletedDelegate, userState);
        }

        /// <summary>
        /// Implementation code for the operation 'RenameContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RenameContentResponse ContentServiceHttpGet.RenameContent(RenameContentRequest request)
        {
            // Forwards the rename request to the channel proxy and returns its response message.
            return base.Channel.RenameContent(request);
        }

        /// <summary>
        /// Rename content.
        /// </summary>
        public ContentData RenameContent(string Id, string Title)
        {
            // Id and Title are copied into the request unchecked, so an empty Title is sent as is.
            RenameContentRequest inValue = new RenameContentRequest();
            inValue.Id = Id;
            inValue.Title = Title;
            RenameContentResponse retVal = ((ContentServiceHttpGet)(this)).RenameContent(inValue);
            // Unlike the other write operations this returns a ContentData object from the
            // response rather than a boolean, and it is null if the response carries none.
            return retVal.ContentData;
        }

        /// <summary>
        /// Implementation code for the operation 'RenameContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginRenameContent(RenameContentRequest request, System.AsyncCallback callback, object asyncState)
        {
            // Starts the asynchronous rename; the IAsyncResult must go to EndRenameContent.
            return base.Channel.BeginRenameContent(request, callback, asyncState);
        }

        /// <summary>
        /// Rename content.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginRenameContent(string Id, string Title, System.AsyncCallback callback, object asyncState)
        {
            RenameContentRequest inValue = new RenameContentRequest();
            inValue.Id = Id;
            inValue.Title = Title;
            // Builds the same Id and Title request as the synchronous RenameContent and starts it
            // through the interface.
            return ((ContentServiceHttpGet)(this)).BeginRenameContent(inValue, callback, asyncState);
        }

        /// <summary>
        /// Implementation code for the operation 'RenameContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RenameContentResponse ContentServiceHttpGet.EndRenameContent(System.IAsyncResult result)
        {
            // Completes the rename and returns the response message; errors from the remote call
            // appear here.
            return base.Channel.EndRenameContent(result);
        }

        /// <summary>
        /// Rename content.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndRenameContent(System.IAsyncResult result)
        {
            // Unwraps ContentData exactly as the synchronous RenameContent does.
            RenameContentResponse retVal = ((ContentServiceHttpGet)(this)).EndRenameContent(result);
            return retVal.ContentData;
        }

        private System.IAsyncResult OnBeginRenameContent(object[] inValues, System.AsyncCallback callback, object asyncState)
        {
            // Id comes from index 0 and Title from index 1, the order RenameContentAsync packs
            // them in.
            string Id = ((string)(inValues[0]));
            string Title = ((string)(inValues[1]));
            return this.BeginRenameContent(Id, Title, callback, asyncState);
        }

        private object[] OnEndRenameContent(System.IAsyncResult result)
        {
            // The ContentData object becomes the single element of Results, or a null element if
            // the service returned none.
            ContentData retVal = this.EndRenameContent(result);
            return new object[] {
                    retVal};
        }

        private void OnRenameContentCompleted(object state)
        {
            // Reports through renameContentCompleted, and only when that handler is set.
            if ((this.renameContentCompleted != null))
            {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.renameContentCompleted(this, new RenameContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Rename content.
        /// </summary>
        public void RenameContentAsync(string Id, string Title)
        {
            // Supplies a null userState to the three-argument overload.
            this.RenameContentAsync(Id, Title, null);
        }

        /// <summary>
        /// Rename content.
        /// </summary>
        public void RenameContentAsync(string Id, string Title, object userState)
        {
            // The RenameContent delegates are created once per client instance and reused.
            if ((this.onBeginRenameContentDelegate == null))
            {
                this.onBeginRenameContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginRenameContent);
            }
            if ((this.onEndRenameContentDelegate == null))
            {
                this.onEndRenameContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndRenameContent);
            }
            if ((this.onRenameContentCompletedDelegate == null))
            {
                this.onRenameContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRenameContentCompleted);
            }
            // Id at index 0 and Title at index 1, matching OnBeginRenameContent.
            base.InvokeAsync(this.onBeginRenameContentDelegate, new object[] {
                        Id,
                        Title}, this.onEndRenameContentDelegate, this.onRenameContentCompletedDelegate, userState);
        }

        /// <summary>
        /// Implementation code for the operation 'ApproveContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ApproveContentResponse ContentServiceHttpGet.ApproveContent(ApproveContentRequest request)
        {
            // Forwards the approve request message to the channel and returns its response.
            return base.Channel.ApproveContent(request);
        }

        /// <summary>
        /// Approve content.
        /// </summary>
        public bool ApproveContent(string Id, string language)
        {
            // Id and language are sent together, so the approval is requested for the given
            // language of the item.
            ApproveContentRequest inValue = new ApproveContentRequest();
            inValue.Id = Id;
            inValue.language = language;
            ApproveContentResponse retVal = ((ContentServiceHttpGet)(this)).ApproveContent(inValue);
            // Returns the boolean field of the response as the approval outcome.
            return retVal.@boolean;
        }

        /// <summary>
        /// Implementation code for the operation 'ApproveContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginApproveContent(ApproveContentRequest request, System.AsyncCallback callback, object asyncState)
        {
            // Begins the asynchronous approval; the IAsyncResult must go to EndApproveContent.
            return base.Channel.BeginApproveContent(request, callback, asyncState);
        }

        /// <summary>
        /// Approve content.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginApproveContent(string Id, string language, System.AsyncCallback callback, object asyncState)
        {
            ApproveContentRequest inValue = new ApproveContentRequest();
            inValue.Id = Id;
            inValue.language = language;
            // Starts the same Id and language request as the synchronous ApproveContent through
            // the explicit member.
            return ((ContentServiceHttpGet)(this)).BeginApproveContent(inValue, callback, asyncState);
        }

        /// <summary>
        /// Implementation code for the operation 'ApproveContent'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ApproveContentResponse ContentServiceHttpGet.EndApproveContent(System.IAsyncResult result)
        {
            // Finishes the approval call; remote errors are thrown here.
            return base.Channel.EndApproveContent(result);
        }

        /// <summary>
        /// Approve content.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndApproveContent(System.IAsyncResult result)
        {
            // Unwraps the boolean as the synchronous ApproveContent does.
            ApproveContentResponse retVal = ((ContentServiceHttpGet)(this)).EndApproveContent(result);
            return retVal.@boolean;
        }

        private System.IAsyncResult OnBeginApproveContent(object[] inValues, System.AsyncCallback callback, object asyncState)
        {
            // Id is at index 0 and language at index 1, as packed by ApproveContentAsync.
            string Id = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginApproveContent(Id, language, callback, asyncState);
        }

        private object[] OnEndApproveContent(System.IAsyncResult result)
        {
            // The boolean is boxed into the one-element Results array for the completed event.
            bool retVal = this.EndApproveContent(result);
            return new object[] {
                    retVal};
        }

        private void OnApproveContentCompleted(object state)
        {
            // Raises approveContentCompleted only when a handler is attached.
            if ((this.approveContentCompleted != null))
            {
                System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentServiceHttpGet>.InvokeAsyncCompletedEventArgs)(state));
                this.approveContentCompleted(this, new ApproveContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Approve content.
        /// </summary>
        public void ApproveContentAsync(string Id, string language)
        {
            // Passes null as userState to the three-argument overload.
            this.ApproveContentAsync(Id, language, null);
        }

        /// <summary>
        /// Approve content.
        /// </summary>
        public void ApproveContentAsync(string Id, string language, object userState)
        {
            // Caches the ApproveContent delegates on first use for reuse by later calls.
            if ((this.onBeginApproveContentDelegate == null))
            {
                this.onBeginApproveContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.BeginOperationDelegate(this.OnBeginApproveContent);
            }
            if ((this.onEndApproveContentDelegate == null))
            {
                this.onEndApproveContentDelegate = new System.ServiceModel.ClientBase<ContentServiceHttpGet>.EndOperationDelegate(this.OnEndApproveContent);
            }
            if ((this.onApproveContentCompletedDelegate == null))
            {
                this.onApproveContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnApproveContentCompleted);
            }
            // Id then language, at the indexes OnBeginApproveContent reads.
            base.InvokeAsync(this.onBeginApproveContentDelegate, new object[] {
                        Id,
                        language}, this.onEndApproveContentDelegate, this.onApproveContentCompletedDelegate, userState);
        }

        /// <summary>
        /// Implementation code for the operation 'RestoreHistroy'.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        RestoreHistroyResponse ContentServiceHttpGet.RestoreHistroy(RestoreHistroyRequest request)
        {
            // Forwards the RestoreHistroy request message to the channel proxy and returns its
            // response unchanged.
            return base.Channel.RestoreHistroy(request);
        }

        /// <summary>
        /// Restore content history.
        /// </summary>
        public bool RestoreHistroy(string Id, string HistoryId)
        {
            // Both the item Id and the HistoryId are sent, so the service is told which stored
            // history entry of which item to restore.
            RestoreHistroyRequest inValue = new RestoreHistroyRequest();
            inValue.Id = Id;
            inValue.HistoryId = HistoryId;
            // The interface cast reaches the explicit message-based RestoreHistroy; any exception
            // from the channel propagates to the caller.
            RestoreHistroyResponse retVal = ((ContentServiceHttpGet)(this)).RestoreHistroy(inValue);
            // Returns the boolean field of the response as the outcome of the restore.
            return retVal.@boolean;
        }
    }
}
