/*
 * Serves analytics reports, provider details and viewer rights for one CMS request. Every report
 * comes in two overloads: one takes a provider name, resolves it through Provider on each call and
 * forwards the dates and criteria unchanged, and the other passes null, which Provider turns into
 * the default provider. Version dates and CMS search terms come from the database through a Dal
 * built from the request's RequestInformation. Provider lists, beacons and site lookups go
 * straight to AnalyticsDataProviderManager without Provider's rules. CloneAnalytics builds a new
 * manager around another request.
 */
namespace Jallavik.Cms.Analytics
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Analytics.DataIO;
    using Jallavik.Cms.Analytics.Provider;
    using Jallavik.Cms.Analytics.Providers;
    using Jallavik.Cms.Analytics.Reporting;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Interfaces.Analytics.Provider;

    /// <summary>
    /// The site's analytics (IAnalytics, ObjectFactory.GetAnalytics): each report goes to the provider
    /// it names in the AnalyticsDataProvider section, or to the section's default provider
    /// (ObjectFactory.GetAnalyticsProvider) when it names none; the provider list, beacons and site
    /// providers are AnalyticsDataProviderManager's; version dates and the CMS search terms are read
    /// from the site database (AnalyticsDal), and the viewer's rights are AnalyticsSecurity's.
    /// </summary>
    public class AnalyticsManager : CmsBusinessObject, IAnalytics
    {
        public AnalyticsManager() { }

        /// <summary>
        /// Binds the manager to a request; Dal, the shorter GetVersionDates and IsAnalyticsViewer
        /// all read RequestInformation.
        /// </summary>
        public AnalyticsManager(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// The provider of that name, or the default provider for none; a name the section does not
        /// hold is refused.
        /// </summary>
        private static AnalyticsDataProvider Provider(string providerName)
        {
            // Null and empty names both pick the default: Provider(null) and Provider("") return
            // ObjectFactory.GetAnalyticsProvider() cast to AnalyticsDataProvider, while any other
            // name is looked up in AnalyticsDataProviderManager.Providers.
            AnalyticsDataProvider provider = string.IsNullOrEmpty(providerName)
                ? (AnalyticsDataProvider)ObjectFactory.GetAnalyticsProvider()
                : AnalyticsDataProviderManager.Providers[providerName];
            // A null from either source is refused: Provider("Foo") with no provider named "Foo"
            // found throws ArgumentException naming "Foo", with parameter name "provider".
            if (provider == null)
            {
                throw new ArgumentException("No analytics provider '" + providerName + "' is configured in the AnalyticsDataProvider section.", "provider");
            }
            return provider;
        }

        private AnalyticsDal Dal
        {
            // A new AnalyticsDal is built on every access from the current RequestInformation;
            // nothing is cached between calls.
            get { return new AnalyticsDal(RequestInformation); }
        }

        public IAnalytics CloneAnalytics(EkRequestInformation requestInformation)
        {
            // The clone is bound to the given request; providers and the DAL are resolved per call
            // in either instance.
            return new AnalyticsManager(requestInformation);
        }

        public VersionCompare GetVersionDates(long itemId, long baseHistoryId, long comparisonHistoryId)
        {
            // The item language defaults to the request's ContentLanguage.
            return GetVersionDates(itemId, RequestInformation.ContentLanguage, baseHistoryId, comparisonHistoryId);
        }

        public VersionCompare GetVersionDates(long itemId, int itemLanguage, long baseHistoryId, long comparisonHistoryId)
        {
            // The four values go to AnalyticsDal unchanged.
            return Dal.GetVersionDates(itemId, itemLanguage, baseHistoryId, comparisonHistoryId);
        }

        /// <summary>
        /// The provider is resolved anew on each call, and this class checks neither the dates nor
        /// the criteria before handing them over.
        /// </summary>
        public AnalyticsReportData GetLocations(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetLocations(startDate, endDate, criteria); }
        /// <summary>
        /// Passing null selects the default provider: GetLocations(start, end, criteria) returns
        /// the same as GetLocations(null, start, end, criteria), and every unnamed overload below
        /// works the same way.
        /// </summary>
        public AnalyticsReportData GetLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetLocations(null, startDate, endDate, criteria); }
        /// <summary>
        /// An unknown name throws ArgumentException from Provider before the provider is asked for
        /// anything; this holds for every named overload.
        /// </summary>
        public AnalyticsReportData GetNewVsReturningVisitors(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetNewVsReturningVisitors(startDate, endDate, criteria); }
        public AnalyticsReportData GetNewVsReturningVisitors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetNewVsReturningVisitors(null, startDate, endDate, criteria); }
        /// <summary>
        /// The default overload cannot fail on a name, but it throws the same ArgumentException
        /// when no default provider is returned.
        /// </summary>
        public AnalyticsReportData GetLanguages(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetLanguages(startDate, endDate, criteria); }
        public AnalyticsReportData GetLanguages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetLanguages(null, startDate, endDate, criteria); }
        /// <summary>
        /// Trend reports return TrendReportData rather than AnalyticsReportData; routing is the
        /// same as for the ranked reports.
        /// </summary>
        public TrendReportData GetVisitsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetVisitsTrend(startDate, endDate, criteria); }
        public TrendReportData GetVisitsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetVisitsTrend(null, startDate, endDate, criteria); }
        /// <summary>
        /// Each call reaches only one provider; figures from different providers are never merged
        /// here.
        /// </summary>
        public TrendReportData GetAbsoluteUniqueVisitorsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetAbsoluteUniqueVisitorsTrend(startDate, endDate, criteria); }
        public TrendReportData GetAbsoluteUniqueVisitorsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetAbsoluteUniqueVisitorsTrend(null, startDate, endDate, criteria); }
        public TrendReportData GetPageViewsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetPageViewsTrend(startDate, endDate, criteria); }
        public TrendReportData GetPageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetPageViewsTrend(null, startDate, endDate, criteria); }
        public TrendReportData GetAveragePageViewsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetAveragePageViewsTrend(startDate, endDate, criteria); }
        public TrendReportData GetAveragePageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetAveragePageViewsTrend(null, startDate, endDate, criteria); }
        /// <summary>
        /// Time on site and bounce rate follow the same pattern; the provider decides how each
        /// figure is computed.
        /// </summary>
        public TrendReportData GetTimeOnSiteTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetTimeOnSiteTrend(startDate, endDate, criteria); }
        public TrendReportData GetTimeOnSiteTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetTimeOnSiteTrend(null, startDate, endDate, criteria); }
        public TrendReportData GetBounceRateTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetBounceRateTrend(startDate, endDate, criteria); }
        public TrendReportData GetBounceRateTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetBounceRateTrend(null, startDate, endDate, criteria); }
        /// <summary>
        /// reportName chooses which report the provider builds; it is passed through unchecked, so
        /// the provider alone decides which ReportType values it answers.
        /// </summary>
        public TrendReportData GetReportTrend(string provider, ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetReportTrend(reportName, startDate, endDate, criteria); }
        public TrendReportData GetReportTrend(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetReportTrend(null, reportName, startDate, endDate, criteria); }
        /// <summary>
        /// Browser, system and screen reports are plain pass-throughs, resolved by name on each
        /// call like those above.
        /// </summary>
        public AnalyticsReportData GetBrowsers(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetBrowsers(startDate, endDate, criteria); }
        public AnalyticsReportData GetBrowsers(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetBrowsers(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetOperatingSystems(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetOperatingSystems(startDate, endDate, criteria); }
        public AnalyticsReportData GetOperatingSystems(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetOperatingSystems(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetPlatforms(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetPlatforms(startDate, endDate, criteria); }
        public AnalyticsReportData GetPlatforms(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetPlatforms(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetScreenColors(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetScreenColors(startDate, endDate, criteria); }
        public AnalyticsReportData GetScreenColors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetScreenColors(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetScreenResolutions(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetScreenResolutions(startDate, endDate, criteria); }
        public AnalyticsReportData GetScreenResolutions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetScreenResolutions(null, startDate, endDate, criteria); }
        /// <summary>
        /// Flash and Java support reports route the same way; with no name they come from the
        /// default provider.
        /// </summary>
        public AnalyticsReportData GetFlashVersions(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetFlashVersions(startDate, endDate, criteria); }
        public AnalyticsReportData GetFlashVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetFlashVersions(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetJavaSupport(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetJavaSupport(startDate, endDate, criteria); }
        public AnalyticsReportData GetJavaSupport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetJavaSupport(null, startDate, endDate, criteria); }
        /// <summary>
        /// Network, host and connection reports are likewise forwarded whole to the chosen
        /// provider.
        /// </summary>
        public AnalyticsReportData GetNetworkLocations(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetNetworkLocations(startDate, endDate, criteria); }
        public AnalyticsReportData GetNetworkLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetNetworkLocations(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetHostnames(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetHostnames(startDate, endDate, criteria); }
        public AnalyticsReportData GetHostnames(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetHostnames(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetConnectionSpeeds(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetConnectionSpeeds(startDate, endDate, criteria); }
        public AnalyticsReportData GetConnectionSpeeds(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetConnectionSpeeds(null, startDate, endDate, criteria); }
        /// <summary>
        /// The user-defined value report carries no extra argument; the provider decides which
        /// value it reports.
        /// </summary>
        public AnalyticsReportData GetUserDefinedValue(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetUserDefinedValue(startDate, endDate, criteria); }
        public AnalyticsReportData GetUserDefinedValue(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetUserDefinedValue(null, startDate, endDate, criteria); }
        /// <summary>
        /// Traffic source reports: direct, referring sites, search engines and all sources, each
        /// forwarded unchanged.
        /// </summary>
        public AnalyticsReportData GetDirectTraffic(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetDirectTraffic(startDate, endDate, criteria); }
        public AnalyticsReportData GetDirectTraffic(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetDirectTraffic(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetReferringSites(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetReferringSites(startDate, endDate, criteria); }
        public AnalyticsReportData GetReferringSites(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetReferringSites(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetSearchEngines(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetSearchEngines(startDate, endDate, criteria); }
        public AnalyticsReportData GetSearchEngines(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetSearchEngines(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetAllTrafficSources(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetAllTrafficSources(startDate, endDate, criteria); }
        public AnalyticsReportData GetAllTrafficSources(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetAllTrafficSources(null, startDate, endDate, criteria); }
        /// <summary>
        /// Keyword, campaign and ad reports take no extra argument here, so any filtering travels
        /// in criteria.
        /// </summary>
        public AnalyticsReportData GetKeywords(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetKeywords(startDate, endDate, criteria); }
        public AnalyticsReportData GetKeywords(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetKeywords(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetCampaigns(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetCampaigns(startDate, endDate, criteria); }
        public AnalyticsReportData GetCampaigns(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetCampaigns(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetAdVersions(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetAdVersions(startDate, endDate, criteria); }
        public AnalyticsReportData GetAdVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetAdVersions(null, startDate, endDate, criteria); }
        /// <summary>
        /// Ranked counterpart of GetReportTrend: the same unchecked ReportType pass-through,
        /// returning AnalyticsReportData.
        /// </summary>
        public AnalyticsReportData GetReportRanked(string provider, ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetReportRanked(reportName, startDate, endDate, criteria); }
        public AnalyticsReportData GetReportRanked(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetReportRanked(null, reportName, startDate, endDate, criteria); }
        /// <summary>
        /// Content and page-path reports end the provider-routed list; the search-term report below
        /// uses the database instead.
        /// </summary>
        public AnalyticsReportData GetTopContent(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetTopContent(startDate, endDate, criteria); }
        public AnalyticsReportData GetTopContent(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetTopContent(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetContentbyTitle(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetContentbyTitle(startDate, endDate, criteria); }
        public AnalyticsReportData GetContentbyTitle(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetContentbyTitle(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetTopLandingPages(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetTopLandingPages(startDate, endDate, criteria); }
        public AnalyticsReportData GetTopLandingPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetTopLandingPages(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetTopExitPages(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetTopExitPages(startDate, endDate, criteria); }
        public AnalyticsReportData GetTopExitPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetTopExitPages(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetNextPagePaths(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetNextPagePaths(startDate, endDate, criteria); }
        public AnalyticsReportData GetNextPagePaths(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetNextPagePaths(null, startDate, endDate, criteria); }
        public AnalyticsReportData GetContentDetail(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return Provider(provider).GetContentDetail(startDate, endDate, criteria); }
        public AnalyticsReportData GetContentDetail(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria) { return GetContentDetail(null, startDate, endDate, criteria); }

        /// <summary>
        /// What the site's visitors searched for between the dates (the search log, KeyWords_tbl),
        /// most searched first: each phrase with the number of its searches.
        /// </summary>
        public AnalyticsReportData GetCmsSearchTerms(DateTime startDate, DateTime endDate)
        {
            // A fresh report on each call, so TotalResults counts only the rows read for this
            // range.
            AnalyticsReportData report = new AnalyticsReportData();
            report.ReportItems.AddRange(Dal.GetSearchTerms(startDate, endDate));
            // TotalResults is the row count, so 12 phrases give 12 and a range without searches
            // gives 0; no analytics provider is involved.
            report.TotalResults = report.ReportItems.Count;
            return report;
        }

        /// <summary>
        /// These go to AnalyticsDataProviderManager directly, not through Provider, so Provider's
        /// default-on-null and ArgumentException rules do not apply to them.
        /// </summary>
        public List<string> GetProviderList() { return AnalyticsDataProviderManager.GetProviderList(); }
        public List<string> GetProviderSiteList(string provider) { return AnalyticsDataProviderManager.GetProviderSiteList(provider); }
        public string GetProviderType(string providerName) { return AnalyticsDataProviderManager.GetProviderType(providerName); }
        /// <summary>
        /// Unlike GetProviderSiteList, this resolves through Provider, so null gives the default
        /// provider's URL and an unknown name throws.
        /// </summary>
        public string GetProviderSiteURL(string provider) { return Provider(provider).GetURL(); }
        /// <summary>
        /// Both this and GetUserAccount always ask the default provider; neither takes a name.
        /// </summary>
        public string GetTrackingCodePath() { return Provider(null).GetTrackingCodePath(); }
        public string GetUserAccount() { return Provider(null).GetUserAccount(); }
        public List<BeaconData> GetBeaconData(string host) { return AnalyticsDataProviderManager.GetBeaconData(host); }
        /// <summary>
        /// The overload with providerType hands it to the manager along with the host.
        /// </summary>
        public List<BeaconData> GetBeaconData(string host, Type providerType) { return AnalyticsDataProviderManager.GetBeaconData(host, providerType); }
        public bool HasProviders() { return AnalyticsDataProviderManager.HasProviders(); }
        public bool HasProvider(string providerName) { return AnalyticsDataProviderManager.HasProvider(providerName); }
        public List<string> GetSiteProviders(string siteUrl) { return AnalyticsDataProviderManager.GetSiteProviders(siteUrl); }
        /// <summary>
        /// Rights are checked against this manager's RequestInformation, so a clone answers for its
        /// own request.
        /// </summary>
        public bool IsAnalyticsViewer() { return AnalyticsSecurity.Enabled(RequestInformation); }
        /// <summary>
        /// Segments, sorting, metrics, dimensions, the segment filter cookie name and report
        /// definitions are per provider and resolve through Provider, so null or "" means the
        /// default.
        /// </summary>
        public List<SegmentData> GetSegments(string provider) { return Provider(provider).GetSegments(); }
        public bool AllowSorting(string providerName) { return Provider(providerName).AllowSorting(); }
        public IMetrics GetMetrics(string providerName) { return Provider(providerName).GetMetrics(); }
        public IDimensions GetDimensions(string providerName) { return Provider(providerName).GetDimensions(); }
        public string GetSegmentFilterCookieName(string providerName) { return Provider(providerName).GetSegmentFilterCookieName(); }
        public List<ReportDefinition> GetReportDefinitions(string providerName) { return Provider(providerName).GetReportDefinitions(); }
    }
}
