using Jallavik.Cms.Analytics.Providers;
using System;
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using Jallavik.Cms.Analytics.Reporting;
using Jallavik.Cms.Common;


namespace Jallavik.Cms.Analytics
{
    /// <summary>
    /// Analytics reporting contract. Most reports come as a pair: one overload names the provider
    /// explicitly and the other takes no provider name. Each overload has its own Action and Name.
    /// </summary>
    [ServiceContract]
    public interface IAnalytics : ICmsObject
    {
        #region Helper Functions

        /// <summary>
        /// Clones this analytics instance
        /// </summary>
        /// <param name="requestInformation">instance of EkRequestInformation</param>
        /// <returns>a cloned instance of IAnalytics</returns>
        [OperationContract(Action = "CloneAnalytics")]
        IAnalytics CloneAnalytics(Jallavik.Cms.Common.EkRequestInformation requestInformation);
        
        #endregion Helper Functions

        #region Provider Specific Functions
        
        /// <summary>
        /// This interface method will get the dates for use by report views,
        /// for the version compare portlet in the Workarea
        /// </summary>
        /// <returns>list of the four version compare date/times for the Version Compare portlet</returns>
        [OperationContract(Action = "GetVersionDates")]
        VersionCompare GetVersionDates(long itemId, long baseHistoryId, long comparisonHistoryId);

        /// <summary>
        /// This interface method will get the dates for use by report views,
        /// for the version compare portlet in the Workarea
        /// </summary>
        /// <returns>list of the four version compare date/times for the Version Compare portlet</returns>
        [OperationContract(Action = "GetVersionDatesByLanguage", Name = "GetVersionDatesByLanguage")]
        VersionCompare GetVersionDates(long itemId, int itemLanguage, long baseHistoryId, long comparisonHistoryId);

