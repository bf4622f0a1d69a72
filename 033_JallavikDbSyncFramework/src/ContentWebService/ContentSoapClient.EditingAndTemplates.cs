/*
 * Calls a SOAP content service on top of a WCF ClientBase proxy. The operations cover adding
 * content with an XML id and a template id, fetching content for editing, deleting an item, and
 * listing view languages, comments and templates, plus one metadata update. Explicit ContentSoap
 * members send wrapped request and response message objects straight to base.Channel. Public
 * overloads take flat parameters, pack them into the request object, call through the interface
 * and return only the result field. Begin/End pairs follow the IAsyncResult pattern, while the
 * XAsync methods drive ClientBase.InvokeAsync with three cached delegates: OnBeginX unpacks a
 * positional object array, OnEndX boxes the result and OnXCompleted raises a typed event.
 */
namespace Jallavik.DbSync.Framework.ContentWebService {
    public partial class ContentSoapClient : System.ServiceModel.ClientBase<ContentSoap>, ContentSoap {
		/// <summary>
		/// Starts the add-content call that carries an XML id and a template id. All fourteen
		/// arguments go into one AddContentwithXmlIDandTemplateID request, and an IAsyncResult
		/// comes back at once. Pass that result to EndAddContent4 to finish the call.
		/// EditorBrowsable Advanced only hides the member from default IntelliSense lists; it stays
		/// callable.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginAddContent4(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, long XmlId, long TemplateID, System.AsyncCallback callback, object asyncState) {
            // Each argument is copied into the property of the same name with no validation or
            // defaulting, so null strings and zero ids reach the serializer as given.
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
            // GoLive and EndDate are typed object, so whatever the caller supplies, including
            // null, is handed to the serializer with its runtime type unchanged.
            inValue.GoLive = GoLive;
            inValue.EndDate = EndDate;
            inValue.MetaInfoXml = MetaInfoXml;
            inValue.XmlId = XmlId;
            inValue.TemplateID = TemplateID;
            // Casting this to ContentSoap selects the interface member that takes the packed
            // request object, so this flat overload reaches the channel instead of binding to
            // itself.
            return ((ContentSoap)(this)).BeginAddContent4(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// This explicit interface member passes the IAsyncResult straight to the channel and
        /// returns the whole response message. It is reachable only through a ContentSoap
        /// reference, which is how the public overload below calls it.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.AddContentwithXmlIDandTemplateID1 Jallavik.DbSync.Framework.ContentWebService.ContentSoap.EndAddContent4(System.IAsyncResult result) {
            return base.Channel.EndAddContent4(result);
        }
        
        /// <summary>
        /// Completes a call started by BeginAddContent4 and returns the long stored in
        /// AddContentwithXmlIDandTemplateIDResult. Exceptions thrown by the channel's End call are
        /// not caught here and reach the caller.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public long EndAddContent4(System.IAsyncResult result) {
            // The interface cast is needed because the one-argument EndAddContent4 returning the
            // response message is not visible on the class type.
            Jallavik.DbSync.Framework.ContentWebService.AddContentwithXmlIDandTemplateID1 retVal = ((ContentSoap)(this)).EndAddContent4(result);
            return retVal.AddContentwithXmlIDandTemplateIDResult;
        }
        
        /// <summary>
        /// Begin delegate handed to InvokeAsync. It rebuilds typed arguments from the positional
        /// array packed by AddContent4Async and forwards them with the callback and state supplied
        /// by ClientBase. Indexes 0 to 13 must follow exactly the order used when the array was
        /// built; moving one slot makes a cast below throw.
        /// </summary>
        private System.IAsyncResult OnBeginAddContent4(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            string ContentTitle = ((string)(inValues[2]));
            string ContentComment = ((string)(inValues[3]));
            string ContentHtml = ((string)(inValues[4]));
            string SearchText = ((string)(inValues[5]));
            string SummaryHtml = ((string)(inValues[6]));
            string ContentLanguage = ((string)(inValues[7]));
            // Unboxing with (long) requires the boxed value to be exactly a long. AddContent4Async
            // boxes its long parameters, so this holds there, but a boxed int placed at index 8
            // would throw InvalidCastException.
            long FolderId = ((long)(inValues[8]));
            // The (object) cast has no effect; GoLive and EndDate keep whatever runtime type the
            // caller passed in.
            object GoLive = ((object)(inValues[9]));
            object EndDate = ((object)(inValues[10]));
            string MetaInfoXml = ((string)(inValues[11]));
            long XmlId = ((long)(inValues[12]));
            long TemplateID = ((long)(inValues[13]));
            return this.BeginAddContent4(AuthenticationHeader, RequestInfoParameters, ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, XmlId, TemplateID, callback, asyncState);
        }
        
