/*
 * Numbers the analytics reports that IAnalyticsProvider.GetReportTrend and GetReportRanked select
 * by. A member without an initializer takes one more than the member before it, counting up from
 * Locations at 0, so the traffic sources run from Direct 14 to AdVersions 20 and the activity
 * group from DailyVisitors 52 to BounceRate 58. The last region adds aliases, each taking the
 * number of an earlier member. Parsing either name gives the same value, formatting a shared value
 * may return either name, and a switch may not list two names of one value as separate cases.
 */
namespace Jallavik.Cms.Analytics.Reporting
{
    using System;

    /// <summary>
    /// Defines the type of analytics reports.
    /// </summary>
    public enum ReportType
    {
        #region Locations Reports
        /// <summary>
        /// The locations report type.
        /// </summary>
        Locations,
        #endregion Locations Reports

        #region Visitors Reports
        /// <summary>
        /// The new versus returning visitors report type.
        /// </summary>
        NewVsReturning,

        /// <summary>
        /// The languages report type.
        /// </summary>
        Languages,

        /// <summary>
        /// The browsers report type.
        /// </summary>
        Browsers,

        /// <summary>
        /// The operating systems report type.
        /// </summary>
        OS,

        /// <summary>
        /// The platforms report type.
        /// </summary>
        Platforms,

        /// <summary>
        /// The colors report type.
        /// </summary>
        Colors,

        /// <summary>
        /// The resolutions report type.
        /// </summary>
        Resolutions,

        /// <summary>
        /// The Flash report type.
        /// </summary>
        Flash,
        /// <summary>
        /// Java is 9. Inserting a member above it, or anywhere before AllContentTrend, moves every
        /// later implicit number up by one, while the aliases follow along because they refer to
        /// names rather than numbers.
        /// </summary>
        Java,

        /// <summary>
        /// The network locations report type.
        /// </summary>
        NetworkLocations,

        /// <summary>
        /// The hostnames report type.
        /// </summary>
        Hostnames,

        /// <summary>
        /// The connection speeds report type.
        /// </summary>
        ConnectionSpeeds,

        /// <summary>
        /// The user defined report type.
        /// </summary>
        UserDefined,
        #endregion Visitors Reports

        #region Traffic Sources Reports
        /// <summary>
        /// The direct traffic report type.
        /// </summary>
        Direct,

        /// <summary>
        /// The referring sites report type.
        /// </summary>
        Referring,

        /// <summary>
        /// The search engines report type.
        /// </summary>
        SearchEngines,

        /// <summary>
        /// The all traffic sources report type.
        /// </summary>
        TrafficSources,

        /// <summary>
        /// The keywords report type.
        /// </summary>
        Keywords,

        /// <summary>
        /// The campaigns report type.
        /// </summary>
        Campaigns,

        /// <summary>
        /// The ad versions report type.
        /// </summary>
        AdVersions,
        #endregion Traffic Sources Reports

        #region Content Reports
        /// <summary>
        /// The content reports take 21 to 24, from TopContent to TopExit, right after AdVersions.
        /// </summary>
        TopContent,
        ContentByTitle,
        TopLanding,
        TopExit,
        #endregion Content Reports

        #region General Path
        /// <summary>
        /// This group runs from TimeVisitOnSite at 25 to TimeVisitOnPage at 38; the aliases Days
        /// and TimeOfDay point at its two ends.
        /// </summary>
        TimeVisitOnSite,
        Pages,
        SiteSection,
        Server,
        LinkExit,
        LinkDownload,
        LinkCustom,
        PagesNotFound,
        VideoViews,
        VideoVisits,
        VideoPlayers,
        Reloads,
        AveragePageDepth,
        TimeVisitOnPage,
        #endregion General Path

        #region External Campaigns
        /// <summary>
        /// EntryPage is 39 and EntryPageOriginal is 40; EntryPages below is a second name for 39.
        /// </summary>
        EntryPage,
        EntryPageOriginal,
        #endregion External Campaigns

        #region Search Engines & Keywords Past
        /// <summary>
        /// The search engine group takes 41 to 46, and SearchKeywords through SearchEngineRanks
        /// below map onto it one for one.
        /// </summary>
        SearchEngineKeyword,
        SearchEnginePaidKeyword,
        SearchEngineNaturalKeyword,
        SearchEnginePaid,
        SearchEngineNatural,
        SearchEngineNaturalPageRank,
        #endregion Search Engines & Keywords Past

        #region Referring Domains Past
        /// <summary>
        /// ReferringDomain is 47 and ReferringDomainOriginal is 48; both have plural aliases below.
        /// </summary>
        ReferringDomain,
        ReferringDomainOriginal,
        #endregion Referring Domains Past