        /// <summary>
        /// This interface method will get the number of Visitors visiting within each
        /// country for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by country</returns>
        [OperationContract(Action = "GetLocationsByProvider", Name = "GetLocationsByProvider")]
        AnalyticsReportData GetLocations(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the number of Visitors visiting within each
        /// country for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by country</returns>
        [OperationContract(Action = "GetLocations")]
        AnalyticsReportData GetLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the number of New Visitors on the site and,
        /// the number of visitors that returned to see site again for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items that are New vs Returning Visitors</returns>
        [OperationContract(Action = "GetNewVsReturningVisitorsByProvider", Name = "GetNewVsReturningVisitorsByProvider")]
        AnalyticsReportData GetNewVsReturningVisitors(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the number of New Visitors on the site and,
        /// the number of visitors that returned to see site again for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items that are New vs Returning Visitors</returns>
        [OperationContract(Action = "GetNewVsReturningVisitors")]
        AnalyticsReportData GetNewVsReturningVisitors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the number of visits for each user language 
        /// (e.g. en for English) designated by the user's browser settings for use by
        /// the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items visited by language</returns>
        [OperationContract(Action = "GetLanguagesByProvider", Name = "GetLanguagesByProvider")]
        AnalyticsReportData GetLanguages(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the number of visits for each user language 
        /// (e.g. en for English) designated by the user's browser settings for use by
        /// the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items visited by language</returns>
        [OperationContract(Action = "GetLanguages")]
        AnalyticsReportData GetLanguages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the trending numbers of visits on the site for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of the trending visits within the date range</returns>
        [OperationContract(Action = "GetVisitsTrendByProvider", Name = "GetVisitsTrendByProvider")]
        TrendReportData GetVisitsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the trending numbers of visits on the site for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of the trending visits within the date range</returns>
        [OperationContract(Action = "GetVisitsTrend")]
        TrendReportData GetVisitsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the trending numbers of absolute unique visitors on the site 
        /// for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of the trending absolute unique visitors within the date range specified</returns>
        [OperationContract(Action = "GetAbsoluteUniqueVisitorsTrendByProvider", Name = "GetAbsoluteUniqueVisitorsTrendByProvider")]
        TrendReportData GetAbsoluteUniqueVisitorsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the trending numbers of absolute unique visitors on the site 
        /// for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of the trending absolute unique visitors within the date range specified</returns>
        [OperationContract(Action = "GetAbsoluteUniqueVisitorsTrend")]
        TrendReportData GetAbsoluteUniqueVisitorsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the number of page views for each date duration for use by 
        /// the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of number of page views for each date duration</returns>
        [OperationContract(Action = "GetPageViewsTrendByProvider", Name = "GetPageViewsTrendByProvider")]
        TrendReportData GetPageViewsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the number of page views for each date duration for use by 
        /// the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of number of page views for each date duration</returns>
        [OperationContract(Action = "GetPageViewsTrend")]
        TrendReportData GetPageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the number of pages (or content) viewed each visit  for use 
        /// by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of number of pages (or content) viewed each visit</returns>
        [OperationContract(Action = "GetAveragePageViewsTrendByProvider", Name = "GetAveragePageViewsTrendByProvider")]
        TrendReportData GetAveragePageViewsTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the number of pages (or content) viewed each visit  for use 
        /// by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of number of pages (or content) viewed each visit</returns>
        [OperationContract(Action = "GetAveragePageViewsTrend")]
        TrendReportData GetAveragePageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the trending average time spent on site per visit 
        /// for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of the trending average time spent on site per visit within the date range</returns>
        [OperationContract(Action = "GetTimeOnSiteTrendByProvider", Name = "GetTimeOnSiteTrendByProvider")]
        TrendReportData GetTimeOnSiteTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the trending average time spent on site per visit 
        /// for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of the trending average time spent on site per visit within the date range</returns>
        [OperationContract(Action = "GetTimeOnSiteTrend")]
        TrendReportData GetTimeOnSiteTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the trending percentage of visits that viewed 
        /// only one page of the site for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of the trending percentage of visits that viewed only one page of the site 
        /// within the date range</returns>
        [OperationContract(Action = "GetBounceRateTrendByProvider", Name = "GetBounceRateTrendByProvider")]
        TrendReportData GetBounceRateTrend(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the trending percentage of visits that viewed 
        /// only one page of the site for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of the trending percentage of visits that viewed only one page of the site 
        /// within the date range</returns>
        [OperationContract(Action = "GetBounceRateTrend")]
        TrendReportData GetBounceRateTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This is a generic report method used to call any of the name value reports and trend reports. 
        /// </summary>
        /// <param name="reportName">This is the report name to call ex. Bounce Rate etc.</param>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set</returns>
        [OperationContract(Action = "GetReportTrendByProvider", Name = "GetReportTrendByProvider")]
        TrendReportData GetReportTrend(string provider, ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This is a generic report method used to call any of the name value reports and trend reports. 
        /// </summary>
        /// <param name="reportName">This is the report name to call ex. Bounce Rate etc.</param>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set</returns>
        [OperationContract(Action = "GetReportTrend")]
        TrendReportData GetReportTrend(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the browsers used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by browser</returns>
        [OperationContract(Action = "GetBrowsersByProvider", Name = "GetBrowsersByProvider")]
        AnalyticsReportData GetBrowsers(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the browsers used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by browser</returns>
        [OperationContract(Action = "GetBrowsers")]
        AnalyticsReportData GetBrowsers(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the operating systems used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by operating system</returns>
        [OperationContract(Action = "GetOperatingSystemsByProvider", Name = "GetOperatingSystemsByProvider")]
        AnalyticsReportData GetOperatingSystems(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the operating systems used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by operating system</returns>
        [OperationContract(Action = "GetOperatingSystems")]
        AnalyticsReportData GetOperatingSystems(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the platforms used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by platform</returns>
        [OperationContract(Action = "GetPlatformsByProvider", Name = "GetPlatformsByProvider")]
        AnalyticsReportData GetPlatforms(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the platforms used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by platform</returns>
        [OperationContract(Action = "GetPlatforms")]
        AnalyticsReportData GetPlatforms(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the screen colors used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by screen color</returns>
        [OperationContract(Action = "GetScreenColorsByProvider", Name = "GetScreenColorsByProvider")]
        AnalyticsReportData GetScreenColors(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the screen colors used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by screen color</returns>
        [OperationContract(Action = "GetScreenColors")]
        AnalyticsReportData GetScreenColors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the screen resolutions used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by screen resolution</returns>
        [OperationContract(Action = "GetScreenResolutionsByProvider", Name = "GetScreenResolutionsByProvider")]
        AnalyticsReportData GetScreenResolutions(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the screen resolutions used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by screen resolution</returns>
        [OperationContract(Action = "GetScreenResolutions")]
        AnalyticsReportData GetScreenResolutions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the flash versions used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by flash version</returns>
        [OperationContract(Action = "GetFlashVersionsByProvider", Name = "GetFlashVersionsByProvider")]
        AnalyticsReportData GetFlashVersions(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the flash versions used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by flash version</returns>
        [OperationContract(Action = "GetFlashVersions")]
        AnalyticsReportData GetFlashVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get whether or not Java was supported for each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of if Java is supported or not</returns>
        [OperationContract(Action = "GetJavaSupportByProvider", Name = "GetJavaSupportByProvider")]
        AnalyticsReportData GetJavaSupport(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get whether or not Java was supported for each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of if Java is supported or not</returns>
        [OperationContract(Action = "GetJavaSupport")]
        AnalyticsReportData GetJavaSupport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the network locations used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by network location</returns>
        [OperationContract(Action = "GetNetworkLocationsByProvider", Name = "GetNetworkLocationsByProvider")]
        AnalyticsReportData GetNetworkLocations(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the network locations used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by network location</returns>
        [OperationContract(Action = "GetNetworkLocations")]
        AnalyticsReportData GetNetworkLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the Host name of the visitors who visited 
        /// within each visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by host name</returns>
        [OperationContract(Action = "GetHostnamesByProvider", Name = "GetHostnamesByProvider")]
        AnalyticsReportData GetHostnames(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the Host name of the visitors who visited 
        /// within each visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by host name</returns>
        [OperationContract(Action = "GetHostnames")]
        AnalyticsReportData GetHostnames(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the connection speeds used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by connection speed</returns>
        [OperationContract(Action = "GetConnectionSpeedsByProvider", Name = "GetConnectionSpeedsByProvider")]
        AnalyticsReportData GetConnectionSpeeds(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the connection speeds used within each
        /// visit for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by connection speed</returns>
        [OperationContract(Action = "GetConnectionSpeeds")]
        AnalyticsReportData GetConnectionSpeeds(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the user defined values(custom data)
        /// for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by user defined value</returns>
        [OperationContract(Action = "GetUserDefinedValueByProvider", Name = "GetUserDefinedValueByProvider")]
        AnalyticsReportData GetUserDefinedValue(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the user defined values(custom data)
        /// for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set of items by user defined value</returns>
        [OperationContract(Action = "GetUserDefinedValue")]
        AnalyticsReportData GetUserDefinedValue(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the data related to visitors who 
        /// have visited the site by directly typeing the site url into the browser,
        /// where none of the bookmarks were stored as a favorite for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The visitors who have visited the site by directly typeing the site url 
        /// into the browser, where none of the bookmarks were stored as a favorite for use by the report views</returns>
        [OperationContract(Action = "GetDirectTrafficByProvider", Name = "GetDirectTrafficByProvider")]
        AnalyticsReportData GetDirectTraffic(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the data related to visitors who 
        /// have visited the site by directly typeing the site url into the browser,
        /// where none of the bookmarks were stored as a favorite for use by the report views.
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The visitors who have visited the site by directly typeing the site url 
        /// into the browser, where none of the bookmarks were stored as a favorite for use by the report views</returns>
        [OperationContract(Action = "GetDirectTraffic")]
        AnalyticsReportData GetDirectTraffic(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the referring sites that the visitors 
        /// visited those sites before reaching the analytics site given,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the referring sites data</returns>
        [OperationContract(Action = "GetReferringSitesByProvider", Name = "GetReferringSitesByProvider")]
        AnalyticsReportData GetReferringSites(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the referring sites that the visitors 
        /// visited those sites before reaching the analytics site given,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the referring sites data</returns>
        [OperationContract(Action = "GetReferringSites")]
        AnalyticsReportData GetReferringSites(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the search engines that the visitors 
        /// visited those search engine sites before reaching the analytics site given,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the search engines data</returns>
        [OperationContract(Action = "GetSearchEnginesByProvider", Name = "GetSearchEnginesByProvider")]
        AnalyticsReportData GetSearchEngines(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the search engines that the visitors 
        /// visited those search engine sites before reaching the analytics site given,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the search engines data</returns>
        [OperationContract(Action = "GetSearchEngines")]
        AnalyticsReportData GetSearchEngines(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get how the visitors and then how many 
        /// of those visitors visited the site someway or another for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the trafic sources data</returns>
        [OperationContract(Action = "GetAllTrafficSourcesByProvider", Name = "GetAllTrafficSourcesByProvider")]
        AnalyticsReportData GetAllTrafficSources(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get how the visitors and then how many 
        /// of those visitors visited the site someway or another for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the trafic sources data</returns>
        [OperationContract(Action = "GetAllTrafficSources")]
        AnalyticsReportData GetAllTrafficSources(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the keywords that the visitors 
        /// use search engines with to find the analytics site given,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the keywords that the visitor used to get to the site</returns>
        [OperationContract(Action = "GetKeywordsByProvider", Name = "GetKeywordsByProvider")]
        AnalyticsReportData GetKeywords(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the keywords that the visitors 
        /// use search engines with to find the analytics site given,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the keywords that the visitor used to get to the site</returns>
        [OperationContract(Action = "GetKeywords")]
        AnalyticsReportData GetKeywords(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the campaign links that the visitors 
        /// clicked on in order to find the analytics site given,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the campaigns that the visitor used to get to the site</returns>
        [OperationContract(Action = "GetCampaignsByProvider", Name = "GetCampaignsByProvider")]
        AnalyticsReportData GetCampaigns(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the campaign links that the visitors 
        /// clicked on in order to find the analytics site given,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the campaigns that the visitor used to get to the site</returns>
        [OperationContract(Action = "GetCampaigns")]
        AnalyticsReportData GetCampaigns(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the ad versions that the visitors 
        /// clicked on and what ad version was used for that clicking which led to
        /// finding the analytics site given,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the ad versions that the visitor used to get to the site</returns>
        [OperationContract(Action = "GetAdVersionsByProvider", Name = "GetAdVersionsByProvider")]
        AnalyticsReportData GetAdVersions(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the ad versions that the visitors 
        /// clicked on and what ad version was used for that clicking which led to
        /// finding the analytics site given,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>list of the ad versions that the visitor used to get to the site</returns>
        [OperationContract(Action = "GetAdVersions")]
        AnalyticsReportData GetAdVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This is a rankable report method used to call any of the data that can be ranked. 
        /// </summary>
        /// <param name="reportName">This is the report name to call ex. Bounce Rate etc.</param>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set</returns>
        [OperationContract(Action = "GetReportRankedByProvider", Name = "GetReportRankedByProvider")]
        AnalyticsReportData GetReportRanked(string provider, ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This is a rankable report method used to call any of the data that can be ranked. 
        /// </summary>
        /// <param name="reportName">This is the report name to call ex. Bounce Rate etc.</param>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>result set</returns>
        [OperationContract(Action = "GetReportRanked")]
        AnalyticsReportData GetReportRanked(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the data related to the content 
        /// visisted and how those content nodes performed with their visitors,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of how the results performed within the date range specified</returns>
        [OperationContract(Action = "GetTopContentByProvider", Name = "GetTopContentByProvider")]
        AnalyticsReportData GetTopContent(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the data related to the content 
        /// visisted and how those content nodes performed with their visitors,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of how the results performed within the date range specified</returns>
        [OperationContract(Action = "GetTopContent")]
        AnalyticsReportData GetTopContent(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the data related to the individual content titles
        /// as they are visited and how those titles performed with their visitors,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of how the content titles performed within the date range specified</returns>
        [OperationContract(Action = "GetContentbyTitleByProvider", Name = "GetContentbyTitleByProvider")]
        AnalyticsReportData GetContentbyTitle(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the data related to the individual content titles
        /// as they are visited and how those titles performed with their visitors,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of how the content titles performed within the date range specified</returns>
        [OperationContract(Action = "GetContentbyTitle")]
        AnalyticsReportData GetContentbyTitle(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the data related to the top landing pages 
        /// of site that visitors visited and how those content nodes performed with their visitors,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of how the results performed within the date range specified</returns>
        [OperationContract(Action = "GetTopLandingPagesByProvider", Name = "GetTopLandingPagesByProvider")]
        AnalyticsReportData GetTopLandingPages(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the data related to the top landing pages 
        /// of site that visitors visited and how those content nodes performed with their visitors,
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of how the results performed within the date range specified</returns>
        [OperationContract(Action = "GetTopLandingPages")]
        AnalyticsReportData GetTopLandingPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the data related to the top exit pages 
        /// of site that visitors left the site at 
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of how the results performed within the date range specified</returns>
        [OperationContract(Action = "GetTopExitPagesByProvider", Name = "GetTopExitPagesByProvider")]
        AnalyticsReportData GetTopExitPages(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the data related to the top exit pages 
        /// of site that visitors left the site at 
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of how the results performed within the date range specified</returns>
        [OperationContract(Action = "GetTopExitPages")]
        AnalyticsReportData GetTopExitPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the page paths that visitors visited
        /// after visiting a particular URL
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of the next page paths that the visitors visited after that page.</returns>
        [OperationContract(Action = "GetNextPagePathsByProvider", Name = "GetNextPagePathsByProvider")]
        AnalyticsReportData GetNextPagePaths(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the page paths that visitors visited
        /// after visiting a particular URL
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of the next page paths that the visitors visited after that page.</returns>
        [OperationContract(Action = "GetNextPagePaths")]
        AnalyticsReportData GetNextPagePaths(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the content searched and how many times
        /// that content was searched so it can be ranked for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <returns>The results of the content searched and how many times it was searched</returns>
        [OperationContract(Action = "GetCmsSearchTerms")]
        AnalyticsReportData GetCmsSearchTerms(DateTime startDate, DateTime endDate);
        /// <summary>
        /// This interface method will get the detail report data for content
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of the content detail report</returns>
        [OperationContract(Action = "GetContentDetailByProvider", Name = "GetContentDetailByProvider")]
        AnalyticsReportData GetContentDetail(string provider, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);
        /// <summary>
        /// This interface method will get the detail report data for content
        /// for use by the report views
        /// </summary>
        /// <param name="startDate">date range start date for retrieving report data</param>
        /// <param name="endDate">date range end date for retrieving report data</param>
        /// <param name="criteria">criteria to use to associate to provider</param>
        /// <returns>The results of the content detail report</returns>
        [OperationContract(Action = "GetContentDetail")]
        AnalyticsReportData GetContentDetail(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria);

        /// <summary>
        /// This interface method will get a list of available provider names
        /// </summary>
        /// <returns>list of strings that reference provider names</returns>
        [OperationContract(Action = "GetProviderList")]
        List<string> GetProviderList();
        /// <summary>
        /// This interface method will get a list of all of available analytic site account names
        /// </summary>
        /// <param name="provider">
        /// name of the provider like GoogleAnalyticsV3Manager
        /// </param>
        /// <returns>list of strings that references the list of available accounts</returns>
        [OperationContract(Action = "GetProviderSiteList")]
        List<string> GetProviderSiteList(string provider);
        /// <summary>
        /// This interface method will get the provider type (default or local) the
        /// current instance is using
        /// </summary>
        /// <param name="providerName">The name of internal providerName</param>
        /// <returns>string reference to the type of provider being used</returns>
        [OperationContract(Action = "GetProviderType")]
        string GetProviderType(string providerName);

        /// <summary>
        /// This interface method will get the site URL associated with the provider
        /// </summary>
        /// <param name="provider">name of the provider like GoogleAnalyticsV3Manager</param>
        /// <returns></returns>
        [OperationContract(Action = "GetProviderSiteURL")]
        string GetProviderSiteURL(string provider);

        /// <summary>
        /// This interface method will get the path of the tracking code
        /// </summary>
        /// <returns></returns>
        [OperationContract(Action = "GetTrackingCodePath")]
        string GetTrackingCodePath();

        /// <summary>
        /// This interface method will get the user account associated with the provider
        /// </summary>
        /// <returns></returns>
        [OperationContract(Action = "GetUserAccount")]
        string GetUserAccount();

        /// <summary>
        /// This interface method will get the URI for use by the report views
        /// </summary>
        /// <param name="host">this is a string that specifies the host name where the Analytics Reports are contained</param>
        /// <returns>A list of the providers report views and Content keywords asssociated with the GUI</returns>
        [OperationContract(Action = "GetBeaconData")]
        List<BeaconData> GetBeaconData(string host);

        /// <summary>
        /// This interface method will get the URI for use by the report views
        /// </summary>
        /// <param name="host">this is a string that specifies the host name where the Analytics Reports are contained</param>
        /// <param name="providerType">The type of provider that will be used to get provider-specific report URL.</param>
        /// <returns>A list of the providers report views and Content keywords asssociated with the GUI</returns>
        [OperationContract(Action = "GetBeaconDataByProviderType", Name = "GetBeaconDataByProviderType")]
        List<BeaconData> GetBeaconData(string host, Type providerType);

        /// <summary>
        /// Determines if any Analytics Providers have been registered.
        /// </summary>
        /// <returns>True if one or more providers have been registered, false otherwise.</returns>
        [OperationContract(Action = "HasProviders")]
        bool HasProviders();
        /// <summary>
        /// Determines whether or not an analytics provider exist
        /// </summary>
        /// <param name="providerName"></param>
        /// <returns></returns>
        [OperationContract(Action = "HasProvider")]
        bool HasProvider(string providerName);
        /// <summary>
        /// Returns the names of the providers for the given site.
        /// </summary>
        /// <param name="siteUrl"></param>
        /// <returns></returns>
        [OperationContract(Action = "GetSiteProviders")]
        List<string> GetSiteProviders(string siteUrl);
        /// <summary>
        /// Does the current user have permissions to view analytic reports?
        /// </summary>
        /// <returns></returns>
        [OperationContract(Action = "IsAnalyticsViewer")]
        bool IsAnalyticsViewer();
        /// <summary>
        /// Returns the list of advanced segments for a given provider.
        /// </summary>
        /// <param name="provider">found from the Analytic_Profile column "strAnalyticWebsiteSite"</param>
        /// <returns>list of segments assigned to this provider as specificed by the Analytic Portal</returns>
        [OperationContract(Action = "GetSegments")]
        List<SegmentData> GetSegments(string provider);
        /// <summary>
        /// Returns true if the provider supports sortable name/value dictionary columns.
        /// </summary>
        /// <param name="providerName"></param>
        /// <returns></returns>
        [OperationContract(Action = "AllowSorting")]
        bool AllowSorting(string providerName);

        /// <summary>
        /// This interface method will get the list of metric name/display for use by the assosciated provider name
        /// </summary>
        /// <param name="providerName">name of internal provider</param>
        /// <returns>IMetrics interface containing a Dictionary with the metric names and displays</returns>
        [OperationContract(Action = "GetMetrics")]
        IMetrics GetMetrics(string providerName);

        /// <summary>
        /// This interface method will get the list of dimensions name/display
        /// </summary>
        /// <param name="providerName">internal provider name</param>
        /// <returns>IDimensions interface containing a Dictionary with the dimensions and displays</returns>
        [OperationContract(Action = "GetDimensions")]
        IDimensions GetDimensions(string providerName);
        /// <summary>
        /// This interface method will get the unique view state advanced/remember segment cookie name
        /// </summary>
        /// <param name="providerName">internal provider name</param>
        /// <returns>string containing just the cookie name for the advanced cookie</returns>
        [OperationContract(Action = "GetSegmentFilterCookieName")]
        string GetSegmentFilterCookieName(string providerName);
        /// <summary>
        /// Obtains the report definitions from the provider.
        /// </summary>
        /// <param name="providerName">provider name</param>
        /// <returns>report definitions</returns>
        [OperationContract(Action = "GetReportDefinitions")]
        List<Jallavik.Cms.Analytics.Provider.ReportDefinition> GetReportDefinitions(string providerName);

        #endregion Provider Specific Functions
    }
}