        /// <summary>
        /// End delegate for InvokeAsync. It finishes the call through EndAddContent4 and boxes the
        /// long into a one-element array. ClientBase exposes that array as Results on the
        /// completion args, so the returned id sits at index 0.
        /// </summary>
        private object[] OnEndAddContent4(System.IAsyncResult result) {
            long retVal = this.EndAddContent4(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Completion callback that ClientBase invokes with an InvokeAsyncCompletedEventArgs as
        /// state. When AddContent4Completed has no subscribers, the outcome, including any error,
        /// is dropped without notice.
        /// </summary>
        private void OnAddContent4Completed(object state) {
            if ((this.AddContent4Completed != null)) {
                System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                // Results, Error, Cancelled and UserState are copied into the typed args, so a
                // handler can check Error before it relies on the result.
                this.AddContent4Completed(this, new Jallavik.DbSync.Framework.ContentWebService.AddContent4CompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that starts the event-based call with a null userState, so handlers
        /// cannot tell overlapping AddContent4 calls apart by state.
        /// </summary>
        public void AddContent4Async(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, long XmlId, long TemplateID) {
            this.AddContent4Async(AuthenticationHeader, RequestInfoParameters, ContentTitle, ContentComment, ContentHtml, SearchText, SummaryHtml, ContentLanguage, FolderId, GoLive, EndDate, MetaInfoXml, XmlId, TemplateID, null);
        }

        /// <summary>
        /// Event-based entry point that returns immediately and reports through
        /// AddContent4Completed. userState comes back unchanged in the event args, which lets a
        /// caller match each result to its call when several are in flight.
        /// </summary>
        public void AddContent4Async(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, long XmlId, long TemplateID, object userState) {
            // The three delegates are created on first use and kept in instance fields, so later
            // calls reuse them instead of allocating new ones. Each delegate only wraps a method
            // of this instance.
            if ((this.onBeginAddContent4Delegate == null)) {
                this.onBeginAddContent4Delegate = new BeginOperationDelegate(this.OnBeginAddContent4);
            }
            if ((this.onEndAddContent4Delegate == null)) {
                this.onEndAddContent4Delegate = new EndOperationDelegate(this.OnEndAddContent4);
            }
            if ((this.onAddContent4CompletedDelegate == null)) {
                this.onAddContent4CompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAddContent4Completed);
            }
            // InvokeAsync calls the begin delegate with this array and calls the end delegate when
            // the channel finishes. It then posts the completed delegate through the
            // synchronization context captured at the start, so in a UI app the event is raised on
            // the thread that started the call.
            base.InvokeAsync(this.onBeginAddContent4Delegate, new object[] {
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
                        XmlId,
                        TemplateID}, this.onEndAddContent4Delegate, this.onAddContent4CompletedDelegate, userState);
        }
		/// <summary>
		/// Explicit interface member that sends a prepared GetContentForEditingRequest on the
		/// channel and returns the full response message without unwrapping it.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.GetContentForEditing(Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingRequest request) {
            return base.Channel.GetContentForEditing(request);
        }
        
        /// <summary>
        /// Blocking call that packs the two headers and ContentID into a request and sends it
        /// through the explicit member. It returns only the ContentEditData from the response, and
        /// the thread waits until the service replies or the channel throws.
        /// </summary>
        public Jallavik.DbSync.Framework.ContentWebService.ContentEditData GetContentForEditing(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID) {
            Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            // Without the interface cast, the one-argument GetContentForEditing is not visible on
            // the class type, so this is what routes the request to the explicit member above.
            Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).GetContentForEditing(inValue);
            return retVal.GetContentForEditingResult;
        }

		/// <summary>
		/// Passes the request, callback and state to the channel's begin operation. The callback
		/// fires when the reply is ready, and EndGetContentForEditing must then be called with the
		/// same IAsyncResult to collect it.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.DbSync.Framework.ContentWebService.ContentSoap.BeginGetContentForEditing(Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContentForEditing(request, callback, asyncState);
        }
        