        #region Keywords Past
        /// <summary>
        /// Referrer is 49 and ReferrerType is 50, also named Tracking and Medium below.
        /// </summary>
        Referrer,
        ReferrerType,
        #endregion Keywords Past

        #region Custom Search
        /// <summary>
        /// CmsSearchTerms is 51 and has no alias.
        /// </summary>
        CmsSearchTerms,
        #endregion Custom Search

        #region Activety Report
        /// <summary>
        /// DailyVisitors is 52, also named RepeatVisitors. Visits at 53 through BounceRate at 58
        /// are the targets of the Trend aliases below; for example, BounceRateTrend is 58.
        /// </summary>
        DailyVisitors,
        Visits,
        AbsoluteUniqueVisitors,
        Pageviews,
        AveragePageviews,
        TimeOnSite,
        BounceRate,
        #endregion Activety Report

        #region Mobile
        /// <summary>
        /// The device group spans 59 to 79, from MobileDeviceName to MobileInformationServices.
        /// MobileOS, at 71, is the only member of the group without an alias.
        /// </summary>
        MobileDeviceName,
        MobileManufacturer,
        MobileScreenSize,
        MobileScreenHeight,
        MobileScreenWidth,
        MobileCookieSupport,
        MobileImageSupport,
        MobileColorDepth,
        MobileAudioSupport,
        MobileVideoSupport,
        MobileDRM,
        MobileNetProtocols,
        MobileOS,
        MobileJavaVM,
        MobileMaxBookmarkUrlLength,
        MobileMaxMailUrlLength,
        /// <summary>
        /// This member is spelled as it stands; its alias BrowserMaxURL is 75.
        /// </summary>
        MobileMaxBroswerUrlLength,
        MobileDeviceNumberTransmit,
        MobilePushToTalk,
        MobileMailDecoration,
        MobileInformationServices,
        #endregion Mobile

        #region Site Catalog
        /// <summary>
        /// This group runs from Products at 80 to VisitorZipCode at 105, twenty-six members in all.
        /// </summary>
        Products,
        ReturnFrequency,
        VisitNumber,
        GeoCountries,
        GeoRegions,
        GeoCities,
        GeoDMA,
        HomePage,
        SiteCatalystLanguage,
        TimeZone,
        Domain,
        TopLevelDomain,
        BrowserType,
        BrowserWidth,
        BrowserHeight,
        SiteCatalystOperatingSystem,
        MonitorColorDepth,
        MonitorResolution,
        JavaEnabled,
        JavaScriptEnabled,
        JavaScriptVersion,
        CookiesEnabled,
        ConnectionTypes,
        SiteCatalystBrowsers,
        VisitorUSState,
        VisitorZipCode,
        #endregion Site Catalog

        #region WebTrends
        /// <summary>
        /// The next four members take 106 to 109. kbytesTrend, at 109, can also be reached as
        /// DataTransfer and KBytes.
        /// </summary>
        KeyMetrics,
        WebTrendsReport,
        pageViewsTrends,
        kbytesTrend,
        #endregion WebTrends

        #region SiteCatalyst
        SiteCatalystSearchEngine,
        #endregion SiteCatalyst

        #region TrendService
        /// <summary>
        /// This member is 111, the last number before the two implicit members of the alias region.
        /// </summary>
        sitecatalystvisits,
        #endregion TrendService

