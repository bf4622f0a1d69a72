using System;

using Jallavik.Cms.Interfaces.Analytics.Provider;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.Framework;
using Jallavik.Cms.Analytics.Reporting;

using Jallavik.Cms.Analytics;

namespace Jallavik.Cms.Framework.Analytics
{
    /// <summary>
    /// Kept only so existing callers still compile. It is hidden from IntelliSense and marked
    /// obsolete in favour of ReportAnalyticsManager.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    [Obsolete("Use  Jallavik.Cms.Framework.Analytics.ReportAnalyticsManager")]
    public class ReportAnalytics : CmsApi<ReportAnalytics>
    {

        /// <summary>
        /// Stays null until AnalyticsService is first read, so no analytics service is built for
        /// instances that never run a report.
        /// </summary>
        private IAnalytics _AnalyticsService = null;

        #region Constructors

        /// <summary>
        /// Passes straight to CmsApi; the access mode is whatever the base class defaults to.
        /// </summary>
        public ReportAnalytics() : base() { }

        //Overload constructor takes an input of ApiAccessMode
        public ReportAnalytics(ApiAccessMode mode) : base(mode) { }
        #endregion
        /// <summary>
        /// Builds the IAnalytics service once per instance, from this instance's
        /// RequestInformation, and reuses it for every report call on that instance.
        /// </summary>
        protected IAnalytics AnalyticsService
        {
            get
            {
                // The check is not locked. If two threads share one instance, each may build its
                // own service and the last one assigned wins.
                if (_AnalyticsService == null)
                {
                    // The service is tied to the request information that is current when it is
                    // first read. Later changes to RequestInformation do not reach it.
                    _AnalyticsService = ObjectFactory.GetAnalytics(RequestInformation);

                }
                return _AnalyticsService;
            }
        }
        /// <summary>
        /// Retrieves Visitor Location Trend:  Country Data- This report shows data by country
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetLocations(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // The provider argument is not passed on. This overload returns the same data as the
            // one without a provider.
            return AnalyticsService.GetLocations(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves Visitor Location Trend:  Country Data- This report shows data by country
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetLocations(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves New Visitors Vs Returning Visitors - New_VS_Returning report shows new vs. returning visitors. Returning visitors are defined by the site visitor number from the integration provided ID.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetNewVsReturningVisitors(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // The provider argument is ignored here, as in every overload of this class that takes
            // one.
            return AnalyticsService.GetNewVsReturningVisitors(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves New Visitors Vs Returning Visitors - New_VS_Returning report shows new vs. returning visitors. Returning visitors are defined by the site visitor number from the integration provided ID.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetNewVsReturningVisitors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetNewVsReturningVisitors(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves Browser Languages Report: Languages- The Languages report shows your visitors' language preferences as reported by their Web
        /// browsers.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetLanguages(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetLanguages(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Browser Languages Report: Languages- The Languages report shows your visitors' language preferences as reported by their Web
        /// browsers.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetLanguages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetLanguages(startDate, endDate, criteria);
        }

        /// <summary>
        /// This report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetVisitsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Day-by-day trend data comes back as TrendReportData. Ranked breakdowns such as
            // GetLocations return AnalyticsReportData instead.
            return AnalyticsService.GetVisitsTrend(startDate, endDate, criteria);
        }
        /// <summary>
        /// This report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetVisitsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetVisitsTrend(startDate, endDate, criteria);
        }

        /// <summary>
        /// This report shows the Absolute Unique Visitors Trend report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetAbsoluteUniqueVisitorsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetAbsoluteUniqueVisitorsTrend(startDate, endDate, criteria);
        }
        /// <summary>
        /// This report shows the Absolute Unique Visitors Trend report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetAbsoluteUniqueVisitorsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetAbsoluteUniqueVisitorsTrend(startDate, endDate, criteria);
        }

        /// <summary>
        /// The Page Views Trend report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetPageViewsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetPageViewsTrend(startDate, endDate, criteria);
        }
        /// <summary>
        /// The Page Views Trend report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetPageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetPageViewsTrend(startDate, endDate, criteria);
        }

