using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;

namespace Jallavik.Cms.Analytics.Providers
{
    /// <summary>
    /// A WebTrends Data Provider for Analytics.
    /// </summary>
    public class WebTrendsProvider : AnalyticsDataProvider
    {

        private const string _USERATTRIBUTE = "Username";
        private const string _PWDATTRIBUTE = "Password";
        private const string _ENDPOINTATTRIBUTE = "Endpoint";
        private const string _PROFILEIDATTRIBUTE = "ProfileFileName";
        private const string _USERACCOUNTATTRIBUTE = "UserAccount";
        private const string _ANALYTICSTRACKINGCODEATTRIBUTE = "AnalyticsTrackingCodePath";
        private const string _SITEURLATTRIBUTE = "SiteURL";

        private bool _authValuesEncrypted = true;
        private string _username = string.Empty;
        private string _password = string.Empty;
        private string _profileid = string.Empty;
        private string _useraccount = string.Empty;
        private string _endpoint = string.Empty;
        private string _analyticstrackingcodepath = string.Empty;
        private string _siteurl = string.Empty;
        private Jallavik.Cms.Analytics.Providers.WebTrends.ReportRequestorV3 wtReport = null;
        private Jallavik.Cms.Analytics.Providers.WebTrends.FeedRequestor wtFeed = null;
        private const string _DIRECT = "Direct Traffic";
        private const string _ORGANIC = "organic";
        private const string _REFERRAL = "referral";
        /// <summary>
        /// This is static, so every WebTrendsProvider instance shares one cache interval, and the
        /// value from the most recent Initialize call applies to all of them.
        /// </summary>
        private static int _cacheinterval = 0;
        private static string _segmentFilterCookieName = "JallavikWebTrendsSegmentFilterIds";

        private Metric[] CommonSiteMetrics;
        private Metric[] CommonPageMetrics;
        private IDimensions _dimensions = new Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsDimensions();
        private IMetrics _metrics = new Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsMetrics();


        /// <summary>
        /// Class constructor
        /// </summary>
        public WebTrendsProvider()
        {
            CommonSiteMetrics = (new Metric[] { _metrics.visits, _metrics.pageviews, _metrics.timeOnSite });
            CommonPageMetrics = (new Metric[] { _metrics.visits, _metrics.pageviews, _metrics.timeOnPage });
        }

        /// <summary>
        /// Initializes the WebTrends provider With Data from Analytics.Config.
        /// </summary>
        /// <param name="name">The friendly name of the provider.</param>
        /// <param name="config">A collection of the name/value pairs representing the provider-specific attributes specified in the configuration for this provider.</param>
        public override void Initialize(string name, NameValueCollection config)
        {
            // Every later lookup indexes into config, so a null collection is rejected up front.
            if (config == null)
                throw new ArgumentNullException("config");

            // An empty or null name falls back to "WebTrends", so the base provider always gets a
            // name.
            if (string.IsNullOrEmpty(name))
                name = "WebTrends";

            // A blank description is replaced before base.Initialize runs, so the base provider
            // always receives a non-empty description.
            if (string.IsNullOrEmpty(config["description"]))
            {
                config.Remove("description");
                config.Add("description", "WebTrends Provider");
            }

            if (!(string.IsNullOrEmpty(config["AuthValuesEncrypted"])))
            {
                _authValuesEncrypted = EkFunctions.GetBoolFromYesNo(config["AuthValuesEncrypted"]);
            }

            // When AuthValuesEncrypted is absent or empty, the credentials go through both
            // ReadDbString and EncodeString; they are read with ReadDbString alone only when the
            // setting is given and GetBoolFromYesNo returns false.
            if (_authValuesEncrypted)
            {
                // An attribute that is missing or empty leaves the field as string.Empty, not
                // null.
                if (!(string.IsNullOrEmpty(config[_USERATTRIBUTE])))
                {
                    _username = EkFunctions.EncodeString(EkFunctions.ReadDbString(config[_USERATTRIBUTE]));
                }

                if (!(string.IsNullOrEmpty(config[_PWDATTRIBUTE])))
                {
                    _password = EkFunctions.EncodeString(EkFunctions.ReadDbString(config[_PWDATTRIBUTE]));
                }
            }
            else
            {
                if (!(string.IsNullOrEmpty(config[_USERATTRIBUTE])))
                {
                    _username = EkFunctions.ReadDbString(config[_USERATTRIBUTE]);
                }

                if (!(string.IsNullOrEmpty(config[_PWDATTRIBUTE])))
                {
                    _password = EkFunctions.ReadDbString(config[_PWDATTRIBUTE]);
                }
            }

            if (!(string.IsNullOrEmpty(config[_PROFILEIDATTRIBUTE])))
            {
                _profileid = config[_PROFILEIDATTRIBUTE].ToString();
            }

            if (!(string.IsNullOrEmpty(config[_USERACCOUNTATTRIBUTE])))
            {
                _useraccount = config[_USERACCOUNTATTRIBUTE].ToString();
            }

            if (!(string.IsNullOrEmpty(config[_ENDPOINTATTRIBUTE])))
            {
                _endpoint = config[_ENDPOINTATTRIBUTE].ToString();
            }

            if (!(string.IsNullOrEmpty(config[_ANALYTICSTRACKINGCODEATTRIBUTE])))
            {
                _analyticstrackingcodepath = config[_ANALYTICSTRACKINGCODEATTRIBUTE].ToString();
            }

            if (!(string.IsNullOrEmpty(config[_SITEURLATTRIBUTE])))
            {
                _siteurl = config[_SITEURLATTRIBUTE].ToString();
            }

            if (!(string.IsNullOrEmpty(config["CacheInterval"])))
            {
                int cache = 0;
                // A CacheInterval value that is not an integer is ignored, and the shared interval
                // keeps whatever value it already had (0 if none was ever set).
                if (int.TryParse(config["CacheInterval"], out cache))
                {
                    _cacheinterval = cache;
                }
            }

            // This call comes last so that the base provider sees the config after the description
            // default has been added.
            base.Initialize(name, config);
        }

