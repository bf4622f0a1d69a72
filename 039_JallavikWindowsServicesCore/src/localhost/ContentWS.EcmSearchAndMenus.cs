/*
 * Exposes a set of content-service operations as SOAP calls over HTTP: random content and
 * summaries, RSS feeds, an event calendar, several search forms and result displays, login,
 * language selection and menus. Most operations follow one pattern. A blocking method packs its
 * arguments into an object array in declaration order, passes it to Invoke, and casts the first
 * reply part to string. Two Async overloads start the same call through InvokeAsync. A private
 * handler turns the library's InvokeCompletedEventArgs into an operation-specific Completed event.
 * Every operation caches one SendOrPostCallback field on the instance, created on first
 * asynchronous use.
 */
namespace Jallavik.WindowsServices.Core.localhost {
    using System.Xml.Serialization;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    using System.ComponentModel;
    
    
    public partial class ContentWS : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// Begins ecmShowRandomContent in the background and returns at once. The reply arrives
        /// only through the ecmShowRandomContentCompleted event, with userState handed back as its
        /// UserState so a caller running several calls can match each reply to its request.
        /// </summary>
        public void ecmShowRandomContentAsync(long CollectionID, long XsltId, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            // Creates the completion delegate on first use and keeps it in the field, so later
            // calls on this instance reuse one SendOrPostCallback instead of allocating a new one
            // each time.
            if ((this.ecmShowRandomContentOperationCompleted == null)) {
                this.ecmShowRandomContentOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmShowRandomContentOperationCompleted);
            }
            // InvokeAsync finds the operation by this string among the SOAP methods of the proxy
            // class and serializes the array against that method's parameters by position. The
            // name must therefore match exactly, and the six values must stay in declaration
            // order.
            this.InvokeAsync("ecmShowRandomContent", new object[] {
                        CollectionID,
                        XsltId,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmShowRandomContentOperationCompleted, userState);
        }
        
