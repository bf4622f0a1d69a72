/*
 * Defines the abstract base that every analytics data provider must derive from to be loaded,
 * since AnalyticsDataProviderCollection rejects any other ProviderBase type. Each report method
 * takes a start date, an end date and AnalyticsCriteria, and returns either AnalyticsReportData or
 * TrendReportData. The remaining abstract methods expose the provider's tracking setup, URL,
 * beacon data, metrics, dimensions, segments and report definitions. The only state kept here is
 * the request information behind the RequestInformation property.
 */
using System;
using System.Collections.Generic;
using System.Configuration.Provider;
using System.Linq;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using System.Web;
using Jallavik.Cms.Analytics.Reporting;
using Jallavik.Cms.Common;
using Jallavik.Cms.Analytics.Provider;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Analytics.Providers
{
        /// <summary>
    /// Base class for implementing an Analytics data provider. Additional providers must 'inherit' from this class.
    /// </summary>
    public abstract class AnalyticsDataProvider : ProviderBase, IAnalyticsProvider
    {
        /// <summary>
        /// Backing store for RequestInformation; neither constructor writes it, so it stays null
        /// until the property is assigned.
        /// </summary>
        private EkRequestInformation _requestInformationInstance;

        /// <summary>
        /// Ranked reports return AnalyticsReportData for the given date range and criteria; most
        /// report methods below follow this same signature.
        /// </summary>
        public abstract AnalyticsReportData GetLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetNewVsReturningVisitors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetLanguages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Trend reports return TrendReportData instead of AnalyticsReportData, but they take the
        /// same date range and criteria as the ranked reports.
        /// </summary>
        public abstract TrendReportData GetVisitsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract TrendReportData GetAbsoluteUniqueVisitorsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract TrendReportData GetPageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract TrendReportData GetAveragePageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract TrendReportData GetTimeOnSiteTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract TrendReportData GetBounceRateTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Generic trend lookup where the ReportType argument, not the method called, selects which
        /// report is produced.
        /// </summary>
        public abstract TrendReportData GetReportTrend(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetBrowsers(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetOperatingSystems(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetPlatforms(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetScreenColors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetScreenResolutions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetFlashVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetJavaSupport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetNetworkLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetHostnames(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetConnectionSpeeds(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetUserDefinedValue(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetDirectTraffic(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetReferringSites(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetSearchEngines(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetAllTrafficSources(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetKeywords(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetCampaigns(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetAdVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Generic ranked lookup where the ReportType argument, not the method called, selects
        /// which report is produced.
        /// </summary>
        public abstract AnalyticsReportData GetReportRanked(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetTopContent(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetContentbyTitle(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetTopLandingPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetTopExitPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetNextPagePaths(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract AnalyticsReportData GetContentDetail(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        public abstract string GetTrackingCodePath();

        public abstract string GetUserAccount();

        public abstract string GetURL();

        /// <summary>
        /// The manager's GetBeaconData skips a null result, so returning null leaves this provider
        /// out of the beacon list even when its URL matches the host.
        /// </summary>
        public abstract BeaconData GetBeaconData();

        public abstract Boolean AllowSorting();

        public abstract IMetrics GetMetrics();

        public abstract IDimensions GetDimensions();

        public abstract string GetSegmentFilterCookieName();

        public abstract List<SegmentData> GetSegments();

        public abstract List<ReportDefinition> GetReportDefinitions();

        /// <summary>
        /// Parameterless constructor used when ProvidersHelper.InstantiateProviders creates
        /// providers from the configured type names. The name and settings arrive afterwards
        /// through Initialize.
        /// </summary>
        public AnalyticsDataProvider()
        {
        }

        /// <summary>
        /// The argument is not kept; callers that need request information must assign
        /// RequestInformation themselves.
        /// </summary>
        public AnalyticsDataProvider(EkRequestInformation requestInformation)
        {
        }
        
        /// <summary>
        /// Property used for internally maintaining the EkRequestInformation.
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get { return this._requestInformationInstance; }
            set { this._requestInformationInstance = value; }
        }
    }
}
