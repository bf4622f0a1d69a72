/*
 * Proxy methods that call remote SOAP operations over HTTP, each exposed as a blocking call plus
 * an event-based asynchronous pair. Blocking methods put their arguments into an object array in
 * declared order, pass it to the inherited Invoke, and cast element zero of the returned array to
 * the method's return type. Asynchronous methods lazily create one SendOrPostCallback per
 * operation, keep it in a field of the class, and pass it to InvokeAsync with an optional caller
 * token. When a call finishes, the matching private On...OperationCompleted method unpacks the
 * InvokeCompletedEventArgs and raises the public ...Completed event with a typed args object. A
 * result that arrives while that event has no subscriber is dropped.
 */
namespace Jallavik.WindowsServices.Core.localhost {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.Web.Services.Protocols;
    using System.ComponentModel;
    using System.Web.Services;
    
    
    /// <remarks/>
    public partial class ContentWS : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <remarks/>
        public void ShowRandomContentAsync(long CollectionId, long xsltid, object userState) {
            // The callback delegate is built only on the first asynchronous call of this
            // operation. Every later call reuses the same instance from the field, so repeated
            // calls do not allocate a new delegate each time.
            if ((this.ShowRandomContentOperationCompleted == null)) {
                // The delegate points at OnShowRandomContentOperationCompleted, which is how a
                // finished request finds its way back to the typed ShowRandomContentCompleted
                // event.
                this.ShowRandomContentOperationCompleted = new System.Threading.SendOrPostCallback(this.OnShowRandomContentOperationCompleted);
            }
            // InvokeAsync returns at once and sends the request in the background. On completion
            // it posts the callback through the synchronization context captured at this call, so
            // a UI caller gets the event on its own thread. CollectionId and xsltid are sent by
            // position, so their order must match the operation's declared parameters. userState
            // comes back unchanged as UserState, which lets a handler tell concurrent calls apart.
            this.InvokeAsync("ShowRandomContent", new object[] {
                        CollectionId,
                        xsltid}, this.ShowRandomContentOperationCompleted, userState);
        }
        
