/*
 * Wraps the SOAP content service for content metadata updates, unassigned item approvals, child
 * content listings with and without paging, single content, content by history and content state.
 * Each operation appears in up to four forms: an explicit interface member that forwards a whole
 * request message to the WCF channel, a synchronous wrapper that packs loose parameters into that
 * message and unpacks the result, a Begin/End pair over the same message, and an event-based Async
 * form. The Async form hands lazily created begin, end and completion delegates to
 * ClientBase.InvokeAsync, which starts the call, finishes it, then raises the matching Completed
 * event through the captured synchronization context.
 */
namespace Jallavik.DbSync.Framework.ContentWebService {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.ComponentModel;
    
    
    /// <remarks/>
    public partial class ContentSoapClient : System.ServiceModel.ClientBase<ContentSoap>, ContentSoap {
        /// <summary>
        /// Explicit interface member that completes a pending metadata update on the channel and
        /// returns the whole response message. It is reachable only through a ContentSoap
        /// reference, which is why the public overload below casts this first. The IAsyncResult
        /// passed in must be the one returned by the matching Begin call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        UpdateContentMetaDataResponse ContentSoap.EndUpdateContentMetaData(System.IAsyncResult result) {
            return base.Channel.EndUpdateContentMetaData(result);
        }
        
        /// <summary>
        /// Unwraps the response message to its boolean UpdateContentMetaDataResult. Call it once
        /// for each Begin call; a fault from the service is thrown here, not when the call was
        /// started.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndUpdateContentMetaData(System.IAsyncResult result) {
            UpdateContentMetaDataResponse retVal = ((ContentSoap)(this)).EndUpdateContentMetaData(result);
            return retVal.UpdateContentMetaDataResult;
        }
        
        /// <summary>
        /// Begin delegate given to InvokeAsync. It unpacks the argument array in the fixed order
        /// built by UpdateContentMetaDataAsync: header, request info, content id, metadata type id,
        /// text. The casts unbox exactly, so indexes 2 and 3 must hold boxed long values; an int
        /// boxed there would throw InvalidCastException. Change this method and the array in
        /// UpdateContentMetaDataAsync together.
        /// </summary>
        private System.IAsyncResult OnBeginUpdateContentMetaData(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            long MetaDataTypeID = ((long)(inValues[3]));
            string MetaDataText = ((string)(inValues[4]));
            return this.BeginUpdateContentMetaData(AuthenticationHeader, RequestInfoParameters, ContentID, MetaDataTypeID, MetaDataText, callback, asyncState);
        }
        
        /// <summary>
        /// End delegate for InvokeAsync. It finishes the call through the public End method and
        /// wraps the single bool in a one-element array, which InvokeAsync later exposes as Results
        /// on the completion state.
        /// </summary>
        private object[] OnEndUpdateContentMetaData(System.IAsyncResult result) {
            bool retVal = this.EndUpdateContentMetaData(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback that InvokeAsync posts through the synchronization context it
        /// captured when the call started. With no subscriber, the result and any error are dropped
        /// without notice. Otherwise the base event args are repacked into the operation-specific
        /// args, and Results, Error, Cancelled and the caller's userState pass through unchanged.
        /// </summary>
        private void OnUpdateContentMetaDataCompleted(object state) {
            if ((this.UpdateContentMetaDataCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.UpdateContentMetaDataCompleted(this, new UpdateContentMetaDataCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void UpdateContentMetaDataAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long MetaDataTypeID, string MetaDataText) {
            // Shorthand overload that passes null as userState, so every Completed handler for
            // these calls sees UserState as null.
            this.UpdateContentMetaDataAsync(AuthenticationHeader, RequestInfoParameters, ContentID, MetaDataTypeID, MetaDataText, null);
        }
        
        /// <remarks/>
        public void UpdateContentMetaDataAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long MetaDataTypeID, string MetaDataText, object userState) {
            // The begin, end and completion delegates are created on first use and kept in
            // instance fields, so later calls reuse the same delegate objects instead of
            // allocating new ones.
            if ((this.onBeginUpdateContentMetaDataDelegate == null)) {
                this.onBeginUpdateContentMetaDataDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginUpdateContentMetaData);
            }
            if ((this.onEndUpdateContentMetaDataDelegate == null)) {
                this.onEndUpdateContentMetaDataDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndUpdateContentMetaData);
            }
            if ((this.onUpdateContentMetaDataCompletedDelegate == null)) {
                this.onUpdateContentMetaDataCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnUpdateContentMetaDataCompleted);
            }
            // InvokeAsync starts the call with the begin delegate and this argument array,
            // finishes it with the end delegate, then posts the completion delegate with
            // userState. The order of the array is what OnBeginUpdateContentMetaData relies on.
            // The method returns before the service replies.
            base.InvokeAsync(this.onBeginUpdateContentMetaDataDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID,
                        MetaDataTypeID,
                        MetaDataText}, this.onEndUpdateContentMetaDataDelegate, this.onUpdateContentMetaDataCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Synchronous channel call that takes and returns whole message objects; it blocks the
        /// calling thread until the response arrives or the call fails.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllUnassignedItemApprovalsResponse ContentSoap.GetAllUnassignedItemApprovals(GetAllUnassignedItemApprovalsRequest request) {
            return base.Channel.GetAllUnassignedItemApprovals(request);
        }
        
        /// <remarks/>
        public ApprovalData[] GetAllUnassignedItemApprovals(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, string ItemType) {
            // Builds the request message from the loose parameters. Any field left unassigned
            // would keep its default value, null for the header and strings and 0 for ContentID.
            GetAllUnassignedItemApprovalsRequest inValue = new GetAllUnassignedItemApprovalsRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.ItemType = ItemType;
            // The cast to ContentSoap is needed to reach the explicit member above, which forwards
            // to the channel. The ApprovalData array is returned as received, with no null check.
            GetAllUnassignedItemApprovalsResponse retVal = ((ContentSoap)(this)).GetAllUnassignedItemApprovals(inValue);
            return retVal.GetAllUnassignedItemApprovalsResult;
        }
        
        /// <summary>
        /// Starts the asynchronous channel call. The callback runs when the reply arrives or the
        /// call fails, and asyncState travels with the returned IAsyncResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginGetAllUnassignedItemApprovals(GetAllUnassignedItemApprovalsRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAllUnassignedItemApprovals(request, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAllUnassignedItemApprovals(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, string ItemType, System.AsyncCallback callback, object asyncState) {
            // Packs the same fields as the synchronous wrapper into a request message and starts
            // the call. Pair each call with one EndGetAllUnassignedItemApprovals that receives the
            // returned IAsyncResult.
            GetAllUnassignedItemApprovalsRequest inValue = new GetAllUnassignedItemApprovalsRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.ItemType = ItemType;
            return ((ContentSoap)(this)).BeginGetAllUnassignedItemApprovals(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the channel call and returns the whole response message; service faults
        /// surface here as exceptions.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllUnassignedItemApprovalsResponse ContentSoap.EndGetAllUnassignedItemApprovals(System.IAsyncResult result) {
            return base.Channel.EndGetAllUnassignedItemApprovals(result);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ApprovalData[] EndGetAllUnassignedItemApprovals(System.IAsyncResult result) {
            // Reduces the response message to its ApprovalData array,
            // GetAllUnassignedItemApprovalsResult.
            GetAllUnassignedItemApprovalsResponse retVal = ((ContentSoap)(this)).EndGetAllUnassignedItemApprovals(result);
            return retVal.GetAllUnassignedItemApprovalsResult;
        }
        
        /// <summary>
        /// Unpacks the four arguments in the order GetAllUnassignedItemApprovalsAsync stored them.
        /// ContentID at index 2 must be a boxed long, and ItemType at index 3 a string or null.
        /// </summary>
        private System.IAsyncResult OnBeginGetAllUnassignedItemApprovals(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            string ItemType = ((string)(inValues[3]));
            return this.BeginGetAllUnassignedItemApprovals(AuthenticationHeader, RequestInfoParameters, ContentID, ItemType, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the approvals array in a one-element object array, which InvokeAsync hands to the
        /// completion callback as Results.
        /// </summary>
        private object[] OnEndGetAllUnassignedItemApprovals(System.IAsyncResult result) {
            ApprovalData[] retVal = this.EndGetAllUnassignedItemApprovals(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs on the context captured when InvokeAsync was called, such as a UI thread. If no
        /// handler is attached, the results are discarded.
        /// </summary>
        private void OnGetAllUnassignedItemApprovalsCompleted(object state) {
            if ((this.GetAllUnassignedItemApprovalsCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAllUnassignedItemApprovalsCompleted(this, new GetAllUnassignedItemApprovalsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void GetAllUnassignedItemApprovalsAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, string ItemType) {
            // Passes null as userState to the full overload.
            this.GetAllUnassignedItemApprovalsAsync(AuthenticationHeader, RequestInfoParameters, ContentID, ItemType, null);
        }
        
        /// <remarks/>
        public void GetAllUnassignedItemApprovalsAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, string ItemType, object userState) {
            // Same lazy caching as for the metadata update: one begin, one end and one completion
            // delegate for this operation, kept for the life of the client.
            if ((this.onBeginGetAllUnassignedItemApprovalsDelegate == null)) {
                this.onBeginGetAllUnassignedItemApprovalsDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginGetAllUnassignedItemApprovals);
            }
            if ((this.onEndGetAllUnassignedItemApprovalsDelegate == null)) {
                this.onEndGetAllUnassignedItemApprovalsDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndGetAllUnassignedItemApprovals);
            }
            if ((this.onGetAllUnassignedItemApprovalsCompletedDelegate == null)) {
                this.onGetAllUnassignedItemApprovalsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAllUnassignedItemApprovalsCompleted);
            }
            // Queues the call and returns at once; the approvals arrive only through the
            // GetAllUnassignedItemApprovalsCompleted event.
            base.InvokeAsync(this.onBeginGetAllUnassignedItemApprovalsDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID,
                        ItemType}, this.onEndGetAllUnassignedItemApprovalsDelegate, this.onGetAllUnassignedItemApprovalsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends a child content request on the channel and blocks until the whole response message
        /// returns.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildContentResponse ContentSoap.GetChildContent(GetChildContentRequest request) {
            return base.Channel.GetChildContent(request);
        }
        
        /// <remarks/>
        public ContentData[] GetChildContent(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long FolderID, bool Recursive, string OrderBy) {
            // FolderID selects the folder to list. Recursive and OrderBy are passed to the service
            // unchanged, and this client does no filtering or sorting of its own.
            GetChildContentRequest inValue = new GetChildContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.FolderID = FolderID;
            inValue.Recursive = Recursive;
            inValue.OrderBy = OrderBy;
            // Goes through the explicit interface member, so the synchronous form uses the same
            // channel path as the Begin/End and Async forms.
            GetChildContentResponse retVal = ((ContentSoap)(this)).GetChildContent(inValue);
            return retVal.GetChildContentResult;
        }
        
        /// <summary>
        /// Asynchronous counterpart of the channel call above; the request message is built by the
        /// caller.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginGetChildContent(GetChildContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetChildContent(request, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetChildContent(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long FolderID, bool Recursive, string OrderBy, System.AsyncCallback callback, object asyncState) {
            // Builds the same request message as GetChildContent, so both forms send identical
            // data for identical arguments.
            GetChildContentRequest inValue = new GetChildContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.FolderID = FolderID;
            inValue.Recursive = Recursive;
            inValue.OrderBy = OrderBy;
            return ((ContentSoap)(this)).BeginGetChildContent(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the raw response message; the public EndGetChildContent below unwraps it.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildContentResponse ContentSoap.EndGetChildContent(System.IAsyncResult result) {
            return base.Channel.EndGetChildContent(result);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData[] EndGetChildContent(System.IAsyncResult result) {
            // Unwraps GetChildContentResult, the ContentData array from the reply, without
            // checking it for null.
            GetChildContentResponse retVal = ((ContentSoap)(this)).EndGetChildContent(result);
            return retVal.GetChildContentResult;
        }
        
        /// <summary>
        /// Unpacks five arguments in the order GetChildContentAsync stored them: header, request
        /// info, FolderID as a boxed long, Recursive as a boxed bool, and OrderBy. A mismatch in
        /// order or boxed type throws InvalidCastException.
        /// </summary>
        private System.IAsyncResult OnBeginGetChildContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long FolderID = ((long)(inValues[2]));
            bool Recursive = ((bool)(inValues[3]));
            string OrderBy = ((string)(inValues[4]));
            return this.BeginGetChildContent(AuthenticationHeader, RequestInfoParameters, FolderID, Recursive, OrderBy, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the ContentData array in a one-element object array for InvokeAsync.
        /// </summary>
        private object[] OnEndGetChildContent(System.IAsyncResult result) {
            ContentData[] retVal = this.EndGetChildContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Repacks InvokeAsync's result into GetChildContentCompletedEventArgs. Error, Cancelled
        /// and UserState pass through, so handlers can detect a failure and match the reply to the
        /// request that caused it.
        /// </summary>
        private void OnGetChildContentCompleted(object state) {
            if ((this.GetChildContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetChildContentCompleted(this, new GetChildContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void GetChildContentAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long FolderID, bool Recursive, string OrderBy) {
            // Passes null as userState, so concurrent listings are told apart only by their
            // results.
            this.GetChildContentAsync(AuthenticationHeader, RequestInfoParameters, FolderID, Recursive, OrderBy, null);
        }
        
        /// <remarks/>
        public void GetChildContentAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long FolderID, bool Recursive, string OrderBy, object userState) {
            // Creates the three GetChildContent delegates once and reuses them on later calls.
            if ((this.onBeginGetChildContentDelegate == null)) {
                this.onBeginGetChildContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginGetChildContent);
            }
            if ((this.onEndGetChildContentDelegate == null)) {
                this.onEndGetChildContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndGetChildContent);
            }
            if ((this.onGetChildContentCompletedDelegate == null)) {
                this.onGetChildContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetChildContentCompleted);
            }
            // The order FolderID, Recursive, OrderBy in this array must stay aligned with the
            // indexes read in OnBeginGetChildContent.
            base.InvokeAsync(this.onBeginGetChildContentDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        FolderID,
                        Recursive,
                        OrderBy}, this.onEndGetChildContentDelegate, this.onGetChildContentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Paged variant. Its request type is GetChildContentWithPaging and its response type is
        /// GetChildContentWithPaging1, distinct from the unpaged GetChildContent messages.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildContentWithPaging1 ContentSoap.GetChildContent1(GetChildContentWithPaging request) {
            return base.Channel.GetChildContent1(request);
        }
        
        /// <remarks/>
        public ContentData[] GetChildContent1(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long FolderID, bool Recursive, string OrderBy, PagingInfo pagingInfo) {
            // Sets the same fields as GetChildContent, plus pagingInfo, which is assigned as
            // given, null included.
            GetChildContentWithPaging inValue = new GetChildContentWithPaging();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.FolderID = FolderID;
            inValue.Recursive = Recursive;
            inValue.OrderBy = OrderBy;
            inValue.pagingInfo = pagingInfo;
            // The result is read from GetChildContentWithPagingResult on the response message.
            GetChildContentWithPaging1 retVal = ((ContentSoap)(this)).GetChildContent1(inValue);
            return retVal.GetChildContentWithPagingResult;
        }
        
        /// <summary>
        /// Starts the paged call on the channel with a fully built request message.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginGetChildContent1(GetChildContentWithPaging request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetChildContent1(request, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetChildContent1(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long FolderID, bool Recursive, string OrderBy, PagingInfo pagingInfo, System.AsyncCallback callback, object asyncState) {
            // Builds the paged request with the same six fields as GetChildContent1 and starts the
            // call. Finish it with EndGetChildContent1, not EndGetChildContent, because the
            // response types differ.
            GetChildContentWithPaging inValue = new GetChildContentWithPaging();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.FolderID = FolderID;
            inValue.Recursive = Recursive;
            inValue.OrderBy = OrderBy;
            inValue.pagingInfo = pagingInfo;
            return ((ContentSoap)(this)).BeginGetChildContent1(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the paged call and returns its GetChildContentWithPaging1 response message.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetChildContentWithPaging1 ContentSoap.EndGetChildContent1(System.IAsyncResult result) {
            return base.Channel.EndGetChildContent1(result);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData[] EndGetChildContent1(System.IAsyncResult result) {
            // Unwraps the ContentData array of the paged reply.
            GetChildContentWithPaging1 retVal = ((ContentSoap)(this)).EndGetChildContent1(result);
            return retVal.GetChildContentWithPagingResult;
        }
        
        /// <summary>
        /// Unpacks six arguments in the order GetChildContent1Async stored them. pagingInfo at
        /// index 5 is cast by reference conversion, so a null entry stays null, while an object of
        /// another type throws.
        /// </summary>
        private System.IAsyncResult OnBeginGetChildContent1(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long FolderID = ((long)(inValues[2]));
            bool Recursive = ((bool)(inValues[3]));
            string OrderBy = ((string)(inValues[4]));
            PagingInfo pagingInfo = ((PagingInfo)(inValues[5]));
            return this.BeginGetChildContent1(AuthenticationHeader, RequestInfoParameters, FolderID, Recursive, OrderBy, pagingInfo, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the paged result as the only element of the Results array.
        /// </summary>
        private object[] OnEndGetChildContent1(System.IAsyncResult result) {
            ContentData[] retVal = this.EndGetChildContent1(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetChildContent1Completed with the paged results when a handler is attached;
        /// otherwise does nothing.
        /// </summary>
        private void OnGetChildContent1Completed(object state) {
            if ((this.GetChildContent1Completed != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetChildContent1Completed(this, new GetChildContent1CompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void GetChildContent1Async(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long FolderID, bool Recursive, string OrderBy, PagingInfo pagingInfo) {
            // Passes null as userState to the seven-argument overload.
            this.GetChildContent1Async(AuthenticationHeader, RequestInfoParameters, FolderID, Recursive, OrderBy, pagingInfo, null);
        }
        
        /// <remarks/>
        public void GetChildContent1Async(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long FolderID, bool Recursive, string OrderBy, PagingInfo pagingInfo, object userState) {
            // Lazily creates and caches the paged operation's three delegates, separate from those
            // of the unpaged GetChildContent.
            if ((this.onBeginGetChildContent1Delegate == null)) {
                this.onBeginGetChildContent1Delegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginGetChildContent1);
            }
            if ((this.onEndGetChildContent1Delegate == null)) {
                this.onEndGetChildContent1Delegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndGetChildContent1);
            }
            if ((this.onGetChildContent1CompletedDelegate == null)) {
                this.onGetChildContent1CompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetChildContent1Completed);
            }
            // pagingInfo goes last, at index 5, matching what OnBeginGetChildContent1 reads.
            base.InvokeAsync(this.onBeginGetChildContent1Delegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        FolderID,
                        Recursive,
                        OrderBy,
                        pagingInfo}, this.onEndGetChildContent1Delegate, this.onGetChildContent1CompletedDelegate, userState);
        }
        
        /// <summary>
        /// Fetches one content item as a whole response message over the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentResponse ContentSoap.GetContent(GetContentRequest request) {
            return base.Channel.GetContent(request);
        }
        
        /// <remarks/>
        public ContentData GetContent(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, ContentResultType ResultType) {
            // ResultType is a ContentResultType value forwarded to the service; this client does
            // not inspect it.
            GetContentRequest inValue = new GetContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.ResultType = ResultType;
            // Returns a single ContentData rather than an array, exactly as it was deserialized
            // from the reply.
            GetContentResponse retVal = ((ContentSoap)(this)).GetContent(inValue);
            return retVal.GetContentResult;
        }
        
        /// <summary>
        /// Starts the asynchronous single-item fetch on the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginGetContent(GetContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContent(request, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContent(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, ContentResultType ResultType, System.AsyncCallback callback, object asyncState) {
            // Builds the GetContent request message and starts the call. The returned IAsyncResult
            // must later go to EndGetContent.
            GetContentRequest inValue = new GetContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.ResultType = ResultType;
            return ((ContentSoap)(this)).BeginGetContent(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the single-item fetch and returns the response message.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentResponse ContentSoap.EndGetContent(System.IAsyncResult result) {
            return base.Channel.EndGetContent(result);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndGetContent(System.IAsyncResult result) {
            // Unwraps GetContentResult from the response message.
            GetContentResponse retVal = ((ContentSoap)(this)).EndGetContent(result);
            return retVal.GetContentResult;
        }
        
        /// <summary>
        /// ContentID and ResultType are unboxed from indexes 2 and 3, matching the array that
        /// GetContentAsync builds.
        /// </summary>
        private System.IAsyncResult OnBeginGetContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            ContentResultType ResultType = ((ContentResultType)(inValues[3]));
            return this.BeginGetContent(AuthenticationHeader, RequestInfoParameters, ContentID, ResultType, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the single ContentData as Results[0].
        /// </summary>
        private object[] OnEndGetContent(System.IAsyncResult result) {
            ContentData retVal = this.EndGetContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Forwards the completion state to GetContentCompleted handlers as
        /// GetContentCompletedEventArgs.
        /// </summary>
        private void OnGetContentCompleted(object state) {
            if ((this.GetContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetContentCompleted(this, new GetContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void GetContentAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, ContentResultType ResultType) {
            // Passes null as userState.
            this.GetContentAsync(AuthenticationHeader, RequestInfoParameters, ContentID, ResultType, null);
        }
        
        /// <remarks/>
        public void GetContentAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, ContentResultType ResultType, object userState) {
            // Lazily creates and caches the GetContent delegates.
            if ((this.onBeginGetContentDelegate == null)) {
                this.onBeginGetContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginGetContent);
            }
            if ((this.onEndGetContentDelegate == null)) {
                this.onEndGetContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndGetContent);
            }
            if ((this.onGetContentCompletedDelegate == null)) {
                this.onGetContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentCompleted);
            }
            // Argument order header, request info, ContentID, ResultType must match
            // OnBeginGetContent.
            base.InvokeAsync(this.onBeginGetContentDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID,
                        ResultType}, this.onEndGetContentDelegate, this.onGetContentCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Looks up content by HistoryID instead of ContentID, and otherwise follows the same
        /// message pattern as GetContent.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentByHistoryResponse ContentSoap.GetContentByHistory(GetContentByHistoryRequest request) {
            return base.Channel.GetContentByHistory(request);
        }
        
        /// <remarks/>
        public ContentData GetContentByHistory(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long HistoryID) {
            // The request carries only three fields: the header, the request info and HistoryID.
            GetContentByHistoryRequest inValue = new GetContentByHistoryRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.HistoryID = HistoryID;
            // Calls through the explicit interface member and returns the single ContentData from
            // the reply.
            GetContentByHistoryResponse retVal = ((ContentSoap)(this)).GetContentByHistory(inValue);
            return retVal.GetContentByHistoryResult;
        }
        
        /// <summary>
        /// Starts the asynchronous history lookup on the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginGetContentByHistory(GetContentByHistoryRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContentByHistory(request, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContentByHistory(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long HistoryID, System.AsyncCallback callback, object asyncState) {
            // Builds the history request and starts the call; finish it with
            // EndGetContentByHistory.
            GetContentByHistoryRequest inValue = new GetContentByHistoryRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.HistoryID = HistoryID;
            return ((ContentSoap)(this)).BeginGetContentByHistory(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the history lookup and returns the response message; faults are thrown here.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentByHistoryResponse ContentSoap.EndGetContentByHistory(System.IAsyncResult result) {
            return base.Channel.EndGetContentByHistory(result);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentData EndGetContentByHistory(System.IAsyncResult result) {
            // Unwraps GetContentByHistoryResult.
            GetContentByHistoryResponse retVal = ((ContentSoap)(this)).EndGetContentByHistory(result);
            return retVal.GetContentByHistoryResult;
        }
        
        /// <summary>
        /// Unpacks three arguments; HistoryID at index 2 must be a boxed long, as
        /// GetContentByHistoryAsync stores it.
        /// </summary>
        private System.IAsyncResult OnBeginGetContentByHistory(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long HistoryID = ((long)(inValues[2]));
            return this.BeginGetContentByHistory(AuthenticationHeader, RequestInfoParameters, HistoryID, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the historical ContentData as the only element of the Results array.
        /// </summary>
        private object[] OnEndGetContentByHistory(System.IAsyncResult result) {
            ContentData retVal = this.EndGetContentByHistory(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetContentByHistoryCompleted with the repacked results, but only when a handler
        /// is attached.
        /// </summary>
        private void OnGetContentByHistoryCompleted(object state) {
            if ((this.GetContentByHistoryCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetContentByHistoryCompleted(this, new GetContentByHistoryCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void GetContentByHistoryAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long HistoryID) {
            // Passes null as userState.
            this.GetContentByHistoryAsync(AuthenticationHeader, RequestInfoParameters, HistoryID, null);
        }
        
        /// <remarks/>
        public void GetContentByHistoryAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long HistoryID, object userState) {
            // Lazily creates and caches the history lookup delegates.
            if ((this.onBeginGetContentByHistoryDelegate == null)) {
                this.onBeginGetContentByHistoryDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginGetContentByHistory);
            }
            if ((this.onEndGetContentByHistoryDelegate == null)) {
                this.onEndGetContentByHistoryDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndGetContentByHistory);
            }
            if ((this.onGetContentByHistoryCompletedDelegate == null)) {
                this.onGetContentByHistoryCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentByHistoryCompleted);
            }
            // Three-element array; the order must match the indexes read in
            // OnBeginGetContentByHistory.
            base.InvokeAsync(this.onBeginGetContentByHistoryDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        HistoryID}, this.onEndGetContentByHistoryDelegate, this.onGetContentByHistoryCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Requests the state of one content item and returns the whole response message.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentStateResponse ContentSoap.GetContentState(GetContentStateRequest request) {
            return base.Channel.GetContentState(request);
        }
        
        /// <remarks/>
        public ContentStateData GetContentState(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID) {
            // Builds the state request from the header, request info and ContentID.
            GetContentStateRequest inValue = new GetContentStateRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            // Returns GetContentStateResult, a single ContentStateData, as received.
            GetContentStateResponse retVal = ((ContentSoap)(this)).GetContentState(inValue);
            return retVal.GetContentStateResult;
        }
        
        /// <summary>
        /// Starts the asynchronous state request on the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentSoap.BeginGetContentState(GetContentStateRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContentState(request, callback, asyncState);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContentState(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, System.AsyncCallback callback, object asyncState) {
            // Builds the state request and starts the call; finish it with EndGetContentState.
            GetContentStateRequest inValue = new GetContentStateRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            return ((ContentSoap)(this)).BeginGetContentState(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the state request and returns its response message.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentStateResponse ContentSoap.EndGetContentState(System.IAsyncResult result) {
            return base.Channel.EndGetContentState(result);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentStateData EndGetContentState(System.IAsyncResult result) {
            // Unwraps the ContentStateData from the response.
            GetContentStateResponse retVal = ((ContentSoap)(this)).EndGetContentState(result);
            return retVal.GetContentStateResult;
        }
        
        /// <summary>
        /// Unpacks three arguments; ContentID at index 2 must be a boxed long.
        /// </summary>
        private System.IAsyncResult OnBeginGetContentState(object[] inValues, System.AsyncCallback callback, object asyncState) {
            AuthenticationHeader AuthenticationHeader = ((AuthenticationHeader)(inValues[0]));
            RequestInfoParameters RequestInfoParameters = ((RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            return this.BeginGetContentState(AuthenticationHeader, RequestInfoParameters, ContentID, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the ContentStateData as Results[0] for the completion event args.
        /// </summary>
        private object[] OnEndGetContentState(System.IAsyncResult result) {
            ContentStateData retVal = this.EndGetContentState(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Repacks the completion state into GetContentStateCompletedEventArgs when a handler is
        /// attached; otherwise the result is dropped.
        /// </summary>
        private void OnGetContentStateCompleted(object state) {
            if ((this.GetContentStateCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetContentStateCompleted(this, new GetContentStateCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <remarks/>
        public void GetContentStateAsync(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID) {
            // Forwards with a null userState, so GetContentStateCompleted handlers see UserState
            // as null for calls made through this overload.
            this.GetContentStateAsync(AuthenticationHeader, RequestInfoParameters, ContentID, null);
        }
    }
}
