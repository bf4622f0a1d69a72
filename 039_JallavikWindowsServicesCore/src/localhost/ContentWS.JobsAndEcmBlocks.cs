namespace Jallavik.WindowsServices.Core.localhost {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    using System.ComponentModel;
    
    
    /// <remarks/>
    public partial class ContentWS : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// InvokeAsync runs this as the completion callback for a background GenerateHTMLMenu call
        /// and passes it an InvokeCompletedEventArgs typed as object, so the cast below holds only
        /// while this method is registered solely through InvokeAsync. If nothing is subscribed to
        /// GenerateHTMLMenuCompleted, the reply, any error and the cancel flag are all dropped
        /// without notice.
        /// </summary>
        private void OnGenerateHTMLMenuOperationCompleted(object arg) {
            if ((this.GenerateHTMLMenuCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Results holds the reply values, with the returned string first; the typed event
                // args carry that array together with Error, Cancelled and the caller's UserState,
                // so a handler can tell which of several outstanding calls finished.
                this.GenerateHTMLMenuCompleted(this, new GenerateHTMLMenuCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/DropHTMLMenu", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string DropHTMLMenu(string RootMenuIds, long MenuId, string MenuTitle) {
            // Invoke blocks until the reply arrives. The name "DropHTMLMenu" must match this
            // method's own name, because the base class uses it to find the SOAP attribute data
            // declared above. The array must list the arguments in parameter order: RootMenuIds,
            // MenuId, MenuTitle. A SOAP fault or transport error reaches the caller here as an
            // exception rather than as a return value.
            object[] results = this.Invoke("DropHTMLMenu", new object[] {
                        RootMenuIds,
                        MenuId,
                        MenuTitle});
            // The operation's return value is always the first element of the reply array. If the
            // reply holds no value, the cast passes null through instead of throwing.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void DropHTMLMenuAsync(string RootMenuIds, long MenuId, string MenuTitle) {
            // A null userState leaves this call with no token of its own, so the caller cannot
            // single it out later, for example with CancelAsync(userState), or match it to its
            // Completed event by state.
            this.DropHTMLMenuAsync(RootMenuIds, MenuId, MenuTitle, null);
        }
        
        /// <remarks/>
        public void DropHTMLMenuAsync(string RootMenuIds, long MenuId, string MenuTitle, object userState) {
            // The delegate is built on first use and kept in the field, so later calls reuse the
            // same callback instance instead of allocating a new one each time.
            if ((this.DropHTMLMenuOperationCompleted == null)) {
                this.DropHTMLMenuOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDropHTMLMenuOperationCompleted);
            }
            // InvokeAsync returns at once. The callback is posted later through the
            // synchronization context current at this point; on a plain service thread with no
            // such context, it runs on a thread-pool thread, so Completed handlers must not assume
            // the caller's thread.
            this.InvokeAsync("DropHTMLMenu", new object[] {
                        RootMenuIds,
                        MenuId,
                        MenuTitle}, this.DropHTMLMenuOperationCompleted, userState);
        }
        
        /// <summary>
        /// Same unwrap-and-raise step as the other completion callbacks: only when someone is
        /// subscribed to DropHTMLMenuCompleted is the boxed argument cast and the event raised.
        /// </summary>
        private void OnDropHTMLMenuOperationCompleted(object arg) {
            if ((this.DropHTMLMenuCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Handlers should check Error and Cancelled before reading the result, since a
                // failed call still arrives here with a Results array that holds no usable value.
                this.DropHTMLMenuCompleted(this, new DropHTMLMenuCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/DoScheduledContent", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void DoScheduledContent(long[] IDs, int[] Langs) {
            // This operation returns nothing, so the reply array from Invoke is discarded, and
            // success is known only because no exception was thrown. Both arrays are serialized
            // whole in the order IDs, Langs, and nothing here checks that they have any particular
            // length relation.
            this.Invoke("DoScheduledContent", new object[] {
                        IDs,
                        Langs});
        }
        
        /// <remarks/>
        public void DoScheduledContentAsync(long[] IDs, int[] Langs) {
            // Forwards with a null state token, like every short Async overload in this class.
            this.DoScheduledContentAsync(IDs, Langs, null);
        }
        
        /// <remarks/>
        public void DoScheduledContentAsync(long[] IDs, int[] Langs, object userState) {
            // Creates and caches the completion delegate once per client instance, so repeated
            // scheduled-content calls share one callback.
            if ((this.DoScheduledContentOperationCompleted == null)) {
                this.DoScheduledContentOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDoScheduledContentOperationCompleted);
            }
            // The same two arrays as the synchronous call are sent without being copied here, so
            // changing their contents before the request is serialized can change what is sent.
            this.InvokeAsync("DoScheduledContent", new object[] {
                        IDs,
                        Langs}, this.DoScheduledContentOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion callback for DoScheduledContent; if no handler is attached to
        /// DoScheduledContentCompleted, an error from the background call goes unseen.
        /// </summary>
        private void OnDoScheduledContentOperationCompleted(object arg) {
            if ((this.DoScheduledContentCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Plain AsyncCompletedEventArgs is used because the operation has no result; an
                // exception raised during the call is surfaced only through its Error property and
                // is not rethrown anywhere else.
                this.DoScheduledContentCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/DoRunJob", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void DoRunJob(JobType job) {
            // The single JobType argument is written by the XML serializer according to the
            // JobType type definition. As with the other void operations, the reply is ignored and
            // only an exception signals failure.
            this.Invoke("DoRunJob", new object[] {
                        job});
        }
        
        /// <remarks/>
        public void DoRunJobAsync(JobType job) {
            // Delegates to the overload below with no state token.
            this.DoRunJobAsync(job, null);
        }
        
        /// <remarks/>
        public void DoRunJobAsync(JobType job, object userState) {
            // The DoRunJob callback field starts null and is filled on first background use; after
            // that the same delegate serves every call on this instance.
            if ((this.DoRunJobOperationCompleted == null)) {
                this.DoRunJobOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDoRunJobOperationCompleted);
            }
            // The argument array has exactly one element, matching the one parameter of the
            // DoRunJob operation.
            this.InvokeAsync("DoRunJob", new object[] {
                        job}, this.DoRunJobOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises DoRunJobCompleted only when a handler is attached; otherwise the outcome of the
        /// background job request is dropped.
        /// </summary>
        private void OnDoRunJobOperationCompleted(object arg) {
            if ((this.DoRunJobCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Carries only Error, Cancelled and UserState, because DoRunJob has no return
                // value.
                this.DoRunJobCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/IndexContent", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void IndexContent(long[] IDs) {
            // Sends the whole IDs array as one wrapped parameter. An empty array is still sent,
            // and how the server treats it is decided remotely, not here.
            this.Invoke("IndexContent", new object[] {
                        IDs});
        }
        
        /// <remarks/>
        public void IndexContentAsync(long[] IDs) {
            // Null state token; fine for one outstanding call, but use the other overload when
            // several indexing calls run at once and must be told apart.
            this.IndexContentAsync(IDs, null);
        }
        
        /// <remarks/>
        public void IndexContentAsync(long[] IDs, object userState) {
            // Creates and caches the delegate once so every background IndexContent call uses the
            // same callback.
            if ((this.IndexContentOperationCompleted == null)) {
                this.IndexContentOperationCompleted = new System.Threading.SendOrPostCallback(this.OnIndexContentOperationCompleted);
            }
            // The operation name passed here must stay in step with IndexContent's own name and
            // attribute, because the base class uses it to find the serialization data.
            this.InvokeAsync("IndexContent", new object[] {
                        IDs}, this.IndexContentOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion callback for IndexContent, raised on the context captured when InvokeAsync
        /// was called.
        /// </summary>
        private void OnIndexContentOperationCompleted(object arg) {
            if ((this.IndexContentCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // No result to hand back; handlers learn success only from a null Error and a
                // false Cancelled.
                this.IndexContentCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/DoEndDateAction", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void DoEndDateAction(long[] IDs, int[] Langs) {
            // Same argument shape as DoScheduledContent (an ID array, then a language array) but
            // sent under a different SOAP operation name, so the two calls are not
            // interchangeable.
            this.Invoke("DoEndDateAction", new object[] {
                        IDs,
                        Langs});
        }
        
        /// <remarks/>
        public void DoEndDateActionAsync(long[] IDs, int[] Langs) {
            // Forwards with a null userState.
            this.DoEndDateActionAsync(IDs, Langs, null);
        }
        
        /// <remarks/>
        public void DoEndDateActionAsync(long[] IDs, int[] Langs, object userState) {
            // Creates and caches the completion delegate once per instance.
            if ((this.DoEndDateActionOperationCompleted == null)) {
                this.DoEndDateActionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDoEndDateActionOperationCompleted);
            }
            // The argument order in this array must match the synchronous call; swapping IDs and
            // Langs would not compile, since their element types differ.
            this.InvokeAsync("DoEndDateAction", new object[] {
                        IDs,
                        Langs}, this.DoEndDateActionOperationCompleted, userState);
        }
        
        /// <summary>
        /// Skips all work, including the cast, when DoEndDateActionCompleted has no subscribers.
        /// </summary>
        private void OnDoEndDateActionOperationCompleted(object arg) {
            if ((this.DoEndDateActionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Void operation, so only status and state reach the handler.
                this.DoEndDateActionCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmGetContentBlock", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmGetContentBlock(long ContentId, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Eight values go out in parameter order. For example, ContentId 42 is boxed as a long
            // at index 0 and SiteLanguage ends up at index 7. Swapping two arguments of the same
            // type, such as SearchTerms and SearchType, still compiles but sends each value under
            // the wrong element name.
            object[] results = this.Invoke("ecmGetContentBlock", new object[] {
                        ContentId,
                        SearchTerms,
                        SearchType,
                        SearchFragment,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // The rendered block comes back as the first reply value; a null result passes through
            // the cast unchanged.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void ecmGetContentBlockAsync(long ContentId, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Forwards all eight arguments unchanged and adds a null state token.
            this.ecmGetContentBlockAsync(ContentId, SearchTerms, SearchType, SearchFragment, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmGetContentBlockAsync(long ContentId, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            // Creates and caches the completion delegate on the first background call, then reuses
            // it.
            if ((this.ecmGetContentBlockOperationCompleted == null)) {
                this.ecmGetContentBlockOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmGetContentBlockOperationCompleted);
            }
            // Must list the same eight values in the same order as the synchronous method, or the
            // background request differs from the blocking one.
            this.InvokeAsync("ecmGetContentBlock", new object[] {
                        ContentId,
                        SearchTerms,
                        SearchType,
                        SearchFragment,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmGetContentBlockOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion callback for ecmGetContentBlock; it raises the event only when a handler is
        /// attached.
        /// </summary>
        private void OnecmGetContentBlockOperationCompleted(object arg) {
            if ((this.ecmGetContentBlockCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Wraps the reply array in the operation's typed event args so a handler can read
                // the string after checking Error and Cancelled.
                this.ecmGetContentBlockCompleted(this, new ecmGetContentBlockCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmContentBlockEx", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmContentBlockEx(long ContentId, string Xslt, int Override, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Same argument list as ecmGetContentBlock, with Xslt and Override inserted at indexes
            // 1 and 2. That shifts every later value by two, so SearchTerms sits at index 3 here
            // but at index 1 there.
            object[] results = this.Invoke("ecmContentBlockEx", new object[] {
                        ContentId,
                        Xslt,
                        Override,
                        SearchTerms,
                        SearchType,
                        SearchFragment,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // The string result is read from index 0, as in every returning operation in this
            // class.
            return ((string)(results[0]));
        }

        /// <remarks/>
        public void ecmContentBlockExAsync(long ContentId, string Xslt, int Override, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Forwards the ten arguments with no state token.
            this.ecmContentBlockExAsync(ContentId, Xslt, Override, SearchTerms, SearchType, SearchFragment, UserID, SitePath, Preview, SiteLanguage, null);
        }

        /// <remarks/>
        public void ecmContentBlockExAsync(long ContentId, string Xslt, int Override, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            // Creates and caches the completion delegate once per instance.
            if ((this.ecmContentBlockExOperationCompleted == null)) {
                this.ecmContentBlockExOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmContentBlockExOperationCompleted);
            }
            // Ten-element array in the same order as the synchronous method above.
            this.InvokeAsync("ecmContentBlockEx", new object[] {
                        ContentId,
                        Xslt,
                        Override,
                        SearchTerms,
                        SearchType,
                        SearchFragment,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmContentBlockExOperationCompleted, userState);
        }

        /// <summary>
        /// Raises ecmContentBlockExCompleted only when a handler is attached; otherwise the
        /// rendered block is dropped.
        /// </summary>
        private void OnecmContentBlockExOperationCompleted(object arg) {
            if ((this.ecmContentBlockExCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Passes the reply array, error, cancel flag and caller's state to the typed event
                // args.
                this.ecmContentBlockExCompleted(this, new ecmContentBlockExCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmFormBlock", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmFormBlock(long Formid, bool FormTagReqd, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage, string FormFields) {
            // FormTagReqd is a bool and is sent as an XML boolean. FormFields comes last, after
            // SiteLanguage, unlike the content-block calls, where SiteLanguage is the final value.
            object[] results = this.Invoke("ecmFormBlock", new object[] {
                        Formid,
                        FormTagReqd,
                        SearchTerms,
                        SearchType,
                        SearchFragment,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage,
                        FormFields});
            // Returns the form markup from the first reply value.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void ecmFormBlockAsync(long Formid, bool FormTagReqd, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage, string FormFields) {
            // Adds a null state token to the ten form arguments.
            this.ecmFormBlockAsync(Formid, FormTagReqd, SearchTerms, SearchType, SearchFragment, UserID, SitePath, Preview, SiteLanguage, FormFields, null);
        }
        
        /// <remarks/>
        public void ecmFormBlockAsync(long Formid, bool FormTagReqd, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage, string FormFields, object userState) {
            // Creates and caches the callback so every background form request shares one
            // delegate.
            if ((this.ecmFormBlockOperationCompleted == null)) {
                this.ecmFormBlockOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmFormBlockOperationCompleted);
            }
            // The order here mirrors the synchronous call: Formid first, FormFields last.
            this.InvokeAsync("ecmFormBlock", new object[] {
                        Formid,
                        FormTagReqd,
                        SearchTerms,
                        SearchType,
                        SearchFragment,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage,
                        FormFields}, this.ecmFormBlockOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion callback for ecmFormBlock; it does nothing when no handler is subscribed.
        /// </summary>
        private void OnecmFormBlockOperationCompleted(object arg) {
            if ((this.ecmFormBlockCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Typed event args expose the returned form string to handlers.
                this.ecmFormBlockCompleted(this, new ecmFormBlockCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmListSummary", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmListSummary(string Folder, bool Recursive, bool ShowSummary, string StyleInfo, string OrderBy, string ShowInfo, int MaxNumber, string ObjType, string OptionList, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Fourteen values are sent. Recursive and ShowSummary are bools here, and MaxNumber is
            // an int serialized as an XML integer; any limit it implies is applied by the server,
            // not here.
            object[] results = this.Invoke("ecmListSummary", new object[] {
                        Folder,
                        Recursive,
                        ShowSummary,
                        StyleInfo,
                        OrderBy,
                        ShowInfo,
                        MaxNumber,
                        ObjType,
                        OptionList,
                        SummaryType,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // The list summary is returned as the first reply value.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void ecmListSummaryAsync(string Folder, bool Recursive, bool ShowSummary, string StyleInfo, string OrderBy, string ShowInfo, int MaxNumber, string ObjType, string OptionList, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Forwards the fourteen arguments with a null userState.
            this.ecmListSummaryAsync(Folder, Recursive, ShowSummary, StyleInfo, OrderBy, ShowInfo, MaxNumber, ObjType, OptionList, SummaryType, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmListSummaryAsync(string Folder, bool Recursive, bool ShowSummary, string StyleInfo, string OrderBy, string ShowInfo, int MaxNumber, string ObjType, string OptionList, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            // Creates and caches the completion delegate once for this operation.
            if ((this.ecmListSummaryOperationCompleted == null)) {
                this.ecmListSummaryOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmListSummaryOperationCompleted);
            }
            // Any argument added to the synchronous array must also be added here, at the same
            // position.
            this.InvokeAsync("ecmListSummary", new object[] {
                        Folder,
                        Recursive,
                        ShowSummary,
                        StyleInfo,
                        OrderBy,
                        ShowInfo,
                        MaxNumber,
                        ObjType,
                        OptionList,
                        SummaryType,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmListSummaryOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises ecmListSummaryCompleted only when someone is listening.
        /// </summary>
        private void OnecmListSummaryOperationCompleted(object arg) {
            if ((this.ecmListSummaryCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Hands the reply array to the typed event args for this operation.
                this.ecmListSummaryCompleted(this, new ecmListSummaryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmSingleSummary", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmSingleSummary(long ContentID, bool ShowSummary, string StyleInfo, string ShowInfo, string Spare1, long UserID, string SitePath, int Preview, int SiteLanguage) {

            // Spare1 is sent like any other string parameter, in fifth position, so it must stay
            // in the array for the request to match the operation's parameter list.
            object[] results = this.Invoke("ecmSingleSummary", new object[] {
                        ContentID,
                        ShowSummary,
                        StyleInfo,
                        ShowInfo,
                        Spare1,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // The summary string is at index 0 of the reply.
            return ((string)(results[0]));
        }

        /// <remarks/>
        public void ecmSingleSummaryAsync(long ContentID, bool ShowSummary, string StyleInfo, string ShowInfo, string Spare1, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Forwards the nine arguments with no state token.
            this.ecmSingleSummaryAsync(ContentID, ShowSummary, StyleInfo, ShowInfo, Spare1, UserID, SitePath, Preview, SiteLanguage, null);
        }

        /// <remarks/>
        public void ecmSingleSummaryAsync(long ContentID, bool ShowSummary, string StyleInfo, string ShowInfo, string Spare1, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            // Creates and caches the delegate on the first background call.
            if ((this.ecmSingleSummaryOperationCompleted == null)) {
                this.ecmSingleSummaryOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmSingleSummaryOperationCompleted);
            }
            // Keeps the same nine-value order as the synchronous ecmSingleSummary.
            this.InvokeAsync("ecmSingleSummary", new object[] {
                        ContentID,
                        ShowSummary,
                        StyleInfo,
                        ShowInfo,
                        Spare1,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmSingleSummaryOperationCompleted, userState);
        }

        /// <summary>
        /// Completion callback for ecmSingleSummary; the cast and the event are skipped when no
        /// handler is attached.
        /// </summary>
        private void OnecmSingleSummaryOperationCompleted(object arg) {
            if ((this.ecmSingleSummaryCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Typed event args carry the returned summary to the handler.
                this.ecmSingleSummaryCompleted(this, new ecmSingleSummaryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmListSummaryXML", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmListSummaryXML(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Recursive is an int in this operation, unlike the bool in ecmListSummary, so the two
            // calls send different XML types for it and their signatures are not interchangeable.
            object[] results = this.Invoke("ecmListSummaryXML", new object[] {
                        Folder,
                        Recursive,
                        OrderBy,
                        MaxNumber,
                        ObjType,
                        SummaryType,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Returns the XML summary as a string, taken from index 0.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void ecmListSummaryXMLAsync(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Null state token, as in the other short overloads.
            this.ecmListSummaryXMLAsync(Folder, Recursive, OrderBy, MaxNumber, ObjType, SummaryType, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmListSummaryXMLAsync(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            // Creates and caches the delegate once per instance.
            if ((this.ecmListSummaryXMLOperationCompleted == null)) {
                this.ecmListSummaryXMLOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmListSummaryXMLOperationCompleted);
            }
            // Ten values in the same order as the synchronous method.
            this.InvokeAsync("ecmListSummaryXML", new object[] {
                        Folder,
                        Recursive,
                        OrderBy,
                        MaxNumber,
                        ObjType,
                        SummaryType,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmListSummaryXMLOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises the event only when ecmListSummaryXMLCompleted has a handler.
        /// </summary>
        private void OnecmListSummaryXMLOperationCompleted(object arg) {
            if ((this.ecmListSummaryXMLCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Wraps the reply for the typed event args of this operation.
                this.ecmListSummaryXMLCompleted(this, new ecmListSummaryXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmListSummaryXMLWithHtml", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmListSummaryXMLWithHtml(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Parameter list identical to ecmListSummaryXML; only the operation name differs, and
            // that name alone selects which server operation runs.
            object[] results = this.Invoke("ecmListSummaryXMLWithHtml", new object[] {
                        Folder,
                        Recursive,
                        OrderBy,
                        MaxNumber,
                        ObjType,
                        SummaryType,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // The string result is the first reply value.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void ecmListSummaryXMLWithHtmlAsync(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Forwards with a null userState.
            this.ecmListSummaryXMLWithHtmlAsync(Folder, Recursive, OrderBy, MaxNumber, ObjType, SummaryType, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmListSummaryXMLWithHtmlAsync(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            // Creates and caches the callback for this operation on first use.
            if ((this.ecmListSummaryXMLWithHtmlOperationCompleted == null)) {
                this.ecmListSummaryXMLWithHtmlOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmListSummaryXMLWithHtmlOperationCompleted);
            }
            // Same ten-value order as the synchronous call above.
            this.InvokeAsync("ecmListSummaryXMLWithHtml", new object[] {
                        Folder,
                        Recursive,
                        OrderBy,
                        MaxNumber,
                        ObjType,
                        SummaryType,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmListSummaryXMLWithHtmlOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion callback for ecmListSummaryXMLWithHtml, raised on the context captured when
        /// the call started.
        /// </summary>
        private void OnecmListSummaryXMLWithHtmlOperationCompleted(object arg) {
            if ((this.ecmListSummaryXMLWithHtmlCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Passes the reply array to this operation's typed event args.
                this.ecmListSummaryXMLWithHtmlCompleted(this, new ecmListSummaryXMLWithHtmlCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmMetadata", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmMetadata(string ItemList, object Spare1, int Preview, int SiteLanguage) {
            // Spare1 is typed object, so the XML serializer decides how to write it from the
            // value's runtime type. The order sent is ItemList, Spare1, Preview, SiteLanguage.
            object[] results = this.Invoke("ecmMetadata", new object[] {
                        ItemList,
                        Spare1,
                        Preview,
                        SiteLanguage});
            // The metadata string comes back as the first reply value.
            return ((string)(results[0]));

        }
        
        /// <remarks/>
        public void ecmMetadataAsync(string ItemList, object Spare1, int Preview, int SiteLanguage) {
            // Adds a null state token to the four arguments.
            this.ecmMetadataAsync(ItemList, Spare1, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmMetadataAsync(string ItemList, object Spare1, int Preview, int SiteLanguage, object userState) {
            // Creates and caches the completion delegate once per instance.
            if ((this.ecmMetadataOperationCompleted == null)) {
                this.ecmMetadataOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmMetadataOperationCompleted);
            }
            // Four values, in the same order as the synchronous ecmMetadata.
            this.InvokeAsync("ecmMetadata", new object[] {
                        ItemList,
                        Spare1,
                        Preview,
                        SiteLanguage}, this.ecmMetadataOperationCompleted, userState);

        }
        
        /// <summary>
        /// Skips the cast and the event when ecmMetadataCompleted has no subscribers.
        /// </summary>
        private void OnecmMetadataOperationCompleted(object arg) {
            if ((this.ecmMetadataCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Typed event args carry the returned metadata string.
                this.ecmMetadataCompleted(this, new ecmMetadataCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmCollectionXML", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmCollectionXML(long Id, bool GetHtml, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // GetHtml is a bool sent in second position; Id, UserID and the site values follow the
            // same pattern as the other collection calls.
            object[] results = this.Invoke("ecmCollectionXML", new object[] {
                        Id,
                        GetHtml,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Returns the collection XML from index 0 of the reply.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void ecmCollectionXMLAsync(long Id, bool GetHtml, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Forwards the six arguments with no state token.
            this.ecmCollectionXMLAsync(Id, GetHtml, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmCollectionXMLAsync(long Id, bool GetHtml, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            // Creates and caches the delegate once for background collection-XML calls.
            if ((this.ecmCollectionXMLOperationCompleted == null)) {
                this.ecmCollectionXMLOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmCollectionXMLOperationCompleted);
            }
            // Six values, matching the order in the synchronous method.
            this.InvokeAsync("ecmCollectionXML", new object[] {
                        Id,
                        GetHtml,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmCollectionXMLOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises ecmCollectionXMLCompleted only when a handler is attached.
        /// </summary>
        private void OnecmCollectionXMLOperationCompleted(object arg) {
            if ((this.ecmCollectionXMLCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Hands the reply array to this operation's typed event args.
                this.ecmCollectionXMLCompleted(this, new ecmCollectionXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmCollection", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmCollection(long Id, string DisplayFunction, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Same shape as ecmCollectionXML, except that a DisplayFunction string replaces the
            // GetHtml bool in second position.
            object[] results = this.Invoke("ecmCollection", new object[] {
                        Id,
                        DisplayFunction,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // The rendered collection is the first reply value.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public void ecmCollectionAsync(long Id, string DisplayFunction, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Forwards with a null userState.
            this.ecmCollectionAsync(Id, DisplayFunction, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmCollectionAsync(long Id, string DisplayFunction, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            // Creates and caches the completion delegate on first use.
            if ((this.ecmCollectionOperationCompleted == null)) {
                this.ecmCollectionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmCollectionOperationCompleted);
            }
            // Six values in synchronous-call order.
            this.InvokeAsync("ecmCollection", new object[] {
                        Id,
                        DisplayFunction,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmCollectionOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion callback for ecmCollection; it does nothing when no handler is subscribed.
        /// </summary>
        private void OnecmCollectionOperationCompleted(object arg) {
            if ((this.ecmCollectionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // Typed event args expose the returned collection string.
                this.ecmCollectionCompleted(this, new ecmCollectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmShowRandomContent", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmShowRandomContent(long CollectionID, long XsltId, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // CollectionID and XsltId are both longs in the first two positions, so passing them
            // in the wrong order still compiles but sends each ID under the other's element name.
            object[] results = this.Invoke("ecmShowRandomContent", new object[] {
                        CollectionID,
                        XsltId,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // The returned content string is read from index 0.
            return ((string)(results[0]));
        }

        /// <remarks/>
        public void ecmShowRandomContentAsync(long CollectionID, long XsltId, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Forwards the six arguments with a null state token to the overload that takes
            // userState.
            this.ecmShowRandomContentAsync(CollectionID, XsltId, UserID, SitePath, Preview, SiteLanguage, null);
        }
    }
}
#pragma warning restore 1591
