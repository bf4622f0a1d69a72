#pragma warning disable 1591

namespace Jallavik.DbSync.Framework.ContentWebService {
    
    
    public partial class ContentSoapClient : System.ServiceModel.ClientBase<ContentSoap>, ContentSoap {
        
        /// <summary>
        /// Begin adapter that InvokeAsync calls with the array built in CopyContentToFolderAsync.
        /// It unpacks that array by position and starts the real Begin call, so the indexes here
        /// must match the order of that array exactly.
        /// </summary>
        private System.IAsyncResult OnBeginCopyContentToFolder(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            string ContentID = ((string)(inValues[2]));
            // Unboxing with (long) needs the slot to hold a boxed long. The array is filled from a
            // long parameter, so this holds; a boxed int at this slot would throw
            // InvalidCastException.
            long FolderID = ((long)(inValues[3]));
            string Language = ((string)(inValues[4]));
            bool Publish = ((bool)(inValues[5]));
            // The callback and asyncState come from InvokeAsync, not from the user, so its own end
            // delegate runs when the call finishes.
            return this.BeginCopyContentToFolder(AuthenticationHeader, RequestInfoParameters, ContentID, FolderID, Language, Publish, callback, asyncState);
        }
        
        /// <summary>
        /// End adapter: finishes the call and wraps the single ContentData result in a one-element
        /// array, which becomes Results[0] in the completed event args.
        /// </summary>
        private object[] OnEndCopyContentToFolder(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.ContentData retVal = this.EndCopyContentToFolder(result);
            // A one-element array is used because InvokeAsync passes results as object[]; the
            // event args class reads the value back from the same position.
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback that InvokeAsync posts through the synchronization context captured
        /// when the call started, so in a UI app the event is raised on that context's thread.
        /// </summary>
        private void OnCopyContentToFolderCompleted(object state) {
            // With no subscribers the result, any error and the cancel flag are all dropped;
            // nothing else reports the outcome of an Async call.
            if ((this.CopyContentToFolderCompleted != null)) {
                // The state object is the InvokeAsyncCompletedEventArgs that ClientBase builds,
                // holding the Results array from OnEndCopyContentToFolder plus Error, Cancelled
                // and UserState.
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                // The typed args are built from the raw results array; if the call failed, Error
                // is set instead of a usable result.
                this.CopyContentToFolderCompleted(this, new CopyContentToFolderCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void CopyContentToFolderAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentID, long FolderID, string Language, bool Publish) {
            // Short form that passes a null userState, so callers cannot tell apart the
            // completions of overlapping calls by their state.
            this.CopyContentToFolderAsync(AuthenticationHeader, RequestInfoParameters, ContentID, FolderID, Language, Publish, null);
        }
        
        /// <remarks/>
        public void CopyContentToFolderAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentID, long FolderID, string Language, bool Publish, object userState) {
            // The three delegates are created on the first Async call and kept in fields for later
            // calls on this client, so each call does not allocate new delegates.
            if ((this.onBeginCopyContentToFolderDelegate == null)) {
                this.onBeginCopyContentToFolderDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginCopyContentToFolder);
            }
            if ((this.onEndCopyContentToFolderDelegate == null)) {
                this.onEndCopyContentToFolderDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndCopyContentToFolder);
            }
            // SendOrPostCallback is the type the synchronization context needs in order to post
            // the completion back.
            if ((this.onCopyContentToFolderCompletedDelegate == null)) {
                this.onCopyContentToFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCopyContentToFolderCompleted);
            }
            // Argument order here sets the indexes read in OnBeginCopyContentToFolder: header 0,
            // request info 1, ContentID 2, FolderID 3, Language 4, Publish 5. Reordering one side
            // without the other breaks the casts.
            base.InvokeAsync(this.onBeginCopyContentToFolderDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID,
                        FolderID,
                        Language,
                        Publish}, this.onEndCopyContentToFolderDelegate, this.onCopyContentToFolderCompletedDelegate, userState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.AddContentResponse ContentSoap.AddContent(Jallavik.DbSync.Framework.ContentWebService.AddContentRequest request) {
            // Explicit interface member: the channel gets the whole request message object and
            // returns the whole response object. It is hidden from IntelliSense because callers
            // normally use the flat overload below.
            return base.Channel.AddContent(request);
        }
        