        /// <summary>
        /// The requestor is built on first access from whatever the credential fields hold at that
        /// moment, and it is kept afterwards. Initialize must therefore run before the first report
        /// call, because later changes to the fields do not reach the cached requestor.
        /// </summary>
        public Jallavik.Cms.Analytics.Providers.WebTrends.ReportRequestorV3 WebTrendsReport
        {
            get
            {
                if (wtReport == null)
                {
                    // The argument order here is account, user, password, endpoint. FeedRequestor
                    // below takes the same values in a different order, so check both constructors
                    // before reordering anything.
                    wtReport = new Jallavik.Cms.Analytics.Providers.WebTrends.ReportRequestorV3(_useraccount, _username, _password, _endpoint);
                }
                return wtReport;
            }
        }


        /// <summary>
        /// This is cached lazily just like WebTrendsReport. It picks up the provider Name at
        /// creation time, so Name has to be set by Initialize before the first access.
        /// </summary>
        public Jallavik.Cms.Analytics.Providers.WebTrends.FeedRequestor WebTrendsFeed
        {
            get
            {
                if (wtFeed == null)
                {
                    // The argument order here is user, password, endpoint, account, which differs
                    // from the ReportRequestor order above.
                    wtFeed = new Jallavik.Cms.Analytics.Providers.WebTrends.FeedRequestor(_username, _password, _endpoint, _useraccount);
                    wtFeed.Name = this.Name;
                }
                return wtFeed;
            }
        }

        /// <summary>
        /// Return the tracking code path for the user to place on their site.
        /// </summary>
        /// <returns>tracking code path</returns>
        public override string GetTrackingCodePath()
        {
            return _analyticstrackingcodepath;
        }

        /// <summary>
        /// Return the user account.
        /// </summary>
        /// <returns>user account</returns>
        public override string GetUserAccount()
        {
            return _useraccount;
        }

        /// <summary>
        /// The site URL to compare if the site domain has changed. 
        /// </summary>
        /// <returns></returns>
        public override string GetURL()
        {
            return _siteurl;
        }

        /// <summary>
        /// Returns the WebTrends data object to render the JS Tracking code.
        /// </summary>
        /// <returns>A BeaconData object containing the proper WebTrends tracking code.</returns>
        public override BeaconData GetBeaconData()
        {
            return new BeaconData(this.GetType(), GetUserAccount(), GetTrackingCodePath());
        }

        /// <summary>
        /// Returns whether the "Sorting" functionality is supported.
        /// </summary>
        /// <returns>True if sorting is enabled for this provider; otherwise, false.</returns>
        public override bool AllowSorting()
        {
            return false;
        }

        /// <summary>
        /// Returns the metrics that this provider will supply.
        /// </summary>
        /// <returns>Metrics Object</returns>
        public override IMetrics GetMetrics()
        {
            return _metrics;
        }

        /// <summary>
        /// Returns the dimensions that this provider will supply.
        /// </summary>
        /// <returns>Dimensions Object</returns>
        public override IDimensions GetDimensions()
        {
            return _dimensions;
        }

        public override List<SegmentData> GetSegments()
        {
            return new List<SegmentData>();
        }

        /// <summary>
        /// Returns how long the cache will be valid for reports.
        /// </summary>
        /// <returns></returns>
        public int GetCacheInterval()
        {
            return _cacheinterval;
        }

        /// <summary>
        /// Returns The Segment Filter Cookie Name
        /// </summary>
        /// <returns></returns>
        public override string GetSegmentFilterCookieName()
        {
            return _segmentFilterCookieName;
        }

        /// <summary>
        /// This method returns a list of all the report criterias that are available in the webtrends instance. For out of the box webtrends install, this method will return all the standard
        /// ReportDefinitions. This will also return any custom report definitions.
        /// </summary>
        /// <returns></returns>
        public override List<Jallavik.Cms.Analytics.Provider.ReportDefinition> GetReportDefinitions()
        {
            // Each call sends a fresh feed request because the definitions are not cached here.
            // GetContentDetail calls this on every request.
            return WebTrendsFeed.RequestReportDefinition(_profileid);
        }

        #region spec registered