        /// <summary>
        /// Receives the InvokeCompletedEventArgs that the base class built for this call, as a
        /// plain object. It adapts that general object into the args type specific to this
        /// operation.
        /// </summary>
        private void OnShowRandomContentOperationCompleted(object arg) {
            // With no subscriber, the result, any error and the cancelled flag are all discarded.
            // Nothing is rethrown, so a failed call with no handler passes silently.
            if ((this.ShowRandomContentCompleted != null)) {
                // The cast relies on InvokeAsync always handing this callback an
                // InvokeCompletedEventArgs. Any other argument type would make it throw
                // InvalidCastException.
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results, Error, Cancelled and UserState are forwarded unchanged. A handler
                // should check Error and Cancelled before reading the result, because a failed or
                // cancelled call carries no usable return value.
                this.ShowRandomContentCompleted(this, new ShowRandomContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/SingleSummary", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string SingleSummary(long ContentID, int ShowSummary, string StyleInfo, string ShowInfo) {
            // Invoke blocks the calling thread until the response arrives. It finds the operation
            // by the name "SingleSummary", serializes the array as the wrapped request element,
            // and throws on a SOAP fault or transport error instead of returning. Example:
            // SingleSummary(42, 1, "a", "b") sends the boxed values {42L, 1, "a", "b"} in exactly
            // that order.
            object[] results = this.Invoke("SingleSummary", new object[] {
                        ContentID,
                        ShowSummary,
                        StyleInfo,
                        ShowInfo});
            // Element zero holds the operation's return value; this signature has no out
            // parameters to fill later elements. If the response carries no return element the
            // entry is null, and the string cast passes null through rather than throwing.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void SingleSummaryAsync(long ContentID, int ShowSummary, string StyleInfo, string ShowInfo) {
            // Delegates to the five-argument overload with a null token. Completion handlers
            // therefore cannot use UserState to tell this call apart from other SingleSummary
            // calls still in flight.
            this.SingleSummaryAsync(ContentID, ShowSummary, StyleInfo, ShowInfo, null);
        }
        
        /// <remarks/>
        public void SingleSummaryAsync(long ContentID, int ShowSummary, string StyleInfo, string ShowInfo, object userState) {
            // Same create-once pattern as the other operations: the first async SingleSummary call
            // stores the delegate, and every later call on this proxy instance reuses it.
            if ((this.SingleSummaryOperationCompleted == null)) {
                this.SingleSummaryOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSingleSummaryOperationCompleted);
            }
            // The four values are packed in the same order as in the blocking SingleSummary, so
            // both paths produce the same request body. Only the way the result is delivered
            // differs.
            this.InvokeAsync("SingleSummary", new object[] {
                        ContentID,
                        ShowSummary,
                        StyleInfo,
                        ShowInfo}, this.SingleSummaryOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion target for SingleSummaryAsync, invoked on the context captured when the call
        /// started.
        /// </summary>
        private void OnSingleSummaryOperationCompleted(object arg) {
            // Checking for subscribers first means no typed args object is built when nobody
            // listens.
            if ((this.SingleSummaryCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // SingleSummaryCompletedEventArgs wraps the same Results array that the blocking
                // path indexes at zero, so its result is the string return value.
                this.SingleSummaryCompleted(this, new SingleSummaryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/MetaData", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string MetaData(string ItemList) {
            // ItemList is sent as a single string parameter exactly as given. Any list structure
            // inside it is left for the server to interpret, since this method does no parsing.
            object[] results = this.Invoke("MetaData", new object[] {
                        ItemList});
            // Same element-zero extraction as the other string operations. A missing return
            // element gives null here, not an empty string.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void MetaDataAsync(string ItemList) {
            // Convenience overload that starts MetaData without a caller token.
            this.MetaDataAsync(ItemList, null);
        }
        
        /// <remarks/>
        public void MetaDataAsync(string ItemList, object userState) {
            // Lazily wires OnMetaDataOperationCompleted the first time any MetaData async call is
            // made on this instance.
            if ((this.MetaDataOperationCompleted == null)) {
                this.MetaDataOperationCompleted = new System.Threading.SendOrPostCallback(this.OnMetaDataOperationCompleted);
            }
            // One-element argument array. Its position must still match the operation's single
            // declared parameter.
            this.InvokeAsync("MetaData", new object[] {
                        ItemList}, this.MetaDataOperationCompleted, userState);
        }
        
        /// <summary>
        /// Turns the base completion args into MetaDataCompletedEventArgs for MetaDataCompleted
        /// subscribers.
        /// </summary>
        private void OnMetaDataOperationCompleted(object arg) {
            if ((this.MetaDataCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Error and Cancelled are passed through rather than thrown, so any failure
                // surfaces only through the event args.
                this.MetaDataCompleted(this, new MetaDataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/AddTranslatedContent", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public object AddTranslatedContent(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long ContentID) {
            // Fourteen values are sent in declared order. UserName, Password and Domain travel as
            // ordinary body parameters alongside the content fields. ContentID is the only
            // non-string value and is boxed as long. Because most of these are strings, swapping
            // two of them still compiles but sends the wrong fields.
            object[] results = this.Invoke("AddTranslatedContent", new object[] {
                        UserName,
                        Password,
                        Domain,
                        content_title,
                        content_comment,
                        ContentHtml,
                        SummaryHTML,
                        ContentLanguage,
                        FolderID,
                        GoLive,
                        EndDate,
                        MetaInfo,
                        ErrString,
                        ContentID});
            // The declared return type is object, so the serializer yields whatever it reads for
            // an untyped element. Callers must test the runtime type before using the value. The
            // cast to object itself cannot fail.
            return ((object)(results[0]));
        }
        
        /// <remarks/>
        public void AddTranslatedContentAsync(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long ContentID) {
            // Passes every argument through unchanged and adds a null userState.
            this.AddTranslatedContentAsync(UserName, Password, Domain, content_title, content_comment, ContentHtml, SummaryHTML, ContentLanguage, FolderID, GoLive, EndDate, MetaInfo, ErrString, ContentID, null);
        }
        
        /// <remarks/>
        public void AddTranslatedContentAsync(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long ContentID, object userState) {
            // The first asynchronous AddTranslatedContent call creates the completion delegate,
            // and later calls reuse it.
            if ((this.AddTranslatedContentOperationCompleted == null)) {
                this.AddTranslatedContentOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddTranslatedContentOperationCompleted);
            }
            // The argument order matches the blocking AddTranslatedContent, with ContentID last.
            // Keep the two lists in step whenever a parameter is added or moved.
            this.InvokeAsync("AddTranslatedContent", new object[] {
                        UserName,
                        Password,
                        Domain,
                        content_title,
                        content_comment,
                        ContentHtml,
                        SummaryHTML,
                        ContentLanguage,
                        FolderID,
                        GoLive,
                        EndDate,
                        MetaInfo,
                        ErrString,
                        ContentID}, this.AddTranslatedContentOperationCompleted, userState);
        }
        
        /// <summary>
        /// Routes completion of AddTranslatedContentAsync to the AddTranslatedContentCompleted
        /// event.
        /// </summary>
        private void OnAddTranslatedContentOperationCompleted(object arg) {
            if ((this.AddTranslatedContentCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Because the return type is object, the result in these args has the same untyped
                // shape as the blocking call's return value.
                this.AddTranslatedContentCompleted(this, new AddTranslatedContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/AddContent", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public object AddContent(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString) {
            // Thirteen values: the same fields as AddTranslatedContent without ContentID. Every
            // one is a string, so FolderID, GoLive and EndDate must already be formatted as text
            // by the caller. This method does no conversion or validation.
            object[] results = this.Invoke("AddContent", new object[] {
                        UserName,
                        Password,
                        Domain,
                        content_title,
                        content_comment,
                        ContentHtml,
                        SummaryHTML,
                        ContentLanguage,
                        FolderID,
                        GoLive,
                        EndDate,
                        MetaInfo,
                        ErrString});
            // Returns element zero as an untyped object; its runtime type depends on what the
            // response element contained.
            return ((object)(results[0]));
        }
        
        /// <remarks/>
        public void AddContentAsync(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString) {
            // Null-token overload of AddContentAsync.
            this.AddContentAsync(UserName, Password, Domain, content_title, content_comment, ContentHtml, SummaryHTML, ContentLanguage, FolderID, GoLive, EndDate, MetaInfo, ErrString, null);
        }
        
        /// <remarks/>
        public void AddContentAsync(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, object userState) {
            // Lazy one-time creation of the AddContent completion delegate.
            if ((this.AddContentOperationCompleted == null)) {
                this.AddContentOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddContentOperationCompleted);
            }
            // The order must stay identical to the blocking AddContent, with ErrString last.
            this.InvokeAsync("AddContent", new object[] {
                        UserName,
                        Password,
                        Domain,
                        content_title,
                        content_comment,
                        ContentHtml,
                        SummaryHTML,
                        ContentLanguage,
                        FolderID,
                        GoLive,
                        EndDate,
                        MetaInfo,
                        ErrString}, this.AddContentOperationCompleted, userState);
        }
        
        /// <summary>
        /// Converts the base completion args into AddContentCompletedEventArgs.
        /// </summary>
        private void OnAddContentOperationCompleted(object arg) {
            if ((this.AddContentCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Errors from the remote add are delivered here as args.Error instead of being
                // thrown to the caller that started the call.
                this.AddContentCompleted(this, new AddContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/AddXMLContentWithTemplate", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public object AddXMLContentWithTemplate(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long XmlID, long TemplateID) {
            // Fifteen values: the AddContent fields followed by XmlID and TemplateID. Both
            // trailing values are long, so passing them in the wrong order compiles and is sent
            // without complaint.
            object[] results = this.Invoke("AddXMLContentWithTemplate", new object[] {
                        UserName,
                        Password,
                        Domain,
                        content_title,
                        content_comment,
                        ContentHtml,
                        SummaryHTML,
                        ContentLanguage,
                        FolderID,
                        GoLive,
                        EndDate,
                        MetaInfo,
                        ErrString,
                        XmlID,
                        TemplateID});
            // Untyped return, as with the other add operations; inspect its runtime type before
            // use.
            return ((object)(results[0]));
        }
        
        /// <remarks/>
        public void AddXMLContentWithTemplateAsync(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long XmlID, long TemplateID) {
            // Forwards all fifteen values and appends a null userState.
            this.AddXMLContentWithTemplateAsync(UserName, Password, Domain, content_title, content_comment, ContentHtml, SummaryHTML, ContentLanguage, FolderID, GoLive, EndDate, MetaInfo, ErrString, XmlID, TemplateID, null);
        }
        
        /// <remarks/>
        public void AddXMLContentWithTemplateAsync(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long XmlID, long TemplateID, object userState) {
            // Creates the AddXMLContentWithTemplate completion delegate once per proxy instance.
            if ((this.AddXMLContentWithTemplateOperationCompleted == null)) {
                this.AddXMLContentWithTemplateOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddXMLContentWithTemplateOperationCompleted);
            }
            // XmlID then TemplateID close the array, matching the blocking method's order.
            this.InvokeAsync("AddXMLContentWithTemplate", new object[] {
                        UserName,
                        Password,
                        Domain,
                        content_title,
                        content_comment,
                        ContentHtml,
                        SummaryHTML,
                        ContentLanguage,
                        FolderID,
                        GoLive,
                        EndDate,
                        MetaInfo,
                        ErrString,
                        XmlID,
                        TemplateID}, this.AddXMLContentWithTemplateOperationCompleted, userState);
        }
        
        /// <summary>
        /// Delivers AddXMLContentWithTemplate results to their typed event.
        /// </summary>
        private void OnAddXMLContentWithTemplateOperationCompleted(object arg) {
            if ((this.AddXMLContentWithTemplateCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // UserState is the object the caller gave to AddXMLContentWithTemplateAsync, or
                // null when the shorter overload was used.
                this.AddXMLContentWithTemplateCompleted(this, new AddXMLContentWithTemplateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/AddTranslatedXMLContent", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public object AddTranslatedXMLContent(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long ContentID, long XmlID, long TemplateID) {
            // Sixteen values: the common content fields, then three longs in a row: ContentID,
            // XmlID, TemplateID. The compiler cannot catch a transposition among them because they
            // share a type.
            object[] results = this.Invoke("AddTranslatedXMLContent", new object[] {
                        UserName,
                        Password,
                        Domain,
                        content_title,
                        content_comment,
                        ContentHtml,
                        SummaryHTML,
                        ContentLanguage,
                        FolderID,
                        GoLive,
                        EndDate,
                        MetaInfo,
                        ErrString,
                        ContentID,
                        XmlID,
                        TemplateID});
            // Returns element zero as an untyped object, the same as the other add operations.
            return ((object)(results[0]));
        }
        
        /// <remarks/>
        public void AddTranslatedXMLContentAsync(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long ContentID, long XmlID, long TemplateID) {
            // Null-token overload; the sixteen values pass through in the same order.
            this.AddTranslatedXMLContentAsync(UserName, Password, Domain, content_title, content_comment, ContentHtml, SummaryHTML, ContentLanguage, FolderID, GoLive, EndDate, MetaInfo, ErrString, ContentID, XmlID, TemplateID, null);
        }
        
        /// <remarks/>
        public void AddTranslatedXMLContentAsync(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long ContentID, long XmlID, long TemplateID, object userState) {
            // Lazily stores the AddTranslatedXMLContent completion delegate.
            if ((this.AddTranslatedXMLContentOperationCompleted == null)) {
                this.AddTranslatedXMLContentOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddTranslatedXMLContentOperationCompleted);
            }
            // The three trailing longs keep the blocking method's order: ContentID, XmlID,
            // TemplateID.
            this.InvokeAsync("AddTranslatedXMLContent", new object[] {
                        UserName,
                        Password,
                        Domain,
                        content_title,
                        content_comment,
                        ContentHtml,
                        SummaryHTML,
                        ContentLanguage,
                        FolderID,
                        GoLive,
                        EndDate,
                        MetaInfo,
                        ErrString,
                        ContentID,
                        XmlID,
                        TemplateID}, this.AddTranslatedXMLContentOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion target for AddTranslatedXMLContentAsync.
        /// </summary>
        private void OnAddTranslatedXMLContentOperationCompleted(object arg) {
            if ((this.AddTranslatedXMLContentCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Errors and cancellation arrive in the args, so handlers check them before using
                // the result.
                this.AddTranslatedXMLContentCompleted(this, new AddTranslatedXMLContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/GetListSummary", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public TeaserResult GetListSummary(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string OptionList) {
            // Six values are sent. Recursive and MaxNumber are int rather than bool or unsigned,
            // so they go out as whatever integers the caller supplies, with no range check here.
            object[] results = this.Invoke("GetListSummary", new object[] {
                        Folder,
                        Recursive,
                        OrderBy,
                        MaxNumber,
                        ObjType,
                        OptionList});
            // The response is deserialized into a TeaserResult and cast. If the return element is
            // absent the cast yields null, so callers should allow for a null result.
            return ((TeaserResult)(results[0]));
        }
        
        /// <remarks/>
        public void GetListSummaryAsync(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string OptionList) {
            // Starts GetListSummary with no caller token.
            this.GetListSummaryAsync(Folder, Recursive, OrderBy, MaxNumber, ObjType, OptionList, null);
        }
        
        /// <remarks/>
        public void GetListSummaryAsync(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string OptionList, object userState) {
            // The GetListSummary callback is created once and reused.
            if ((this.GetListSummaryOperationCompleted == null)) {
                this.GetListSummaryOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetListSummaryOperationCompleted);
            }
            // Same six-value order as the blocking GetListSummary.
            this.InvokeAsync("GetListSummary", new object[] {
                        Folder,
                        Recursive,
                        OrderBy,
                        MaxNumber,
                        ObjType,
                        OptionList}, this.GetListSummaryOperationCompleted, userState);
        }
        
        /// <summary>
        /// Adapts base completion args for GetListSummaryCompleted.
        /// </summary>
        private void OnGetListSummaryOperationCompleted(object arg) {
            if ((this.GetListSummaryCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // On success, the args' result holds the TeaserResult deserialized from element
                // zero.
                this.GetListSummaryCompleted(this, new GetListSummaryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/GetListSummaryWithHTML", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public TeaserResult GetListSummaryWithHTML(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string OptionList) {
            // Takes the same six parameters as GetListSummary and returns the same type, but calls
            // a distinct remote operation named "GetListSummaryWithHTML". Keep the name string and
            // the attribute in agreement, or the request goes to the wrong operation.
            object[] results = this.Invoke("GetListSummaryWithHTML", new object[] {
                        Folder,
                        Recursive,
                        OrderBy,
                        MaxNumber,
                        ObjType,
                        OptionList});
            // Casts element zero to TeaserResult; a missing element gives null.
            return ((TeaserResult)(results[0]));
        }
        
        /// <remarks/>
        public void GetListSummaryWithHTMLAsync(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string OptionList) {
            // Null-token overload of GetListSummaryWithHTMLAsync.
            this.GetListSummaryWithHTMLAsync(Folder, Recursive, OrderBy, MaxNumber, ObjType, OptionList, null);
        }
        
        /// <remarks/>
        public void GetListSummaryWithHTMLAsync(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string OptionList, object userState) {
            // Once-only creation of this operation's completion delegate.
            if ((this.GetListSummaryWithHTMLOperationCompleted == null)) {
                this.GetListSummaryWithHTMLOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetListSummaryWithHTMLOperationCompleted);
            }
            // Argument order matches the blocking variant exactly.
            this.InvokeAsync("GetListSummaryWithHTML", new object[] {
                        Folder,
                        Recursive,
                        OrderBy,
                        MaxNumber,
                        ObjType,
                        OptionList}, this.GetListSummaryWithHTMLOperationCompleted, userState);
        }
        
        /// <summary>
        /// Routes completion to GetListSummaryWithHTMLCompleted when anyone listens.
        /// </summary>
        private void OnGetListSummaryWithHTMLOperationCompleted(object arg) {
            if ((this.GetListSummaryWithHTMLCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results, Error, Cancelled and UserState are all forwarded as received.
                this.GetListSummaryWithHTMLCompleted(this, new GetListSummaryWithHTMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/GetSingleSummary", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public TeaserResult GetSingleSummary(long ContentID) {
            // A single long is sent and a structured TeaserResult comes back. Example:
            // GetSingleSummary(7) sends one element carrying 7.
            object[] results = this.Invoke("GetSingleSummary", new object[] {
                        ContentID});
            // Null when the response has no return element; otherwise the deserialized object.
            return ((TeaserResult)(results[0]));
        }
        
        /// <remarks/>
        public void GetSingleSummaryAsync(long ContentID) {
            // Starts GetSingleSummary without a token.
            this.GetSingleSummaryAsync(ContentID, null);
        }
        
        /// <remarks/>
        public void GetSingleSummaryAsync(long ContentID, object userState) {
            // Lazily wires OnGetSingleSummaryOperationCompleted.
            if ((this.GetSingleSummaryOperationCompleted == null)) {
                this.GetSingleSummaryOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetSingleSummaryOperationCompleted);
            }
            // ContentID is boxed as long inside the one-element array.
            this.InvokeAsync("GetSingleSummary", new object[] {
                        ContentID}, this.GetSingleSummaryOperationCompleted, userState);
        }
        
        /// <summary>
        /// Converts completion args for GetSingleSummaryCompleted.
        /// </summary>
        private void OnGetSingleSummaryOperationCompleted(object arg) {
            if ((this.GetSingleSummaryCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The typed args carry the TeaserResult on success and the exception on failure.
                this.GetSingleSummaryCompleted(this, new GetSingleSummaryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/SearchDisplay", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string SearchDisplay(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber, string StyleInfo, int ShowDate) {
            // Eight values mixing strings and ints. Recursive, AllowFragments and ShowDate are
            // ints, not bools, so the caller's integers go out as they are. This method does no
            // trimming or escaping of SearchText.
            object[] results = this.Invoke("SearchDisplay", new object[] {
                        SearchText,
                        SearchType,
                        Recursive,
                        StartingFolder,
                        AllowFragments,
                        MaxNumber,
                        StyleInfo,
                        ShowDate});
            // The result is a single string.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void SearchDisplayAsync(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber, string StyleInfo, int ShowDate) {
            // Null-token overload of SearchDisplayAsync.
            this.SearchDisplayAsync(SearchText, SearchType, Recursive, StartingFolder, AllowFragments, MaxNumber, StyleInfo, ShowDate, null);
        }
        
        /// <remarks/>
        public void SearchDisplayAsync(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber, string StyleInfo, int ShowDate, object userState) {
            // Creates the SearchDisplay callback on first use.
            if ((this.SearchDisplayOperationCompleted == null)) {
                this.SearchDisplayOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSearchDisplayOperationCompleted);
            }
            // All eight values in the blocking method's order.
            this.InvokeAsync("SearchDisplay", new object[] {
                        SearchText,
                        SearchType,
                        Recursive,
                        StartingFolder,
                        AllowFragments,
                        MaxNumber,
                        StyleInfo,
                        ShowDate}, this.SearchDisplayOperationCompleted, userState);
        }
        
        /// <summary>
        /// Delivers SearchDisplay completion to its typed event.
        /// </summary>
        private void OnSearchDisplayOperationCompleted(object arg) {
            if ((this.SearchDisplayCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Error is set instead of a thrown exception when the remote call fails.
                this.SearchDisplayCompleted(this, new SearchDisplayCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/GetSearchDisplay", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public SearchContentItem[] GetSearchDisplay(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber) {
            // Takes the first six parameters of SearchDisplay, leaving out StyleInfo and ShowDate,
            // and returns structured items instead of one string.
            object[] results = this.Invoke("GetSearchDisplay", new object[] {
                        SearchText,
                        SearchType,
                        Recursive,
                        StartingFolder,
                        AllowFragments,
                        MaxNumber});
            // Element zero is cast to an array of SearchContentItem. An absent element gives null
            // and an element with no children gives an empty array, so callers should handle both
            // before iterating.
            return ((SearchContentItem[])(results[0]));
        }
        
        /// <remarks/>
        public void GetSearchDisplayAsync(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber) {
            // Null-token overload of GetSearchDisplayAsync.
            this.GetSearchDisplayAsync(SearchText, SearchType, Recursive, StartingFolder, AllowFragments, MaxNumber, null);
        }
        
        /// <remarks/>
        public void GetSearchDisplayAsync(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber, object userState) {
            // One-time creation of the GetSearchDisplay completion delegate.
            if ((this.GetSearchDisplayOperationCompleted == null)) {
                this.GetSearchDisplayOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetSearchDisplayOperationCompleted);
            }
            // Six values in the same order as the blocking GetSearchDisplay.
            this.InvokeAsync("GetSearchDisplay", new object[] {
                        SearchText,
                        SearchType,
                        Recursive,
                        StartingFolder,
                        AllowFragments,
                        MaxNumber}, this.GetSearchDisplayOperationCompleted, userState);
        }
        
        /// <summary>
        /// Adapts completion args for GetSearchDisplayCompleted.
        /// </summary>
        private void OnGetSearchDisplayOperationCompleted(object arg) {
            if ((this.GetSearchDisplayCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // On success, the typed args' result is the same array type the blocking call
                // returns.
                this.GetSearchDisplayCompleted(this, new GetSearchDisplayCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/GetFormBlock", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GetFormBlock(long FormId, string FormData, bool FormTagReqd) {
            // FormTagReqd is boxed as bool and serialized as a boolean element, while FormId goes
            // out as long and FormData as a plain string.
            object[] results = this.Invoke("GetFormBlock", new object[] {
                        FormId,
                        FormData,
                        FormTagReqd});
            // Returns the string from element zero, or null if the response has none.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void GetFormBlockAsync(long FormId, string FormData, bool FormTagReqd) {
            // Starts GetFormBlock with no caller token.
            this.GetFormBlockAsync(FormId, FormData, FormTagReqd, null);
        }
        
        /// <remarks/>
        public void GetFormBlockAsync(long FormId, string FormData, bool FormTagReqd, object userState) {
            // Lazily stores the GetFormBlock callback.
            if ((this.GetFormBlockOperationCompleted == null)) {
                this.GetFormBlockOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetFormBlockOperationCompleted);
            }
            // The three values keep their declared order: long, string, bool.
            this.InvokeAsync("GetFormBlock", new object[] {
                        FormId,
                        FormData,
                        FormTagReqd}, this.GetFormBlockOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion target for GetFormBlockAsync.
        /// </summary>
        private void OnGetFormBlockOperationCompleted(object arg) {
            if ((this.GetFormBlockCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Forwards the base fields into GetFormBlockCompletedEventArgs.
                this.GetFormBlockCompleted(this, new GetFormBlockCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/GetEventsByCalendar", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GetEventsByCalendar(long CalendarId, long EventTypeId, int Month, int Year, string URL, string QueryString) {
            // Month and Year are sent as given with no range check. For example, Month 13 reaches
            // the server unchanged, and any validation or wrapping happens remotely, if at all.
            object[] results = this.Invoke("GetEventsByCalendar", new object[] {
                        CalendarId,
                        EventTypeId,
                        Month,
                        Year,
                        URL,
                        QueryString});
            // The result is a single string.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void GetEventsByCalendarAsync(long CalendarId, long EventTypeId, int Month, int Year, string URL, string QueryString) {
            // Null-token overload of GetEventsByCalendarAsync.
            this.GetEventsByCalendarAsync(CalendarId, EventTypeId, Month, Year, URL, QueryString, null);
        }
        
        /// <remarks/>
        public void GetEventsByCalendarAsync(long CalendarId, long EventTypeId, int Month, int Year, string URL, string QueryString, object userState) {
            // Creates the GetEventsByCalendar completion delegate once.
            if ((this.GetEventsByCalendarOperationCompleted == null)) {
                this.GetEventsByCalendarOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetEventsByCalendarOperationCompleted);
            }
            // Six values, matching the blocking method's order.
            this.InvokeAsync("GetEventsByCalendar", new object[] {
                        CalendarId,
                        EventTypeId,
                        Month,
                        Year,
                        URL,
                        QueryString}, this.GetEventsByCalendarOperationCompleted, userState);
        }
        
        /// <summary>
        /// Routes completion to GetEventsByCalendarCompleted.
        /// </summary>
        private void OnGetEventsByCalendarOperationCompleted(object arg) {
            if ((this.GetEventsByCalendarCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // A handler reads Error before the result, since a faulted call has no string to
                // return.
                this.GetEventsByCalendarCompleted(this, new GetEventsByCalendarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmCalendar", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmCalendar(long CalendarId, long EventTypeId, int Month, int Year, string URL, string QueryString, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Ten values: the six GetEventsByCalendar parameters followed by UserID, SitePath,
            // Preview and SiteLanguage. Preview and SiteLanguage are both int, so swapping them
            // compiles but sends the wrong values.
            object[] results = this.Invoke("ecmCalendar", new object[] {
                        CalendarId,
                        EventTypeId,
                        Month,
                        Year,
                        URL,
                        QueryString,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Casts element zero to string; null if the response has no return element.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void ecmCalendarAsync(long CalendarId, long EventTypeId, int Month, int Year, string URL, string QueryString, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Null-token overload; all ten values pass through in order.
            this.ecmCalendarAsync(CalendarId, EventTypeId, Month, Year, URL, QueryString, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmCalendarAsync(long CalendarId, long EventTypeId, int Month, int Year, string URL, string QueryString, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            // Lazy one-time creation of the ecmCalendar callback.
            if ((this.ecmCalendarOperationCompleted == null)) {
                this.ecmCalendarOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmCalendarOperationCompleted);
            }
            // The order must match the blocking ecmCalendar, ending with SiteLanguage.
            this.InvokeAsync("ecmCalendar", new object[] {
                        CalendarId,
                        EventTypeId,
                        Month,
                        Year,
                        URL,
                        QueryString,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmCalendarOperationCompleted, userState);
        }
        
        /// <summary>
        /// Adapts completion args for the ecmCalendarCompleted event.
        /// </summary>
        private void OnecmCalendarOperationCompleted(object arg) {
            if ((this.ecmCalendarCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // UserState returns the token given to ecmCalendarAsync, or null from the shorter
                // overload.
                this.ecmCalendarCompleted(this, new ecmCalendarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/GenerateHTMLMenu", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GenerateHTMLMenu(string MenuIds) {
            // MenuIds is sent as one string; any list format inside it is for the server to
            // interpret.
            object[] results = this.Invoke("GenerateHTMLMenu", new object[] {
                        MenuIds});
            // The result is a single string.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void GenerateHTMLMenuAsync(string MenuIds) {
            // Starts GenerateHTMLMenu without a caller token.
            this.GenerateHTMLMenuAsync(MenuIds, null);
        }
        
        /// <remarks/>
        public void GenerateHTMLMenuAsync(string MenuIds, object userState) {
            // The first async call creates a delegate bound to
            // OnGenerateHTMLMenuOperationCompleted, and later calls reuse it.
            if ((this.GenerateHTMLMenuOperationCompleted == null)) {
                this.GenerateHTMLMenuOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGenerateHTMLMenuOperationCompleted);
            }
            // Sends the single argument and returns immediately. The outcome arrives later through
            // the callback stored just above, never as a return value here.
            this.InvokeAsync("GenerateHTMLMenu", new object[] {
                        MenuIds}, this.GenerateHTMLMenuOperationCompleted, userState);
        }
    }
}
