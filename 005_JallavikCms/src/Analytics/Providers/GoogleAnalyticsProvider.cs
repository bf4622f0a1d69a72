using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration.Provider;
using System.Linq;
using Jallavik.Cms.Analytics.Provider;
using Jallavik.Cms.Analytics.Providers.Google;
using Jallavik.Cms.Analytics.Reporting;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Analytics.Providers
{
    /// <summary>
    /// Jallavik Analytics Provider for Google Analyitics
    /// </summary>
    public class GoogleAnalyticsProvider : AnalyticsDataProvider
    {
        #region Attributes
        private const string _USERATTRIBUTE = "Username";
        private const string _PWDATTRIBUTE = "Password";
        private const string _ENDPOINTATTRIBUTE = "Endpoint";
        private const string _APIKEYATTRIBUTE = "ApiKey";
        private const string _VERSIONATTRIBUTE = "Version";
        private const string _PROFILEIDATTRIBUTE = "ProfileId";
        private const string _USERACCOUNTATTRIBUTE = "UserAccount";
        private const string _ANALYTICSTRACKINGCODEATTRIBUTE = "GoogleAnalyticsTrackingCodePath";
        private const string _SITEURLATTRIBUTE = "SiteURL";
        private const string _NOTSET = "(not set)";
        private const string _DIRECT = "(direct)";
        private const string _ORGANIC = "organic";
        private const string _REFERRAL = "referral";
        #endregion
        #region Members
        // encryption of values offers minimal security since the keys for decyption are local,
        // but we don't use readable values for the time being.
        private bool _authValuesEncrypted = true;
        private string _username = "";
        private string _password = "";
        private string _useraccount = "";
        private string _endpoint = "https://www.googleapis.com/analytics/v2.4/";
        private string _apikey = "";
        private decimal _version = 2.4M;
        private int _profileid = 0;
        private string _analyticstrackingcodepath = "";
        private string _siteurl = "";
        /// <summary>
        /// Static, so shared by all instances of this provider. It is set from config in
        /// Initialize.
        /// </summary>
        private static int _cacheinterval = 0;
        private static string _segmentFilterCookieName = "JallavikGoogleAnalyticsSegmentFilterIds";

        private IDimensions _dimensions = new GoogleDimensions();
        private IMetrics _metrics = new GoogleMetrics();
        private List<string> _disallowedSegmentDimensionsMetrics;
        #endregion
        
        #region Construction & Initialization

        // Metrics specific to GA and best-suited for use in a report of total site metrics for a specific time period.
        Metric[] CommonSiteMetrics;
        // Metrics specific to GA and best-suited for use in a report of total page metrics for a specific time period.
        Metric[] CommonPageMetrics;

        /// <summary>
        /// Constructor
        /// </summary>
        public GoogleAnalyticsProvider()
            : base()
        {
            // Every metric that GetBaseReportItem and GetSiteReportItem read with First must be in
            // this list. Removing one makes First throw on every row of a site report.
            CommonSiteMetrics = new Metric[] {               _metrics.visits,
                _metrics.pageviews,
                _metrics.uniquePageviews,
                _metrics.timeOnSite,
                _metrics.newVisits,
                _metrics.bounces,
                _metrics.exits,
                _metrics.entrances,                
                _metrics.timeOnPage };
            // This set has no visits or timeOnSite, so page reports must not go through
            // GetSiteReportItem. GetBaseReportItem also needs every metric here except timeOnPage,
            // which GetPageReportItem reads.
            CommonPageMetrics = new Metric[] { _metrics.pageviews,
                _metrics.uniquePageviews,
                _metrics.timeOnPage,
                _metrics.newVisits,
                _metrics.bounces,
                _metrics.exits,
                _metrics.entrances };

            // Names of dimensions and metrics that the analytics service rejects when a segment is
            // applied. Callers read this list through GetDisAllowSegmentDimensionsMetrics.
            _disallowedSegmentDimensionsMetrics = new List<string> { "date", "day", "latitude", "longitude", "month", "week", "year", "secondPagePath", "transactionId", "searchDestinationPage", "searchStartPage", "nextPagePath", "previousPagePath", "visitors", "adCost", "adClicks", "CPC", "CPM", "CTR", "impressions" };
        }

        /// <summary>
        /// Provider initialialization
        /// </summary>
        /// <param name="name">friendly name for the provider</param>
        /// <param name="config">
        /// dictionary of config settings. The exact attributes required are
        /// provider-dependent. The ones used by this provider are found in this class
        /// constants.
        /// </param>
        public override void Initialize(string name, NameValueCollection config)
        {
            if (config == null)
                throw new ArgumentNullException("config");

            // A missing name falls back to "Google".
            if (string.IsNullOrEmpty(name))
                name = "Google";

            // The base provider reads description from config, so an empty entry is replaced with
            // a default before the base initializer runs.
            if (string.IsNullOrEmpty(config["description"]))
            {
                config.Remove("description");
                config.Add("description", "GoogleAnalytics Provider");
            }
            // The setting defaults to true, so credentials are treated as encrypted unless the
            // config explicitly says otherwise.
            if (!string.IsNullOrEmpty(config["AuthValuesEncrypted"]))
                _authValuesEncrypted = EkFunctions.GetBoolFromYesNo(config["AuthValuesEncrypted"]);
            // With encryption on, the stored user name and password are read and then re-encoded
            // before use. With it off, they are read as plain values.
            if (_authValuesEncrypted)
            {
                if (!string.IsNullOrEmpty(config[_USERATTRIBUTE]))
                    _username = EkFunctions.EncodeString(false, EkFunctions.ReadDbString(config[_USERATTRIBUTE])); // recode this because credentials aren't stored encrypted, but not any more secure.
                if (!string.IsNullOrEmpty(config[_PWDATTRIBUTE]))
                    _password = EkFunctions.EncodeString(false, EkFunctions.ReadDbString(config[_PWDATTRIBUTE]));  // recode this because credentials aren't stored encrypted, but not any more secure.
            }
            else
            {
                if (!string.IsNullOrEmpty(config[_USERATTRIBUTE]))
                    _username = EkFunctions.ReadDbString(config[_USERATTRIBUTE]);
                if (!string.IsNullOrEmpty(config[_PWDATTRIBUTE]))
                    _password = EkFunctions.ReadDbString(config[_PWDATTRIBUTE]);
            }

            if (!string.IsNullOrEmpty(config[_PROFILEIDATTRIBUTE]))
                _profileid = EkFunctions.ReadIntegerValue(config[_PROFILEIDATTRIBUTE], 0);

			if (!string.IsNullOrEmpty(config[_USERACCOUNTATTRIBUTE]))
                _useraccount = config[_USERACCOUNTATTRIBUTE].ToString();

            if (!string.IsNullOrEmpty(config[_ENDPOINTATTRIBUTE]))
                _endpoint = config[_ENDPOINTATTRIBUTE].ToString();
            if (!string.IsNullOrEmpty(config[_APIKEYATTRIBUTE]))
                _apikey = config[_APIKEYATTRIBUTE].ToString();
            // Version is read after Endpoint so that a version of 3 or more can override the
            // endpoint set just above. Swapping these two blocks would let Endpoint win.
            if (!string.IsNullOrEmpty(config[_VERSIONATTRIBUTE]))
            {
                _version = EkFunctions.ReadDecimalValue(config[_VERSIONATTRIBUTE].ToString());
                // From version 3 on, the configured or default endpoint is replaced with the v3
                // data endpoint. Any Endpoint attribute is ignored once Version is 3 or higher.
                if (_version >= 3)
                    _endpoint = "https://www.googleapis.com/analytics/v3/data/";    // verson doesn't exist for v3, endpoint does.
            }

            if (!string.IsNullOrEmpty(config[_ANALYTICSTRACKINGCODEATTRIBUTE]))
                _analyticstrackingcodepath = config[_ANALYTICSTRACKINGCODEATTRIBUTE].ToString();

            if (!string.IsNullOrEmpty(config[_SITEURLATTRIBUTE]))
                _siteurl = config[_SITEURLATTRIBUTE].ToString();
            // A CacheInterval value that does not parse as an integer is ignored and the previous
            // value is kept. The field is static, so the last provider initialized sets it for
            // every instance.
            if (!string.IsNullOrEmpty(config["CacheInterval"]))
            {
                int cacheInterval = 0;
                if (int.TryParse(config["CacheInterval"], out cacheInterval))
                {
                    _cacheinterval = cacheInterval;
                }//end:if-- ParseSuccess.
            }//end: if-- CacheInterval?
            // Runs last so the base provider sees the description default added above.
            base.Initialize(name, config); // initialize fancy provider here with our known settings.
        }
        #endregion

        #region Data Providers

        /// <summary>
        /// Provides access into the Report Requestor Provider
        /// </summary>
        public  ReportRequestor GoogleReport
        {
            get
            {
                // Created lazily on first use from the credentials, endpoint, version and key held
                // at that moment. Changing those fields later does not rebuild an existing
                // requestor.
                if (googleReport == null)
                    googleReport = new ReportRequestor(_username, _password, _endpoint, 0, _version, _apikey);
                return googleReport;
            }
        }
        private ReportRequestor googleReport;

        /// <summary>
        /// Provides access into the FeedRequestor Provider
        /// </summary>
        public FeedRequestor GoogleFeed
        {
            get
            {
                // Created lazily like GoogleReport. It is also named after this provider, so
                // Initialize must run first for the name to be set.
                if (googleFeed == null)
                {
                    googleFeed = new FeedRequestor(_username, _password, _endpoint, 0, _version, _apikey);
                    googleFeed.Name = this.Name;
                }
                return googleFeed;
            }
        }
        private FeedRequestor googleFeed;
        #endregion


        #region Initialize data
        /// <summary>
        /// Gets the tracking code http path
        /// </summary>
        /// <returns>path to http tracking code</returns>
        public override string GetTrackingCodePath()
        {
            return _analyticstrackingcodepath;
        }

        /// <summary>
        /// Returns user account for the underlying provider.
        /// </summary>
        /// <returns></returns>
        public override string GetUserAccount()
        {
            return _useraccount;
        }

        /// <summary>
        /// Gets the URL for the website
        /// </summary>
        /// <returns></returns>
        public override string GetURL()
        {
            return _siteurl;
        }
        #endregion

        /// <summary>
        /// Gets the all data needed to create js google beacon.
        /// </summary>
        /// <returns>BeaconData</returns>
        public override BeaconData GetBeaconData()
        {
            // The beacon is built from this provider's type, its user account and its tracking
            // code path.
            return new BeaconData(this.GetType(), this.GetUserAccount(), this.GetTrackingCodePath());
        }
        #region Get Data
        /// <summary>
        /// Gets the segments.
        /// </summary>
        /// <returns>Any segments the user is authorized to see, or an empty collection.</returns>
        public override List<SegmentData> GetSegments()
        {
            FeedRequestor feedRequester = this.GoogleFeed;
            // Segments are requested for the configured profile on every call. Nothing is cached
            // here.
            return feedRequester.RequestSegments(this._profileid);
        }

        /// <summary>
        /// Returns true if the provider allows sorting by ascending or descending result ordering.
        /// </summary>
        /// <returns>TRUE if sorting is allowed; false otherwise</returns>
        public override bool AllowSorting()
        {
            // Always true for this provider.
            return true;
        }

        public override IMetrics GetMetrics()
        {
            return _metrics;
        }

        public override IDimensions GetDimensions()
        {
            return _dimensions;
        }

        public int GetCacheInterval()
        {
            return _cacheinterval;
        }

        /// <summary>
        /// The dimensions and metrics disallowed by Google when applying segmentation.
        /// </summary>
        public List<string> GetDisAllowSegmentDimensionsMetrics()
        {
            return _disallowedSegmentDimensionsMetrics;
        }
        #endregion

        /// <summary>
        /// Returns the segment filter cookie name.
        /// </summary>
        public override string GetSegmentFilterCookieName()
        {
            return _segmentFilterCookieName;
        }

        public override List<ReportDefinition> GetReportDefinitions()
        {
            var reportDefinitions = new List<ReportDefinition>();
            // Always returns an empty list; this provider defines no report definitions.
            return reportDefinitions;
        }

        /// <summary>
        /// Get country locations
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Each ranked report adds its dimension to the caller's criteria in place, without
            // duplicating it. The caller's criteria object is therefore changed after the call.
            if (!criteria.Dimensions.Contains(_dimensions.country))
                criteria.Dimensions.Add(_dimensions.country);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Gets the new visitors vs returning
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetNewVsReturningVisitors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.visitorType))
                criteria.Dimensions.Add(_dimensions.visitorType);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Gets the languages for the website
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetLanguages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.language))
                criteria.Dimensions.Add(_dimensions.language);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Gets the visits trend for the desired time period
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override TrendReportData GetVisitsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            TrendReportData trendReport = new TrendReportData();

            GoogleAnalyticsReport springReport = this.GoogleReport.RequestReport(_profileid, new Dimension[] { this._dimensions.date }, new Metric[] { this._metrics.visits }, startDate, endDate, criteria);

            // The total comes from the service aggregate for the range, not from summing the rows
            // returned.
            trendReport.Total = this.FindAggregateValue(springReport, this._metrics.visits);
            // Add segment to the trend report
            trendReport.Segment = this.GetReportSegment(criteria.SegmentFilter);

            foreach (var result in springReport.Entries)
            {
                // Metric values are matched by key, and First throws if visits is missing from a
                // row.
                double visits = Convert.ToDouble(result.Metrics.First(m => m.Key == this._metrics.visits).Value);
                ReportItem trendReportItem = this.GetTrendReportItem(result);
                trendReportItem.Value = visits;
                trendReport.Add(trendReportItem);
            }
            // Padding runs after the total is set, so zero days never change the total.
            return AddMissingDays(startDate, endDate, trendReport);
        }
        /// <summary>
        /// Adds a zero-valued item for each day in the range that has no data, so trend charts get
        /// a point per day. Items are appended after the service rows and are not re-sorted here.
        /// </summary>
        private TrendReportData AddMissingDays(DateTime startDate, DateTime endDate, TrendReportData analyticsReport)
        {
            // The day count comes from whole days between the two dates, so a start and end on the
            // same day give 0 and no days are padded. For example, the 1st to the 8th gives 7 and
            // checks the 1st through the 7th.
            int range = endDate.Subtract(startDate).Days;
            // Padding only runs when the service returned fewer rows than the day count. A full
            // result is returned unchanged.
            if (range > analyticsReport.Items.Count)
            {
                for (int i = 0; i < range; i++)
                {
                    // A day counts as missing when its total is 0, so a zero row is added only for
                    // days with no value. Days already present keep their values.
                    if (analyticsReport.DayTotal(startDate.AddDays(i)) == 0)
                    {
                        ReportItem rDay = new ReportItem
                                              {
                                                  Name = startDate.AddDays(i).ToString(),
                                                  Date = startDate.AddDays(i),
                                                  Value = 0
                                              };
                        analyticsReport.Add(rDay);
                    }
                }
            }
            return analyticsReport;
        }

        /// <summary>
        /// Gets the absoulte unique visitors trend
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override TrendReportData GetAbsoluteUniqueVisitorsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            Metric baseMetric = this._metrics.visitors;
            TrendReportData trendReport = new TrendReportData();

            GoogleAnalyticsReport googleAnalyticsReport = this.GoogleReport.RequestReport(_profileid, new Dimension[] { this._dimensions.date }, new Metric[] { baseMetric }, startDate, endDate, criteria);
            // The total is the service's aggregate for visitors over the whole range, which need
            // not equal the sum of the daily values.
            trendReport.Total = this.FindAggregateValue(googleAnalyticsReport, baseMetric);            
            // Add segment to the trend report
            trendReport.Segment = this.GetReportSegment(criteria.SegmentFilter);

            foreach (var result in googleAnalyticsReport.Entries)
            {
                double visitors = Convert.ToDouble(result.Metrics.First(m => m.Key == baseMetric).Value);
                ReportItem trendReportItem = this.GetTrendReportItem(result);
                trendReportItem.Value = visitors;
                trendReport.Add(trendReportItem);
            }
            return AddMissingDays(startDate, endDate, trendReport);
        }

        /// <summary>
        /// Gets the Page Views trend
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override TrendReportData GetPageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            Metric baseMetric = this._metrics.pageviews;
            TrendReportData trendReport = new TrendReportData();

            GoogleAnalyticsReport springReport = this.GoogleReport.RequestReport(_profileid, new Dimension[] { this._dimensions.date }, new Metric[] { baseMetric }, startDate, endDate, criteria);
            trendReport.Total = this.FindAggregateValue(springReport, baseMetric);
            // Add segment to the trend report
            trendReport.Segment = this.GetReportSegment(criteria.SegmentFilter);

            foreach (var result in springReport.Entries)
            {
                double pageviews = Convert.ToDouble(result.Metrics.First(m => m.Key == baseMetric).Value);
                ReportItem trendReportItem = this.GetTrendReportItem(result);
                trendReportItem.Value = pageviews;
                trendReport.Add(trendReportItem);
            }
            return AddMissingDays(startDate, endDate, trendReport);
        }

        /// <summary>
        /// Gets the average page views trend
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override TrendReportData GetAveragePageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // We need to divide pageviews by visits to get this metric.
            TrendReportData trendReport = new TrendReportData();
            GoogleAnalyticsReport springReport = this.GoogleReport.RequestReport(_profileid, new Dimension[] { this._dimensions.date }, new Metric[] { this._metrics.pageviews, this._metrics.visits }, startDate, endDate, criteria);
            // Running totals give a range average weighted by visits, not a mean of the daily
            // ratios. Days of 10/5 and 2/2 give 12/7, about 1.71, not 1.5.
            int totalPageViews = 0;
            int totalVisits = 0;
            foreach (var result in springReport.Entries)
            {
                int pageViews = Convert.ToInt32(result.Metrics.First(m => m.Key == this._metrics.pageviews).Value);
                int visits = Convert.ToInt32(result.Metrics.First(m => m.Key == this._metrics.visits).Value);
                // The per-day value is page views divided by visits. For example, 30 page views
                // over 12 visits gives 2.5. Division by zero visits is left to GetRatio.
                double value = EkFunctions.GetRatio(pageViews, visits);
                ReportItem trendReportItem = this.GetTrendReportItem(result);
                trendReportItem.Value = value;
                trendReport.Add(trendReportItem);
                totalPageViews += pageViews;
                totalVisits += visits;
            }

            trendReport.Total = EkFunctions.GetRatio(totalPageViews, totalVisits);
            // Add segment to the trend report
            trendReport.Segment = this.GetReportSegment(criteria.SegmentFilter);
            // Padding runs after the total is computed, so padded days do not dilute it.
            return AddMissingDays(startDate, endDate, trendReport); 
        }

        /// <summary>
        /// Gets the time on site trend
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override TrendReportData GetTimeOnSiteTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            TrendReportData trendReport = new TrendReportData();
            GoogleAnalyticsReport springReport = this.GoogleReport.RequestReport(_profileid, new Dimension[] { this._dimensions.date }, new Metric[] { this._metrics.timeOnSite, this._metrics.visits }, startDate, endDate, criteria);
                
            // The total is total time over total visits for the range, so busy days weigh more
            // than quiet ones.
            double totalTime = 0;
            int totalVisits = 0;                
            foreach (var result in springReport.Entries)
            {
                double time = Convert.ToDouble(result.Metrics.First(m => m.Key == this._metrics.timeOnSite).Value);
                int visits = Convert.ToInt32(result.Metrics.First(m => m.Key == this._metrics.visits).Value);
                // The per-day value is average time per visit. For example, 600 seconds over 4
                // visits gives 150.
                double value = EkFunctions.GetRatio(time, visits);
                ReportItem trendReportItem = this.GetTrendReportItem(result);
                trendReportItem.Value = value;
                trendReport.Add(trendReportItem);
                totalTime += time;
                totalVisits += visits;
            }
            trendReport.Total = EkFunctions.GetRatio(totalTime, totalVisits);
            // Add segment to the trend report
            trendReport.Segment = this.GetReportSegment(criteria.SegmentFilter);
            return AddMissingDays(startDate, endDate, trendReport); 
        }

        /// <summary>
        /// Gets the bounce rate trend
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override TrendReportData GetBounceRateTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            TrendReportData trendReport = new TrendReportData();

            GoogleAnalyticsReport googleAnalyticsReport = this.GoogleReport.RequestReport(_profileid, new Dimension[] { this._dimensions.date }, new Metric[] { this._metrics.bounces, this._metrics.entrances }, startDate, endDate, criteria);
            // Range totals come from the report aggregates, not from summing rows, and are
            // truncated to integers.
            int monthBounces = (int)FindAggregateValue(googleAnalyticsReport, this._metrics.bounces);
            int monthEntrances = (int)FindAggregateValue(googleAnalyticsReport, this._metrics.entrances);
   
            foreach (var result in googleAnalyticsReport.Entries)
            {
                int bounces = Convert.ToInt32(result.Metrics.First(m => m.Key == this._metrics.bounces).Value);
                int entrances = Convert.ToInt32(result.Metrics.First(m => m.Key == this._metrics.entrances).Value);
                // Each day's value is bounces over entrances from GetPercent, the same scale as
                // the range total below.
                double value = EkFunctions.GetPercent(bounces, entrances);
                ReportItem trendReportItem = this.GetTrendReportItem(result);
                trendReportItem.Value = value;
                trendReport.Add(trendReportItem);
            }
            trendReport.Total = EkFunctions.GetPercent(monthBounces, monthEntrances);
            // Add segment to the trend report
            trendReport.Segment = this.GetReportSegment(criteria.SegmentFilter);
            return AddMissingDays(startDate, endDate, trendReport);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="reportName"></param>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override TrendReportData GetReportTrend(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            switch (reportName)
            {
                case ReportType.VisitsTrend:
                    return GetVisitsTrend(startDate, endDate, criteria);
                case ReportType.AbsoluteUniqueVisitorsTrend:
                    return GetAbsoluteUniqueVisitorsTrend(startDate, endDate, criteria);
                case ReportType.PageViewsTrend:
                    return GetPageViewsTrend(startDate, endDate, criteria);
                case ReportType.AveragePageViewsTrend:
                    return GetAveragePageViewsTrend(startDate, endDate, criteria);
                case ReportType.TimeOnSiteTrend:
                    return GetTimeOnSiteTrend(startDate, endDate, criteria);
                case ReportType.BounceRateTrend:
                    return GetBounceRateTrend(startDate, endDate, criteria);
                case ReportType.TimeOnPageTrend:
                    // This report type is served by the page views trend.
                    return GetPageViewsTrend(startDate, endDate, criteria);
                default:
                    // Report types not listed throw rather than return an empty trend.
                    throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Get the available browser
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetBrowsers(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.browser))
                criteria.Dimensions.Add(_dimensions.browser);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get the available operating systems
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetOperatingSystems(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.operatingSystem))
                criteria.Dimensions.Add(_dimensions.operatingSystem);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get the available platforms (combined Browser and Operating System)
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetPlatforms(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.browser))
                criteria.Dimensions.Add(_dimensions.browser);
            if (!criteria.Dimensions.Contains(_dimensions.operatingSystem))
                criteria.Dimensions.Add(_dimensions.operatingSystem);

            // Browser and operating system are joined in criteria order into one row name, for
            // example "Chrome / Windows".
            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria, "{0} / {1}");
            return siteReport;
        }

        /// <summary>
        /// Get the screen colors
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetScreenColors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.screenColors))
                criteria.Dimensions.Add(_dimensions.screenColors);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get the screen resolutions
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetScreenResolutions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.screenResolution))
                criteria.Dimensions.Add(_dimensions.screenResolution);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get the flash versions
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetFlashVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.flashVersion))
                criteria.Dimensions.Add(_dimensions.flashVersion);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get the java support info for visitors of the website
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetJavaSupport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.javaEnabled))
                criteria.Dimensions.Add(_dimensions.javaEnabled);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get the network locations
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetNetworkLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.networkLocation))
                criteria.Dimensions.Add(_dimensions.networkLocation);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get the hostnames for the website
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetHostnames(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.hostname))
                criteria.Dimensions.Add(_dimensions.hostname);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get the connection speeds
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetConnectionSpeeds(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.connectionSpeed))
                criteria.Dimensions.Add(_dimensions.connectionSpeed);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get the user defined values
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetUserDefinedValue(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.userDefinedValue))
                criteria.Dimensions.Add(_dimensions.userDefinedValue);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get direct traffic to the website
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetDirectTraffic(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.source))
                criteria.Dimensions.Add(_dimensions.source);

            // The filter is added to the caller's criteria on each call. Reusing the same criteria
            // adds the filter again.
            criteria.DimensionFilters.AddFilter(_dimensions.source, DimensionFilterOperator.Exact, _DIRECT);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get the sites referring traffic to the website
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetReferringSites(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.source))
                criteria.Dimensions.Add(_dimensions.source);

            // Referrals are chosen by medium while rows are named by source, so medium is filtered
            // on but not added as a dimension.
            criteria.DimensionFilters.AddFilter(_dimensions.medium, DimensionFilterOperator.Exact, _REFERRAL);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get the search engines that have driven traffic to the website
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetSearchEngines(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.source))
                criteria.Dimensions.Add(_dimensions.source);

            // Search engines are the sources whose medium is exactly organic.
            criteria.DimensionFilters.AddFilter(_dimensions.medium, DimensionFilterOperator.Exact, _ORGANIC);
            
            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Get all of the sources driving traffic to the website
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetAllTrafficSources(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.source))
                criteria.Dimensions.Add(_dimensions.source);
            if (!criteria.Dimensions.Contains(_dimensions.medium))
                criteria.Dimensions.Add(_dimensions.medium);

            // Source and medium are joined in the order they sit in the criteria, for example
            // "google / organic". If either was already present, that existing order sets which
            // comes first.
            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria, "{0} / {1}"); 
            return siteReport;
        }

        /// <summary>
        /// Gets the keywords used in management
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetKeywords(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.keyword))
                criteria.Dimensions.Add(_dimensions.keyword);

            // Rows whose keyword contains the "(not set)" placeholder are dropped.
            criteria.DimensionFilters.AddFilter(_dimensions.keyword, DimensionFilterOperator.NotContaining, _NOTSET);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Gets the campaigns used in management
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetCampaigns(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.campaign))
                criteria.Dimensions.Add(_dimensions.campaign);

            // Rows whose campaign contains "(not set)" are dropped.
            criteria.DimensionFilters.AddFilter(_dimensions.campaign, DimensionFilterOperator.NotContaining, _NOTSET);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Gets the ad a/b test versions used in management
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetAdVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.adContent))
                criteria.Dimensions.Add(_dimensions.adContent);

            // Rows whose ad content contains "(not set)" are dropped.
            criteria.DimensionFilters.AddFilter(_dimensions.adContent, DimensionFilterOperator.NotContaining, _NOTSET);

            AnalyticsReportData siteReport = GetSiteReport(startDate, endDate, criteria);
            return siteReport;
        }

        /// <summary>
        /// Gets the top content for the website
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetTopContent(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.pagePath))
                criteria.Dimensions.Add(_dimensions.pagePath);

            AnalyticsReportData pageReport = GetPageReport(startDate, endDate, criteria);
            return pageReport;
        }

        /// <summary>
        /// Gets the content by title
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetContentbyTitle(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.pageTitle))
                criteria.Dimensions.Add(_dimensions.pageTitle);

            AnalyticsReportData pageReport = GetPageReport(startDate, endDate, criteria);
            return pageReport;
        }

        /// <summary>
        /// Gets the top landing pages
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetTopLandingPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.landingPagePath))
                criteria.Dimensions.Add(_dimensions.landingPagePath);

            // Only entrances and bounces are requested, so the row is built directly instead of
            // through GetBaseReportItem, which needs the full page metric set.
            GoogleAnalyticsReport googleAnalyticsReport = this.GoogleReport.RequestReport(_profileid, criteria.Dimensions.ToArray(), new Metric[] { this._metrics.entrances, this._metrics.bounces }, startDate, endDate, criteria);
            AnalyticsReportData analyticsReport = this.CreateAnalyticsReportData(googleAnalyticsReport, criteria.SegmentFilter);
            foreach (var result in googleAnalyticsReport.Entries)
            {
                // The row name is the first dimension in the criteria, which may not be the
                // landing page path if the caller already supplied other dimensions.
                string name = result.Dimensions[0].Value;

                int bounces = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.bounces).Value);
                int entrances = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.entrances).Value);
                double percentExits = 0;
                AnalyticsReportItem analyticsReportItem = null;
                if (result.Dimensions.Exists(d => d.Key == this._dimensions.date))
                {
                    DateTime date = DateTime.ParseExact(result.Dimensions.First(d => d.Key == this._dimensions.date).Value, "yyyyMMdd", null);
                    // Only bounces and entrances are filled in. The exit percentage and the other
                    // metrics stay 0.
                    analyticsReportItem = new AnalyticsReportItem(name, 0, 0, 0, 0, percentExits, bounces, 0, entrances, 0, date);
                }
                else
                {
                    analyticsReportItem = new AnalyticsReportItem(name, 0, 0, 0, 0, percentExits, bounces, 0, entrances, 0);
                }                
                analyticsReport.Add(analyticsReportItem);
            }
            return analyticsReport;
        }

        /// <summary>
        /// Get the top exit pages
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetTopExitPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.exitPagePath))
                criteria.Dimensions.Add(_dimensions.exitPagePath);

            // Only exits and page views are requested, so the item is built here. Other metrics
            // stay 0.
            GoogleAnalyticsReport googleAnalyticsReport = this.GoogleReport.RequestReport(_profileid, criteria.Dimensions.ToArray(), new Metric[] { this._metrics.exits, this._metrics.pageviews }, startDate, endDate, criteria);
            AnalyticsReportData analyticsReport = CreateAnalyticsReportData(googleAnalyticsReport, criteria.SegmentFilter);
            foreach (var result in googleAnalyticsReport.Entries)
            {
                string name = result.Dimensions[0].Value;
                
                int pageviews = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.pageviews).Value);
                int exits = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.exits).Value);
                double percentExits = 0;
                AnalyticsReportItem analyticsReportItem = null;
                if (result.Dimensions.Exists(d => d.Key == this._dimensions.date))
                {
                    DateTime date = DateTime.ParseExact(result.Dimensions.First(d => d.Key == this._dimensions.date).Value, "yyyyMMdd", null);
                    analyticsReportItem = new AnalyticsReportItem(name, 0, pageviews, 0, 0, percentExits, 0, exits, 0, 0, date);
                }
                else
                {
                    analyticsReportItem = new AnalyticsReportItem(name, 0, pageviews, 0, 0, percentExits, 0, exits, 0, 0);
                }                
                analyticsReport.Add(analyticsReportItem);
            }
            return analyticsReport;
        }

        /// <summary>
        /// Get the following pages requested after the exit page
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetNextPagePaths(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            if (!criteria.Dimensions.Contains(_dimensions.nextPagePath))
                criteria.Dimensions.Add(_dimensions.nextPagePath);

            // Only page views are requested. All other item metrics are 0.
            GoogleAnalyticsReport googleAnalyticsReport = this.GoogleReport.RequestReport(_profileid, criteria.Dimensions.ToArray(), new Metric[] { this._metrics.pageviews }, startDate, endDate, criteria);
            AnalyticsReportData analyticsReport = CreateAnalyticsReportData(googleAnalyticsReport, criteria.SegmentFilter);
            foreach (var result in googleAnalyticsReport.Entries)
            {
                string name = result.Dimensions[0].Value;
                
                int pageviews = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.pageviews).Value);
                double percentExits = 0;
                AnalyticsReportItem analyticsReportItem = null;
                if (result.Dimensions.Exists(d => d.Key == this._dimensions.date))
                {
                    DateTime date = DateTime.ParseExact(result.Dimensions.First(d => d.Key == this._dimensions.date).Value, "yyyyMMdd", null);
                    analyticsReportItem = new AnalyticsReportItem(name, 0, pageviews, 0, 0, percentExits, 0, 0, 0, 0, date);
                }
                else
                {
                    analyticsReportItem = new AnalyticsReportItem(name, 0, pageviews, 0, 0, percentExits, 0, 0, 0, 0);
                }
                analyticsReport.Add(analyticsReportItem);
            }
            return analyticsReport;
        }       

        /// <summary>
        /// Returns ranked data based on a report type including location, new vs returning, top content, etc.
        /// </summary>
        /// <param name="reportName">a report type</param>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetReportRanked(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            switch (reportName)
            {
                case ReportType.Locations:
                    return GetLocations(startDate, endDate, criteria);
                case ReportType.NewVsReturningVisitors:
                    return GetNewVsReturningVisitors(startDate, endDate, criteria);
                case ReportType.Languages:
                    return GetLanguages(startDate, endDate, criteria);
                case ReportType.Browsers:
                    return GetBrowsers(startDate, endDate, criteria);
                case ReportType.OperatingSystems:
                    return GetOperatingSystems(startDate, endDate, criteria);
                case ReportType.Platforms:
                    return GetPlatforms(startDate, endDate, criteria);
                case ReportType.ScreenColors:
                    return GetScreenColors(startDate, endDate, criteria);
                case ReportType.ScreenResolutions:
                    return GetScreenResolutions(startDate, endDate, criteria);
                case ReportType.FlashVersions:
                    return GetFlashVersions(startDate, endDate, criteria);
                case ReportType.JavaSupport:
                    return GetJavaSupport(startDate, endDate, criteria);
                case ReportType.NetworkLocations:
                    return GetNetworkLocations(startDate, endDate, criteria);
                case ReportType.HostNames:
                    return GetHostnames(startDate, endDate, criteria);
                case ReportType.ConnectionSpeeds:
                    return GetConnectionSpeeds(startDate, endDate, criteria);
                case ReportType.UserDefinedValue:
                    return GetUserDefinedValue(startDate, endDate, criteria);
                case ReportType.DirectTraffic:
                    return GetDirectTraffic(startDate, endDate, criteria);
                case ReportType.ReferringSites:
                    return GetReferringSites(startDate, endDate, criteria);
                case ReportType.SearchEngines:
                    return GetSearchEngines(startDate, endDate, criteria);
                case ReportType.AllTrafficSources:
                    return GetAllTrafficSources(startDate, endDate, criteria);
                case ReportType.Keywords:
                    return GetKeywords(startDate, endDate, criteria);
                case ReportType.Campaigns:
                    return GetCampaigns(startDate, endDate, criteria);
                case ReportType.AdVersions:
                    return GetAdVersions(startDate, endDate, criteria);
                case ReportType.TopContent:
                    return GetTopContent(startDate, endDate, criteria);
                case ReportType.ContentByTitle:
                    return GetContentbyTitle(startDate, endDate, criteria);
                case ReportType.TopLandingPages:
                    return GetTopLandingPages(startDate, endDate, criteria);
                case ReportType.TopExitPages:
                    return GetTopExitPages(startDate, endDate, criteria);
                default:
                    // Report types not listed, such as next page paths or content detail, throw
                    // here. Those have their own methods.
                    throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Gets the content details for a given file
        /// </summary>
        /// <param name="startDate">Start date of the range to request data for</param>
        /// <param name="endDate">End date of the range to request data for</param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetContentDetail(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Path and date are both added, so each row is one page on one day. Rows are named by
            // the first dimension in the criteria.
            if (!criteria.Dimensions.Contains(_dimensions.pagePath))
                criteria.Dimensions.Add(_dimensions.pagePath);

            // Adding date makes GetBaseReportItem set a date on each item.
            if (!criteria.Dimensions.Contains(_dimensions.date))
                criteria.Dimensions.Add(_dimensions.date);

            AnalyticsReportData contentDetailReport = GetPageReport(startDate, endDate, criteria);
            return contentDetailReport;
        }

        #region Helper functions
        /// <summary>
        /// Helper method that parses the segment filters id into a reportable format.
        /// </summary>
        /// <param name="segmentFilter"></param>
        /// <returns></returns>
        private SegmentData GetReportSegment(SegmentFilter segmentFilter)
        {
            SegmentData reportSegment = new SegmentData();
            
            // A null filter gives an empty SegmentData rather than null, so every report always
            // carries a segment object.
            if (segmentFilter != null)
            {
                switch (segmentFilter.Field)
                {
                    case SegmentProperty.Dynamic:
                        // Dynamic segments call the service for the segment list on each report.
                        // The first segment whose Id equals the filter value is used; with no
                        // match, the empty segment is kept.
                        List<SegmentData> segments = this.GetSegments();
                        foreach (SegmentData segment in segments)
                        {
                            if (segment.Id == segmentFilter.Value)
                            {
                                reportSegment = segment;
                                break;
                            }
                        }
                        break;
                    case SegmentProperty.Campaign:
                        // Custom segments are labelled with their kind and the filter value, for
                        // example "Campaign 42" for value 42.
                        reportSegment = new SegmentData(segmentFilter.Value, String.Concat("Campaign ", segmentFilter.Value), SegmentType.Custom);
                        break;
                    case SegmentProperty.Member:
                        reportSegment = new SegmentData(segmentFilter.Value, String.Concat("Member ", segmentFilter.Value), SegmentType.Custom);
                        break;
                    case SegmentProperty.Subscriber:
                        reportSegment = new SegmentData(segmentFilter.Value, String.Concat("Subscriber ", segmentFilter.Value), SegmentType.Custom);
                        break;
                    case SegmentProperty.User:
                        reportSegment = new SegmentData(segmentFilter.Value, String.Concat("User ", segmentFilter.Value), SegmentType.Custom);
                        break;
                    case SegmentProperty.Visitor:
                        reportSegment = new SegmentData(segmentFilter.Value, String.Concat("Visitor ", segmentFilter.Value), SegmentType.Custom);
                        break;
                    default:
                        break;
                }
                
            }
            return reportSegment;
        }

        /// <summary>
        /// Shortcut for retrieving aggregated data such as visits, page views, time on site, etc. for the site with a custom
        /// format string for use on the dimension.
        /// </summary>
        /// <param name="startDate">Start date</param>
        /// <param name="endDate">End date</param>
        /// <param name="criteria">Analytics criteria settings such as dimensions, sorting, filtering, etc.</param>
        /// <param name="format">A format string used to aggregate mulitple dimensions into a single key in a string.Format technique.</param>
        /// <returns></returns>
        private AnalyticsReportData GetSiteReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria, string format)
        {
            // Site reports always request the full common site metric set, whatever metrics the
            // criteria may hold.
            GoogleAnalyticsReport googleAnalyticsReport = this.GoogleReport.RequestReport(_profileid, criteria.Dimensions.ToArray(), this.CommonSiteMetrics, startDate, endDate, criteria);
            AnalyticsReportData analyticsReport = CreateAnalyticsReportData(googleAnalyticsReport, criteria.SegmentFilter);
            foreach (var result in googleAnalyticsReport.Entries)
            {
                analyticsReport.Add(GetSiteReportItem(result, format));
            }
            return analyticsReport;
        }

        /// <summary>
        /// Shortcut for retrieving aggregated data such as visits, page views, time on site, etc. for the site.
        /// </summary>
        /// <param name="startDate">Start date</param>
        /// <param name="endDate">End date</param>
        /// <param name="criteria">Analytics criteria settings such as dimensions, sorting, filtering, etc.</param>
        /// <returns></returns>
        private AnalyticsReportData GetSiteReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // An empty format makes rows use only their first dimension for the name.
            return GetSiteReport(startDate, endDate, criteria, "");
        }

        /// <summary>
        /// Separates out information for meta data and total metrics from report rows and parses them into an
        /// AnalyticsReportData object.
        /// </summary>
        /// <param name="report">A successfully processed google analytics report</param>
        /// <param name="segmentFilter">The segment that was applied to this report.</param>
        /// <returns>An analytics report</returns>
        private AnalyticsReportData CreateAnalyticsReportData(GoogleAnalyticsReport report, SegmentFilter segmentFilter)
        {
            AnalyticsReportData analyticsReport = new AnalyticsReportData();            
            analyticsReport.Segment = this.GetReportSegment(segmentFilter);

            foreach (Aggregate agg in report.Aggregates)
            {
                // Aggregates are matched by literal metric names. Names not listed, such as
                // visitors, are ignored, and the matching totals stay at their defaults.
                switch (agg.MetricName)
                {
                    case "visits":
                        // Integer totals are truncated from the double aggregate value. Time
                        // totals keep the double.
                        analyticsReport.TotalVisits = (int)agg.MetricValue;
                        break;
                    case "pageviews":
                        analyticsReport.TotalPageViews = (int)agg.MetricValue;
                        break;
                    case "uniquePageviews":
                        analyticsReport.TotalUniqueViews = (int)agg.MetricValue;
                        break;
                    case "timeOnSite":
                        analyticsReport.TotalTimeOnSite = agg.MetricValue;
                        break;
                    case "timeOnPage":
                        analyticsReport.TotalTimeOnPage = agg.MetricValue;
                        break;
                    case "bounces":
                        analyticsReport.TotalBounces = (int)agg.MetricValue;
                        break;
                    case "exits":
                        analyticsReport.TotalExits = (int)agg.MetricValue;
                        break;
                    case "entrances":
                        analyticsReport.TotalEntrances = (int)agg.MetricValue;
                        break;
                    case "newVisits":
                        analyticsReport.TotalNewVisits = (int)agg.MetricValue;
                        break;
                }
            }
            // TotalResults is copied from the service report, which can exceed the number of rows
            // actually returned.
            analyticsReport.TotalResults = report.TotalResults;
            return analyticsReport;
        }

        /// <summary>
        /// Gets an analytics report item associated with a row of data in the result of a GoogleAnalyticsReport.
        /// </summary>
        /// <param name="result">A generic entry from a GoogleAnalyticsReport</param>
        /// <param name="format">Formats each result in FIRST/SECOND where the query string calls for multiple dimensions.</param>
        /// <returns>An Analytics Report Item of descriptions, times, visits and other metrics.</returns>
        private AnalyticsReportItem GetSiteReportItem(GenericEntry result, string format)
        {
            AnalyticsReportItem analyticsReportItem = GetBaseReportItem(result, format);
            // Site rows also need timeOnSite and visits. Both are in CommonSiteMetrics, and First
            // throws if either is missing.
            analyticsReportItem.TimeOnSite = EkFunctions.ReadDoubleValue(result.Metrics.First(m => m.Key == this._metrics.timeOnSite).Value);
            analyticsReportItem.Visits = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.visits).Value);

            return analyticsReportItem;
        }

        /// <summary>
        /// Gets an analytics report item associated with a row of data in the result of a GoogleAnalyticsReport.
        /// </summary>
        /// <param name="result">A generic entry from a GoogleAnalyticsReport</param>
        /// <returns>An Analytics Report Item of descriptions, times, visits and other metrics.</returns>
        private AnalyticsReportItem GetSiteReportItem(GenericEntry result)
        {
            return GetSiteReportItem(result, "");
        }

        /// <summary>
        /// Shortcut for retrieving aggregated data such as page views, time on page, etc. for the pages of the site.
        /// </summary>
        /// <param name="startDate">Start date</param>
        /// <param name="endDate">End date</param>
        /// <param name="criteria">Analytics criteria settings such as dimensions, sorting, filtering, etc.</param>
        /// <returns></returns>
        private AnalyticsReportData GetPageReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Page reports always request the common page metric set, which has no visits or time
            // on site.
            GoogleAnalyticsReport googleAnalyticsReport = this.GoogleReport.RequestReport(_profileid, criteria.Dimensions.ToArray(), this.CommonPageMetrics, startDate, endDate, criteria);
            AnalyticsReportData analyticsReport = CreateAnalyticsReportData(googleAnalyticsReport, criteria.SegmentFilter);
            foreach (var result in googleAnalyticsReport.Entries)
            {
                analyticsReport.Add(GetPageReportItem(result));
            }
            return analyticsReport;
        }

        /// <summary>
        /// Gets an analytics report item associated with a row of data in the result of a GoogleAnalyticsReport.
        /// </summary>
        /// <param name="result">A generic entry from a GoogleAnalyticsReport</param>
        /// <returns>An Analytics Report Item of descriptions, times, visits and other metrics.</returns>
        private AnalyticsReportItem GetPageReportItem(GenericEntry result)
        {
            AnalyticsReportItem analyticsReportItem = GetBaseReportItem(result, string.Empty);
            // timeOnPage must be in the requested metrics; First throws otherwise.
            analyticsReportItem.TimeOnPage = EkFunctions.ReadDoubleValue(result.Metrics.First(m => m.Key == this._metrics.timeOnPage).Value);

            return analyticsReportItem;
        }

        /// <summary>
        /// Gets an Analytics Report Item associated with a single row of a google analytics report and formats the
        /// data appropriately for delivery to the UI.
        /// </summary>
        /// <param name="result">A generic entry from a GoogleAnalyticsReport</param>
        /// <param name="format">Formats each result in FIRST/SECOND where the query string calls for multiple dimensions.</param>
        /// <returns>An Analytics Report Item of descriptions and metrics.</returns>
        private AnalyticsReportItem GetBaseReportItem(GenericEntry result, string format)
        {
            string name = "";
            if (result.Dimensions.Count > 0)
            {
                // With no format, only the first dimension names the row, and any other
                // dimensions, such as date, do not show in the name.
                if (string.IsNullOrEmpty(format))
                {
                    name = result.Dimensions[0].Value;
                }
                else
                {
                    string[] strings = new string[result.Dimensions.Count];
                    for (int i=0; i < result.Dimensions.Count; i++)
                    {
                        strings[i] = result.Dimensions[i].Value;
                    }
                    // The format's placeholders are filled in dimension order. With "{0} / {1}"
                    // and browser then operating system, a row "Firefox", "Windows" becomes
                    // "Firefox / Windows". If criteria holds more dimensions, the extra values are
                    // dropped.
                    name = string.Format(format, strings);
                }
            }

            // Each metric is looked up by key with First, which throws if the request did not
            // include that metric.
            int pageviews = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.pageviews).Value);
            int uniquePageviews = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.uniquePageviews).Value);
            int bounces = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.bounces).Value);
            int exits = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.exits).Value);
            int entrances = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.entrances).Value);
            int newVisits = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == this._metrics.newVisits).Value);

            // A date dimension, when requested, gives the item a date parsed from the service's
            // yyyyMMdd text. For example, "20240105" becomes 5 January 2024.
            if (result.Dimensions.Exists(d => d.Key == this._dimensions.date))
            {
                DateTime date = DateTime.ParseExact(result.Dimensions.First(d => d.Key == this._dimensions.date).Value, "yyyyMMdd", null);
                return new AnalyticsReportItem(name, 0, pageviews, uniquePageviews, 0, 0, bounces, exits, entrances, newVisits, date);
            }
            else
            {
                return new AnalyticsReportItem(name, 0, pageviews, uniquePageviews, 0, 0, bounces, exits, entrances, newVisits);
            }
        }

        /// <summary>
        /// Gets the value of an aggregate by name from a google analytics report. Uses metric constants from the 
        /// IMetrics interface.
        /// </summary>
        /// <param name="report">A valid google analytics report result.</param>
        /// <param name="metric">A metric constant string from the IMetrics interface</param>
        /// <returns>The value of the aggregated data retrieved from the Google Analytic report or 0.0 if the metric is
        /// not included in the Aggregates collection of that report.</returns>
        private double FindAggregateValue(GoogleAnalyticsReport report, Metric metric)
        {
            // The first aggregate whose name matches the metric is returned. A metric that was not
            // requested gives 0.0 rather than an error.
            foreach (Aggregate agg in report.Aggregates)
            {
                if (agg.MetricName == metric)
                {
                    return agg.MetricValue;
                }
            }
            return 0.0;
        }

        /// <summary>
        /// A helper method used to return a trend report item based on a generic result from a google analytics
        /// report.
        /// </summary>
        /// <param name="result">A valid generic entry created by the google analytics provider through the FeedRequestor</param>
        /// <returns>A trend report item named and dated by the date dimension of the entry.</returns>
        private ReportItem GetTrendReportItem(GenericEntry result)
        {             
            ReportItem trendReportItem = new ReportItem();
            // Trend rows must carry a date dimension. First throws if it is missing, and
            // ParseExact throws if the value is not yyyyMMdd.
            DateTime date = DateTime.ParseExact(result.Dimensions.First(d => d.Key == this._dimensions.date).Value, "yyyyMMdd", null);
            // The name is the date's default string for the current culture, the same form
            // AddMissingDays uses for padded days.
            trendReportItem.Name = date.ToString();
            trendReportItem.Date = date;
            return trendReportItem;
        }
        #endregion Helper functions
    }
}