        /// <remarks/>
        public long AddContent(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml) {
            // The flat parameters are copied one by one onto the request object that the contract
            // sends as the message body.
            Jallavik.DbSync.Framework.ContentWebService.AddContentRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.AddContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentTitle = ContentTitle;
            inValue.ContentComment = ContentComment;
            inValue.ContentHtml = ContentHtml;
            inValue.SearchText = SearchText;
            inValue.SummaryHtml = SummaryHtml;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderId = FolderId;
            // GoLive and EndDate are typed object and copied unchanged, so the serializer, not
            // this method, decides how a given value (a DateTime, a string, or null) is written.
            inValue.GoLive = GoLive;
            inValue.EndDate = EndDate;
            inValue.MetaInfoXml = MetaInfoXml;
            // The cast to ContentSoap makes the call go to the explicit implementation above;
            // calling AddContent with one argument on the class would not resolve to it.
            Jallavik.DbSync.Framework.ContentWebService.AddContentResponse retVal = ((ContentSoap)(this)).AddContent(inValue);
            // Only the long result is returned; the rest of the response wrapper is dropped.
            return retVal.AddContentResult;
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginAddContent(Jallavik.DbSync.Framework.ContentWebService.AddContentRequest request, System.AsyncCallback callback, object asyncState) {
            // Starts the channel call without blocking; the IAsyncResult it returns must later be
            // passed to EndAddContent to get the response or the fault.
            return base.Channel.BeginAddContent(request, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAddContent(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, System.AsyncCallback callback, object asyncState) {
            // Builds the same request object as the blocking AddContent, so both paths send
            // identical messages for identical arguments.
            Jallavik.DbSync.Framework.ContentWebService.AddContentRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.AddContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentTitle = ContentTitle;
            inValue.ContentComment = ContentComment;
            inValue.ContentHtml = ContentHtml;
            inValue.SearchText = SearchText;
            inValue.SummaryHtml = SummaryHtml;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderId = FolderId;
            inValue.GoLive = GoLive;
            inValue.EndDate = EndDate;
            inValue.MetaInfoXml = MetaInfoXml;
            // The caller's callback and asyncState go straight to the channel; this path does not
            // involve the synchronization context.
            return ((ContentSoap)(this)).BeginAddContent(inValue, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.AddContentResponse ContentSoap.EndAddContent(System.IAsyncResult result) {
            // Ends the channel call; a fault or communication error raised during the operation is
            // thrown here, not in Begin.
            return base.Channel.EndAddContent(result);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public long EndAddContent(System.IAsyncResult result) {
            // Turns the response object into its long result, matching what the blocking
            // AddContent returns.
            Jallavik.DbSync.Framework.ContentWebService.AddContentResponse retVal = ((ContentSoap)(this)).EndAddContent(result);
            return retVal.AddContentResult;
        }
        
        /// <summary>
        /// Begin adapter for AddContentAsync. It reads the twelve arguments back by index in the
        /// order AddContentAsync packed them.
        /// </summary>
        private System.IAsyncResult OnBeginAddContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            string ContentTitle = ((string)(inValues[2]));
            string ContentComment = ((string)(inValues[3]));
            string ContentHtml = ((string)(inValues[4]));
            string SearchText = ((string)(inValues[5]));
            string SummaryHtml = ((string)(inValues[6]));
            string ContentLanguage = ((string)(inValues[7]));
            // FolderId sits at index 8 and must be a boxed long for this unboxing to work.
            long FolderId = ((long)(inValues[8]));
            // The cast to object only keeps the declared type; GoLive and EndDate go on exactly as
            // supplied, including null.
            object GoLive = ((object)(inValues[9]));
            object EndDate = ((object)(inValues[10]));
            string MetaInfoXml = ((string)(inValues[11]));
            // Sends the call through the public Begin overload, so the request object is built in
            // one place for both the Begin/End path and the event path.
            return this.BeginAddContent(AuthenticationHeader, RequestInfoParameters, ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the long result in an array so that AddContentCompletedEventArgs can read it from
        /// Results[0].
        /// </summary>
        private object[] OnEndAddContent(System.IAsyncResult result) {
            long retVal = this.EndAddContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises AddContentCompleted on the captured context; without handlers the outcome is
        /// lost.
        /// </summary>
        private void OnAddContentCompleted(object state) {
            if ((this.AddContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AddContentCompleted(this, new AddContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void AddContentAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml) {
            // Convenience overload that passes null as userState.
            this.AddContentAsync(AuthenticationHeader, RequestInfoParameters, ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, null);
        }
        
        /// <remarks/>
        public void AddContentAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, object userState) {
            // Delegates are created lazily and reused by later calls on this client.
            if ((this.onBeginAddContentDelegate == null)) {
                this.onBeginAddContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginAddContent);
            }
            if ((this.onEndAddContentDelegate == null)) {
                this.onEndAddContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndAddContent);
            }
            if ((this.onAddContentCompletedDelegate == null)) {
                this.onAddContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAddContentCompleted);
            }
            // Packing order sets the indexes in OnBeginAddContent: header 0, request info 1, title
            // 2 through language 7, FolderId 8, GoLive 9, EndDate 10, MetaInfoXml 11.
            base.InvokeAsync(this.onBeginAddContentDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentTitle,
                        ContentComment,
                        ContentHtml,
                        SearchText,
                        SummaryHtml,
                        ContentLanguage,
                        FolderId,
                        GoLive,
                        EndDate,
                        MetaInfoXml}, this.onEndAddContentDelegate, this.onAddContentCompletedDelegate, userState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.AddContentWithUser1 ContentSoap.AddContent1(Jallavik.DbSync.Framework.ContentWebService.AddContentWithUser request) {
            // Explicit member for the credentialed add: the request is AddContentWithUser and the
            // response is AddContentWithUser1.
            return base.Channel.AddContent1(request);
        }
        
        /// <remarks/>
        public long AddContent1(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string Username, string Password, string Domain, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml) {
            // Same as AddContent, plus Username, Password and Domain placed on the request object
            // and sent in the message body.
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithUser inValue = new Jallavik.DbSync.Framework.ContentWebService.AddContentWithUser();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            // The credential values are copied as given, with no checks or changes here.
            inValue.Username = Username;
            inValue.Password = Password;
            inValue.Domain = Domain;
            inValue.ContentTitle = ContentTitle;
            inValue.ContentComment = ContentComment;
            inValue.ContentHtml = ContentHtml;
            inValue.SearchText = SearchText;
            inValue.SummaryHtml = SummaryHtml;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderId = FolderId;
            inValue.GoLive = GoLive;
            inValue.EndDate = EndDate;
            inValue.MetaInfoXml = MetaInfoXml;
            // Sent through the ContentSoap cast so the explicit AddContent1 implementation handles
            // it.
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithUser1 retVal = ((ContentSoap)(this)).AddContent1(inValue);
            // The result is read from AddContentWithUserResult, not AddContentResult; each
            // response type has its own result property.
            return retVal.AddContentWithUserResult;
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginAddContent1(Jallavik.DbSync.Framework.ContentWebService.AddContentWithUser request, System.AsyncCallback callback, object asyncState) {
            // Passes the credentialed request to the channel's asynchronous begin operation.
            return base.Channel.BeginAddContent1(request, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAddContent1(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string Username, string Password, string Domain, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, System.AsyncCallback callback, object asyncState) {
            // Request building matches the blocking AddContent1 field for field, so both paths
            // send the same message.
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithUser inValue = new Jallavik.DbSync.Framework.ContentWebService.AddContentWithUser();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.Username = Username;
            inValue.Password = Password;
            inValue.Domain = Domain;
            inValue.ContentTitle = ContentTitle;
            inValue.ContentComment = ContentComment;
            inValue.ContentHtml = ContentHtml;
            inValue.SearchText = SearchText;
            inValue.SummaryHtml = SummaryHtml;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderId = FolderId;
            inValue.GoLive = GoLive;
            inValue.EndDate = EndDate;
            inValue.MetaInfoXml = MetaInfoXml;
            // Returns the channel's IAsyncResult, to be passed to EndAddContent1.
            return ((ContentSoap)(this)).BeginAddContent1(inValue, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.AddContentWithUser1 ContentSoap.EndAddContent1(System.IAsyncResult result) {
            // Completes the asynchronous credentialed add and returns the raw response object; a
            // fault in the call is thrown here.
            return base.Channel.EndAddContent1(result);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public long EndAddContent1(System.IAsyncResult result) {
            // Unwraps AddContentWithUserResult into a long.
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithUser1 retVal = ((ContentSoap)(this)).EndAddContent1(result);
            return retVal.AddContentWithUserResult;
        }
        
        /// <summary>
        /// Begin adapter for AddContent1Async. The three credential slots shift every later index
        /// up by three compared with OnBeginAddContent.
        /// </summary>
        private System.IAsyncResult OnBeginAddContent1(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            // Username 2, Password 3, Domain 4, in the same order AddContent1Async packs them.
            string Username = ((string)(inValues[2]));
            string Password = ((string)(inValues[3]));
            string Domain = ((string)(inValues[4]));
            string ContentTitle = ((string)(inValues[5]));
            string ContentComment = ((string)(inValues[6]));
            string ContentHtml = ((string)(inValues[7]));
            string SearchText = ((string)(inValues[8]));
            string SummaryHtml = ((string)(inValues[9]));
            string ContentLanguage = ((string)(inValues[10]));
            // FolderId is at index 11 here (8 plus the three credential slots), not 8 as in
            // OnBeginAddContent.
            long FolderId = ((long)(inValues[11]));
            object GoLive = ((object)(inValues[12]));
            object EndDate = ((object)(inValues[13]));
            string MetaInfoXml = ((string)(inValues[14]));
            return this.BeginAddContent1(AuthenticationHeader, RequestInfoParameters, Username, Password, Domain, ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, callback, asyncState);
        }
        
        /// <summary>
        /// Puts the long result in position 0, where AddContent1CompletedEventArgs reads it.
        /// </summary>
        private object[] OnEndAddContent1(System.IAsyncResult result) {
            long retVal = this.EndAddContent1(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises AddContent1Completed with the results, error, cancel flag and user state from
        /// ClientBase.
        /// </summary>
        private void OnAddContent1Completed(object state) {
            if ((this.AddContent1Completed != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AddContent1Completed(this, new AddContent1CompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void AddContent1Async(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string Username, string Password, string Domain, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml) {
            // Passes a null userState to the full overload.
            this.AddContent1Async(AuthenticationHeader, RequestInfoParameters, Username, Password, Domain, ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, null);
        }
        
        /// <remarks/>
        public void AddContent1Async(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string Username, string Password, string Domain, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, object userState) {
            // Delegates are created on first use and then reused for this operation on this
            // client.
            if ((this.onBeginAddContent1Delegate == null)) {
                this.onBeginAddContent1Delegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginAddContent1);
            }
            if ((this.onEndAddContent1Delegate == null)) {
                this.onEndAddContent1Delegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndAddContent1);
            }
            if ((this.onAddContent1CompletedDelegate == null)) {
                this.onAddContent1CompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAddContent1Completed);
            }
            // Fifteen arguments in the order OnBeginAddContent1 reads them, from header at 0 to
            // MetaInfoXml at 14.
            base.InvokeAsync(this.onBeginAddContent1Delegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        Username,
                        Password,
                        Domain,
                        ContentTitle,
                        ContentComment,
                        ContentHtml,
                        SearchText,
                        SummaryHtml,
                        ContentLanguage,
                        FolderId,
                        GoLive,
                        EndDate,
                        MetaInfoXml}, this.onEndAddContent1Delegate, this.onAddContent1CompletedDelegate, userState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.AddContentWithoverloadParameterCleanHtml1 ContentSoap.AddContent2(Jallavik.DbSync.Framework.ContentWebService.AddContentWithoverloadParameterCleanHtml request) {
            // Explicit member for the add variant with a CleanHtml flag; the request and response
            // types end without and with a 1 suffix.
            return base.Channel.AddContent2(request);
        }
        
        /// <remarks/>
        public long AddContent2(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, bool CleanHtml) {
            // Same fields as AddContent, plus the CleanHtml flag as the last field.
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithoverloadParameterCleanHtml inValue = new Jallavik.DbSync.Framework.ContentWebService.AddContentWithoverloadParameterCleanHtml();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentTitle = ContentTitle;
            inValue.ContentComment = ContentComment;
            inValue.ContentHtml = ContentHtml;
            inValue.SearchText = SearchText;
            inValue.SummaryHtml = SummaryHtml;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderId = FolderId;
            inValue.GoLive = GoLive;
            inValue.EndDate = EndDate;
            inValue.MetaInfoXml = MetaInfoXml;
            // CleanHtml is copied as given; this client does nothing with the HTML itself.
            inValue.CleanHtml = CleanHtml;
            // The result comes from AddContentWithoverloadParameterCleanHtmlResult on the response
            // object.
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithoverloadParameterCleanHtml1 retVal = ((ContentSoap)(this)).AddContent2(inValue);
            return retVal.AddContentWithoverloadParameterCleanHtmlResult;
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginAddContent2(Jallavik.DbSync.Framework.ContentWebService.AddContentWithoverloadParameterCleanHtml request, System.AsyncCallback callback, object asyncState) {
            // Starts the asynchronous CleanHtml add on the channel.
            return base.Channel.BeginAddContent2(request, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAddContent2(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, bool CleanHtml, System.AsyncCallback callback, object asyncState) {
            // Builds the same request object as AddContent2 so the Begin path and the blocking
            // path cannot drift apart.
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithoverloadParameterCleanHtml inValue = new Jallavik.DbSync.Framework.ContentWebService.AddContentWithoverloadParameterCleanHtml();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentTitle = ContentTitle;
            inValue.ContentComment = ContentComment;
            inValue.ContentHtml = ContentHtml;
            inValue.SearchText = SearchText;
            inValue.SummaryHtml = SummaryHtml;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderId = FolderId;
            inValue.GoLive = GoLive;
            inValue.EndDate = EndDate;
            inValue.MetaInfoXml = MetaInfoXml;
            inValue.CleanHtml = CleanHtml;
            return ((ContentSoap)(this)).BeginAddContent2(inValue, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.AddContentWithoverloadParameterCleanHtml1 ContentSoap.EndAddContent2(System.IAsyncResult result) {
            // Ends the asynchronous CleanHtml add and returns the response object; a fault in the
            // call is thrown here.
            return base.Channel.EndAddContent2(result);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public long EndAddContent2(System.IAsyncResult result) {
            // Unwraps the long result from the CleanHtml response.
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithoverloadParameterCleanHtml1 retVal = ((ContentSoap)(this)).EndAddContent2(result);
            return retVal.AddContentWithoverloadParameterCleanHtmlResult;
        }
        
        /// <summary>
        /// Begin adapter for AddContent2Async; the first twelve indexes match OnBeginAddContent,
        /// with one extra slot at the end.
        /// </summary>
        private System.IAsyncResult OnBeginAddContent2(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            string ContentTitle = ((string)(inValues[2]));
            string ContentComment = ((string)(inValues[3]));
            string ContentHtml = ((string)(inValues[4]));
            string SearchText = ((string)(inValues[5]));
            string SummaryHtml = ((string)(inValues[6]));
            string ContentLanguage = ((string)(inValues[7]));
            long FolderId = ((long)(inValues[8]));
            object GoLive = ((object)(inValues[9]));
            object EndDate = ((object)(inValues[10]));
            string MetaInfoXml = ((string)(inValues[11]));
            // CleanHtml is at index 12 and must be a boxed bool; the array built in
            // AddContent2Async puts it there.
            bool CleanHtml = ((bool)(inValues[12]));
            return this.BeginAddContent2(AuthenticationHeader, RequestInfoParameters, ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, CleanHtml, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the long result for AddContent2CompletedEventArgs.
        /// </summary>
        private object[] OnEndAddContent2(System.IAsyncResult result) {
            long retVal = this.EndAddContent2(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises AddContent2Completed only when a handler is attached.
        /// </summary>
        private void OnAddContent2Completed(object state) {
            if ((this.AddContent2Completed != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AddContent2Completed(this, new AddContent2CompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void AddContent2Async(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, bool CleanHtml) {
            // Passes null userState to the full overload.
            this.AddContent2Async(AuthenticationHeader, RequestInfoParameters, ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, CleanHtml, null);
        }
        
        /// <remarks/>
        public void AddContent2Async(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, bool CleanHtml, object userState) {
            // Cached delegates for the CleanHtml operation, created on first use.
            if ((this.onBeginAddContent2Delegate == null)) {
                this.onBeginAddContent2Delegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginAddContent2);
            }
            if ((this.onEndAddContent2Delegate == null)) {
                this.onEndAddContent2Delegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndAddContent2);
            }
            if ((this.onAddContent2CompletedDelegate == null)) {
                this.onAddContent2CompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAddContent2Completed);
            }
            // The order matches OnBeginAddContent2, with CleanHtml appended last at index 12.
            base.InvokeAsync(this.onBeginAddContent2Delegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentTitle,
                        ContentComment,
                        ContentHtml,
                        SearchText,
                        SummaryHtml,
                        ContentLanguage,
                        FolderId,
                        GoLive,
                        EndDate,
                        MetaInfoXml,
                        CleanHtml}, this.onEndAddContent2Delegate, this.onAddContent2CompletedDelegate, userState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.AddContentWithContentID1 ContentSoap.AddContent3(Jallavik.DbSync.Framework.ContentWebService.AddContentWithContentID request) {
            // Explicit member for the add variant that also carries a ContentID.
            return base.Channel.AddContent3(request);
        }
        
        /// <remarks/>
        public long AddContent3(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, long ContentID) {
            // Copies the common add fields and then a caller-supplied long ContentID onto the
            // request.
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithContentID inValue = new Jallavik.DbSync.Framework.ContentWebService.AddContentWithContentID();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentTitle = ContentTitle;
            inValue.ContentComment = ContentComment;
            inValue.ContentHtml = ContentHtml;
            inValue.SearchText = SearchText;
            inValue.SummaryHtml = SummaryHtml;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderId = FolderId;
            inValue.GoLive = GoLive;
            inValue.EndDate = EndDate;
            inValue.MetaInfoXml = MetaInfoXml;
            // ContentID is sent unchanged; what the service does with it is decided on the service
            // side.
            inValue.ContentID = ContentID;
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithContentID1 retVal = ((ContentSoap)(this)).AddContent3(inValue);
            // The result is read from AddContentWithContentIDResult.
            return retVal.AddContentWithContentIDResult;
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginAddContent3(Jallavik.DbSync.Framework.ContentWebService.AddContentWithContentID request, System.AsyncCallback callback, object asyncState) {
            // Starts the asynchronous ContentID add on the channel.
            return base.Channel.BeginAddContent3(request, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAddContent3(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, long ContentID, System.AsyncCallback callback, object asyncState) {
            // Builds the same request object as AddContent3 for the Begin/End path.
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithContentID inValue = new Jallavik.DbSync.Framework.ContentWebService.AddContentWithContentID();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentTitle = ContentTitle;
            inValue.ContentComment = ContentComment;
            inValue.ContentHtml = ContentHtml;
            inValue.SearchText = SearchText;
            inValue.SummaryHtml = SummaryHtml;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderId = FolderId;
            inValue.GoLive = GoLive;
            inValue.EndDate = EndDate;
            inValue.MetaInfoXml = MetaInfoXml;
            inValue.ContentID = ContentID;
            return ((ContentSoap)(this)).BeginAddContent3(inValue, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.AddContentWithContentID1 ContentSoap.EndAddContent3(System.IAsyncResult result) {
            // Ends the asynchronous ContentID add; a fault in the call is thrown here.
            return base.Channel.EndAddContent3(result);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public long EndAddContent3(System.IAsyncResult result) {
            // Unwraps AddContentWithContentIDResult into a long.
            Jallavik.DbSync.Framework.ContentWebService.AddContentWithContentID1 retVal = ((ContentSoap)(this)).EndAddContent3(result);
            return retVal.AddContentWithContentIDResult;
        }
        
        /// <summary>
        /// Begin adapter for AddContent3Async, reading thirteen positional arguments.
        /// </summary>
        private System.IAsyncResult OnBeginAddContent3(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            string ContentTitle = ((string)(inValues[2]));
            string ContentComment = ((string)(inValues[3]));
            string ContentHtml = ((string)(inValues[4]));
            string SearchText = ((string)(inValues[5]));
            string SummaryHtml = ((string)(inValues[6]));
            string ContentLanguage = ((string)(inValues[7]));
            long FolderId = ((long)(inValues[8]));
            object GoLive = ((object)(inValues[9]));
            object EndDate = ((object)(inValues[10]));
            string MetaInfoXml = ((string)(inValues[11]));
            // ContentID at index 12 is a long, unlike CleanHtml at the same index in
            // OnBeginAddContent2; each adapter must use its own operation's types.
            long ContentID = ((long)(inValues[12]));
            return this.BeginAddContent3(AuthenticationHeader, RequestInfoParameters, ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, ContentID, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the long result for AddContent3CompletedEventArgs.
        /// </summary>
        private object[] OnEndAddContent3(System.IAsyncResult result) {
            long retVal = this.EndAddContent3(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises AddContent3Completed on the captured context when a handler is attached.
        /// </summary>
        private void OnAddContent3Completed(object state) {
            if ((this.AddContent3Completed != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.AddContent3Completed(this, new AddContent3CompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void AddContent3Async(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, long ContentID) {
            // Passes a null userState to the full overload.
            this.AddContent3Async(AuthenticationHeader, RequestInfoParameters, ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, ContentID, null);
        }
        
        /// <remarks/>
        public void AddContent3Async(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, long ContentID, object userState) {
            // Lazily created delegates for the ContentID operation, reused by later calls.
            if ((this.onBeginAddContent3Delegate == null)) {
                this.onBeginAddContent3Delegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginAddContent3);
            }
            if ((this.onEndAddContent3Delegate == null)) {
                this.onEndAddContent3Delegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndAddContent3);
            }
            if ((this.onAddContent3CompletedDelegate == null)) {
                this.onAddContent3CompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAddContent3Completed);
            }
            // ContentID goes last, at index 12, matching OnBeginAddContent3.
            base.InvokeAsync(this.onBeginAddContent3Delegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentTitle,
                        ContentComment,
                        ContentHtml,
                        SearchText,
                        SummaryHtml,
                        ContentLanguage,
                        FolderId,
                        GoLive,
                        EndDate,
                        MetaInfoXml,
                        ContentID}, this.onEndAddContent3Delegate, this.onAddContent3CompletedDelegate, userState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.AddContentwithXmlIDandTemplateID1 ContentSoap.AddContent4(Jallavik.DbSync.Framework.ContentWebService.AddContentwithXmlIDandTemplateID request) {
            // Explicit member for the add variant that carries XmlId and TemplateID.
            return base.Channel.AddContent4(request);
        }
        
        /// <remarks/>
        public long AddContent4(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, long XmlId, long TemplateID) {
            // Copies the common add fields and then two extra long values onto the request.
            Jallavik.DbSync.Framework.ContentWebService.AddContentwithXmlIDandTemplateID inValue = new Jallavik.DbSync.Framework.ContentWebService.AddContentwithXmlIDandTemplateID();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentTitle = ContentTitle;
            inValue.ContentComment = ContentComment;
            inValue.ContentHtml = ContentHtml;
            inValue.SearchText = SearchText;
            inValue.SummaryHtml = SummaryHtml;
            inValue.ContentLanguage = ContentLanguage;
            inValue.FolderId = FolderId;
            inValue.GoLive = GoLive;
            inValue.EndDate = EndDate;
            inValue.MetaInfoXml = MetaInfoXml;
            // XmlId and TemplateID are set last and sent unchanged.
            inValue.XmlId = XmlId;
            inValue.TemplateID = TemplateID;
            Jallavik.DbSync.Framework.ContentWebService.AddContentwithXmlIDandTemplateID1 retVal = ((ContentSoap)(this)).AddContent4(inValue);
            // The result is read from AddContentwithXmlIDandTemplateIDResult.
            return retVal.AddContentwithXmlIDandTemplateIDResult;
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginAddContent4(Jallavik.DbSync.Framework.ContentWebService.AddContentwithXmlIDandTemplateID request, System.AsyncCallback callback, object asyncState) {
            // Starts the asynchronous XmlId and TemplateID add by passing the request object
            // straight to the channel.
            return base.Channel.BeginAddContent4(request, callback, asyncState);
        }
    }
}
#pragma warning restore 1591