        /// <summary>
        /// Flat-parameter start of the asynchronous fetch. It builds the same request as the
        /// blocking overload and returns the channel's IAsyncResult without waiting.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContentForEditing(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            return ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).BeginGetContentForEditing(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Explicit End member that returns the whole response message for callers holding a
        /// ContentSoap reference.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.EndGetContentForEditing(System.IAsyncResult result) {
            return base.Channel.EndGetContentForEditing(result);
        }
        
        /// <summary>
        /// Finishes a fetch started with BeginGetContentForEditing and returns
        /// GetContentForEditingResult exactly as it sits in the response; no null check is applied.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public Jallavik.DbSync.Framework.ContentWebService.ContentEditData EndGetContentForEditing(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).EndGetContentForEditing(result);
            return retVal.GetContentForEditingResult;
        }

        /// <summary>
        /// Reads ContentID from index 2 of the array packed by GetContentForEditingAsync. The unbox
        /// needs that slot to hold a boxed long, which is ensured because the Async parameter is
        /// typed long.
        /// </summary>
        private System.IAsyncResult OnBeginGetContentForEditing(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            return this.BeginGetContentForEditing(AuthenticationHeader, RequestInfoParameters, ContentID, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the ContentEditData into a one-element array that becomes Results[0] of the
        /// completion args.
        /// </summary>
        private object[] OnEndGetContentForEditing(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.ContentEditData retVal = this.EndGetContentForEditing(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetContentForEditingCompleted with typed args only when a handler is attached;
        /// with none, the result and any error are discarded.
        /// </summary>
        private void OnGetContentForEditingCompleted(object state) {
            if ((this.GetContentForEditingCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetContentForEditingCompleted(this, new Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the event-based fetch with a null userState.
        /// </summary>
        public void GetContentForEditingAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID) {
            this.GetContentForEditingAsync(AuthenticationHeader, RequestInfoParameters, ContentID, null);
        }
        
        /// <summary>
        /// Uses the same lazy-delegate setup as the other Async methods, but with this operation's
        /// own three fields, so each operation keeps its own cached delegates.
        /// </summary>
        public void GetContentForEditingAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID, object userState) {
            if ((this.onBeginGetContentForEditingDelegate == null)) {
                this.onBeginGetContentForEditingDelegate = new BeginOperationDelegate(this.OnBeginGetContentForEditing);
            }
            if ((this.onEndGetContentForEditingDelegate == null)) {
                this.onEndGetContentForEditingDelegate = new EndOperationDelegate(this.OnEndGetContentForEditing);
            }
            if ((this.onGetContentForEditingCompletedDelegate == null)) {
                this.onGetContentForEditingCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetContentForEditingCompleted);
            }
            // The array order AuthenticationHeader, RequestInfoParameters, ContentID matches
            // indexes 0, 1 and 2 read back by OnBeginGetContentForEditing.
            base.InvokeAsync(this.onBeginGetContentForEditingDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID}, this.onEndGetContentForEditingDelegate, this.onGetContentForEditingCompletedDelegate, userState);
        }
		/// <summary>
		/// Explicit interface member that sends a prepared DeleteContentItemRequest and returns the
		/// raw response message.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.DeleteContentItem(Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemRequest request) {
            return base.Channel.DeleteContentItem(request);
        }
        
        /// <summary>
        /// Blocking delete by ContentID that returns the bool from DeleteContentItemResult. A false
        /// value comes from the reply itself, while channel failures arrive as exceptions, so
        /// callers have two separate outcomes to handle.
        /// </summary>
        public bool DeleteContentItem(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID) {
            Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).DeleteContentItem(inValue);
            // Only the bool is returned to the caller; the rest of the response message is
            // dropped.
            return retVal.DeleteContentItemResult;
        }

		/// <summary>
		/// Hands the delete request to the channel's begin operation with the caller's callback and
		/// state.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.DbSync.Framework.ContentWebService.ContentSoap.BeginDeleteContentItem(Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeleteContentItem(request, callback, asyncState);
        }
        
        /// <summary>
        /// Flat-parameter start of the asynchronous delete. It builds the same request as
        /// DeleteContentItem and returns without waiting for the reply.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDeleteContentItem(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            return ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).BeginDeleteContentItem(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Explicit End member that returns the raw DeleteContentItemResponse.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.EndDeleteContentItem(System.IAsyncResult result) {
            return base.Channel.EndDeleteContentItem(result);
        }
        
        /// <summary>
        /// Finishes a delete started with BeginDeleteContentItem and returns its bool result;
        /// exceptions from the channel End call propagate to the caller.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDeleteContentItem(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).EndDeleteContentItem(result);
            return retVal.DeleteContentItemResult;
        }

        /// <summary>
        /// Rebuilds the delete arguments from the three-slot array packed by
        /// DeleteContentItemAsync, with ContentID expected as a boxed long at index 2.
        /// </summary>
        private System.IAsyncResult OnBeginDeleteContentItem(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            return this.BeginDeleteContentItem(AuthenticationHeader, RequestInfoParameters, ContentID, callback, asyncState);
        }
        
        /// <summary>
        /// The bool is boxed into a one-element array, so a handler finds it at Results[0].
        /// </summary>
        private object[] OnEndDeleteContentItem(System.IAsyncResult result) {
            bool retVal = this.EndDeleteContentItem(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises DeleteContentItemCompleted only when subscribed, wrapping the ClientBase args in
        /// the operation's typed args.
        /// </summary>
        private void OnDeleteContentItemCompleted(object state) {
            if ((this.DeleteContentItemCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.DeleteContentItemCompleted(this, new Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the event-based delete with a null userState.
        /// </summary>
        public void DeleteContentItemAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID) {
            this.DeleteContentItemAsync(AuthenticationHeader, RequestInfoParameters, ContentID, null);
        }
        
        /// <summary>
        /// Event-based delete that reports through DeleteContentItemCompleted. userState is
        /// returned unchanged so callers can tell which item a completion refers to.
        /// </summary>
        public void DeleteContentItemAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID, object userState) {
            if ((this.onBeginDeleteContentItemDelegate == null)) {
                this.onBeginDeleteContentItemDelegate = new BeginOperationDelegate(this.OnBeginDeleteContentItem);
            }
            if ((this.onEndDeleteContentItemDelegate == null)) {
                this.onEndDeleteContentItemDelegate = new EndOperationDelegate(this.OnEndDeleteContentItem);
            }
            if ((this.onDeleteContentItemCompletedDelegate == null)) {
                this.onDeleteContentItemCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeleteContentItemCompleted);
            }
            // The three values are boxed into the array in the order OnBeginDeleteContentItem
            // reads them.
            base.InvokeAsync(this.onBeginDeleteContentItemDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID}, this.onEndDeleteContentItemDelegate, this.onDeleteContentItemCompletedDelegate, userState);
        }
		/// <summary>
		/// Explicit interface member that sends a prepared GetAddViewLanguageRequest and returns
		/// the raw response.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.GetAddViewLanguage(Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageRequest request) {
            return base.Channel.GetAddViewLanguage(request);
        }
        
        /// <summary>
        /// Returns the array exactly as it is deserialized from the response. This method does
        /// not replace a null array with an empty one, so callers should handle both.
        /// </summary>
        public Jallavik.DbSync.Framework.ContentWebService.LanguageData[] GetAddViewLanguage(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID) {
            // Builds the request from the headers and ContentID; no other field of the request is
            // set here.
            Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            // The interface cast reaches the explicit member, which sends the message on the
            // channel.
            Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).GetAddViewLanguage(inValue);
            return retVal.GetAddViewLanguageResult;
        }

		/// <summary>
		/// Passes the language request to the channel's begin operation.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.DbSync.Framework.ContentWebService.ContentSoap.BeginGetAddViewLanguage(Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAddViewLanguage(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the language lookup asynchronously with the same request fields as the blocking
        /// overload.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAddViewLanguage(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            return ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).BeginGetAddViewLanguage(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Explicit End member that returns the raw GetAddViewLanguageResponse.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.EndGetAddViewLanguage(System.IAsyncResult result) {
            return base.Channel.EndGetAddViewLanguage(result);
        }
        
        /// <summary>
        /// Finishes a lookup begun with BeginGetAddViewLanguage.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public Jallavik.DbSync.Framework.ContentWebService.LanguageData[] EndGetAddViewLanguage(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).EndGetAddViewLanguage(result);
            // The LanguageData array is passed through unchanged, so it keeps the same
            // null-or-empty behaviour as the blocking overload.
            return retVal.GetAddViewLanguageResult;
        }

        /// <summary>
        /// Rebuilds the three language-lookup arguments from the array packed by
        /// GetAddViewLanguageAsync.
        /// </summary>
        private System.IAsyncResult OnBeginGetAddViewLanguage(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            long ContentID = ((long)(inValues[2]));
            return this.BeginGetAddViewLanguage(AuthenticationHeader, RequestInfoParameters, ContentID, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the whole LanguageData array, not its elements, as the single entry of the result
        /// array, so Results[0] holds the array itself.
        /// </summary>
        private object[] OnEndGetAddViewLanguage(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.LanguageData[] retVal = this.EndGetAddViewLanguage(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetAddViewLanguageCompleted only when a handler is attached.
        /// </summary>
        private void OnGetAddViewLanguageCompleted(object state) {
            if ((this.GetAddViewLanguageCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAddViewLanguageCompleted(this, new Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the event-based language lookup with a null userState.
        /// </summary>
        public void GetAddViewLanguageAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID) {
            this.GetAddViewLanguageAsync(AuthenticationHeader, RequestInfoParameters, ContentID, null);
        }
        
        /// <summary>
        /// Event-based language lookup that reuses cached delegates after the first call and
        /// reports through GetAddViewLanguageCompleted.
        /// </summary>
        public void GetAddViewLanguageAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID, object userState) {
            if ((this.onBeginGetAddViewLanguageDelegate == null)) {
                this.onBeginGetAddViewLanguageDelegate = new BeginOperationDelegate(this.OnBeginGetAddViewLanguage);
            }
            if ((this.onEndGetAddViewLanguageDelegate == null)) {
                this.onEndGetAddViewLanguageDelegate = new EndOperationDelegate(this.OnEndGetAddViewLanguage);
            }
            if ((this.onGetAddViewLanguageCompletedDelegate == null)) {
                this.onGetAddViewLanguageCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAddViewLanguageCompleted);
            }
            // The slot order here must match the indexes read in OnBeginGetAddViewLanguage.
            base.InvokeAsync(this.onBeginGetAddViewLanguageDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID}, this.onEndGetAddViewLanguageDelegate, this.onGetAddViewLanguageCompletedDelegate, userState);
        }
		/// <summary>
		/// Explicit interface member that sends a prepared GetAllCommentsRequest and returns the
		/// raw response.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.GetAllComments(Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsRequest request) {
            return base.Channel.GetAllComments(request);
        }
        
        /// <summary>
        /// Blocking comment query that copies four long filters and two strings into the request
        /// and returns the CommentData array from the response with no null check.
        /// </summary>
        public Jallavik.DbSync.Framework.ContentWebService.CommentData[] GetAllComments(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long KeyID, long CommentID, long RefID, string RefType, long UserID, string OrderBy) {
            Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            // KeyID, CommentID, RefID, RefType, UserID and OrderBy are copied as given; zero ids
            // and null strings are sent unchanged, and any meaning they carry is decided by the
            // service.
            inValue.KeyID = KeyID;
            inValue.CommentID = CommentID;
            inValue.RefID = RefID;
            inValue.RefType = RefType;
            inValue.UserID = UserID;
            inValue.OrderBy = OrderBy;
            // The interface cast routes to the explicit member, which is not visible on the class
            // type.
            Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).GetAllComments(inValue);
            return retVal.GetAllCommentsResult;
        }

		/// <summary>
		/// Passes the comment request to the channel's begin operation.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.DbSync.Framework.ContentWebService.ContentSoap.BeginGetAllComments(Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAllComments(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the comment query asynchronously, filling the same six filter fields as the
        /// blocking overload.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAllComments(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long KeyID, long CommentID, long RefID, string RefType, long UserID, string OrderBy, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.KeyID = KeyID;
            inValue.CommentID = CommentID;
            inValue.RefID = RefID;
            inValue.RefType = RefType;
            inValue.UserID = UserID;
            inValue.OrderBy = OrderBy;
            return ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).BeginGetAllComments(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Explicit End member that returns the raw GetAllCommentsResponse.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.EndGetAllComments(System.IAsyncResult result) {
            return base.Channel.EndGetAllComments(result);
        }
        
        /// <summary>
        /// Finishes a comment query and returns GetAllCommentsResult as received, which may be null
        /// or empty.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public Jallavik.DbSync.Framework.ContentWebService.CommentData[] EndGetAllComments(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).EndGetAllComments(result);
            return retVal.GetAllCommentsResult;
        }

        /// <summary>
        /// Unpacks the eight-slot array from GetAllCommentsAsync. For example,
        /// GetAllCommentsAsync(h, p, 10, 0, 5, "x", 7, null) yields slot 2 = 10, slot 4 = 5, slot 5
        /// = "x", slot 6 = 7 and slot 7 = null.
        /// </summary>
        private System.IAsyncResult OnBeginGetAllComments(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            // Slots 2, 3, 4 and 6 are unboxed as long and must hold boxed longs, which the
            // long-typed Async parameters ensure.
            long KeyID = ((long)(inValues[2]));
            long CommentID = ((long)(inValues[3]));
            long RefID = ((long)(inValues[4]));
            // A string cast of a null slot yields null rather than throwing, so a null RefType or
            // OrderBy passes through.
            string RefType = ((string)(inValues[5]));
            long UserID = ((long)(inValues[6]));
            string OrderBy = ((string)(inValues[7]));
            return this.BeginGetAllComments(AuthenticationHeader, RequestInfoParameters, KeyID, CommentID, RefID, RefType, UserID, OrderBy, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the CommentData array into Results[0] for the completion event.
        /// </summary>
        private object[] OnEndGetAllComments(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.CommentData[] retVal = this.EndGetAllComments(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetAllCommentsCompleted only when subscribed; otherwise the result and any error
        /// are discarded.
        /// </summary>
        private void OnGetAllCommentsCompleted(object state) {
            if ((this.GetAllCommentsCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAllCommentsCompleted(this, new Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the event-based comment query with a null userState.
        /// </summary>
        public void GetAllCommentsAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long KeyID, long CommentID, long RefID, string RefType, long UserID, string OrderBy) {
            this.GetAllCommentsAsync(AuthenticationHeader, RequestInfoParameters, KeyID, CommentID, RefID, RefType, UserID, OrderBy, null);
        }
        
        /// <summary>
        /// Event-based comment query that reports through GetAllCommentsCompleted and reuses this
        /// operation's cached delegates.
        /// </summary>
        public void GetAllCommentsAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long KeyID, long CommentID, long RefID, string RefType, long UserID, string OrderBy, object userState) {
            if ((this.onBeginGetAllCommentsDelegate == null)) {
                this.onBeginGetAllCommentsDelegate = new BeginOperationDelegate(this.OnBeginGetAllComments);
            }
            if ((this.onEndGetAllCommentsDelegate == null)) {
                this.onEndGetAllCommentsDelegate = new EndOperationDelegate(this.OnEndGetAllComments);
            }
            if ((this.onGetAllCommentsCompletedDelegate == null)) {
                this.onGetAllCommentsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAllCommentsCompleted);
            }
            // The eight values go into the array in parameter order, matching indexes 0 to 7 in
            // OnBeginGetAllComments.
            base.InvokeAsync(this.onBeginGetAllCommentsDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        KeyID,
                        CommentID,
                        RefID,
                        RefType,
                        UserID,
                        OrderBy}, this.onEndGetAllCommentsDelegate, this.onGetAllCommentsCompletedDelegate, userState);
        }
		/// <summary>
		/// Explicit interface member that sends a prepared GetAllTemplatesRequest and returns the
		/// raw response.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.GetAllTemplates(Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesRequest request) {
            return base.Channel.GetAllTemplates(request);
        }
        
        /// <summary>
        /// Blocking template listing that sends only the headers and OrderBy.
        /// </summary>
        public Jallavik.DbSync.Framework.ContentWebService.TemplateData[] GetAllTemplates(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string OrderBy) {
            Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.OrderBy = OrderBy;
            Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).GetAllTemplates(inValue);
            // The TemplateData array is returned as it appears in the response, with no null
            // check.
            return retVal.GetAllTemplatesResult;
        }

		/// <summary>
		/// Passes the template request to the channel's begin operation.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.DbSync.Framework.ContentWebService.ContentSoap.BeginGetAllTemplates(Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAllTemplates(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the template listing asynchronously with the same three request fields.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetAllTemplates(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string OrderBy, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.OrderBy = OrderBy;
            return ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).BeginGetAllTemplates(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Explicit End member that returns the raw GetAllTemplatesResponse.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.EndGetAllTemplates(System.IAsyncResult result) {
            return base.Channel.EndGetAllTemplates(result);
        }
        
        /// <summary>
        /// Finishes a listing begun with BeginGetAllTemplates and returns the array unchanged.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public Jallavik.DbSync.Framework.ContentWebService.TemplateData[] EndGetAllTemplates(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).EndGetAllTemplates(result);
            return retVal.GetAllTemplatesResult;
        }

        /// <summary>
        /// Reads OrderBy from slot 2 with a string cast, so a null OrderBy passes through without
        /// error.
        /// </summary>
        private System.IAsyncResult OnBeginGetAllTemplates(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            string OrderBy = ((string)(inValues[2]));
            return this.BeginGetAllTemplates(AuthenticationHeader, RequestInfoParameters, OrderBy, callback, asyncState);
        }
        
        /// <summary>
        /// Boxes the TemplateData array into Results[0].
        /// </summary>
        private object[] OnEndGetAllTemplates(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.TemplateData[] retVal = this.EndGetAllTemplates(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises GetAllTemplatesCompleted only when a handler is attached.
        /// </summary>
        private void OnGetAllTemplatesCompleted(object state) {
            if ((this.GetAllTemplatesCompleted != null)) {
                System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<Jallavik.DbSync.Framework.ContentWebService.ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAllTemplatesCompleted(this, new Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the event-based template listing with a null userState.
        /// </summary>
        public void GetAllTemplatesAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string OrderBy) {
            this.GetAllTemplatesAsync(AuthenticationHeader, RequestInfoParameters, OrderBy, null);
        }
        
        /// <summary>
        /// Event-based template listing that reports through GetAllTemplatesCompleted.
        /// </summary>
        public void GetAllTemplatesAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string OrderBy, object userState) {
            if ((this.onBeginGetAllTemplatesDelegate == null)) {
                this.onBeginGetAllTemplatesDelegate = new BeginOperationDelegate(this.OnBeginGetAllTemplates);
            }
            if ((this.onEndGetAllTemplatesDelegate == null)) {
                this.onEndGetAllTemplatesDelegate = new EndOperationDelegate(this.OnEndGetAllTemplates);
            }
            if ((this.onGetAllTemplatesCompletedDelegate == null)) {
                this.onGetAllTemplatesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAllTemplatesCompleted);
            }
            // Slot order AuthenticationHeader, RequestInfoParameters, OrderBy matches
            // OnBeginGetAllTemplates.
            base.InvokeAsync(this.onBeginGetAllTemplatesDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        OrderBy}, this.onEndGetAllTemplatesDelegate, this.onGetAllTemplatesCompletedDelegate, userState);
        }
        
		/// <summary>
		/// Explicit interface member that sends a prepared UpdateContentMetaDataRequest and returns
		/// the raw response.
		/// </summary>
		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.UpdateContentMetaData(Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataRequest request) {
            return base.Channel.UpdateContentMetaData(request);
        }
        /// <summary>
        /// Blocking metadata update that sends ContentID, MetaDataTypeID and MetaDataText and
        /// returns the bool from UpdateContentMetaDataResult.
        /// </summary>
        public bool UpdateContentMetaData(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID, long MetaDataTypeID, string MetaDataText) {
            Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            // The three values are copied as given; MetaDataText may be null or empty, and no
            // check is done here.
            inValue.ContentID = ContentID;
            inValue.MetaDataTypeID = MetaDataTypeID;
            inValue.MetaDataText = MetaDataText;
            // The interface cast routes to the explicit member above.
            Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).UpdateContentMetaData(inValue);
            return retVal.UpdateContentMetaDataResult;
        }
        
        /// <summary>
        /// Passes the metadata request to the channel's begin operation with the caller's callback
        /// and state.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.DbSync.Framework.ContentWebService.ContentSoap.BeginUpdateContentMetaData(Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginUpdateContentMetaData(request, callback, asyncState);
        }
        
        /// <summary>
        /// Starts the metadata update asynchronously, building the same request as the blocking
        /// overload.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginUpdateContentMetaData(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID, long MetaDataTypeID, string MetaDataText, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.MetaDataTypeID = MetaDataTypeID;
            inValue.MetaDataText = MetaDataText;
            // Returns the channel's IAsyncResult, which must later be handed to the matching End
            // call to get the bool result.
            return ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).BeginUpdateContentMetaData(inValue, callback, asyncState);
        }
    }
}