        /// <summary>
        /// Called by the library when the request finishes, on the synchronization context that was
        /// current when InvokeAsync ran. A UI caller therefore receives the event on its own
        /// thread.
        /// </summary>
        private void OnecmShowRandomContentOperationCompleted(object arg) {
            // With no subscriber, the outcome is dropped without notice, including any error;
            // nothing is thrown here.
            if ((this.ecmShowRandomContentCompleted != null)) {
                // The argument is typed object because SendOrPostCallback takes object.
                // InvokeAsync passes an InvokeCompletedEventArgs, whose Results, Error, Cancelled
                // and UserState are forwarded into the operation-specific event args.
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmShowRandomContentCompleted(this, new ecmShowRandomContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Performs ecmShowRandomSummary as a blocking SOAP call and returns the service's string
        /// reply. The attribute sets the SOAP action and the request and response namespaces. With
        /// literal use and wrapped style, the arguments become child elements of one element named
        /// after the method, each named after its parameter, so renaming a parameter changes the
        /// XML the server receives.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmShowRandomSummary", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmShowRandomSummary(long CollectionID, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Invoke blocks until the HTTP reply arrives and returns the deserialized reply parts.
            // A SOAP fault reaches the caller as a SoapException, and a transport failure as a
            // WebException.
            object[] results = this.Invoke("ecmShowRandomSummary", new object[] {
                        CollectionID,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Index zero holds the method's return value. When the reply carries no value, the
            // element and the result are null, so callers should handle null as well as text.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Forwards to the overload below with a null userState, so the completion event reports a
        /// null UserState and overlapping calls can't be told apart by it.
        /// </summary>
        public void ecmShowRandomSummaryAsync(long CollectionID, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmShowRandomSummaryAsync(CollectionID, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Queues ecmShowRandomSummary without blocking. InvokeAsync takes the wire format from the
        /// synchronous method registered under the same name, so this array must list the arguments
        /// in that method's parameter order.
        /// </summary>
        public void ecmShowRandomSummaryAsync(long CollectionID, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmShowRandomSummaryOperationCompleted == null)) {
                this.ecmShowRandomSummaryOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmShowRandomSummaryOperationCompleted);
            }
            this.InvokeAsync("ecmShowRandomSummary", new object[] {
                        CollectionID,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmShowRandomSummaryOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises ecmShowRandomSummaryCompleted when the queued call ends, whether it succeeded,
        /// failed or was cancelled. A failure travels in the Error value rather than being thrown
        /// here.
        /// </summary>
        private void OnecmShowRandomSummaryOperationCompleted(object arg) {
            if ((this.ecmShowRandomSummaryCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmShowRandomSummaryCompleted(this, new ecmShowRandomSummaryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking call for ecmRssCollection. Its first parameter is named id, so the request
        /// element for it is id, unlike the CollectionID element sent by the random-content
        /// operations. The string reply is returned as received.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmRssCollection", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmRssCollection(long id, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // The five values are packed in declaration order. Swapping two of the same type, such
            // as id and UserID, would still compile but would send each value under the other's
            // element.
            object[] results = this.Invoke("ecmRssCollection", new object[] {
                        id,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Returns the first reply part cast to string; a reply part of another type would
            // raise InvalidCastException here.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Null-state overload; the call still completes through ecmRssCollectionCompleted.
        /// </summary>
        public void ecmRssCollectionAsync(long id, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmRssCollectionAsync(id, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Starts the RSS collection request in the background and returns at once. Give each
        /// outstanding call a distinct userState if replies must be matched to requests or
        /// cancelled one by one with CancelAsync.
        /// </summary>
        public void ecmRssCollectionAsync(long id, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            // The first async call on an instance creates the delegate; later calls find the field
            // set and skip this step.
            if ((this.ecmRssCollectionOperationCompleted == null)) {
                this.ecmRssCollectionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmRssCollectionOperationCompleted);
            }
            this.InvokeAsync("ecmRssCollection", new object[] {
                        id,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmRssCollectionOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion handler for ecmRssCollection. It wraps the library's result in
        /// ecmRssCollectionCompletedEventArgs and raises the event with the proxy as sender.
        /// </summary>
        private void OnecmRssCollectionOperationCompleted(object arg) {
            if ((this.ecmRssCollectionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmRssCollectionCompleted(this, new ecmRssCollectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmRssSummary call with nine arguments. Folder, OrderBy and SummaryType go as
        /// strings, MaxNumber as an int and Recursive as a bool, each under its parameter name
        /// inside the wrapper element.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmRssSummary", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmRssSummary(string Folder, bool Recursive, string OrderBy, int MaxNumber, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Order is Folder, Recursive, OrderBy, MaxNumber and SummaryType, then the UserID,
            // SitePath, Preview and SiteLanguage tail that most operations here end with.
            object[] results = this.Invoke("ecmRssSummary", new object[] {
                        Folder,
                        Recursive,
                        OrderBy,
                        MaxNumber,
                        SummaryType,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // The reply string is passed through unchanged.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Overload without state; it delegates to the ten-argument version with null.
        /// </summary>
        public void ecmRssSummaryAsync(string Folder, bool Recursive, string OrderBy, int MaxNumber, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmRssSummaryAsync(Folder, Recursive, OrderBy, MaxNumber, SummaryType, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Asynchronous ecmRssSummary. The nine values are sent exactly as in the blocking version,
        /// and the result appears later on ecmRssSummaryCompleted.
        /// </summary>
        public void ecmRssSummaryAsync(string Folder, bool Recursive, string OrderBy, int MaxNumber, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmRssSummaryOperationCompleted == null)) {
                this.ecmRssSummaryOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmRssSummaryOperationCompleted);
            }
            this.InvokeAsync("ecmRssSummary", new object[] {
                        Folder,
                        Recursive,
                        OrderBy,
                        MaxNumber,
                        SummaryType,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmRssSummaryOperationCompleted, userState);
        }
        
        /// <summary>
        /// Converts the library's completion data for ecmRssSummary into its typed event, and does
        /// nothing when no handler is attached.
        /// </summary>
        private void OnecmRssSummaryOperationCompleted(object arg) {
            if ((this.ecmRssSummaryCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmRssSummaryCompleted(this, new ecmRssSummaryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmEvtCalendar call. StartDate and EndDate are plain strings, so no date
        /// formatting or checking happens on this side; the server receives whatever text the
        /// caller passes.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmEvtCalendar", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmEvtCalendar(long CalendarID, string DisplayType, string StartDate, string EndDate, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // CalendarID, DisplayType, StartDate and EndDate lead the array, followed by the
            // shared user and site fields.
            object[] results = this.Invoke("ecmEvtCalendar", new object[] {
                        CalendarID,
                        DisplayType,
                        StartDate,
                        EndDate,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Returns the calendar reply taken from element zero of the result array.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Passes a null userState, so the completed event will report UserState as null.
        /// </summary>
        public void ecmEvtCalendarAsync(long CalendarID, string DisplayType, string StartDate, string EndDate, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmEvtCalendarAsync(CalendarID, DisplayType, StartDate, EndDate, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Queues ecmEvtCalendar. Because the dates travel as strings, a date the server rejects
        /// shows up only in the reply text or as a fault in the completion Error.
        /// </summary>
        public void ecmEvtCalendarAsync(long CalendarID, string DisplayType, string StartDate, string EndDate, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmEvtCalendarOperationCompleted == null)) {
                this.ecmEvtCalendarOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmEvtCalendarOperationCompleted);
            }
            this.InvokeAsync("ecmEvtCalendar", new object[] {
                        CalendarID,
                        DisplayType,
                        StartDate,
                        EndDate,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmEvtCalendarOperationCompleted, userState);
        }
        
        /// <summary>
        /// Delivers ecmEvtCalendar outcomes; Results, Error, Cancelled and UserState pass through
        /// untouched.
        /// </summary>
        private void OnecmEvtCalendarOperationCompleted(object arg) {
            if ((this.ecmEvtCalendarCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmEvtCalendarCompleted(this, new ecmEvtCalendarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmSearch call with fourteen arguments. Unlike most operations here, it sends
        /// no UserID, SitePath or Preview; SiteLanguage is its only shared field, and it comes
        /// last.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmSearch", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmSearch(string StartingFolder, bool Recursive, string TargetPage, int TextBoxSize, int MaxCharacters, string ButtonImageSrc, string ButtonText, string FontFace, string FontColor, string FontSize, bool Horizontal, string Spare1, bool AddFormTag, int SiteLanguage) {
            // Array order mirrors the parameter list exactly, including the Horizontal and
            // AddFormTag flags and Spare1, which is sent like any other string.
            object[] results = this.Invoke("ecmSearch", new object[] {
                        StartingFolder,
                        Recursive,
                        TargetPage,
                        TextBoxSize,
                        MaxCharacters,
                        ButtonImageSrc,
                        ButtonText,
                        FontFace,
                        FontColor,
                        FontSize,
                        Horizontal,
                        Spare1,
                        AddFormTag,
                        SiteLanguage});
            // Element zero holds the returned string.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Null-state shortcut for the fifteen-argument async call.
        /// </summary>
        public void ecmSearchAsync(string StartingFolder, bool Recursive, string TargetPage, int TextBoxSize, int MaxCharacters, string ButtonImageSrc, string ButtonText, string FontFace, string FontColor, string FontSize, bool Horizontal, string Spare1, bool AddFormTag, int SiteLanguage) {
            this.ecmSearchAsync(StartingFolder, Recursive, TargetPage, TextBoxSize, MaxCharacters, ButtonImageSrc, ButtonText, FontFace, FontColor, FontSize, Horizontal, Spare1, AddFormTag, SiteLanguage, null);
        }
        
        /// <summary>
        /// Non-blocking ecmSearch. With this many positional values, any change to the parameter
        /// list must be made the same way in the blocking method, in this signature and in this
        /// array, or values end up under the wrong elements.
        /// </summary>
        public void ecmSearchAsync(string StartingFolder, bool Recursive, string TargetPage, int TextBoxSize, int MaxCharacters, string ButtonImageSrc, string ButtonText, string FontFace, string FontColor, string FontSize, bool Horizontal, string Spare1, bool AddFormTag, int SiteLanguage, object userState) {
            if ((this.ecmSearchOperationCompleted == null)) {
                this.ecmSearchOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmSearchOperationCompleted);
            }
            this.InvokeAsync("ecmSearch", new object[] {
                        StartingFolder,
                        Recursive,
                        TargetPage,
                        TextBoxSize,
                        MaxCharacters,
                        ButtonImageSrc,
                        ButtonText,
                        FontFace,
                        FontColor,
                        FontSize,
                        Horizontal,
                        Spare1,
                        AddFormTag,
                        SiteLanguage}, this.ecmSearchOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises ecmSearchCompleted with the library's outcome; the sender is this proxy instance.
        /// </summary>
        private void OnecmSearchOperationCompleted(object arg) {
            if ((this.ecmSearchCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmSearchCompleted(this, new ecmSearchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmSearchDisplay call. ShowDate, ReturnEmptyMsg and ShowSummary are serialized
        /// as XML boolean values, while StyleInfo and FormFields are passed through as text without
        /// being read here.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmSearchDisplay", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmSearchDisplay(int MaxNumber, string StyleInfo, bool ShowDate, bool ReturnEmptyMsg, string FormFields, bool ShowSummary, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Ten values: display options first, then UserID, SitePath, Preview and SiteLanguage.
            object[] results = this.Invoke("ecmSearchDisplay", new object[] {
                        MaxNumber,
                        StyleInfo,
                        ShowDate,
                        ReturnEmptyMsg,
                        FormFields,
                        ShowSummary,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Returns the service's string unchanged.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Calls the state-taking overload with null.
        /// </summary>
        public void ecmSearchDisplayAsync(int MaxNumber, string StyleInfo, bool ShowDate, bool ReturnEmptyMsg, string FormFields, bool ShowSummary, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmSearchDisplayAsync(MaxNumber, StyleInfo, ShowDate, ReturnEmptyMsg, FormFields, ShowSummary, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Queues ecmSearchDisplay. Cancelling this particular call with CancelAsync needs the
        /// userState given here.
        /// </summary>
        public void ecmSearchDisplayAsync(int MaxNumber, string StyleInfo, bool ShowDate, bool ReturnEmptyMsg, string FormFields, bool ShowSummary, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmSearchDisplayOperationCompleted == null)) {
                this.ecmSearchDisplayOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmSearchDisplayOperationCompleted);
            }
            this.InvokeAsync("ecmSearchDisplay", new object[] {
                        MaxNumber,
                        StyleInfo,
                        ShowDate,
                        ReturnEmptyMsg,
                        FormFields,
                        ShowSummary,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmSearchDisplayOperationCompleted, userState);
        }
        
        /// <summary>
        /// Typed completion handler for ecmSearchDisplay, raised only when a subscriber exists.
        /// </summary>
        private void OnecmSearchDisplayOperationCompleted(object arg) {
            if ((this.ecmSearchDisplayCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmSearchDisplayCompleted(this, new ecmSearchDisplayCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmSearchDisplayXML call. Recursive and AllowFragments are ints here, not bools
        /// as in ecmRssSummary and ecmSearch, so callers pass numbers and the XML carries integer
        /// text.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmSearchDisplayXML", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmSearchDisplayXML(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // SearchText and SearchType lead, then Recursive, StartingFolder, AllowFragments and
            // MaxNumber, then the shared tail.
            object[] results = this.Invoke("ecmSearchDisplayXML", new object[] {
                        SearchText,
                        SearchType,
                        Recursive,
                        StartingFolder,
                        AllowFragments,
                        MaxNumber,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // The reply is returned as a string; any XML inside it is not parsed here.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Null-state overload for ecmSearchDisplayXML.
        /// </summary>
        public void ecmSearchDisplayXMLAsync(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmSearchDisplayXMLAsync(SearchText, SearchType, Recursive, StartingFolder, AllowFragments, MaxNumber, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Async form. The int-typed Recursive and AllowFragments are passed on without conversion.
        /// </summary>
        public void ecmSearchDisplayXMLAsync(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmSearchDisplayXMLOperationCompleted == null)) {
                this.ecmSearchDisplayXMLOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmSearchDisplayXMLOperationCompleted);
            }
            this.InvokeAsync("ecmSearchDisplayXML", new object[] {
                        SearchText,
                        SearchType,
                        Recursive,
                        StartingFolder,
                        AllowFragments,
                        MaxNumber,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmSearchDisplayXMLOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises ecmSearchDisplayXMLCompleted when the queued search ends.
        /// </summary>
        private void OnecmSearchDisplayXMLOperationCompleted(object arg) {
            if ((this.ecmSearchDisplayXMLCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmSearchDisplayXMLCompleted(this, new ecmSearchDisplayXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmIndexSearchDisplay call with fourteen arguments. Parameter names mix case
        /// (folderID, orderby, label_hit), and because wrapped literal style names each element
        /// after its parameter, those exact spellings appear in the request.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmIndexSearchDisplay", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmIndexSearchDisplay(long XmlConfigID, bool WeightedResults, long folderID, bool recursive, bool ShowSummary, string orderby, string order, string RequestXML, string label_NoResults, string label_hit, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // RequestXML is sent as an ordinary string element, so the serializer escapes any
            // markup in it as text rather than embedding it as XML.
            object[] results = this.Invoke("ecmIndexSearchDisplay", new object[] {
                        XmlConfigID,
                        WeightedResults,
                        folderID,
                        recursive,
                        ShowSummary,
                        orderby,
                        order,
                        RequestXML,
                        label_NoResults,
                        label_hit,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Returns element zero as the result string.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void ecmIndexSearchDisplayAsync(long XmlConfigID, bool WeightedResults, long folderID, bool recursive, bool ShowSummary, string orderby, string order, string RequestXML, string label_NoResults, string label_hit, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmIndexSearchDisplayAsync(XmlConfigID, WeightedResults, folderID, recursive, ShowSummary, orderby, order, RequestXML, label_NoResults, label_hit, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Non-blocking form; the fourteen values follow the blocking method's parameter order.
        /// </summary>
        public void ecmIndexSearchDisplayAsync(long XmlConfigID, bool WeightedResults, long folderID, bool recursive, bool ShowSummary, string orderby, string order, string RequestXML, string label_NoResults, string label_hit, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmIndexSearchDisplayOperationCompleted == null)) {
                this.ecmIndexSearchDisplayOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmIndexSearchDisplayOperationCompleted);
            }
            this.InvokeAsync("ecmIndexSearchDisplay", new object[] {
                        XmlConfigID,
                        WeightedResults,
                        folderID,
                        recursive,
                        ShowSummary,
                        orderby,
                        order,
                        RequestXML,
                        label_NoResults,
                        label_hit,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmIndexSearchDisplayOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion handler for ecmIndexSearchDisplay; it builds the typed args from the four
        /// library values.
        /// </summary>
        private void OnecmIndexSearchDisplayOperationCompleted(object arg) {
            if ((this.ecmIndexSearchDisplayCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmIndexSearchDisplayCompleted(this, new ecmIndexSearchDisplayCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmIndexSearch call. XmlConfigID, folderID, recursive and formname come ahead
        /// of the shared user and site fields.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmIndexSearch", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmIndexSearch(long XmlConfigID, long folderID, bool recursive, string formname, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // XmlConfigID and folderID are longs, so identifiers beyond the int range pass through
            // without truncation.
            object[] results = this.Invoke("ecmIndexSearch", new object[] {
                        XmlConfigID,
                        folderID,
                        recursive,
                        formname,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Returns the first reply part as a string.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Null-state overload.
        /// </summary>
        public void ecmIndexSearchAsync(long XmlConfigID, long folderID, bool recursive, string formname, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmIndexSearchAsync(XmlConfigID, folderID, recursive, formname, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Queues ecmIndexSearch. The reply comes later through ecmIndexSearchCompleted, never as a
        /// return value.
        /// </summary>
        public void ecmIndexSearchAsync(long XmlConfigID, long folderID, bool recursive, string formname, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmIndexSearchOperationCompleted == null)) {
                this.ecmIndexSearchOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmIndexSearchOperationCompleted);
            }
            this.InvokeAsync("ecmIndexSearch", new object[] {
                        XmlConfigID,
                        folderID,
                        recursive,
                        formname,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmIndexSearchOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises ecmIndexSearchCompleted if anyone is listening.
        /// </summary>
        private void OnecmIndexSearchOperationCompleted(object arg) {
            if ((this.ecmIndexSearchCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmIndexSearchCompleted(this, new ecmIndexSearchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmLogin call. It sends only the shared UserID, SitePath, Preview and
        /// SiteLanguage fields and returns the service's string.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmLogin", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmLogin(long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Four values in declaration order.
            object[] results = this.Invoke("ecmLogin", new object[] {
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Element zero is the login reply; it may be null if the service returns none.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Null-state overload.
        /// </summary>
        public void ecmLoginAsync(long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmLoginAsync(UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Async ecmLogin; the four shared fields go out in the same order as in the blocking call.
        /// </summary>
        public void ecmLoginAsync(long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmLoginOperationCompleted == null)) {
                this.ecmLoginOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmLoginOperationCompleted);
            }
            this.InvokeAsync("ecmLogin", new object[] {
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmLoginOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises ecmLoginCompleted with the outcome of the queued call.
        /// </summary>
        private void OnecmLoginOperationCompleted(object arg) {
            if ((this.ecmLoginCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmLoginCompleted(this, new ecmLoginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmLanguageSelect call with SiteLanguage as its only argument; no user or site
        /// path is sent.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmLanguageSelect", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmLanguageSelect(int SiteLanguage) {
            // A one-element array is still needed, since Invoke takes the arguments as an object
            // array.
            object[] results = this.Invoke("ecmLanguageSelect", new object[] {
                        SiteLanguage});
            // Returns the reply string from element zero.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Null-state overload.
        /// </summary>
        public void ecmLanguageSelectAsync(int SiteLanguage) {
            this.ecmLanguageSelectAsync(SiteLanguage, null);
        }
        
        /// <summary>
        /// Async ecmLanguageSelect with the single SiteLanguage value.
        /// </summary>
        public void ecmLanguageSelectAsync(int SiteLanguage, object userState) {
            if ((this.ecmLanguageSelectOperationCompleted == null)) {
                this.ecmLanguageSelectOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmLanguageSelectOperationCompleted);
            }
            this.InvokeAsync("ecmLanguageSelect", new object[] {
                        SiteLanguage}, this.ecmLanguageSelectOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion handler for ecmLanguageSelect.
        /// </summary>
        private void OnecmLanguageSelectOperationCompleted(object arg) {
            if ((this.ecmLanguageSelectCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmLanguageSelectCompleted(this, new ecmLanguageSelectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmGetMenuXML call. Id is an int here, while most identifiers in this class are
        /// longs, so a value above Int32.MaxValue cannot be passed without changing this signature
        /// and the blocking method's metadata together.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmGetMenuXML", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmGetMenuXML(int Id, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Id leads, followed by the shared user and site fields.
            object[] results = this.Invoke("ecmGetMenuXML", new object[] {
                        Id,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Returns the reply as a string; callers parse any XML in it themselves.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Null-state overload.
        /// </summary>
        public void ecmGetMenuXMLAsync(int Id, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmGetMenuXMLAsync(Id, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Async ecmGetMenuXML; it uses the same int Id as the blocking call.
        /// </summary>
        public void ecmGetMenuXMLAsync(int Id, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmGetMenuXMLOperationCompleted == null)) {
                this.ecmGetMenuXMLOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmGetMenuXMLOperationCompleted);
            }
            this.InvokeAsync("ecmGetMenuXML", new object[] {
                        Id,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmGetMenuXMLOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises ecmGetMenuXMLCompleted when the menu request ends.
        /// </summary>
        private void OnecmGetMenuXMLOperationCompleted(object arg) {
            if ((this.ecmGetMenuXMLCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmGetMenuXMLCompleted(this, new ecmGetMenuXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmDHTML_GenerateNextGenMenu call. Ids is a single string rather than a numeric
        /// identifier, so the caller composes it and this method sends it untouched.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmDHTML_GenerateNextGenMenu", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmDHTML_GenerateNextGenMenu(string Ids, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Ids first, then UserID, SitePath, Preview and SiteLanguage.
            object[] results = this.Invoke("ecmDHTML_GenerateNextGenMenu", new object[] {
                        Ids,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Returns the reply string from element zero.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Null-state overload.
        /// </summary>
        public void ecmDHTML_GenerateNextGenMenuAsync(string Ids, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmDHTML_GenerateNextGenMenuAsync(Ids, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Queues ecmDHTML_GenerateNextGenMenu; the Ids string goes out exactly as given.
        /// </summary>
        public void ecmDHTML_GenerateNextGenMenuAsync(string Ids, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmDHTML_GenerateNextGenMenuOperationCompleted == null)) {
                this.ecmDHTML_GenerateNextGenMenuOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmDHTML_GenerateNextGenMenuOperationCompleted);
            }
            this.InvokeAsync("ecmDHTML_GenerateNextGenMenu", new object[] {
                        Ids,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmDHTML_GenerateNextGenMenuOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion handler for ecmDHTML_GenerateNextGenMenu.
        /// </summary>
        private void OnecmDHTML_GenerateNextGenMenuOperationCompleted(object arg) {
            if ((this.ecmDHTML_GenerateNextGenMenuCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmDHTML_GenerateNextGenMenuCompleted(this, new ecmDHTML_GenerateNextGenMenuCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Blocking ecmDHTML_DropNextGenMenu call. MenuId (a long) and Title (a string) come ahead
        /// of the shared fields.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmDHTML_DropNextGenMenu", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmDHTML_DropNextGenMenu(long MenuId, string Title, long UserID, string SitePath, int Preview, int SiteLanguage) {
            // Six values in declaration order; the array's order fixes which element each value
            // lands in.
            object[] results = this.Invoke("ecmDHTML_DropNextGenMenu", new object[] {
                        MenuId,
                        Title,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            // Returns the reply string from element zero.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// Null-state overload.
        /// </summary>
        public void ecmDHTML_DropNextGenMenuAsync(long MenuId, string Title, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmDHTML_DropNextGenMenuAsync(MenuId, Title, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <summary>
        /// Async ecmDHTML_DropNextGenMenu; it returns at once, and the reply comes through
        /// ecmDHTML_DropNextGenMenuCompleted.
        /// </summary>
        public void ecmDHTML_DropNextGenMenuAsync(long MenuId, string Title, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmDHTML_DropNextGenMenuOperationCompleted == null)) {
                this.ecmDHTML_DropNextGenMenuOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmDHTML_DropNextGenMenuOperationCompleted);
            }
            this.InvokeAsync("ecmDHTML_DropNextGenMenu", new object[] {
                        MenuId,
                        Title,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmDHTML_DropNextGenMenuOperationCompleted, userState);
        }
        
        /// <summary>
        /// Completion handler for ecmDHTML_DropNextGenMenu. As with the others, nothing is raised
        /// when no handler is attached.
        /// </summary>
        private void OnecmDHTML_DropNextGenMenuOperationCompleted(object arg) {
            if ((this.ecmDHTML_DropNextGenMenuCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmDHTML_DropNextGenMenuCompleted(this, new ecmDHTML_DropNextGenMenuCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
    }
}
