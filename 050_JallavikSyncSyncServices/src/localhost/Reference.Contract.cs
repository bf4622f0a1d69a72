namespace Jallavik.Sync.SyncServices.localhost {
    using System;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public enum ItemStatus {
        
        All,
        
        PendingStart,
        
        PendingExpiration,
        
        Approved,
        
        Expired,
        
        Submitted,
        
        CheckedOut,
        
        CheckedIn,
        
        PendingDelete,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public enum JobType {
        
        JobType_LinkChecker,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS", ConfigurationName="localhost.ContentWSSoap")]
    public interface ContentWSSoap {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/SendNotification", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        SendNotificationResponse SendNotification(SendNotificationRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/Collection", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string Collection(long CollectionId, string DisplayFormatter);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/GetCollection", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        GetCollectionResponse GetCollection(GetCollectionRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ContentBlock", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ContentBlock(long ContentId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ContentBlockEx", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ContentBlockEx(long ContentId, string Xslt, string OverrideID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/GetContentBlock", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        GetContentBlockResponse GetContentBlock(GetContentBlockRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ListSummary", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ListSummary(string Folder, int Recursive, int ShowSummary, string StyleInfo, string OrderBy, string ShowInfo, int MaxNumber, string ObjType, string OptionList);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ShowRandomSummary", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ShowRandomSummary(long CollectionID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ShowRandomContent", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ShowRandomContent(long CollectionId, long xsltid);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/SingleSummary", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string SingleSummary(long ContentID, int ShowSummary, string StyleInfo, string ShowInfo);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/MetaData", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string MetaData(string ItemList);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/AddTranslatedContent", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        object AddTranslatedContent(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long ContentID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/AddContent", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        object AddContent(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/AddXMLContentWithTemplate", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        object AddXMLContentWithTemplate(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long XmlID, long TemplateID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/AddTranslatedXMLContent", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        object AddTranslatedXMLContent(string UserName, string Password, string Domain, string content_title, string content_comment, string ContentHtml, string SummaryHTML, string ContentLanguage, string FolderID, string GoLive, string EndDate, string MetaInfo, string ErrString, long ContentID, long XmlID, long TemplateID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/GetListSummary", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        TeaserResult GetListSummary(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string OptionList);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/GetListSummaryWithHTML", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        TeaserResult GetListSummaryWithHTML(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string OptionList);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/GetSingleSummary", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        TeaserResult GetSingleSummary(long ContentID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/SearchDisplay", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string SearchDisplay(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber, string StyleInfo, int ShowDate);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/GetSearchDisplay", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        SearchContentItem[] GetSearchDisplay(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/GetFormBlock", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string GetFormBlock(long FormId, string FormData, bool FormTagReqd);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/GetEventsByCalendar", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string GetEventsByCalendar(long CalendarId, long EventTypeId, int Month, int Year, string URL, string QueryString);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmCalendar", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmCalendar(long CalendarId, long EventTypeId, int Month, int Year, string URL, string QueryString, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/GenerateHTMLMenu", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string GenerateHTMLMenu(string MenuIds);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/DropHTMLMenu", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string DropHTMLMenu(string RootMenuIds, long MenuId, string MenuTitle);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/DoScheduledContent", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        void DoScheduledContent(long[] IDs, int[] Langs);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/DoRunJob", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        void DoRunJob(JobType job);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/IndexContent", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        void IndexContent(long[] IDs);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/DoEndDateAction", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        void DoEndDateAction(long[] IDs, int[] Langs);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmGetContentBlock", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmGetContentBlock(long ContentId, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmContentBlockEx", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmContentBlockEx(long ContentId, string Xslt, int Override, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmFormBlock", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmFormBlock(long Formid, bool FormTagReqd, string SearchTerms, string SearchType, string SearchFragment, long UserID, string SitePath, int Preview, int SiteLanguage, string FormFields);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmListSummary", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmListSummary(string Folder, bool Recursive, bool ShowSummary, string StyleInfo, string OrderBy, string ShowInfo, int MaxNumber, string ObjType, string OptionList, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmSingleSummary", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmSingleSummary(long ContentID, bool ShowSummary, string StyleInfo, string ShowInfo, string Spare1, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmListSummaryXML", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmListSummaryXML(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmListSummaryXMLWithHtml", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmListSummaryXMLWithHtml(string Folder, int Recursive, string OrderBy, int MaxNumber, string ObjType, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmMetadata", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmMetadata(string ItemList, object Spare1, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmCollectionXML", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmCollectionXML(long Id, bool GetHtml, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmCollection", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmCollection(long Id, string DisplayFunction, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmShowRandomContent", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmShowRandomContent(long CollectionID, long XsltId, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmShowRandomSummary", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmShowRandomSummary(long CollectionID, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmRssCollection", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmRssCollection(long id, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmRssSummary", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmRssSummary(string Folder, bool Recursive, string OrderBy, int MaxNumber, string SummaryType, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmEvtCalendar", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmEvtCalendar(long CalendarID, string DisplayType, string StartDate, string EndDate, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmSearch", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmSearch(string StartingFolder, bool Recursive, string TargetPage, int TextBoxSize, int MaxCharacters, string ButtonImageSrc, string ButtonText, string FontFace, string FontColor, string FontSize, bool Horizontal, string Spare1, bool AddFormTag, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmSearchDisplay", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmSearchDisplay(int MaxNumber, string StyleInfo, bool ShowDate, bool ReturnEmptyMsg, string FormFields, bool ShowSummary, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmSearchDisplayXML", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmSearchDisplayXML(string SearchText, string SearchType, int Recursive, string StartingFolder, int AllowFragments, int MaxNumber, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmIndexSearchDisplay", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmIndexSearchDisplay(long XmlConfigID, bool WeightedResults, long folderID, bool recursive, bool ShowSummary, string orderby, string order, string RequestXML, string label_NoResults, string label_hit, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmIndexSearch", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmIndexSearch(long XmlConfigID, long folderID, bool recursive, string formname, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmLogin", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmLogin(long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmLanguageSelect", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmLanguageSelect(int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmGetMenuXML", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmGetMenuXML(long Id, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmDHTML_GenerateNextGenMenu", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmDHTML_GenerateNextGenMenu(string Ids, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmDHTML_DropNextGenMenu", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmDHTML_DropNextGenMenu(long MenuId, string Title, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmBusinessRulesByID", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmBusinessRulesByID(string httpHost, string urlRest, string cookies, string formValues, string queryValues, string serverValues, string paramValues, long RuleID, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmBusinessRulesByIdentifier", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmBusinessRulesByIdentifier(string httpHost, string urlRest, string cookies, string formValues, string queryValues, string serverValues, string paramValues, string RuleID, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmTrackVisit", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmTrackVisit(long content_id, string visitor_id, int session_rank, string referring_url, string url, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmContentRatingDialog", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmContentRatingDialog(long ContentID, string VisitorID, int padding, string InitialGraph, string BackgroundColor, string BarColor, string TextColor, string FeedbackHeader, string BadLabel, string GoodLabel, string UserCommentsHeader, string CharsRemainingLabel, string RatingLevelLabel, string TotalRatingsLabel, string AlreadyRatedMessage, string ValidationMessage, string OptionalReasonLabel, string SubmitLabel, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmContentRatingResult", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmContentRatingResult(long contentID, string visitorID, int padding, string bgColorName, string barColorName, string textColorName, string ratingCompleteGraphName, string thankYouMessage, string alreadyRatedMessage, string RatingLevelLabel, string TotalRatingsLabel, int ratingValue, string ratingReason, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmGetFolderBreadcrumb", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmGetFolderBreadcrumb(long contentId, long folderId, string pathSeparator, int linkNodes, string linkTarget, int displayVertical, string pageUrl, string dynamicParameter, long UserID, string SitePath, int Preview, int SiteLanguage);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmMetadataList", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmMetadataList(long FolderId, bool Recursive, string KeyWordName, string KeyWordValue, bool ExactPhrase, bool GetHtml, int MaxNumber, string OrderBy, string SortOrder, string ContentType, string LinkTarget, bool ShowSummary, string StyleInfo, string ShowInfo, long UserID, string SitePath, int Preview, int SiteLanguage);

        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/ecmRssAggregator", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string ecmRssAggregator(string Url, string LinkTarget, int MaxResults, string DisplayType, long UserID, string SitePath, int Preview, int SiteLanguage);

        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/cms/WebService/ContentWS/GetGUID", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute()]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Result))]
        string GetGUID();
    }
}
