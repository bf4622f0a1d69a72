namespace Jallavik.Cms.Analytics.Providers
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Analytics.Reporting;
    using Jallavik.Cms.Interfaces.Analytics.Provider;

    /// <summary>
    /// Defines the methods for interacting with an analytics provider.
    /// </summary>
    public interface IAnalyticsProvider : ICmsObject
    {
        #region seller

        /// <summary>
        /// Gets a report of visitor traffic by location.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The location report data.</returns>
        AnalyticsReportData GetLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by type.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The visitor traffic report data.</returns>
        AnalyticsReportData GetNewVsReturningVisitors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by language.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The language report data.</returns>
        AnalyticsReportData GetLanguages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a trend report of the number of visits and unique visitors by time period.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The visits trend report data.</returns>
        TrendReportData GetVisitsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// Gets a trend report of the absolute number of visitors by time period.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The absolute unique visitors trend report data.</returns>
        TrendReportData GetAbsoluteUniqueVisitorsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// Gets a trend report of the number of pages views by time period .
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The page views trend report data.</returns>
        TrendReportData GetPageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// Gets a trend report of the average number pages views per visit by time period.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The average page views trend report data.</returns>
        TrendReportData GetAveragePageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// Gets a trend report of the average time on site by time period.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The time on site trend report data.</returns>
        TrendReportData GetTimeOnSiteTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// Gets a trend report of the percentage of bounced visits by time period.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The bounced rate trend report data.</returns>
        TrendReportData GetBounceRateTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// Gets the trend by report type.
        /// </summary>
        /// <param name="reportName">The report.</param>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The analytics criteria.</param>
        /// <returns>The requested report data.</returns>
        TrendReportData GetReportTrend(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by browser.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The visitor traffic criteria.</param>
        /// <returns>The browser report data.</returns>
        AnalyticsReportData GetBrowsers(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by operating system.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The operating system report data.</returns>
        AnalyticsReportData GetOperatingSystems(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by platform.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The platform report data.</returns>
        AnalyticsReportData GetPlatforms(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by screen color.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The screen color report data.</returns>
        AnalyticsReportData GetScreenColors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by resolution.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The screen resolution report data.</returns>
        AnalyticsReportData GetScreenResolutions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by Flash version.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The Flash version report data.</returns>
        AnalyticsReportData GetFlashVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// Gets a report of visitor traffic by Java support, for the given date range and criteria.
        /// </summary>
        AnalyticsReportData GetJavaSupport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by network location.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The network location report data.</returns>
        AnalyticsReportData GetNetworkLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by hostname.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The hostname report data.</returns>
        AnalyticsReportData GetHostnames(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by connection speed.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The connection speed report data.</returns>
        AnalyticsReportData GetConnectionSpeeds(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of visitor traffic by user defined value.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>The user defined report data.</returns>
        AnalyticsReportData GetUserDefinedValue(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of traffic sources for navigating directly to the page.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>A directly to page report.</returns>
        AnalyticsReportData GetDirectTraffic(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of traffic sources from sites that reference the page.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>A referring site report.</returns>
        AnalyticsReportData GetReferringSites(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of traffic sources from search engines that referenced the page.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>A search engine report.</returns>
        AnalyticsReportData GetSearchEngines(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of all traffic sources that navigated to the page.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>An all traffic sources report.</returns>
        AnalyticsReportData GetAllTrafficSources(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of search keywords that visitors used.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>A keyword report.</returns>
        AnalyticsReportData GetKeywords(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of marketing campaigns associated with the page.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>A campaigns report.</returns>
        AnalyticsReportData GetCampaigns(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a report of marketing campaign asset versions.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The report criteria.</param>
        /// <returns>An ad version report.</returns>
        AnalyticsReportData GetAdVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a ranked report list.
        /// </summary>
        /// <param name="reportName">The report.</param>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The analytics criteria.</param>
        /// <returns>The requested report data.</returns>
        AnalyticsReportData GetReportRanked(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// Gets a content report of the top content.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The content criteria.</param>
        /// <returns>Top content report data.</returns>
        AnalyticsReportData GetTopContent(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a content report of the page titles/content.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The content criteria.</param>
        /// <returns>Content by title report data.</returns>
        AnalyticsReportData GetContentbyTitle(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a content report of the top landing pages.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The content criteria.</param>
        /// <returns>Top landing page report data.</returns>
        AnalyticsReportData GetTopLandingPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a content report of the top exit pages.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The content criteria.</param>
        /// <returns>Top exit pages report data.</returns>
        AnalyticsReportData GetTopExitPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Gets a content report of detailed content.
        /// </summary>
        /// <param name="startDate">The start date of the report data.</param>
        /// <param name="endDate">The end date of the report data.</param>
        /// <param name="criteria">The content criteria.</param>
        /// <returns>Detailed content report data.</returns>
        AnalyticsReportData GetContentDetail(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// Returns the path to the tracking script
        /// </summary>
        /// <returns>String: e.g. "https://secure.sitecatalyst.com/s_code.js"</returns>
        string GetTrackingCodePath();

        /// <summary>
        /// Returns the account to use when accessing analytics data
        /// </summary>
        /// <returns>String</returns>
        string GetUserAccount();

        /// <summary>
        /// Returns the URL that can be used for accessing stats for this account
        /// </summary>
        /// <returns>String</returns>
        string GetURL();

        /// <summary>
        /// Returns beacon data based on configuration
        /// </summary>
        /// <returns>BeaconData</returns>
        BeaconData GetBeaconData();
        /// <summary>
        /// Get list of segments to use for filtering data
        /// </summary>
        /// <returns>List of segments</returns>
        List<SegmentData> GetSegments();

        /// <summary>
        /// Check if segments are sortable
        /// </summary>
        /// <returns>True if sortable</returns>
        bool AllowSorting();
        /// <summary>
        /// Gets the metrics this provider exposes, which trend reports carry in their main data
        /// points.
        /// </summary>
        IMetrics GetMetrics();
        /// <summary>
        /// Gets the dimensions this provider can break report data down by.
        /// </summary>
        IDimensions GetDimensions();
        /// <summary>
        /// Gets the name of the cookie that holds the segment filter chosen for report data.
        /// </summary>
        string GetSegmentFilterCookieName();

        /// <summary>
        /// Gets a list of report definitions for each of the supported report types.
        /// </summary>
        /// <returns>A list of report definitions</returns>
        List<Jallavik.Cms.Analytics.Provider.ReportDefinition> GetReportDefinitions();
        #endregion seller
    }
}