        /// <summary>
        /// The number of visits over a time period, broken down by geography. (Country)
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Each Get* report method adds to the caller's criteria in place. If the same criteria
            // object is passed in twice, the dimensions and filters build up from one call to the
            // next.
            criteria.Dimensions.Add(_dimensions.country);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// New vs Returning Visitors
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetNewVsReturningVisitors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.visitorType);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Languages
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetLanguages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.language);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// This pads the trend with zero-valued items for day offsets 0 through numberOfDays - 1
        /// from startDate. For example, start day 1 and end day 8 give numberOfDays = 7, so offsets
        /// 0 to 6 are checked. The padding is skipped entirely when the report already has at least
        /// that many items.
        /// </summary>
        private Jallavik.Cms.Analytics.Reporting.TrendReportData AddMissingDays(DateTime startDate, DateTime endDate, Jallavik.Cms.Analytics.Reporting.TrendReportData analyticsReport)
        {
            // TimeSpan.Days counts whole days only, so any time-of-day part of the range is
            // truncated. If endDate equals startDate, the result is 0 and nothing is added.
            int numberOfDays = endDate.Subtract(startDate).Days;
            if (numberOfDays > analyticsReport.Items.Count)
            {
                for (int i = 0; i < numberOfDays; i++)
                {
                    var total = analyticsReport.DayTotal(startDate.AddDays(i));
                    // A day is added only when DayTotal for that date is zero. The new items are
                    // appended at the end, not inserted in date order.
                    if (total == 0)
                    {
                        // The name is the default DateTime.ToString of the current culture, which
                        // matches the Name that GetTrendReportItem produces.
                        var reportItem = new Jallavik.Cms.Analytics.Reporting.ReportItem(startDate.AddDays(i).ToString(), 0, startDate.AddDays(i));
                        analyticsReport.Add(reportItem);
                    }
                }
            }
            return analyticsReport;
        }


        /// <summary>
        /// Visits Over Time
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of trend report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.TrendReportData GetVisitsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            Jallavik.Cms.Analytics.Reporting.TrendReportData analyticsReport = new Jallavik.Cms.Analytics.Reporting.TrendReportData();
            // The only dimension requested is the date dimension. Each entry is still dated
            // through ConvertWTDateTime, which reads the keyMetrics dimension of that entry.
            Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsReport wtreport = WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.date.ToString() }, new Metric[] { _metrics.visits }, startDate, endDate, criteria);


            // This total comes from the report aggregate, not from the daily values, so it can
            // differ from their sum.
            analyticsReport.Total = FindAggregateValue(wtreport, _metrics.visits);



            if (wtreport.Entries != null)
            {
                foreach (Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result in wtreport.Entries)
                {
                    double visits = Convert.ToDouble(result.Metrics.First(m => m.Key == _metrics.visits).Value);
                    Jallavik.Cms.Analytics.Reporting.ReportItem reportItem = GetTrendReportItem(result);
                    reportItem.Value = visits;
                    analyticsReport.Add(reportItem);
                }
            }
            return AddMissingDays(startDate, endDate, analyticsReport);
        }


        /// <summary>
        /// Absolute Unique Visitors
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of trend report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.TrendReportData GetAbsoluteUniqueVisitorsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // This uses the visitors metric. The totals and the daily points are both read from
            // it, so changing it here changes both.
            Metric baseMetric = _metrics.visitors;
            Jallavik.Cms.Analytics.Reporting.TrendReportData analyticsReport = new Jallavik.Cms.Analytics.Reporting.TrendReportData();
            Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsReport wtreport = WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.date.ToString() }, new Metric[] { baseMetric }, startDate, endDate, criteria);

            // The total is the aggregate for the period, which can be lower than the sum of the
            // daily visitor counts.
            analyticsReport.Total = FindAggregateValue(wtreport, baseMetric);



            if (wtreport.Entries != null)
            {
                foreach (Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result in wtreport.Entries)
                {
                    double uniqueVisitors = Convert.ToDouble(result.Metrics.First(m => m.Key == baseMetric).Value);
                    Jallavik.Cms.Analytics.Reporting.ReportItem reportItem = GetTrendReportItem(result);
                    reportItem.Value = uniqueVisitors;
                    analyticsReport.Add(reportItem);
                }
            }
            return AddMissingDays(startDate, endDate, analyticsReport);
        }


        /// <summary>
        /// Page Views
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of trend report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.TrendReportData GetPageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            //Filter to target just pageview data
            criteria.DimensionFilters.AddFilter(_dimensions.measures, DimensionFilterOperator.Is, "CAoNYspmFb5-1");

            Jallavik.Cms.Analytics.Reporting.TrendReportData analyticsReport = new Jallavik.Cms.Analytics.Reporting.TrendReportData();
            // This request uses the keyMetrics dimension rather than date, and the entry dates are
            // parsed from that dimension.
            Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsReport wtreport = WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.keyMetrics.ToString() }, new Metric[] { _metrics.pageviews }, startDate, endDate, criteria);

            analyticsReport.Total = FindAggregateValue(wtreport, _metrics.pageviews);

            if (wtreport.Entries != null)
            {
                foreach (Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result in wtreport.Entries)
                {
                    double pageviews = Convert.ToDouble(result.Metrics.First(m => m.Key == _metrics.pageviews).Value);
                    Jallavik.Cms.Analytics.Reporting.ReportItem reportItem = GetTrendReportItem(result);
                    reportItem.Value = pageviews;
                    analyticsReport.Add(reportItem);
                }
            }
            return AddMissingDays(startDate, endDate, analyticsReport);
        }


        /// <summary>
        /// Average Page Views
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of trend report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.TrendReportData GetAveragePageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            //// Apparently, Average Page Views in WebTrends is agreegated over average over every day.
            //// So you must get the pageviews and the visits, then calculate the average
            Jallavik.Cms.Analytics.Reporting.TrendReportData analyticsReport = new Jallavik.Cms.Analytics.Reporting.TrendReportData();
            // Page views and visits are requested together so that each day's ratio and the period
            // ratio come from the same entries.
            Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsReport wtreport = WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.date.ToString() }, new Metric[] { _metrics.pageviews, _metrics.visits }, startDate, endDate, criteria);

            int pageviewsAgg = 0;
            int visitsAgg = 0;

            if (wtreport.Entries != null)
            {
                foreach (Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result in wtreport.Entries)
                {
                    // Convert.ToInt32 throws when a value has a fractional part in text form or
                    // goes beyond the int range, so both counts must be whole numbers in the
                    // returned data.
                    int pageviews = Convert.ToInt32(result.Metrics.First(m => m.Key == _metrics.pageviews).Value);
                    int visits = Convert.ToInt32(result.Metrics.First(m => m.Key == _metrics.visits).Value);
                    // Each daily point is the ratio of that day's page views to that day's visits.
                    double average = Common.EkFunctions.GetRatio(pageviews, visits);
                    Jallavik.Cms.Analytics.Reporting.ReportItem reportItem = GetTrendReportItem(result);
                    reportItem.Value = average;
                    analyticsReport.Add(reportItem);

                    // These running sums are int. A range whose totals pass int.MaxValue would
                    // overflow, and the unchecked default would wrap them.
                    pageviewsAgg += pageviews;
                    visitsAgg += visits;
                }
            }

            // The period total is the ratio of the summed page views to the summed visits, not the
            // mean of the daily ratios. For example, days with 10/5 and 2/2 give a total of the
            // ratio of 12 to 7, while the mean of the daily ratios would be (2 + 1) / 2.
            analyticsReport.Total = EkFunctions.GetRatio(pageviewsAgg, visitsAgg);

            return AddMissingDays(startDate, endDate, analyticsReport);
        }



        /// <summary>
        /// Time On Site
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of trend report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.TrendReportData GetTimeOnSiteTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            Jallavik.Cms.Analytics.Reporting.TrendReportData analyticsReport = new Jallavik.Cms.Analytics.Reporting.TrendReportData();
            Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsReport wtreport = WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.date.ToString() }, new Metric[] { _metrics.timeOnSite, _metrics.visits }, startDate, endDate, criteria);

            // The total here is the plain sum of the daily time-on-site values. It is not averaged
            // and is not taken from the report aggregate.
            double totalTimeOnSite = 0;

            if (wtreport.Entries != null)
            {
                foreach (Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result in wtreport.Entries)
                {
                    double timeOnSite = Convert.ToDouble(result.Metrics.First(m => m.Key == _metrics.timeOnSite).Value);
                    // The daily value is used exactly as returned, with no division by visits.
                    double average = timeOnSite;
                    Jallavik.Cms.Analytics.Reporting.ReportItem reportItem = GetTrendReportItem(result);
                    reportItem.Value = average;
                    analyticsReport.Add(reportItem);
                    totalTimeOnSite += timeOnSite;
                }
            }

            analyticsReport.Total = totalTimeOnSite;

            return AddMissingDays(startDate, endDate, analyticsReport);
        }


        /// <summary>
        /// Bounce Rate
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of trend report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.TrendReportData GetBounceRateTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            Jallavik.Cms.Analytics.Reporting.TrendReportData analyticsReport = new Jallavik.Cms.Analytics.Reporting.TrendReportData();
            Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsReport wtreport = WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.date.ToString() }, new Metric[] { _metrics.bounces }, startDate, endDate, criteria);
            // The cast to int drops any fraction of the aggregate, so for example 12.9 becomes 12
            // before the percent is calculated.
            int aggregate = (int)FindAggregateValue(wtreport, _metrics.bounces);

            if (wtreport.Entries != null)
            {
                foreach (Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result in wtreport.Entries)
                {
                    int bounces = Convert.ToInt32(result.Metrics.First(m => m.Key == _metrics.bounces).Value);

                    Jallavik.Cms.Analytics.Reporting.ReportItem reportItem = GetTrendReportItem(result);
                    // Each daily bounce count is passed to GetPercent with 100, the same helper
                    // the period total below uses, so the daily points and the total share a scale.
                    reportItem.Value = Common.EkFunctions.GetPercent(bounces, 100);
                    analyticsReport.Add(reportItem);
                }
            }

            analyticsReport.Total = EkFunctions.GetPercent(aggregate, 100);
            return AddMissingDays(startDate, endDate, analyticsReport);
        }


        /// <summary>
        /// Generic report trending.
        /// </summary>
        /// <param name="reportName">ReportType of the generated report</param>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of trend report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.TrendReportData GetReportTrend(Jallavik.Cms.Analytics.Reporting.ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            Metric baseMetric;
            // DataTransfer is the only report type handled here. Any other type throws
            // NotSupportedException before a request is made and before the criteria is changed.
            if (reportName == Jallavik.Cms.Analytics.Reporting.ReportType.DataTransfer)
            {
                //Filter to target just Kbytes data
                criteria.DimensionFilters.AddFilter(_dimensions.measures, DimensionFilterOperator.Is, "AX5yV1PMFb5-2");
                baseMetric = _metrics.kBytes;
            }
            else
            {
                throw new NotSupportedException();
            }

            Jallavik.Cms.Analytics.Reporting.TrendReportData analyticsReport = new Jallavik.Cms.Analytics.Reporting.TrendReportData();
            Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsReport wtreport = WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.keyMetrics.ToString() }, new Metric[] { baseMetric }, startDate, endDate, criteria);

            analyticsReport.Total = FindAggregateValue(wtreport, baseMetric);

            if (wtreport.Entries != null)
            {
                foreach (Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result in wtreport.Entries)
                {
                    double resultMetric = Convert.ToDouble(result.Metrics.First(m => m.Key == baseMetric).Value);
                    Jallavik.Cms.Analytics.Reporting.ReportItem reportItem = GetTrendReportItem(result);
                    reportItem.Value = resultMetric;
                    analyticsReport.Add(reportItem);
                }
            }
            return AddMissingDays(startDate, endDate, analyticsReport);
        }


        /// <summary>
        /// Client Software
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetBrowsers(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.browser);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Operating Systems
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetOperatingSystems(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.operatingSystem);
            return GetSiteReport(startDate, endDate, criteria);
        }



        /// <summary>
        /// Screen Colors
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetScreenColors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.screenColors);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Screen Resolutions
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetScreenResolutions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.screenResolution);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Java Support
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetJavaSupport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.javaEnabled);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Network Locations.
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetNetworkLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.networkLocation);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Hostnames
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetHostnames(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.hostname);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Connection Speeds
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetConnectionSpeeds(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.connectionSpeed);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// User Defined ({0})
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetUserDefinedValue(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.userDefinedValue);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Direct Traffic
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetDirectTraffic(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // The source dimension is added and also filtered to "Direct Traffic", so only that
            // source's rows are requested.
            criteria.Dimensions.Add(_dimensions.source);
            criteria.DimensionFilters.AddFilter(_dimensions.source, DimensionFilterOperator.Is, _DIRECT);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Referring Sites
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetReferringSites(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.referralPath);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Search Engine Rankings
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetSearchEngines(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.searchUsed);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// All Traffic Sources
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetAllTrafficSources(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.medium);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Keywords (search terms)
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetKeywords(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.keyword);
            return GetSiteReport(startDate, endDate, criteria);
        }



        /// <summary>
        /// Campaigns (kw-Campaigns)
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetCampaigns(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.campaign);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Ad Versions
        /// </summary>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetAdVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.adContent);
            return GetSiteReport(startDate, endDate, criteria);
        }



        /// <summary>
        /// Generic report ranking.
        /// </summary>
        /// <param name="reportName">ReportType of the generated report</param>
        /// <param name="startDate">The first day to include.</param>
        /// <param name="endDate">The last day to include.</param>
        /// <param name="criteria">An AnalyticsCriteria object with all the filters to be used to refine the report.</param>
        /// <returns>A set of report data.</returns>
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetReportRanked(Jallavik.Cms.Analytics.Reporting.ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // reportName is not used. The report is defined entirely by criteria, including
            // criteria.ReportGUID.
            return GetSiteReport(startDate, endDate, criteria);
        }

        #endregion

        #region spec pages

        // The platform, Flash, landing, exit and next-page reports ask for the matching dimensions,
        // as the other reports of this provider do.
        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetPlatforms(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.browser);
            criteria.Dimensions.Add(_dimensions.operatingSystem);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetFlashVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.flashVersion);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetTopLandingPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.landingPagePath);
            return GetPageReport(startDate, endDate, criteria);
        }

        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetTopExitPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.exitPagePath);
            return GetPageReport(startDate, endDate, criteria);
        }

        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetNextPagePaths(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.nextPagePath);
            return GetPageReport(startDate, endDate, criteria);
        }

        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetTopContent(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.pagePath);
            return GetPageReport(startDate, endDate, criteria);
        }


        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetContentbyTitle(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.pageTitle);
            return GetPageReport(startDate, endDate, criteria);
        }


        public override Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetContentDetail(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // This is logged at Debug level, so the begin and end markers appear only when debug
            // logging is enabled.
            Log.WriteMessage(string.Format("*Begin WebTrendsProvider.GetContentDetail @WebTrends.cs."), Instrumentation.LogLevel.Debug);
            // report definition in wt is "Pages"

            criteria.ReportGUID = _dimensions.pages.Name;

            // The definitions are fetched on every call, so each content detail report costs an
            // extra feed request.
            List<Jallavik.Cms.Analytics.Provider.ReportDefinition> reportDefinitions = GetReportDefinitions();
            try
            {
                // List.Find returns null when no definition matches, and reading Id then throws.
                // The catch turns that into the fallback to the "pages" definition. The names are
                // lowercased before comparing, so case does not matter.
                criteria.ReportGUID = reportDefinitions.Find(r => r.Name.ToLower() == "seo url").Id;
            }
            catch
            {
                try
                {
                    // If "pages" is missing too, the exception is logged and rethrown as a plain
                    // Exception. The message is built by concatenating the text with no separator.
                    criteria.ReportGUID = reportDefinitions.Find(r => r.Name.ToLower() == "pages").Id;
                }
                catch (Exception ex)
                {
                    Log.WriteMessage(string.Format("*Error WebTrendsProvider.GetContentDetail @WebTrends.cs:{0}", ex.Message), Instrumentation.LogLevel.Debug);
                    throw new Exception("Not able to locate the Pages report GUID" + ex.Message);
                }
            }


            // The order matters: GetPageReport passes dimension names in list order, so pages
            // comes before date in the request.
            criteria.Dimensions.Add(_dimensions.pages);
            criteria.Dimensions.Add(_dimensions.date);
            Log.WriteMessage(string.Format("*End WebTrendsProvider.GetContentDetail @WebTrends.cs."), Instrumentation.LogLevel.Debug);
            return GetPageReport(startDate, endDate, criteria);
        }

        #endregion

        #region helper functions
        /// <summary>
        /// The request dimensions are taken from criteria.ReportGUID alone. If definedMetrics is
        /// null, the common site metrics (visits, page views, time on site) are used.
        /// </summary>
        private Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetSiteReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria, string format, Metric[] definedMetrics)
        {
            if ((definedMetrics == null))
            {
                definedMetrics = CommonSiteMetrics;
            }

            // criteria.ReportGUID is sent as the single dimension, so it must already hold a
            // report identifier before this call.
            Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsReport wtreport = WebTrendsReport.RequestReport(_profileid, new string[] { criteria.ReportGUID }, definedMetrics, startDate, endDate, criteria);
            Jallavik.Cms.Analytics.Reporting.AnalyticsReportData analyticsReport = CreateAnalyticsReportData(wtreport);
            analyticsReport.ReportDataSet = new Jallavik.Cms.Analytics.Provider.AnalyticsRawData();
            analyticsReport.ReportDataSet = wtreport.DataSet;

            // A report with null Entries gives an empty item list but keeps the totals from the
            // aggregates.
            if (wtreport.Entries != null)
            {
                foreach (Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result in wtreport.Entries)
                {
                    analyticsReport.Add(GetSiteReportItem(result, format));
                }
            }

            return analyticsReport;
        }


        private Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetSiteReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // An empty format means each item is named after its first dimension value only.
            return GetSiteReport(startDate, endDate, criteria, "", null);
        }


        /// <summary>
        /// This copies the known aggregate totals into report-level fields and ignores any other
        /// metric names. The visit and page view totals are cast to int, which truncates any
        /// fraction.
        /// </summary>
        private Jallavik.Cms.Analytics.Reporting.AnalyticsReportData CreateAnalyticsReportData(Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsReport report)
        {
            Jallavik.Cms.Analytics.Reporting.AnalyticsReportData analyticsReport = new Jallavik.Cms.Analytics.Reporting.AnalyticsReportData();

            if (report.Aggregates != null)
            {
                foreach (Jallavik.Cms.Analytics.Providers.WebTrends.Aggregate item in report.Aggregates)
                {
                    switch (item.MetricName)
                    {
                        case "Visits":
                            analyticsReport.TotalVisits = (int)item.MetricValue;
                            break;
                        case "PageViews":
                        // "PageViews" and "Views" both fill TotalPageViews. When both are present,
                        // the one that comes later in Aggregates wins.
                        case "Views":
                            analyticsReport.TotalPageViews = (int)item.MetricValue;
                            break;
                        case "VisitDurationMinutes":
                            analyticsReport.TotalTimeOnSite = item.MetricValue;
                            break;
                    }
                }
            }
            // TotalResults is copied even when Aggregates is null.
            analyticsReport.TotalResults = report.TotalResults;
            return analyticsReport;
        }


        private Jallavik.Cms.Analytics.Reporting.AnalyticsReportItem GetSiteReportItem(Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result, string format)
        {
            Jallavik.Cms.Analytics.Reporting.AnalyticsReportItem reportItem = GetBaseReportItem(result, format);

            return reportItem;
        }


        private Jallavik.Cms.Analytics.Reporting.AnalyticsReportItem GetSiteReportItem(Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result)
        {
            return GetSiteReportItem(result, "");
        }


        /// <summary>
        /// This turns each criteria dimension into its Name, keeping list order, and requests them
        /// with the common page metrics (visits, page views, time on page).
        /// </summary>
        private Jallavik.Cms.Analytics.Reporting.AnalyticsReportData GetPageReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            string[] dimensions = new string[criteria.Dimensions.Count];
            Jallavik.Cms.Interfaces.Analytics.Provider.Dimension[] dimensionsArray = criteria.Dimensions.ToArray<Jallavik.Cms.Interfaces.Analytics.Provider.Dimension>();
            for (int i = 0; i < dimensionsArray.Length; i++)
            {
                dimensions[i] = dimensionsArray[i].Name;
            }
            Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsReport wtreport = WebTrendsReport.RequestReport(_profileid, dimensions, CommonPageMetrics, startDate, endDate, criteria);

            Jallavik.Cms.Analytics.Reporting.AnalyticsReportData analyticsReport = CreateAnalyticsReportData(wtreport);

            if (wtreport.Entries != null)
            {
                foreach (Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result in wtreport.Entries)
                {
                    analyticsReport.Add(GetPageReportItem(result));
                }
            }

            return analyticsReport;
        }


        private Jallavik.Cms.Analytics.Reporting.AnalyticsReportItem GetPageReportItem(Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result)
        {

            Jallavik.Cms.Analytics.Reporting.AnalyticsReportItem reportItem = GetBaseReportItem(result, string.Empty);

            return reportItem;

        }


        /// <summary>
        /// This builds one report item from an entry. With no format, the name is the first
        /// dimension value. With a format, every dimension value is passed positionally, so "{0} /
        /// {1}" joins the first two. An entry with no dimensions gets an empty name.
        /// </summary>
        private Jallavik.Cms.Analytics.Reporting.AnalyticsReportItem GetBaseReportItem(Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result, string format)
        {


            string name = "";
            if (result.Dimensions.Count > 0)
            {
                if (string.IsNullOrEmpty(format))
                {
                    name = result.Dimensions[0].Value;
                }
                else
                {
                    string[] dimensions = new string[result.Dimensions.Count];
                    for (int i = 0; i < result.Dimensions.Count; i++)
                    {
                        dimensions[i] = result.Dimensions[i].Value;
                    }
                    // string.Format throws FormatException when the format refers to an index
                    // beyond the number of dimensions the entry has.
                    name = string.Format(format, dimensions);
                }
            }

            int pageviews = 0;
            int pagesInPath = 0;
            int crawlerImpressions = 0;
            int monthlyUniqueVisitors = 0;
            int pathAndQueryPageviews = 0;
            int pathPageviews = 0;
            int visits = 0;
            int clickThrough = 0;
            int revenue = 0;
            int visitors = 0;
            int monthlyVisitors = 0;
            double percentOfVisits = 0;
            double timeOnSite = 0;
            double timeOnPage = 0;
            int order = 0;
            int units = 0;
            int averageUnitPerCycle = 0;
            int averageRevenue = 0;
            int post = 0;
            int comments = 0;

            int productViews = 0;
            int cartAdd = 0;
            int cartRemove = 0;
            int emailCampaigns = 0;
            int checkoutsStarted = 0;
            int cartCompletions = 0;
            int percentOfPreviousStep = 0;
            int conversionRate = 0;
            int subscriptions = 0;
            int dailyBuyer = 0;
            int monthlyBuyer = 0;
            int clickthroughRate = 0;
            int onsiteAdClickthroughs = 0;
            int onsiteAdImpressions = 0;
            int events = 0;
            int articleRequest = 0;
            int feedRead = 0;
            double averagePageViews = 0;
            int kBytes = 0;
            int dailyVisitors = 0;

            int newVisitors = 0;




            // ElementAt inside a loop over Count() walks the sequence again on each step. For a
            // large metric set this is quadratic.
            for (int i = 0; i < result.Metrics.Count(); i++)
            {
                KeyValuePair<Metric, string> kvp = result.Metrics.ElementAt(i);
                // Each case re-reads the value by looking up the matching _metrics member. If that
                // member's text differs from the case label, First throws
                // InvalidOperationException.
                switch (kvp.Key)
                {
                    // PageViews, Views, Hits and VisitPageViews all write to pageviews, so the one
                    // that comes last in the entry's metric order is the value kept.
                    case "PageViews":
                        kvp = result.Metrics.First(m => m.Key == _metrics.pageviews);
                        // ReadIntegerValue is given 0 as its fallback argument.
                        pageviews = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "Kbytes":
                        kvp = result.Metrics.First(m => m.Key == _metrics.kBytes);
                        kBytes = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    // ActiveVisits and Visits share the visits variable, and the later one in
                    // metric order wins.
                    case "ActiveVisits":
                        kvp = result.Metrics.First(m => m.Key == _metrics.activeVisits);
                        visits = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "Visits":
                        kvp = result.Metrics.First(m => m.Key == _metrics.visits);
                        visits = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "Clickthroughs":
                        kvp = result.Metrics.First(m => m.Key == _metrics.clickThrough);
                        clickThrough = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "Revenue":
                        kvp = result.Metrics.First(m => m.Key == _metrics.revenue);
                        revenue = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "Visitors":
                        kvp = result.Metrics.First(m => m.Key == _metrics.visitors);
                        visitors = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "MonthlyVisitors":
                        kvp = result.Metrics.First(m => m.Key == _metrics.monthlyVisitors);
                        monthlyVisitors = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "Views":
                        kvp = result.Metrics.First(m => m.Key == _metrics.views);
                        pageviews = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    // "ofVisits" and "ofAllVisits" both set percentOfVisits, and they are the same
                    // kind of value, read as a double.
                    case "ofVisits":
                        kvp = result.Metrics.First(m => m.Key == _metrics.percentOfVisits);
                        percentOfVisits = EkFunctions.ReadDoubleValue(kvp.Value);
                        break;
                    case "Orders":
                        kvp = result.Metrics.First(m => m.Key == _metrics.orders);
                        order = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "Units":
                        kvp = result.Metrics.First(m => m.Key == _metrics.units);
                        units = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "AverageUnitsperOrder":
                        kvp = result.Metrics.First(m => m.Key == _metrics.averageUnitsPerOrder);
                        averageUnitPerCycle = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "ofAllVisits":
                        kvp = result.Metrics.First(m => m.Key == _metrics.percentOfTotalVisits);
                        percentOfVisits = EkFunctions.ReadDoubleValue(kvp.Value);
                        break;
                    // Several duration metrics write to timeOnSite, and the last one in metric
                    // order is kept. timeOnPage is never set from any metric, so it stays 0.
                    case "VisitDurationMinutes":
                        kvp = result.Metrics.First(m => m.Key == _metrics.timeOnSite);
                        timeOnSite = EkFunctions.ReadDoubleValue(kvp.Value);
                        break;
                    case "AverageVisitDurationMinutes":
                        kvp = result.Metrics.First(m => m.Key == _metrics.averageVisitDuration);
                        timeOnSite = EkFunctions.ReadDoubleValue(kvp.Value);
                        break;
                    case "AverageVisitPageViews":
                        kvp = result.Metrics.First(m => m.Key == _metrics.averageVisitPageViews);
                        averagePageViews = EkFunctions.ReadDoubleValue(kvp.Value);
                        break;
                    case "Hits":
                        kvp = result.Metrics.First(m => m.Key == _metrics.hits);
                        pageviews = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;

                    //Campaigns
                    case "DailyCampaignVisitors":
                        // The daily and monthly campaign visitor counts go into the same variables
                        // as DailyVisitors and MonthlyVisitors, so a later general metric
                        // overwrites them.
                        kvp = result.Metrics.First(m => m.Key == _metrics.dailyCampaignVisitors);
                        dailyVisitors = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "MonthlyCampaignVisitors":
                        kvp = result.Metrics.First(m => m.Key == _metrics.monthlyCampaignVisitors);
                        monthlyVisitors = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "NewCampaignVisitors":
                        kvp = result.Metrics.First(m => m.Key == _metrics.newCampaignVisitors);
                        newVisitors = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;








                    case "AverageRevenueperOrder":
                        kvp = result.Metrics.First(m => m.Key == _metrics.averageRevenuePerOrder);
                        averageRevenue = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "Posts":
                        kvp = result.Metrics.First(m => m.Key == _metrics.posts);
                        post = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "Comments":
                        kvp = result.Metrics.First(m => m.Key == _metrics.comments);
                        comments = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "VisitPageViews":
                        kvp = result.Metrics.First(m => m.Key == _metrics.visitPageViews);
                        pageviews = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "ViewTime":
                        kvp = result.Metrics.First(m => m.Key == _metrics.viewTime);
                        timeOnSite = EkFunctions.ReadDoubleValue(kvp.Value);
                        break;
                    case "ViewTimeAverage":
                        kvp = result.Metrics.First(m => m.Key == _metrics.viewTimeAverage);
                        timeOnSite = EkFunctions.ReadDoubleValue(kvp.Value);
                        break;
                    case "AverageTimeViewed":
                        kvp = result.Metrics.First(m => m.Key == _metrics.averageTimeViewed);
                        timeOnSite = EkFunctions.ReadDoubleValue(kvp.Value);
                        break;
                    case "DailyVisitors":
                        kvp = result.Metrics.First(m => m.Key == _metrics.dailyVisitors);
                        dailyVisitors = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "ProductViews":
                        kvp = result.Metrics.First(m => m.Key == _metrics.productViews);
                        productViews = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "CartAdd":
                        kvp = result.Metrics.First(m => m.Key == _metrics.cartAdd);
                        cartAdd = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "CartRemove":
                        kvp = result.Metrics.First(m => m.Key == _metrics.cartRemove);
                        cartRemove = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "EmailCampaigns":
                        kvp = result.Metrics.First(m => m.Key == _metrics.emailCampaigns);
                        emailCampaigns = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "CheckoutsStarted":
                        kvp = result.Metrics.First(m => m.Key == _metrics.checkoutsStarted);
                        checkoutsStarted = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "CartCompletions":
                        kvp = result.Metrics.First(m => m.Key == _metrics.cartCompletions);
                        cartCompletions = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "ofPreviousStep":
                        kvp = result.Metrics.First(m => m.Key == _metrics.percentOfPreviousVisits);
                        percentOfPreviousStep = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "ScenarioConversionRate":
                        kvp = result.Metrics.First(m => m.Key == _metrics.percentOfFirstVisits);
                        conversionRate = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "Subscriptions":
                        kvp = result.Metrics.First(m => m.Key == _metrics.subscriptions);
                        subscriptions = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "DailyBuyers":
                        kvp = result.Metrics.First(m => m.Key == _metrics.dailyBuyers);
                        dailyBuyer = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "MonthlyBuyers":
                        kvp = result.Metrics.First(m => m.Key == _metrics.monthlyBuyers);
                        monthlyBuyer = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    // ClipEvents and Events both fill events, and the later one wins.
                    case "ClipEvents":
                        kvp = result.Metrics.First(m => m.Key == _metrics.clipEvents);
                        events = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "ClickthroughRate":
                        kvp = result.Metrics.First(m => m.Key == _metrics.clickThru_Hits);
                        clickthroughRate = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "OnsiteAdClickthroughs":
                        kvp = result.Metrics.First(m => m.Key == _metrics.adClicks_Hits);
                        onsiteAdClickthroughs = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "OnsiteAdImpressions":
                        kvp = result.Metrics.First(m => m.Key == _metrics.adViews_Hits);
                        onsiteAdImpressions = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "Events":
                        kvp = result.Metrics.First(m => m.Key == _metrics.events);
                        events = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "ArticleRequests":
                        kvp = result.Metrics.First(m => m.Key == _metrics.articleRequests);
                        articleRequest = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                    case "FeedReads":
                        kvp = result.Metrics.First(m => m.Key == _metrics.feedReads);
                        feedRead = EkFunctions.ReadIntegerValue(kvp.Value, 0);
                        break;
                }
            }

            DateTime dt;
            Jallavik.Cms.Analytics.Reporting.AnalyticsReportItem reportItem;
            // Entries that carry keyMetrics are named by their parsed date in "MMMM dd yyyy" form,
            // using the full month name of the current culture. ConvertWTDateTime can throw here.
            if (result.Dimensions.Exists(d => d.Key == _dimensions.keyMetrics)) //report is daily of general content analysis. derive date from keyMetrics.
            {
                dt = ConvertWTDateTime(result);
                reportItem = new Jallavik.Cms.Analytics.Reporting.AnalyticsReportItem(dt.ToString("MMMM dd yyyy"), 0, pageviews, pathAndQueryPageviews, 0, 0, pagesInPath, pathPageviews, crawlerImpressions, monthlyUniqueVisitors, dt);
            }
            else if (result.Dimensions.Exists(d => d.Key == _dimensions.pages) && DateTime.TryParse(name, out dt))//report is pages report for a daily report. derive date from pages
            {
                string date = dt.ToString("MMMM dd yyyy");
                reportItem = new Jallavik.Cms.Analytics.Reporting.AnalyticsReportItem(name, 0, pageviews, pathAndQueryPageviews, 0, 0, pagesInPath, pathPageviews, crawlerImpressions, monthlyUniqueVisitors, dt);
            }
            else
            {
                // Items that match neither case are given no date.
                reportItem = new Jallavik.Cms.Analytics.Reporting.AnalyticsReportItem(name, 0, pageviews, pathAndQueryPageviews, 0, 0, pagesInPath, pathPageviews, crawlerImpressions, monthlyUniqueVisitors);
            }


            reportItem.Visits = visits;
            reportItem.Visitors = visitors;

            reportItem.DailyVisitors = dailyVisitors;
            reportItem.MonthlyVisitors = monthlyVisitors;
            reportItem.NewVisitors = newVisitors;

            reportItem.ClickThrough = clickThrough;
            reportItem.Revenue = revenue;
            reportItem.KBytes = kBytes;
            reportItem.TimeOnPage = timeOnPage;
            reportItem.PercentOfVisits = percentOfVisits;
            reportItem.Order = order;
            reportItem.Units = units;
            reportItem.AverageUnitPerCycle = averageUnitPerCycle;
            reportItem.TimeOnSite = timeOnSite;
            reportItem.AverageRevenue = averageRevenue;
            reportItem.Post = post;
            reportItem.Comments = comments;

            reportItem.ProductViews = productViews;
            reportItem.CartAdd = cartAdd;
            reportItem.CartRemove = cartRemove;
            reportItem.EmailCampaigns = emailCampaigns;
            reportItem.CheckoutsStarted = checkoutsStarted;
            reportItem.CartCompletions = cartCompletions;
            reportItem.PercentofPreviousStep = percentOfPreviousStep;
            reportItem.ConversionRate = conversionRate;
            reportItem.Subscriptions = subscriptions;
            reportItem.DailyBuyer = dailyBuyer;
            reportItem.MonthlyBuyer = monthlyBuyer;
            reportItem.ClickthroughRate = clickthroughRate;
            reportItem.OnsiteAdClickthroughs = onsiteAdClickthroughs;
            reportItem.OnsiteAdImpressions = onsiteAdImpressions;
            reportItem.Events = events;
            reportItem.ArticleRequest = articleRequest;
            reportItem.FeedRead = feedRead;
            reportItem.AveragePageViews = averagePageViews;

            return reportItem;
        }


        /// <summary>
        /// The first aggregate whose name matches the metric wins, and 0 is returned when none
        /// matches. Unlike CreateAnalyticsReportData, this expects Aggregates to be non-null.
        /// </summary>
        private double FindAggregateValue(Jallavik.Cms.Analytics.Providers.WebTrends.WebTrendsReport report, Metric metric)
        {
            foreach (Jallavik.Cms.Analytics.Providers.WebTrends.Aggregate item in report.Aggregates)
            {
                if (item.MetricName == metric)
                {
                    return item.MetricValue;
                }
            }
            return 0;
        }


        /// <summary>
        /// The name is the default culture ToString of the parsed date, so it includes a midnight
        /// time part.
        /// </summary>
        private Jallavik.Cms.Analytics.Reporting.ReportItem GetTrendReportItem(Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result)
        {


            Jallavik.Cms.Analytics.Reporting.ReportItem reportItem = new Jallavik.Cms.Analytics.Reporting.ReportItem();
            DateTime dt = ConvertWTDateTime(result);
            reportItem.Name = dt.ToString();
            reportItem.Date = dt;

            return reportItem;
        }

        /// <summary>
        /// The entry must have a keyMetrics dimension whose value is exactly eight digits in year,
        /// month, day order. Otherwise First throws InvalidOperationException or ParseExact throws
        /// FormatException. A null provider means the current culture is used.
        /// </summary>
        private DateTime ConvertWTDateTime(Jallavik.Cms.Analytics.Providers.WebTrends.GenericEntry result)
        {
            string keyMetrics = result.Dimensions.First(d => d.Key == _dimensions.keyMetrics).Value;

            string dateFormat1 = "yyyyMMdd";

            DateTime dt = DateTime.ParseExact(keyMetrics, dateFormat1, null);
            return dt;
        }
        #endregion
    }
}