        #region Other names
        // The names the analytics providers of part 005 give these reports.
        TimeOnPageTrend,
        /// <summary>
        /// TimeOnPageTrend above has no initializer, so it becomes 112, and AllContentTrend becomes
        /// 113. These are the only new numbers in this region; every later member repeats an
        /// earlier one.
        /// </summary>
        AllContentTrend,
        /// <summary>
        /// Enum.Parse on "VisitsTrend" returns 53, which compares equal to ReportType.Visits.
        /// </summary>
        VisitsTrend = Visits,
        AbsoluteUniqueVisitorsTrend = AbsoluteUniqueVisitors,
        UniqueVisitorsTrend = AbsoluteUniqueVisitors,
        PageViewsTrend = Pageviews,
        /// <summary>
        /// PageViews and Pageviews differ only in one capital letter and are both 55, as is
        /// PageViewsTrend.
        /// </summary>
        PageViews = Pageviews,
        AveragePageViewsTrend = AveragePageviews,
        AvgPageViewsTrend = AveragePageviews,
        AveragePageViews = AveragePageviews,
        TimeOnSiteTrend = TimeOnSite,
        BounceRateTrend = BounceRate,
        RepeatVisitors = DailyVisitors,
        SiteLocations = Locations,
        NewVsReturningVisitors = NewVsReturning,
        SiteNewVsReturning = NewVsReturning,
        SiteBrowserLanguages = Languages,
        DeviceBrowsers = Browsers,
        OperatingSystems = OS,
        DeviceOperatingSystems = OS,
        DeviceBrowserOs = Platforms,
        ScreenColors = Colors,
        DeviceScreenColors = Colors,
        ScreenResolutions = Resolutions,
        DeviceScreenResolution = Resolutions,
        FlashVersions = Flash,
        DeviceFlashVersions = Flash,
        JavaSupport = Java,
        DeviceJavaSupport = Java,
        NetworkNetworkLocation = NetworkLocations,
        HostNames = Hostnames,
        NetworkHostnames = Hostnames,
        NetworkConnectionSpeeds = ConnectionSpeeds,
        UserDefinedValue = UserDefined,
        NetworkUserDefined = UserDefined,
        DirectTraffic = Direct,
        TrafficDirect = Direct,
        ReferringSites = Referring,
        TrafficReferringSites = Referring,
        TrafficSearchEngines = SearchEngines,
        AllTrafficSources = TrafficSources,
        TrafficAllSources = TrafficSources,
        TrafficKeywords = Keywords,
        TrafficCampaigns = Campaigns,
        TrafficAdVersions = AdVersions,
        ContentTopContent = TopContent,
        ContentTopContentByTitle = ContentByTitle,
        TopLandingPages = TopLanding,
        ContentTopLandingPages = TopLanding,
        TopExitPages = TopExit,
        ContentTopExitPages = TopExit,
        /// <summary>
        /// Days is 25 and, further down, TimeOfDay is 38, so neither adds a report of its own.
        /// </summary>
        Days = TimeVisitOnSite,
        PageSections = SiteSection,
        Subdomains = Server,
        ExitPaths = LinkExit,
        OutgoingFileDownloads = LinkDownload,
        OutgoingLinks = LinkCustom,
        PageReloads = Reloads,
        PageDepth = AveragePageDepth,
        TimeOfDay = TimeVisitOnPage,
        EntryPages = EntryPage,
        SearchKeywords = SearchEngineKeyword,
        PaidSearchKeywords = SearchEnginePaidKeyword,
        NaturalSearchKeywords = SearchEngineNaturalKeyword,
        PaidSearchEngines = SearchEnginePaid,
        NaturalSearchEngines = SearchEngineNatural,
        SearchEngineRanks = SearchEngineNaturalPageRank,
        ReferringDomains = ReferringDomain,
        ReferringDomainOriginals = ReferringDomainOriginal,
        Tracking = Referrer,
        Medium = ReferrerType,
        DeviceName = MobileDeviceName,
        DeviceManufacturer = MobileManufacturer,
        ScreenSize = MobileScreenSize,
        ScreenHeight = MobileScreenHeight,
        ScreenWidth = MobileScreenWidth,
        CookiesSupport = MobileCookieSupport,
        ImageSupport = MobileImageSupport,
        ColorDepth = MobileColorDepth,
        Audio = MobileAudioSupport,
        Video = MobileVideoSupport,
        DRM = MobileDRM,
        NetProtocol = MobileNetProtocols,
        JavaVM = MobileJavaVM,
        MaxBookmarkurlLength = MobileMaxBookmarkUrlLength,
        MaxMailUrlLength = MobileMaxMailUrlLength,
        BrowserMaxURL = MobileMaxBroswerUrlLength,
        DeviceID = MobileDeviceNumberTransmit,
        PushToTalk = MobilePushToTalk,
        MailCapabilities = MobileMailDecoration,
        InformationPush = MobileInformationServices,
        /// <summary>
        /// Product is 80, the same number as Products.
        /// </summary>
        Product = Products,
        CountOfVisits = VisitNumber,
        Region = GeoRegions,
        City = GeoCities,
        Metropolitan = GeoDMA,
        Language = SiteCatalystLanguage,
        Timezone = TimeZone,
        DomainName = Domain,
        JavaScriptSupport = JavaScriptEnabled,
        CookieSupport = CookiesEnabled,
        State = VisitorUSState,
        ZipCode = VisitorZipCode,
        DataTransfer = kbytesTrend,
        /// <summary>
        /// KBytes is the last member and has no trailing comma, so a member added after it needs a
        /// comma first.
        /// </summary>
        KBytes = kbytesTrend
        #endregion Other names
    }
}