        /// <summary>
        /// This report shows the average number of page views for each day over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetAveragePageViewsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetAveragePageViewsTrend(startDate, endDate, criteria);
        }
        /// <summary>
        /// This report shows the average number of page views for each day over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetAveragePageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetAveragePageViewsTrend(startDate, endDate, criteria);
        }

        /// <summary>
        /// This report shows the average length of time visitors engaged with your site each day over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetTimeOnSiteTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetTimeOnSiteTrend(startDate, endDate, criteria);
        }
        /// <summary>
        /// This report shows the average length of time visitors engaged with your site each day over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetTimeOnSiteTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetTimeOnSiteTrend(startDate, endDate, criteria);
        }

        /// <summary>
        ///  This report shows the Bounce Rate Trend of the site based on the parameters using IAnalytics
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetBounceRateTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetBounceRateTrend(startDate, endDate, criteria);
        }
        /// <summary>
        ///  This report shows the Bounce Rate Trend of the site based on the parameters using IAnalytics
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetBounceRateTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetBounceRateTrend(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves the trend data of the specified report.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="reportName"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetReportTrend(string provider, ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // reportName picks the trend report on the service side. provider is ignored, as in
            // the other overloads.
            return AnalyticsService.GetReportTrend(reportName, startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves the trend data of the specified report.
        /// </summary>
        /// <param name="reportName"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public TrendReportData GetReportTrend(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Generic form of the named trend methods above. The report is chosen by reportName,
            // not by the method called.
            return AnalyticsService.GetReportTrend(reportName, startDate, endDate, criteria);
        }
        /// <summary>
        /// The Browsers report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetBrowsers(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetBrowsers(startDate, endDate, criteria);
        }
        /// <summary>
        /// The Browsers report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetBrowsers(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetBrowsers(startDate, endDate, criteria);
        }

        /// <summary>
        /// The Operating Systems report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetOperatingSystems(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetOperatingSystems(startDate, endDate, criteria);
        }
        /// <summary>
        /// The Operating Systems report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetOperatingSystems(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetOperatingSystems(startDate, endDate, criteria);
        }
        /// <summary>
        /// The Platforms report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetPlatforms(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetPlatforms(startDate, endDate, criteria);
        }
        /// <summary>
        /// The Platforms report shows the trend of visits for each day over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetPlatforms(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetPlatforms(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Screen Colors: The Screen Colors report shows the range of colors of your visitors' monitors as reported by their Web browsers.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetScreenColors(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetScreenColors(startDate, endDate, criteria);
        }
        /// <summary>
        ///  Retrieves Screen Colors: The Screen Colors report shows the range of colors of your visitors' monitors as reported by their Web browsers.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetScreenColors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetScreenColors(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Screen Resolutions report: Screen Rsolutions- The Screen Resolutions report shows the range of resolutions of your visitors' monitors as reported by their Web browsers.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetScreenResolutions(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetScreenResolutions(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Screen Resolutions report: Screen Rsolutions- The Screen Resolutions report shows the range of resolutions of your visitors' monitors as reported by their Web browsers.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetScreenResolutions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetScreenResolutions(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves Flash report- This report shows the trend of Flash versions for the visitors.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetFlashVersions(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetFlashVersions(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves Flash report- This report shows the trend of Flash versions for the visitors.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetFlashVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetFlashVersions(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves Java Support report- This report shows the Java versions for the visitors.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetJavaSupport(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetJavaSupport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves Java Support report- This report shows the Java versions for the visitors.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetJavaSupport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetJavaSupport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves Network Locations report- This report shows the trend in visits for each network over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetNetworkLocations(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetNetworkLocations(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Network Locations report- This report shows the trend in visits for each network over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetNetworkLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetNetworkLocations(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Internet Hostnames report: Host Names- The Host Names report shows the trend in visits for each host over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetHostnames(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetHostnames(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves Internet Hostnames report: Host Names- The Host Names report shows the trend in visits for each host over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetHostnames(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetHostnames(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Connection Speeds Report: Connection Speeds- The Connection Speeds report shows the breakdown of your visitors by the speeds of their internet connections.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetConnectionSpeeds(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetConnectionSpeeds(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Connection Speeds Report: Connection Speeds- The Connection Speeds report shows the breakdown of your visitors by the speeds of their internet connections.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetConnectionSpeeds(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetConnectionSpeeds(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves User Defined Value report: User Defined Value- The User Defined Value report shows the breakdown of your visitors by custom variables configured in Web Analytics.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetUserDefinedValue(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetUserDefinedValue(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves User Defined Value report: User Defined Value- The User Defined Value report shows the breakdown of your visitors by custom variables configured in Web Analytics.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetUserDefinedValue(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetUserDefinedValue(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves direct traffic: This report shows the trend of visits for each day for which a visitor has come to the web site by directly typing the url.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetDirectTraffic(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetDirectTraffic(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves direct traffic: This report shows the trend of visits for each day for which a visitor has come to the web site by directly typing the url.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetDirectTraffic(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetDirectTraffic(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Referring Sites trend- This report shows the trend of visits for each day from the sites that visitors are referred to the client's site.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetReferringSites(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetReferringSites(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Referring Sites trend- This report shows the trend of visits for each day from the sites that visitors are referred to the client's site.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetReferringSites(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetReferringSites(startDate, endDate, criteria);
        }

        /// <summary>
        /// Retrieves Search Engines report- This report lets you see the trend of visits referred to the client sites from each major search engine over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetSearchEngines(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetSearchEngines(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Search Engines report- This report lets you see the trend of visits referred to the client sites from each major search engine over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetSearchEngines(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetSearchEngines(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves All Traffic Sources Report- This report lets you see the trend of visits referred to the client sites from each major traffic source over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetAllTrafficSources(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetAllTrafficSources(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves All Traffic Sources Report- This report lets you see the trend of visits referred to the client sites from each major traffic source over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetAllTrafficSources(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetAllTrafficSources(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves KeyWords Report- This report lets shows the sites that visitors have been referred to the client's sites from a variety of search engines over a specified duration.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetKeywords(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetKeywords(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves KeyWords Report- This report lets shows the sites that visitors have been referred to the client's sites from a variety of search engines over a specified duration.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetKeywords(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetKeywords(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Campaigns Report- This report displays the total quantity of visits for each day over a specified duration of time. If a day has multiple campaigns associated with it, only one value for every visit will be associated with that day. This report is different from the Best/Top Campaigns report or the Campaign Cost report because it displays a trend and it doesn't show campaign value, payout information, or the breakdown by campaign for each day.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetCampaigns(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetCampaigns(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Campaigns Report- This report displays the total quantity of visits for each day over a specified duration of time. If a day has multiple campaigns associated with it, only one value for every visit will be associated with that day. This report is different from the Best/Top Campaigns report or the Campaign Cost report because it displays a trend and it doesn't show campaign value, payout information, or the breakdown by campaign for each day.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetCampaigns(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetCampaigns(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Ad Versions - This report displays the total amount of visits from a each advertisement version over a specified duration of time. Each advertisement version displayed in this report is associated with a campaign name. This report is different from the Top Ad Versions report or the Ads Cost report because it shows a trend and only displays the number of visits for each ad version.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetAdVersions(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetAdVersions(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Ad Versions - This report displays the total amount of visits from a each advertisement version over a specified duration of time. Each advertisement version displayed in this report is associated with a campaign name. This report is different from the Top Ad Versions report or the Ads Cost report because it shows a trend and only displays the number of visits for each ad version.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetAdVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetAdVersions(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Top Content Report- This report displays the pages of a Web site that are visited the most often.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetTopContent(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetTopContent(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Top Content Report- This report displays the pages of a Web site that are visited the most often.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetTopContent(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetTopContent(startDate, endDate, criteria);
        }
        /// <summary>
        /// COntent By Title Report- This report displays the page titles of the client's Web site that are the most popular within comScore Site Centric.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetContentbyTitle(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetContentbyTitle(startDate, endDate, criteria);
        }
        /// <summary>
        /// COntent By Title Report- This report displays the page titles of the client's Web site that are the most popular within comScore Site Centric.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetContentbyTitle(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetContentbyTitle(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Top Landing Pages report- This report displays the pages of a Web site through which visitors most often enter the site, so you can determine which pages are the most popular way to enter a site
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetTopLandingPages(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetTopLandingPages(startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieves Top Landing Pages report- This report displays the pages of a Web site through which visitors most often enter the site, so you can determine which pages are the most popular way to enter a site
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetTopLandingPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetTopLandingPages(startDate, endDate, criteria);
        }
        /// <summary>
        ///  Retrieves Top Exit Pages report: This report shows the pages through which visitors most often leave the site.
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetTopExitPages(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetTopExitPages(startDate, endDate, criteria);
        }

        /// <summary>
        ///  Retrieves Top Exit Pages report: This report shows the pages through which visitors most often leave the site.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetTopExitPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetTopExitPages(startDate, endDate, criteria);
        }

        /// <summary>
        /// This function retrieves provider report data
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="reportName"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetReportRanked(string provider, ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Generic form of the named ranked reports. provider is ignored and reportName selects
            // the report.
            return AnalyticsService.GetReportRanked(reportName, startDate, endDate, criteria);
        }
        /// <summary>
        /// This function retrieves provider data
        /// </summary>
        /// <param name="reportName"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"> criteria param passed will contain other needed params</param>
        public AnalyticsReportData GetReportRanked(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetReportRanked(reportName, startDate, endDate, criteria);
        }
        /// <summary>
        /// Retrieve search terms that users are entering on the client's website.
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        public AnalyticsReportData GetCmsSearchTerms(DateTime startDate, DateTime endDate)
        {
            // Takes no criteria, unlike every other report here; only the date range is passed on.
            return AnalyticsService.GetCmsSearchTerms(startDate, endDate);
        }
        /// <summary>
        ///  This report shows details of a specific content as specified in the arguments
        /// </summary>
        /// <param name="provider"></param>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria">The criteria are separated by comma each containing properties key wvalue pairs as follows:
        /// action=ContentDetail,id-<content id>,laguage=<language id>, folder=<folder id>, title="<content title>""
        /// This report is combination of more than one report: 
        /// 1. Visits Trend
        /// 2. Page Views Trend
        /// 3. AveragePage Views Trend
        /// 4. Top Countries
        /// 5. Jallavik Analytics Provider  Libraries 
        /// 6. Jallavik Analytics Provider Languages
        /// 7. Jallavik Analytics Provider  Browsers
        /// 8. Jallavik Analytics Provider Platforms
        /// 9. Jallavik Analytics Provider  Traffic Sources
        /// 10. Jallavik Analytics Provider KeyWords 
        /// 11. Top Exit Pages
        /// </param>
        public AnalyticsReportData GetContentDetail(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Builds the combined content report listed above in one call. provider is ignored.
            return AnalyticsService.GetContentDetail(startDate, endDate, criteria);
        }
        /// <summary>
        /// This report shows details of a specific content as specified in the arguments
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria">The criteria are separated by comma each containing properties key wvalue pairs as follows:
        /// action=ContentDetail,id-<content id>,laguage=<language id>, folder=<folder id>, title="<content title>""
        /// This report is combination of more than one report: 
        /// 1. Visits Trend
        /// 2. Page Views Trend
        /// 3. AveragePage Views Trend
        /// 4. Top Countries
        /// 5. Jallavik Analytics Provider  Libraries 
        /// 6. Jallavik Analytics Provider Languages
        /// 7. Jallavik Analytics Provider  Browsers
        /// 8. Jallavik Analytics Provider Platforms
        /// 9. Jallavik Analytics Provider  Traffic Sources
        /// 10. Jallavik Analytics Provider KeyWords 
        /// 11. Top Exit Pages
        /// </param>
        public AnalyticsReportData GetContentDetail(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return AnalyticsService.GetContentDetail(startDate, endDate, criteria);
        }
    }
}
