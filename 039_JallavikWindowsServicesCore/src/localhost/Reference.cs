namespace Jallavik.WindowsServices.Core.localhost {
    using Jallavik.WindowsServices.Core.Properties;
    using System;
    using System.Xml.Serialization;
    

    public partial class ContentWS : System.Web.Services.Protocols.SoapHttpClientProtocol {

		/// <remarks/>
		[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmBusinessRulesByID", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmBusinessRulesByID(string httpHost, string urlRest, string cookies, string formValues, string queryValues, string serverValues, string paramValues, long RuleID, long UserID, string SitePath, int Preview, int SiteLanguage) {
            object[] results = this.Invoke("ecmBusinessRulesByID", new object[] {
                        httpHost,
                        urlRest,
                        cookies,
                        formValues,
                        queryValues,
                        serverValues,
                        paramValues,
                        RuleID,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            return ((string)(results[0]));
        }

		/// <remarks/>
		public void ecmBusinessRulesByIDAsync(string httpHost, string urlRest, string cookies, string formValues, string queryValues, string serverValues, string paramValues, long RuleID, long UserID, string SitePath, int Preview, int SiteLanguage) {
			this.ecmBusinessRulesByIDAsync(httpHost, urlRest, cookies, formValues, queryValues, serverValues, paramValues, RuleID, UserID, SitePath, Preview, SiteLanguage, null);
		}

		/// <remarks/>
		public void ecmBusinessRulesByIDAsync(string httpHost, string urlRest, string cookies, string formValues, string queryValues, string serverValues, string paramValues, long RuleID, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmBusinessRulesByIDOperationCompleted == null)) {
                this.ecmBusinessRulesByIDOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmBusinessRulesByIDOperationCompleted);
            }
            this.InvokeAsync("ecmBusinessRulesByID", new object[] {
                        httpHost,
                        urlRest,
                        cookies,
                        formValues,
                        queryValues,
                        serverValues,
                        paramValues,
                        RuleID,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmBusinessRulesByIDOperationCompleted, userState);
        }
        
        private void OnecmBusinessRulesByIDOperationCompleted(object arg) {
            if ((this.ecmBusinessRulesByIDCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmBusinessRulesByIDCompleted(this, new ecmBusinessRulesByIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmBusinessRulesByIdentifier", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmBusinessRulesByIdentifier(string httpHost, string urlRest, string cookies, string formValues, string queryValues, string serverValues, string paramValues, string RuleID, long UserID, string SitePath, int Preview, int SiteLanguage) {
            object[] results = this.Invoke("ecmBusinessRulesByIdentifier", new object[] {
                        httpHost,
                        urlRest,
                        cookies,
                        formValues,
                        queryValues,
                        serverValues,
                        paramValues,
                        RuleID,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            return ((string)(results[0]));
        }

        /// <remarks/>
        public void ecmBusinessRulesByIdentifierAsync(string httpHost, string urlRest, string cookies, string formValues, string queryValues, string serverValues, string paramValues, string RuleID, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmBusinessRulesByIdentifierAsync(httpHost, urlRest, cookies, formValues, queryValues, serverValues, paramValues, RuleID, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmBusinessRulesByIdentifierAsync(string httpHost, string urlRest, string cookies, string formValues, string queryValues, string serverValues, string paramValues, string RuleID, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmBusinessRulesByIdentifierOperationCompleted == null)) {
                this.ecmBusinessRulesByIdentifierOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmBusinessRulesByIdentifierOperationCompleted);
            }
            this.InvokeAsync("ecmBusinessRulesByIdentifier", new object[] {
                        httpHost,
                        urlRest,
                        cookies,
                        formValues,
                        queryValues,
                        serverValues,
                        paramValues,
                        RuleID,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmBusinessRulesByIdentifierOperationCompleted, userState);
        }
        
        private void OnecmBusinessRulesByIdentifierOperationCompleted(object arg) {
            if ((this.ecmBusinessRulesByIdentifierCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmBusinessRulesByIdentifierCompleted(this, new ecmBusinessRulesByIdentifierCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmTrackVisit", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmTrackVisit(long content_id, string visitor_id, int session_rank, string referring_url, string url, long UserID, string SitePath, int Preview, int SiteLanguage) {
            object[] results = this.Invoke("ecmTrackVisit", new object[] {
                        content_id,
                        visitor_id,
                        session_rank,
                        referring_url,
                        url,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            return ((string)(results[0]));
        }

        /// <remarks/>
        public void ecmTrackVisitAsync(long content_id, string visitor_id, int session_rank, string referring_url, string url, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmTrackVisitAsync(content_id, visitor_id, session_rank, referring_url, url, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmTrackVisitAsync(long content_id, string visitor_id, int session_rank, string referring_url, string url, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmTrackVisitOperationCompleted == null)) {
                this.ecmTrackVisitOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmTrackVisitOperationCompleted);
            }
            this.InvokeAsync("ecmTrackVisit", new object[] {
                        content_id,
                        visitor_id,
                        session_rank,
                        referring_url,
                        url,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmTrackVisitOperationCompleted, userState);
        }
        
        private void OnecmTrackVisitOperationCompleted(object arg) {
            if ((this.ecmTrackVisitCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmTrackVisitCompleted(this, new ecmTrackVisitCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmContentRatingDialog", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmContentRatingDialog(long ContentID, string VisitorID, int padding, string InitialGraph, string BackgroundColor, string BarColor, string TextColor, string FeedbackHeader, string BadLabel, string GoodLabel, string UserCommentsHeader, string CharsRemainingLabel, string RatingLevelLabel, string TotalRatingsLabel, string AlreadyRatedMessage, string ValidationMessage, string OptionalReasonLabel, string SubmitLabel, long UserID, string SitePath, int Preview, int SiteLanguage) {
            object[] results = this.Invoke("ecmContentRatingDialog", new object[] {
                        ContentID,
                        VisitorID,
                        padding,
                        InitialGraph,
                        BackgroundColor,
                        BarColor,
                        TextColor,
                        FeedbackHeader,
                        BadLabel,
                        GoodLabel,
                        UserCommentsHeader,
                        CharsRemainingLabel,
                        RatingLevelLabel,
                        TotalRatingsLabel,
                        AlreadyRatedMessage,
                        ValidationMessage,
                        OptionalReasonLabel,
                        SubmitLabel,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            return ((string)(results[0]));
        }

        /// <remarks/>
        public void ecmContentRatingDialogAsync(long ContentID, string VisitorID, int padding, string InitialGraph, string BackgroundColor, string BarColor, string TextColor, string FeedbackHeader, string BadLabel, string GoodLabel, string UserCommentsHeader, string CharsRemainingLabel, string RatingLevelLabel, string TotalRatingsLabel, string AlreadyRatedMessage, string ValidationMessage, string OptionalReasonLabel, string SubmitLabel, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmContentRatingDialogAsync(ContentID, VisitorID, padding, InitialGraph, BackgroundColor, BarColor, TextColor, FeedbackHeader, BadLabel, GoodLabel, UserCommentsHeader, CharsRemainingLabel, RatingLevelLabel, TotalRatingsLabel, AlreadyRatedMessage, ValidationMessage, OptionalReasonLabel, SubmitLabel, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmContentRatingDialogAsync(long ContentID, string VisitorID, int padding, string InitialGraph, string BackgroundColor, string BarColor, string TextColor, string FeedbackHeader, string BadLabel, string GoodLabel, string UserCommentsHeader, string CharsRemainingLabel, string RatingLevelLabel, string TotalRatingsLabel, string AlreadyRatedMessage, string ValidationMessage, string OptionalReasonLabel, string SubmitLabel, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmContentRatingDialogOperationCompleted == null)) {
                this.ecmContentRatingDialogOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmContentRatingDialogOperationCompleted);
            }
            this.InvokeAsync("ecmContentRatingDialog", new object[] {
                        ContentID,
                        VisitorID,
                        padding,
                        InitialGraph,
                        BackgroundColor,
                        BarColor,
                        TextColor,
                        FeedbackHeader,
                        BadLabel,
                        GoodLabel,
                        UserCommentsHeader,
                        CharsRemainingLabel,
                        RatingLevelLabel,
                        TotalRatingsLabel,
                        AlreadyRatedMessage,
                        ValidationMessage,
                        OptionalReasonLabel,
                        SubmitLabel,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmContentRatingDialogOperationCompleted, userState);
        }
        
        private void OnecmContentRatingDialogOperationCompleted(object arg) {
            if ((this.ecmContentRatingDialogCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmContentRatingDialogCompleted(this, new ecmContentRatingDialogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmContentRatingResult", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmContentRatingResult(long contentID, string visitorID, int padding, string bgColorName, string barColorName, string textColorName, string ratingCompleteGraphName, string thankYouMessage, string alreadyRatedMessage, string RatingLevelLabel, string TotalRatingsLabel, int ratingValue, string ratingReason, long UserID, string SitePath, int Preview, int SiteLanguage) {
            object[] results = this.Invoke("ecmContentRatingResult", new object[] {
                        contentID,
                        visitorID,
                        padding,
                        bgColorName,
                        barColorName,
                        textColorName,
                        ratingCompleteGraphName,
                        thankYouMessage,
                        alreadyRatedMessage,
                        RatingLevelLabel,
                        TotalRatingsLabel,
                        ratingValue,
                        ratingReason,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            return ((string)(results[0]));
        }

        /// <remarks/>
        public void ecmContentRatingResultAsync(long contentID, string visitorID, int padding, string bgColorName, string barColorName, string textColorName, string ratingCompleteGraphName, string thankYouMessage, string alreadyRatedMessage, string RatingLevelLabel, string TotalRatingsLabel, int ratingValue, string ratingReason, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmContentRatingResultAsync(contentID, visitorID, padding, bgColorName, barColorName, textColorName, ratingCompleteGraphName, thankYouMessage, alreadyRatedMessage, RatingLevelLabel, TotalRatingsLabel, ratingValue, ratingReason, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmContentRatingResultAsync(long contentID, string visitorID, int padding, string bgColorName, string barColorName, string textColorName, string ratingCompleteGraphName, string thankYouMessage, string alreadyRatedMessage, string RatingLevelLabel, string TotalRatingsLabel, int ratingValue, string ratingReason, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmContentRatingResultOperationCompleted == null)) {
                this.ecmContentRatingResultOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmContentRatingResultOperationCompleted);
            }
            this.InvokeAsync("ecmContentRatingResult", new object[] {
                        contentID,
                        visitorID,
                        padding,
                        bgColorName,
                        barColorName,
                        textColorName,
                        ratingCompleteGraphName,
                        thankYouMessage,
                        alreadyRatedMessage,
                        RatingLevelLabel,
                        TotalRatingsLabel,
                        ratingValue,
                        ratingReason,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmContentRatingResultOperationCompleted, userState);
        }
        
        private void OnecmContentRatingResultOperationCompleted(object arg) {
            if ((this.ecmContentRatingResultCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmContentRatingResultCompleted(this, new ecmContentRatingResultCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmGetFolderBreadcrumb", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmGetFolderBreadcrumb(long contentId, long folderId, string pathSeparator, int linkNodes, string linkTarget, int displayVertical, string pageUrl, string dynamicParameter, long UserID, string SitePath, int Preview, int SiteLanguage) {
            object[] results = this.Invoke("ecmGetFolderBreadcrumb", new object[] {
                        contentId,
                        folderId,
                        pathSeparator,
                        linkNodes,
                        linkTarget,
                        displayVertical,
                        pageUrl,
                        dynamicParameter,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            return ((string)(results[0]));
        }

        /// <remarks/>
        public void ecmGetFolderBreadcrumbAsync(long contentId, long folderId, string pathSeparator, int linkNodes, string linkTarget, int displayVertical, string pageUrl, string dynamicParameter, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmGetFolderBreadcrumbAsync(contentId, folderId, pathSeparator, linkNodes, linkTarget, displayVertical, pageUrl, dynamicParameter, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmGetFolderBreadcrumbAsync(long contentId, long folderId, string pathSeparator, int linkNodes, string linkTarget, int displayVertical, string pageUrl, string dynamicParameter, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmGetFolderBreadcrumbOperationCompleted == null)) {
                this.ecmGetFolderBreadcrumbOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmGetFolderBreadcrumbOperationCompleted);
            }
            this.InvokeAsync("ecmGetFolderBreadcrumb", new object[] {
                        contentId,
                        folderId,
                        pathSeparator,
                        linkNodes,
                        linkTarget,
                        displayVertical,
                        pageUrl,
                        dynamicParameter,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmGetFolderBreadcrumbOperationCompleted, userState);
        }
        
        private void OnecmGetFolderBreadcrumbOperationCompleted(object arg) {
            if ((this.ecmGetFolderBreadcrumbCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmGetFolderBreadcrumbCompleted(this, new ecmGetFolderBreadcrumbCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmMetadataList", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmMetadataList(long FolderId, bool Recursive, string KeyWordName, string KeyWordValue, bool ExactPhrase, bool GetHtml, int MaxNumber, string OrderBy, string SortOrder, string ContentType, string LinkTarget, bool ShowSummary, string StyleInfo, string ShowInfo, long UserID, string SitePath, int Preview, int SiteLanguage) {
            object[] results = this.Invoke("ecmMetadataList", new object[] {
                        FolderId,
                        Recursive,
                        KeyWordName,
                        KeyWordValue,
                        ExactPhrase,
                        GetHtml,
                        MaxNumber,
                        OrderBy,
                        SortOrder,
                        ContentType,
                        LinkTarget,
                        ShowSummary,
                        StyleInfo,
                        ShowInfo,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            return ((string)(results[0]));
        }

        /// <remarks/>
        public void ecmMetadataListAsync(long FolderId, bool Recursive, string KeyWordName, string KeyWordValue, bool ExactPhrase, bool GetHtml, int MaxNumber, string OrderBy, string SortOrder, string ContentType, string LinkTarget, bool ShowSummary, string StyleInfo, string ShowInfo, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmMetadataListAsync(FolderId, Recursive, KeyWordName, KeyWordValue, ExactPhrase, GetHtml, MaxNumber, OrderBy, SortOrder, ContentType, LinkTarget, ShowSummary, StyleInfo, ShowInfo, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmMetadataListAsync(long FolderId, bool Recursive, string KeyWordName, string KeyWordValue, bool ExactPhrase, bool GetHtml, int MaxNumber, string OrderBy, string SortOrder, string ContentType, string LinkTarget, bool ShowSummary, string StyleInfo, string ShowInfo, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmMetadataListOperationCompleted == null)) {
                this.ecmMetadataListOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmMetadataListOperationCompleted);
            }
            this.InvokeAsync("ecmMetadataList", new object[] {
                        FolderId,
                        Recursive,
                        KeyWordName,
                        KeyWordValue,
                        ExactPhrase,
                        GetHtml,
                        MaxNumber,
                        OrderBy,
                        SortOrder,
                        ContentType,
                        LinkTarget,
                        ShowSummary,
                        StyleInfo,
                        ShowInfo,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmMetadataListOperationCompleted, userState);
        }
        
        private void OnecmMetadataListOperationCompleted(object arg) {
            if ((this.ecmMetadataListCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmMetadataListCompleted(this, new ecmMetadataListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ecmRssAggregator", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ecmRssAggregator(string Url, string LinkTarget, int MaxResults, string DisplayType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            object[] results = this.Invoke("ecmRssAggregator", new object[] {
                        Url,
                        LinkTarget,
                        MaxResults,
                        DisplayType,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage});
            return ((string)(results[0]));
        }

        /// <remarks/>
        public void ecmRssAggregatorAsync(string Url, string LinkTarget, int MaxResults, string DisplayType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            this.ecmRssAggregatorAsync(Url, LinkTarget, MaxResults, DisplayType, UserID, SitePath, Preview, SiteLanguage, null);
        }
        
        /// <remarks/>
        public void ecmRssAggregatorAsync(string Url, string LinkTarget, int MaxResults, string DisplayType, long UserID, string SitePath, int Preview, int SiteLanguage, object userState) {
            if ((this.ecmRssAggregatorOperationCompleted == null)) {
                this.ecmRssAggregatorOperationCompleted = new System.Threading.SendOrPostCallback(this.OnecmRssAggregatorOperationCompleted);
            }
            this.InvokeAsync("ecmRssAggregator", new object[] {
                        Url,
                        LinkTarget,
                        MaxResults,
                        DisplayType,
                        UserID,
                        SitePath,
                        Preview,
                        SiteLanguage}, this.ecmRssAggregatorOperationCompleted, userState);
        }
        
        private void OnecmRssAggregatorOperationCompleted(object arg) {
            if ((this.ecmRssAggregatorCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ecmRssAggregatorCompleted(this, new ecmRssAggregatorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/GetGUID", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GetGUID() {
            object[] results = this.Invoke("GetGUID", new object[0]);
            return ((string)(results[0]));
        }

        /// <remarks/>
        public void GetGUIDAsync() {
            this.GetGUIDAsync(null);
        }
        
        /// <remarks/>
        public void GetGUIDAsync(object userState) {
            if ((this.GetGUIDOperationCompleted == null)) {
                this.GetGUIDOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetGUIDOperationCompleted);
            }
            this.InvokeAsync("GetGUID", new object[0], this.GetGUIDOperationCompleted, userState);
        }
        
        private void OnGetGUIDOperationCompleted(object arg) {
            if ((this.GetGUIDCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetGUIDCompleted(this, new GetGUIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        public new void CancelAsync(object userState) {
            base.CancelAsync(userState);
        }
        
        private bool IsLocalFileSystemWebService(string url) {
            if (((url == null) 
                        || (url == string.Empty))) {
                return false;
            }
            System.Uri wsUri = new System.Uri(url);
            if (((wsUri.Port >= 1024) 
                        && (string.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) == 0))) {
                return true;
            }
            return false;
        }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public class PdfStatusInfo {
        
        private string assetIdField;
        
        private int statusCodeField;
        
        private string errorMessageField;
        
        /// <remarks/>
        public string AssetId {
            get {
                return this.assetIdField;
            }
            set {
                this.assetIdField = value;
            }
        }
        
        /// <remarks/>
        public int StatusCode {
            get {
                return this.statusCodeField;
            }
            set {
                this.statusCodeField = value;
            }
        }
        
        /// <remarks/>
        public string ErrorMessage {
            get {
                return this.errorMessageField;
            }
            set {
                this.errorMessageField = value;
            }
        }
    }
}
