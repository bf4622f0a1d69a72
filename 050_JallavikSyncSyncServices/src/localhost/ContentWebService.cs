namespace Jallavik.Sync.SyncServices.localhost {
    using System.Diagnostics;
    using System.CodeDom.Compiler;
    using System.ComponentModel;

    using System.ServiceModel;

    [DebuggerStepThroughAttribute()]
    [GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
    [MessageContractAttribute(WrapperName = "GetCollection", WrapperNamespace = "http://www.cmsvendor.example/cms/WebService/ContentWS", IsWrapped = true)]
    public class GetCollectionRequest {

        [MessageBodyMemberAttribute(Namespace = "http://www.cmsvendor.example/cms/WebService/ContentWS", Order = 0)]
        public long CollectionId;

        [MessageBodyMemberAttribute(Namespace = "http://www.cmsvendor.example/cms/WebService/ContentWS", Order = 1)]
        public int GetHTML;

        public GetCollectionRequest() {
        }

        public GetCollectionRequest(long CollectionId, int GetHTML) {
            this.CollectionId = CollectionId;
            this.GetHTML = GetHTML;
        }
    }

    [DebuggerStepThroughAttribute()]
    [GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class ContentWSSoapClient : System.ServiceModel.ClientBase<ContentWSSoap>, ContentWSSoap {

        public ContentWSSoapClient() {
        }

        public ContentWSSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }

        public ContentWSSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }

        public ContentWSSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }

        public ContentWSSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        SendNotificationResponse ContentWSSoap.SendNotification(SendNotificationRequest request) {
            return base.Channel.SendNotification(request);
        }
        
        public void SendNotification(PdfStatusInfo data) {
            SendNotificationRequest inValue = new SendNotificationRequest();
            inValue.data = data;
            SendNotificationResponse retVal = ((ContentWSSoap)(this)).SendNotification(inValue);
        }
        
        public string Collection(long CollectionId, string DisplayFormatter) {
            return base.Channel.Collection(CollectionId, DisplayFormatter);
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        GetCollectionResponse ContentWSSoap.GetCollection(GetCollectionRequest request) {
            return base.Channel.GetCollection(request);
        }
        
        public CollectionItemsResult GetCollection(long CollectionId, int GetHTML) {
            GetCollectionRequest inValue = new GetCollectionRequest();
            inValue.CollectionId = CollectionId;
            inValue.GetHTML = GetHTML;
            GetCollectionResponse retVal = ((ContentWSSoap)(this)).GetCollection(inValue);
            return retVal.GetCollectionResult;
        }
        
        public string ContentBlock(long ContentId) {
            return base.Channel.ContentBlock(ContentId);
        }
        
        public string ContentBlockEx(long ContentId, string Xslt, string OverrideID) {
            return base.Channel.ContentBlockEx(ContentId, Xslt, OverrideID);
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        GetContentBlockResponse ContentWSSoap.GetContentBlock(GetContentBlockRequest request) {
            return base.Channel.GetContentBlock(request);
        }
        
        public ShowContentResult GetContentBlock(long ContentId) {
            GetContentBlockRequest inValue = new GetContentBlockRequest();
            inValue.ContentId = ContentId;
            GetContentBlockResponse retVal = ((ContentWSSoap)(this)).GetContentBlock(inValue);
            return retVal.GetContentBlockResult;
        }
        
        public string ListSummary(string Folder, int Recursive, int ShowSummary, string StyleInfo, string OrderBy, string ShowInfo, int MaxNumber, string ObjType, string OptionList) {
            return base.Channel.ListSummary(Folder, Recursive, ShowSummary, StyleInfo, OrderBy, ShowInfo, MaxNumber, ObjType, OptionList);
        }
        
        public string ShowRandomSummary(long CollectionID) {
            return base.Channel.ShowRandomSummary(CollectionID);
        }
        
        public string ShowRandomContent(long CollectionId, long xsltid) {
            return base.Channel.ShowRandomContent(CollectionId, xsltid);
        }
        
        public string SingleSummary(long ContentID, int ShowSummary, string StyleInfo, string ShowInfo) {
            return base.Channel.SingleSummary(ContentID, ShowSummary, StyleInfo, ShowInfo);
        }
        
        public string MetaData(string ItemList) {
            return base.Channel.MetaData(ItemList);
        }
        
        public object AddTranslatedContent(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long ContentID) {
            return base.Channel.AddTranslatedContent(UserName, Password, Domain, content_title, content_comment, ContentHtml, SummaryHTML, ContentLanguage, FolderID, GoLive, EndDate, MetaInfo, ErrString, ContentID);
        }

        public object AddContent(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString) {
            return base.Channel.AddContent(UserName, Password, Domain, content_title, content_comment, ContentHtml, SummaryHTML, ContentLanguage, FolderID, GoLive, EndDate, MetaInfo, ErrString);
        }

        public object AddXMLContentWithTemplate(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long XmlID, long TemplateID) {
            return base.Channel.AddXMLContentWithTemplate(UserName, Password, Domain, content_title, content_comment, ContentHtml, SummaryHTML, ContentLanguage, FolderID, GoLive, EndDate, MetaInfo, ErrString, XmlID, TemplateID);
        }
        
        public object AddTranslatedXMLContent(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long ContentID, long XmlID, long TemplateID) {
            return base.Channel.AddTranslatedXMLContent(UserName, Password, Domain, content_title, content_comment, ContentHtml, SummaryHTML, ContentLanguage, FolderID, GoLive, EndDate, MetaInfo, ErrString, ContentID, XmlID, TemplateID);
        }
        
        public TeaserResult GetListSummary(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string OptionList) {
            return base.Channel.GetListSummary(Folder, Recursive, OrderBy, MaxNumber, ObjType, OptionList);
        }
        
        public TeaserResult GetListSummaryWithHTML(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string OptionList) {
            return base.Channel.GetListSummaryWithHTML(Folder, Recursive, OrderBy, MaxNumber, ObjType, OptionList);
        }
        
        public TeaserResult GetSingleSummary(long ContentID) {
            return base.Channel.GetSingleSummary(ContentID);
        }
        
        public string SearchDisplay(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber, string StyleInfo, int ShowDate) {
            return base.Channel.SearchDisplay(SearchText, SearchType, Recursive, StartingFolder, AllowFragments, MaxNumber, StyleInfo, ShowDate);
        }
        
        public SearchContentItem[] GetSearchDisplay(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber) {
            return base.Channel.GetSearchDisplay(SearchText, SearchType, Recursive, StartingFolder, AllowFragments, MaxNumber);
        }
        
        public string GetFormBlock(long FormId, string FormData, bool FormTagReqd) {
            return base.Channel.GetFormBlock(FormId, FormData, FormTagReqd);
        }
        
        public string GetEventsByCalendar(long CalendarId, long EventTypeId, int Month, int Year, string URL, string QueryString) {
            return base.Channel.GetEventsByCalendar(CalendarId, EventTypeId, Month, Year, URL, QueryString);
        }
        
        public string ecmCalendar(long CalendarId, long EventTypeId, int Month, int Year, string URL, string QueryString, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmCalendar(CalendarId, EventTypeId, Month, Year, URL, QueryString, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string GenerateHTMLMenu(string MenuIds) {
            return base.Channel.GenerateHTMLMenu(MenuIds);
        }
        
        public string DropHTMLMenu(string RootMenuIds, long MenuId, string MenuTitle) {
            return base.Channel.DropHTMLMenu(RootMenuIds, MenuId, MenuTitle);
        }
        
        public void DoScheduledContent(long[] IDs, int[] Langs) {
            base.Channel.DoScheduledContent(IDs, Langs);
        }
        
        public void DoRunJob(JobType job) {
            base.Channel.DoRunJob(job);
        }
        
        public void IndexContent(long[] IDs) {
            base.Channel.IndexContent(IDs);
        }
        
        public void DoEndDateAction(long[] IDs, int[] Langs) {
            base.Channel.DoEndDateAction(IDs, Langs);
        }
        
        public string ecmGetContentBlock(long ContentId, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmGetContentBlock(ContentId, SearchTerms, SearchType, SearchFragment, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmContentBlockEx(long ContentId, string Xslt, int Override, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmContentBlockEx(ContentId, Xslt, Override, SearchTerms, SearchType, SearchFragment, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmFormBlock(long Formid, bool FormTagReqd, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage, string FormFields) {
            return base.Channel.ecmFormBlock(Formid, FormTagReqd, SearchTerms, SearchType, SearchFragment, UserID, SitePath, Preview, SiteLanguage, FormFields);
        }

        public string ecmListSummary(string Folder, bool Recursive, bool ShowSummary, string StyleInfo, string OrderBy, string ShowInfo, int MaxNumber, string ObjType, string OptionList, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmListSummary(Folder, Recursive, ShowSummary, StyleInfo, OrderBy, ShowInfo, MaxNumber, ObjType, OptionList, SummaryType, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmSingleSummary(long ContentID, bool ShowSummary, string StyleInfo, string ShowInfo, string Spare1, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmSingleSummary(ContentID, ShowSummary, StyleInfo, ShowInfo, Spare1, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmListSummaryXML(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmListSummaryXML(Folder, Recursive, OrderBy, MaxNumber, ObjType, SummaryType, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmListSummaryXMLWithHtml(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmListSummaryXMLWithHtml(Folder, Recursive, OrderBy, MaxNumber, ObjType, SummaryType, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmMetadata(string ItemList, object Spare1, int Preview, int SiteLanguage) {
            return base.Channel.ecmMetadata(ItemList, Spare1, Preview, SiteLanguage);
        }
        
        public string ecmCollectionXML(long Id, bool GetHtml, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmCollectionXML(Id, GetHtml, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmCollection(long Id, string DisplayFunction, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmCollection(Id, DisplayFunction, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmShowRandomContent(long CollectionID, long XsltId, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmShowRandomContent(CollectionID, XsltId, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmShowRandomSummary(long CollectionID, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmShowRandomSummary(CollectionID, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmRssCollection(long id, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmRssCollection(id, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmRssSummary(string Folder, bool Recursive, string OrderBy, int MaxNumber, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmRssSummary(Folder, Recursive, OrderBy, MaxNumber, SummaryType, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmEvtCalendar(long CalendarID, string DisplayType, string StartDate, string EndDate, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmEvtCalendar(CalendarID, DisplayType, StartDate, EndDate, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmSearch(string StartingFolder, bool Recursive, string TargetPage, int TextBoxSize, int MaxCharacters, string ButtonImageSrc, string ButtonText, string FontFace, string FontColor, string FontSize, bool Horizontal, string Spare1, bool AddFormTag, int SiteLanguage) {
            return base.Channel.ecmSearch(StartingFolder, Recursive, TargetPage, TextBoxSize, MaxCharacters, ButtonImageSrc, ButtonText, FontFace, FontColor, FontSize, Horizontal, Spare1, AddFormTag, SiteLanguage);
        }
        
        public string ecmSearchDisplay(int MaxNumber, string StyleInfo, bool ShowDate, bool ReturnEmptyMsg, string FormFields, bool ShowSummary, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmSearchDisplay(MaxNumber, StyleInfo, ShowDate, ReturnEmptyMsg, FormFields, ShowSummary, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmSearchDisplayXML(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmSearchDisplayXML(SearchText, SearchType, Recursive, StartingFolder, AllowFragments, MaxNumber, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmIndexSearchDisplay(long XmlConfigID, bool WeightedResults, long folderID, bool recursive, bool ShowSummary, string orderby, string order, string RequestXML, string label_NoResults, string label_hit, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmIndexSearchDisplay(XmlConfigID, WeightedResults, folderID, recursive, ShowSummary, orderby, order, RequestXML, label_NoResults, label_hit, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmIndexSearch(long XmlConfigID, long folderID, bool recursive, string formname, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmIndexSearch(XmlConfigID, folderID, recursive, formname, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmLogin(long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmLogin(UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmLanguageSelect(int SiteLanguage) {
            return base.Channel.ecmLanguageSelect(SiteLanguage);
        }
        
        public string ecmGetMenuXML(long Id, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmGetMenuXML(Id, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmDHTML_GenerateNextGenMenu(string Ids, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmDHTML_GenerateNextGenMenu(Ids, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmDHTML_DropNextGenMenu(long MenuId, string Title, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmDHTML_DropNextGenMenu(MenuId, Title, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmBusinessRulesByID(string httpHost, string urlRest, string cookies, string formValues, string queryValues, string serverValues, string paramValues, long RuleID, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmBusinessRulesByID(httpHost, urlRest, cookies, formValues, queryValues, serverValues, paramValues, RuleID, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmBusinessRulesByIdentifier(string httpHost, string urlRest, string cookies, string formValues, string queryValues, string serverValues, string paramValues, string RuleID, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmBusinessRulesByIdentifier(httpHost, urlRest, cookies, formValues, queryValues, serverValues, paramValues, RuleID, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmTrackVisit(long content_id, string visitor_id, int session_rank, string referring_url, string url, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmTrackVisit(content_id, visitor_id, session_rank, referring_url, url, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmContentRatingDialog(long ContentID, string VisitorID, int padding, string InitialGraph, string BackgroundColor, string BarColor, string TextColor, string FeedbackHeader, string BadLabel, string GoodLabel, string UserCommentsHeader, string CharsRemainingLabel, string RatingLevelLabel, string TotalRatingsLabel, string AlreadyRatedMessage, string ValidationMessage, string OptionalReasonLabel, string SubmitLabel, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmContentRatingDialog(ContentID, VisitorID, padding, InitialGraph, BackgroundColor, BarColor, TextColor, FeedbackHeader, BadLabel, GoodLabel, UserCommentsHeader, CharsRemainingLabel, RatingLevelLabel, TotalRatingsLabel, AlreadyRatedMessage, ValidationMessage, OptionalReasonLabel, SubmitLabel, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmContentRatingResult(long contentID, string visitorID, int padding, string bgColorName, string barColorName, string textColorName, string ratingCompleteGraphName, string thankYouMessage, string alreadyRatedMessage, string RatingLevelLabel, string TotalRatingsLabel, int ratingValue, string ratingReason, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmContentRatingResult(contentID, visitorID, padding, bgColorName, barColorName, textColorName, ratingCompleteGraphName, thankYouMessage, alreadyRatedMessage, RatingLevelLabel, TotalRatingsLabel, ratingValue, ratingReason, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmGetFolderBreadcrumb(long contentId, long folderId, string pathSeparator, int linkNodes, string linkTarget, int displayVertical, string pageUrl, string dynamicParameter, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmGetFolderBreadcrumb(contentId, folderId, pathSeparator, linkNodes, linkTarget, displayVertical, pageUrl, dynamicParameter, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmMetadataList(long FolderId, bool Recursive, string KeyWordName, string KeyWordValue, bool ExactPhrase, bool GetHtml, int MaxNumber, string OrderBy, string SortOrder, string ContentType, string LinkTarget, bool ShowSummary, string StyleInfo, string ShowInfo, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmMetadataList(FolderId, Recursive, KeyWordName, KeyWordValue, ExactPhrase, GetHtml, MaxNumber, OrderBy, SortOrder, ContentType, LinkTarget, ShowSummary, StyleInfo, ShowInfo, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string ecmRssAggregator(string Url, string LinkTarget, int MaxResults, string DisplayType, long UserID, string SitePath, int Preview, int SiteLanguage) {
            return base.Channel.ecmRssAggregator(Url, LinkTarget, MaxResults, DisplayType, UserID, SitePath, Preview, SiteLanguage);
        }
        
        public string GetGUID() {
            return base.Channel.GetGUID();
        }
    }
}
