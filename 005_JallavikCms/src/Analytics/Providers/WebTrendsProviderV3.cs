/*
 * Adapts a WebTrends analytics back end to the CMS analytics provider interface. Initialize reads
 * credentials, profile, endpoint, site and cache settings from the provider configuration, and the
 * lazily built report and feed requestors use them for every later query, so Initialize has to run
 * first. Most report methods add one or more dimensions to the caller's criteria and hand off to a
 * site or page helper. That helper requests the report, copies totals out of its aggregates and
 * turns each returned entry into an item through GetBaseReportItem. Trend methods instead read one
 * metric per entry keyed by a yyyyMMdd date, build dated trend items and pad empty days through
 * AddMissingDays.
 */
namespace Jallavik.Cms.Analytics.Providers
{
    #region Using

    using System;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using System.Data;
    using System.Linq;
    using System.Web;
    using System.Web.Caching;
    using Jallavik.Cms;
    using Jallavik.Cms.Analytics;
    using Jallavik.Cms.Analytics.Provider;
    using Jallavik.Cms.Analytics.Providers.WebTrends;
    using Jallavik.Cms.Analytics.Reporting;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Localization;
    using Jallavik.Cms.Interfaces.Analytics.Provider;

    #endregion

    /// <summary>
    /// Provider for WebTrends. Every query goes through the requestors built from the configured
    /// account, user, password and endpoint, and is scoped to the configured profile id.
    /// </summary>
    public class WebTrendsProviderV3 : AnalyticsDataProvider
    {
        /// <summary>
        /// Static, so every instance of the provider shares it, and the last Initialize that finds
        /// a parseable CacheInterval sets it for all of them. It stays 0 when no instance
        /// configures it.
        /// </summary>
        private static int _cacheinterval = 0;
        /// <summary>
        /// Static and returned unchanged by GetSegmentFilterCookieName.
        /// </summary>
        private static string _segmentFilterCookieName = "JallavikWebTrendsSegmentFilterIds";
        /// <summary>
        /// Keys of the provider configuration that Initialize reads; each one is optional, and a
        /// missing or empty key leaves the matching field at string.Empty.
        /// </summary>
        private const string _USERATTRIBUTE = "Username";
        private const string _PWDATTRIBUTE = "Password";
        private const string _ENDPOINTATTRIBUTE = "Endpoint";
        private const string _PROFILEIDATTRIBUTE = "ProfileFileName";
        private const string _USERACCOUNTATTRIBUTE = "UserAccount";
        private const string _ANALYTICSTRACKINGCODEATTRIBUTE = "AnalyticsTrackingCodePath";
        private const string _SITEURLATTRIBUTE = "SiteURL";
        /// <summary>
        /// Built on first access through WebTrendsReport and WebTrendsFeed, then kept for the life
        /// of the provider.
        /// </summary>
        private ReportRequestorV3 wtReport;
        private FeedRequestorV3 wtFeed;
        /// <summary>
        /// Compared against the source dimension by GetDirectTraffic.
        /// </summary>
        private const string _DIRECT = "Direct Traffic";
        private const string _ORGANIC = "organic";
        private const string _REFERRAL = "referral";
        /// <summary>
        /// Metrics sent with every site report (visits, page views, time on site) and page report
        /// (time on page instead of time on site) when no other set is given.
        /// </summary>
        private Metric[] CommonSiteMetrics;
        private Metric[] CommonPageMetrics;
        /// <summary>
        /// Defaults to true, so credentials go through EncodeString unless the configuration sets
        /// AuthValuesEncrypted to a "no" value.
        /// </summary>
        bool _authValuesEncrypted = true;
        private string _username = string.Empty;
        private string _password = string.Empty;
        private string _profileid = string.Empty;
        private string _useraccount = string.Empty;
        private string _endpoint = string.Empty;
        private string _analyticstrackingcodepath = string.Empty;
        private string _siteurl = string.Empty;
        /// <summary>
        /// Field initializers run before the constructor body, so these two are ready when the
        /// constructor builds the common metric arrays from _metrics.
        /// </summary>
        IDimensions _dimensions = new WebTrendsDimensions();
        IMetrics _metrics = new WebTrendsMetrics();

        #region c-tor

        public WebTrendsProviderV3()
            : base()
        {
            // The two arrays differ only in their third metric, which is timeOnSite for site
            // reports and timeOnPage for page reports.
            CommonSiteMetrics = new Metric[] { _metrics.visits, _metrics.pageviews, _metrics.timeOnSite };
            CommonPageMetrics = new Metric[] { _metrics.visits, _metrics.pageviews, _metrics.timeOnPage };
        }

        #endregion

        #region Overrides

        /// <summary>
        /// This sets the values from the configuration and is not intended to be called directly except via ProviderBase.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="config"></param>
        public override void Initialize(string name, NameValueCollection config)
        {
            // An empty name falls back to "WebTrends", and an empty description is removed and
            // replaced, before both are passed on to base.Initialize at the end.
            if (config == null)
                throw new ArgumentNullException("config");

            if (string.IsNullOrEmpty(name))
            {
                name = "WebTrends";
            }
            if (string.IsNullOrEmpty(config["description"]))
            {
                config.Remove("description");
                config.Add("description", "WebTrends Provider");
            }

            // AuthValuesEncrypted is read before the credentials because it decides which branch
            // decodes them. GetBoolFromYesNo turns its text into a bool.
            if (!string.IsNullOrEmpty(config["AuthValuesEncrypted"]))
            {
                _authValuesEncrypted = EkFunctions.GetBoolFromYesNo(config["AuthValuesEncrypted"]);
            }
            if ((_authValuesEncrypted == true))
            {
                // In the encrypted branch each credential is first read with ReadDbString and the
                // result then goes through EncodeString with false; in the plain branch only
                // ReadDbString is applied.
                if (!string.IsNullOrEmpty(config[_USERATTRIBUTE]))
                {
                    _username = EkFunctions.EncodeString(false, EkFunctions.ReadDbString(config[_USERATTRIBUTE]));
                }
                if (!string.IsNullOrEmpty(config[_PWDATTRIBUTE]))
                {
                    _password = EkFunctions.EncodeString(false, EkFunctions.ReadDbString(config[_PWDATTRIBUTE]));
                }
            }
            else
            {
                if (!string.IsNullOrEmpty(config[_USERATTRIBUTE]))
                {
                    _username = EkFunctions.ReadDbString(config[_USERATTRIBUTE]);
                }
                if (!string.IsNullOrEmpty(config[_PWDATTRIBUTE]))
                {
                    _password = EkFunctions.ReadDbString(config[_PWDATTRIBUTE]);
                }
            }
            if (!string.IsNullOrEmpty(config[_PROFILEIDATTRIBUTE]))
            {
                _profileid = config[_PROFILEIDATTRIBUTE].ToString();
            }
            if (!string.IsNullOrEmpty(config[_USERACCOUNTATTRIBUTE]))
            {
                _useraccount = config[_USERACCOUNTATTRIBUTE].ToString();
            }
            if (!string.IsNullOrEmpty(config[_ENDPOINTATTRIBUTE]))
            {
                _endpoint = config[_ENDPOINTATTRIBUTE].ToString();
            }
            if (!string.IsNullOrEmpty(config[_ANALYTICSTRACKINGCODEATTRIBUTE]))
            {
                _analyticstrackingcodepath = config[_ANALYTICSTRACKINGCODEATTRIBUTE].ToString();
            }
            if (!string.IsNullOrEmpty(config[_SITEURLATTRIBUTE]))
            {
                _siteurl = config[_SITEURLATTRIBUTE].ToString();
            }
            // A CacheInterval value that does not parse as an int is ignored, so the static
            // interval keeps whatever value it had before this call.
            if (!string.IsNullOrEmpty(config["CacheInterval"]))
            {
                int cacheinterval;
                if (int.TryParse(config["CacheInterval"], out cacheinterval))
                {
                    _cacheinterval = cacheinterval;
                }
            }
            // Called last so the base class receives the defaulted name and the rewritten
            // description.
            base.Initialize(name, config);
        }

        /// <summary>
        /// Lazily creates the report requestor from the credential fields. It captures their values
        /// at first access, so it has to come after Initialize; later changes to those fields do
        /// not reach an existing requestor.
        /// </summary>
        public ReportRequestorV3 WebTrendsReport
        {
            get
            {
                if (wtReport == null)
                {
                    // The requestors take the same four values in a different order: account first
                    // here, but last for FeedRequestorV3 below.
                    wtReport = new ReportRequestorV3(_useraccount, _username, _password, _endpoint);
                }
                return wtReport;
            }
        }
        /// <summary>
        /// Lazily creates the feed requestor, which is used only for report definitions, and gives
        /// it this provider's Name.
        /// </summary>
        public FeedRequestorV3 WebTrendsFeed
        {
            get
            {
                if (wtFeed == null)
                {
                    wtFeed = new FeedRequestorV3(_username, _password, _endpoint, _useraccount);
                    wtFeed.Name = this.Name;
                }

                return wtFeed;
            }
        }

        public override string GetTrackingCodePath()
        {
            return _analyticstrackingcodepath;
        }

        public override string GetUserAccount()
        {
            return _useraccount;
        }

        public override string GetURL()
        {
            return _siteurl;
        }

        /// <summary>
        /// Built from the provider's runtime type together with the configured account and tracking
        /// code path.
        /// </summary>
        public override BeaconData GetBeaconData()
        {
            return new BeaconData(this.GetType(), GetUserAccount(), GetTrackingCodePath());
        }

        /// <summary>
        /// Always false for this provider.
        /// </summary>
        public override bool AllowSorting()
        {
            return false;
        }

        public override IMetrics GetMetrics()
        {
            return _metrics;
        }

        public override IDimensions GetDimensions()
        {
            return _dimensions;
        }

        /// <summary>
        /// Returns a new empty list on each call, so this provider offers no segments.
        /// </summary>
        public override List<SegmentData> GetSegments()
        {
            return new List<SegmentData>();
        }

        /// <summary>
        /// Not an override; exposes the static interval read by Initialize, 0 when none was
        /// configured.
        /// </summary>
        public int GetCacheInterval()
        {
            return _cacheinterval;
        } 
        #region segment-filter-methods
        public override string GetSegmentFilterCookieName()
        {
            return _segmentFilterCookieName;
        }

        #endregion

        #region metadata

        /// <summary>
        /// Goes through the feed requestor rather than the report requestor, using the configured
        /// profile id.
        /// </summary>
        public override List<ReportDefinition> GetReportDefinitions()
        {
            return WebTrendsFeed.RequestReportDefinition(this._profileid);
        }

        #endregion

        #region Organization

        /// <summary>
        /// Like the other dimension-only reports, this adds to the caller's criteria object itself,
        /// so a criteria object reused for another call still carries this dimension.
        /// </summary>
        public override AnalyticsReportData GetLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.country);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetNewVsReturningVisitors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.visitorType);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetLanguages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.language);
            return GetSiteReport(startDate, endDate, criteria);
        }
        #endregion

        #region Trend Reports

        /// <summary>
        /// Pads a trend with zero items for days that have no value. totalRequestedDays counts
        /// whole days between the two dates, so a range from day 1 to day 8 gives 7 and checks
        /// offsets 0 to 6; the end date itself is not checked. Padding runs only when the trend has
        /// fewer items than that count.
        /// </summary>
        private TrendReportData AddMissingDays(DateTime startDate, DateTime endDate, TrendReportData analyticsReport)
        {
            int totalRequestedDays = endDate.Subtract(startDate).Days;
            if (totalRequestedDays > analyticsReport.Items.Count)
            {
                for (int i = 0; i < totalRequestedDays; i++)
                {
                    // A day counts as missing when its DayTotal is 0, and a zero item carrying
                    // that date and its ToString name is then added through Add.
                    if (analyticsReport.DayTotal(startDate.AddDays(i)) == 0L)
                    {
                        ReportItem rptItem = new ReportItem(startDate.AddDays(i).ToString(), 0,
                                                 startDate.AddDays(i));
                        analyticsReport.Add(rptItem);
                    }
                }
            }

            return analyticsReport;
        }

        /// <summary>
        /// Requests visits per date. The total comes from the report aggregate, not from summing
        /// entries, and each entry's visits value is read with First, which throws if an entry
        /// lacks it.
        /// </summary>
        public override TrendReportData GetVisitsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            TrendReportData trendReport = new TrendReportData();

            WebTrendsReport webTrendsReport =
                WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.date.ToString() }, new Metric[] { _metrics.visits }, startDate, endDate, criteria);
            // FindAggregateValue returns 0 when no aggregate matches, so a report without a visits
            // aggregate shows a total of 0.
            trendReport.Total = FindAggregateValue(webTrendsReport, _metrics.visits);

            if (webTrendsReport.Entries != null)
            {
                foreach (GenericEntry entry in webTrendsReport.Entries)
                {
                    double total = Convert.ToDouble(entry.Metrics.First(m => m.Key == _metrics.visits).Value);

                    ReportItem item = this.GetTrendReportItem(entry);
                    item.Value = total;

                    trendReport.Add(item);
                }
            }
            return AddMissingDays(startDate, endDate, trendReport);
        }

        /// <summary>
        /// Same flow as GetVisitsTrend, with the visitors metric as the one read from both the
        /// aggregate and each entry.
        /// </summary>
        public override TrendReportData GetAbsoluteUniqueVisitorsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            Metric baseMetric = _metrics.visitors;
            TrendReportData trendReport = new TrendReportData();

            WebTrendsReport webTrendsReport =
                WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.date.ToString() },  new Metric[] { baseMetric }, startDate, endDate, criteria);
            trendReport.Total = FindAggregateValue(webTrendsReport, baseMetric);


            if (webTrendsReport.Entries != null)
            {
                foreach (GenericEntry entry in webTrendsReport.Entries)
                {
                    double total = Convert.ToDouble(entry.Metrics.First(m => m.Key == baseMetric).Value);

                    ReportItem item = this.GetTrendReportItem(entry);
                    item.Value = total;

                    trendReport.Add(item);
                }
            }
            return AddMissingDays(startDate, endDate, trendReport);
        }

        /// <summary>
        /// Filters the measures dimension on a fixed id and groups by keyMetrics instead of date;
        /// GetTrendReportItem still reads each entry's date from that keyMetrics value.
        /// </summary>
        public override TrendReportData GetPageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {


            // The filter is added to the caller's criteria, so it stays there if the same object
            // is passed to another call.
            criteria.DimensionFilters.AddFilter(_dimensions.measures, DimensionFilterOperator.Equal, "CAoNYspmFb5-1");

            TrendReportData trendReport = new TrendReportData();

            WebTrendsReport webTrendsReport =
                WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.keyMetrics.ToString() }, new Metric[] { _metrics.pageviews }, startDate, endDate, criteria);
            trendReport.Total = FindAggregateValue(webTrendsReport, _metrics.pageviews);

            if (webTrendsReport.Entries != null)
            {
                foreach (GenericEntry entry in webTrendsReport.Entries)
                {
                    double total = Convert.ToDouble(entry.Metrics.First(m => m.Key == _metrics.pageviews).Value);

                    ReportItem item = this.GetTrendReportItem(entry);
                    item.Value = total;

                    trendReport.Add(item);
                }
            }

            return AddMissingDays(startDate, endDate, trendReport);
        }

        /// <summary>
        /// Each day's value is the ratio of its page views to its visits from GetRatio. The total
        /// is not an average of those daily values: both counts are summed over all entries first,
        /// e.g. 10 views and 5 visits plus 30 views and 10 visits give 40 and 15 for GetRatio.
        /// </summary>
        public override TrendReportData GetAveragePageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            TrendReportData trendReport = new TrendReportData();

            WebTrendsReport webTrendsReport =
                WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.date.ToString() }, new Metric[] { _metrics.pageviews, _metrics.visits }, startDate, endDate, criteria);

            int totalViews = 0;
            int totalVisits = 0;
            if (webTrendsReport.Entries != null)
            {
                foreach (GenericEntry entry in webTrendsReport.Entries)
                {
                    // Both metrics are converted with Convert.ToInt32, so a value that is not a
                    // whole number in the current culture throws here.
                    int entryPageViews = Convert.ToInt32(entry.Metrics.First(m => m.Key == _metrics.pageviews).Value);
                    int entryVisits = Convert.ToInt32(entry.Metrics.First(m => m.Key == _metrics.visits).Value);

                    double entryPageViewsVisits = EkFunctions.GetRatio(entryPageViews, entryVisits);
                    ReportItem item = this.GetTrendReportItem(entry);
                    item.Value = entryPageViewsVisits;

                    trendReport.Add(item);

                    totalViews += entryPageViews;
                    totalVisits += entryVisits;
                }
            }

            trendReport.Total = EkFunctions.GetRatio(totalViews, totalVisits);
            return AddMissingDays(startDate, endDate, trendReport);
        }

        /// <summary>
        /// Each day's value is its timeOnSite metric as returned, and the trend total is their sum,
        /// not an aggregate from the report.
        /// </summary>
        public override TrendReportData GetTimeOnSiteTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            TrendReportData trendReport = new TrendReportData();

            WebTrendsReport webTrendsReport =
                WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.date.ToString() }, new Metric[] { _metrics.timeOnSite, _metrics.visits }, startDate, endDate, criteria);

            double totalTimeOnSite = 0;
            if (webTrendsReport.Entries != null)
            {
                foreach (GenericEntry entry in webTrendsReport.Entries)
                {
                    double timeOnSite =  Convert.ToDouble(entry.Metrics.First(m => m.Key == _metrics.timeOnSite).Value);
                    double entryDuration = timeOnSite;
                    ReportItem item = this.GetTrendReportItem(entry);
                    item.Value = entryDuration;

                    trendReport.Add(item);

                    totalTimeOnSite += timeOnSite;
                }
            }

            trendReport.Total = totalTimeOnSite;
            return AddMissingDays(startDate, endDate, trendReport);
        }

        /// <summary>
        /// Report bounce rate percentage (Visits with no click/next pagee request)
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override TrendReportData GetBounceRateTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            TrendReportData trendReport = new TrendReportData();

            WebTrendsReport webTrendsReport =
                WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.date.ToString() }, new Metric[] { _metrics.bounces }, startDate, endDate, criteria);

            // The aggregate bounce count is cast to int, dropping any fraction, before it reaches
            // GetPercent.
            int totalBounces = (int)FindAggregateValue(webTrendsReport, _metrics.bounces);

            if (webTrendsReport.Entries != null)
            {
                foreach (GenericEntry entry in webTrendsReport.Entries)
                {
                    // Each day's value is its bounce count passed to GetPercent against 100, the
                    // same helper the total below goes through.
                    double bounceRate = EkFunctions.GetPercent(Convert.ToInt32(entry.Metrics.First(m => m.Key == _metrics.bounces).Value), 100);
                    ReportItem item = this.GetTrendReportItem(entry);
                    item.Value = bounceRate;

                    trendReport.Add(item);
                }
            }
            trendReport.Total = EkFunctions.GetPercent(totalBounces, 100);
            return AddMissingDays(startDate, endDate, trendReport);
        }

        /// <summary>
        /// Only ReportType.KBytes is supported; any other value throws NotSupportedException before
        /// a request is made or the criteria are changed.
        /// </summary>
        public override TrendReportData GetReportTrend(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            Metric baseMetric = null;

            switch (reportName)
            {
                case ReportType.KBytes:
                    // Like GetPageViewsTrend, this filters measures on a fixed id and groups by
                    // keyMetrics, so each entry's date comes from that dimension.
                    criteria.DimensionFilters.AddFilter(_dimensions.measures, DimensionFilterOperator.Equal, "AX5yV1PMFb5-2");
                    baseMetric = _metrics.kBytes;
                    break;
                default:
                    throw new NotSupportedException();
            }

            TrendReportData trendReport = new TrendReportData();

            WebTrendsReport webTrendsReport =
                WebTrendsReport.RequestReport(_profileid, new string[] { _dimensions.keyMetrics.ToString() }, new Metric[] { baseMetric }, startDate, endDate, criteria);
            trendReport.Total = FindAggregateValue(webTrendsReport, baseMetric);

            if (webTrendsReport.Entries != null)
            {
                foreach (GenericEntry entry in webTrendsReport.Entries)
                {
                    double total = Convert.ToDouble(entry.Metrics.First(m => m.Key == baseMetric).Value);

                    ReportItem item = this.GetTrendReportItem(entry);
                    item.Value = total;

                    trendReport.Add(item);
                }

            }
            return AddMissingDays(startDate, endDate, trendReport);
        }

        #endregion

        #region Environment

        public override AnalyticsReportData GetBrowsers(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.browser);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetOperatingSystems(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.operatingSystem);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetScreenColors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.screenColors);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetScreenResolutions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)  
        {
            criteria.Dimensions.Add(_dimensions.screenResolution);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetJavaSupport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.javaEnabled);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetNetworkLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.networkLocation);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetHostnames(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.hostname);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetConnectionSpeeds(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.connectionSpeed);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetUserDefinedValue(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.userDefinedValue);
            return GetSiteReport(startDate, endDate, criteria);
        }

        #endregion

        #region Traffic

        /// <summary>
        /// Groups by source and also filters source to "Direct Traffic", so only the direct-traffic
        /// row is expected back.
        /// </summary>
        public override AnalyticsReportData GetDirectTraffic(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.source);
            criteria.DimensionFilters.AddFilter(_dimensions.source, DimensionFilterOperator.Equal, _DIRECT);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetReferringSites(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.referralPath);
            return GetSiteReport(startDate, endDate, criteria);
        }

        

        public override AnalyticsReportData GetSearchEngines(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.searchUsed);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetAllTrafficSources(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.medium);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetKeywords(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.keyword);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetCampaigns(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.campaign);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetAdVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.adContent);
            return GetSiteReport(startDate, endDate, criteria);
        }


        /// <summary>
        /// Ignores reportName and adds no dimension, so the result depends on the ReportGUID and
        /// dimensions already in criteria.
        /// </summary>
        public override AnalyticsReportData GetReportRanked(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            return this.GetSiteReport(startDate, endDate, criteria) ;
        }
        #endregion

        #region Site Content

        /// <summary>
        /// The content reports go through GetPageReport, which sends every dimension name in
        /// criteria rather than just ReportGUID.
        /// </summary>
        public override AnalyticsReportData GetTopContent(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.pagePath);
            return GetPageReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetContentbyTitle(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.pageTitle);
            return GetPageReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// ReportGUID is set to the pages dimension name, and both pages and date are added. Rows
        /// whose key parses as a date then get that date in GetBaseReportItem.
        /// </summary>
        public override AnalyticsReportData GetContentDetail(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.ReportGUID = _dimensions.pages.Name;
            criteria.Dimensions.Add(_dimensions.pages);
            criteria.Dimensions.Add(_dimensions.date);
            return GetPageReport(startDate, endDate, criteria);
        }


        // The platform, Flash, landing, exit and next-page reports ask for the matching dimensions,
        // as the other reports of this provider do.
        public override AnalyticsReportData GetPlatforms(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Adds two dimensions; GetSiteReport is called without a format, so each item's key is
            // taken from the first dimension value only.
            criteria.Dimensions.Add(_dimensions.browser);
            criteria.Dimensions.Add(_dimensions.operatingSystem);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetFlashVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.flashVersion);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetTopLandingPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.landingPagePath);
            return GetPageReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetTopExitPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.exitPagePath);
            return GetPageReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetNextPagePaths(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.nextPagePath);
            return GetPageReport(startDate, endDate, criteria);
        }

        #endregion
        #endregion

        #region Helpers

        /// <summary>
        /// Requests a report with criteria.ReportGUID as its single dimension and either the given
        /// metrics or CommonSiteMetrics when null. Totals come from CreateAnalyticsReportData, the
        /// report's DataSet is kept on the result, and each entry becomes an item keyed through
        /// format.
        /// </summary>
        private AnalyticsReportData GetSiteReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria, string format, Metric[] definedMetrics)
        {

            if (definedMetrics == null)
            {
                definedMetrics  = CommonSiteMetrics;
            }

            // The dimensions already added to criteria are not in this array; only the criteria
            // object itself carries them to RequestReport.
            WebTrendsReport report = WebTrendsReport.RequestReport(_profileid, new string[] { criteria.ReportGUID }, definedMetrics, startDate, endDate, criteria);

            AnalyticsReportData analyticsReport = CreateAnalyticsReportData(report);

            analyticsReport.ReportDataSet = new AnalyticsRawData();
            analyticsReport.ReportDataSet = report.DataSet;

            if (report.Entries != null)
            {
                foreach (GenericEntry result in report.Entries)
                {
                    analyticsReport.Add(this.GetSiteReportItem(result, format));
                }
            }

            return analyticsReport;
        }

        /// <summary>
        /// Default overload: empty format, so keys are the first dimension value, and null metrics,
        /// so CommonSiteMetrics is used.
        /// </summary>
        private AnalyticsReportData GetSiteReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {

            return GetSiteReport(startDate, endDate, criteria,"", null);
        }



        /// <summary>
        /// Copies totals from aggregates whose names match: "PageViews" and "Views" both feed
        /// TotalPageViews, and any other name is skipped. The int casts drop fractions, so 12.9
        /// visits become 12, while time on site keeps its fraction.
        /// </summary>
        private AnalyticsReportData CreateAnalyticsReportData(WebTrendsReport report)
        {
            AnalyticsReportData analyticsReport = new AnalyticsReportData();

            if (report.Aggregates != null)
            {
                foreach (Aggregate aggregate in report.Aggregates)
                {
                    switch (aggregate.MetricName)
                    {
                        case "Visits":
                            analyticsReport.TotalVisits = (int)aggregate.MetricValue;
                            break;
                        case "PageViews":
                        case "Views":
                            analyticsReport.TotalPageViews = (int)aggregate.MetricValue;
                            break;
                        case "VisitDurationMinutes":
                            analyticsReport.TotalTimeOnSite = aggregate.MetricValue;
                            break;
                    }
                }
            }


            // TotalResults is copied even when there are no aggregates.
            analyticsReport.TotalResults = report.TotalResults;

            return analyticsReport;
        }

        /// <summary>
        /// Site and page items differ only in the format they pass; both are built by
        /// GetBaseReportItem.
        /// </summary>
        private AnalyticsReportItem GetSiteReportItem(GenericEntry result, string format)
        {

            return GetBaseReportItem(result, format);

        }

        private AnalyticsReportItem GetSiteReportItem(GenericEntry result)
        {
            return GetSiteReportItem(result, "");
        }


        /// <summary>
        /// Sends the names of all dimensions in criteria, in their list order, together with
        /// CommonPageMetrics. Unlike GetSiteReport it keeps no DataSet and uses no format, so each
        /// key is the first dimension value.
        /// </summary>
        private AnalyticsReportData GetPageReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            string[] dims = new string[criteria.Dimensions.Count];

            Dimension[] arrDims = criteria.Dimensions.ToArray();
            for (int index = 0; index < arrDims.Length; index++)
            {
                dims[index] = arrDims[index].Name;
            }
            WebTrendsReport report = WebTrendsReport.RequestReport(_profileid, dims, CommonPageMetrics, startDate, endDate, criteria);
            AnalyticsReportData analyticsReport = CreateAnalyticsReportData(report);

            if (report.Entries != null)
            {
                foreach (GenericEntry result in report.Entries)
                {
                    analyticsReport.Add(GetPageReportItem(result));
                }
            }

            return analyticsReport;
        }

        private AnalyticsReportItem GetPageReportItem(GenericEntry result)
        {
            return GetBaseReportItem(result, string.Empty);
        }

        /// <summary>
        /// Builds one report item from an entry: a key from its dimension values, each known metric
        /// copied into a local, then a constructor chosen by the kind of date the entry carries.
        /// Metric names not listed in the switch are ignored, and their locals stay 0.
        /// </summary>
        private AnalyticsReportItem GetBaseReportItem(GenericEntry result, string format)
        {
            AnalyticsReportItem rptItem;

            string key = string.Empty;

            // With no dimensions the key stays empty. With a format every dimension value is an
            // argument, so "{0} / {1}" with values Firefox and Windows gives "Firefox / Windows";
            // without a format only the first value is used.
            if (result.Dimensions.Count > 0)
            {
                if (string.IsNullOrEmpty(format))
                {
                    key = result.Dimensions[0].Value;
                }
                else
                {
                    string[] args = new string[result.Dimensions.Count];

                    for (int index = 0; index < result.Dimensions.Count; index++)
                    {
                        args[index] = result.Dimensions[index].Value;
                    }
                    key = string.Format(format, args);
                }
            }

            int visits = 0;
            int visitors = 0;
            int dailyVisitors = 0;
            int monthlyVisitors = 0;
            int newVisitors = 0;
            int pageViews = 0;
            int kBytes = 0;
            double timeOnSite = 0;
            double timeOnPage = 0;
            int clickThrough = 0;
            int activeVisits = 0;
            int revenue = 0;
            double percentOfVisits = 0;
            int orders = 0;
            int units = 0;
            int averageUnitsPerOrder = 0;
            int averageRevenuePerOrder = 0;
            int posts = 0;
            int comments = 0;
            int productImpressions = 0;
            int cartAdd = 0;
            int cartRemove = 0;
            int emailCampaigns = 0;
            int checkoutsStarted = 0;
            int cartCompletions = 0;
            int percentOfPreviousStep = 0;
            int conversionRate = 0;
            int subscriptions = 0;
            int dailyBuyer = 0;
            int MonthlyBuyer = 0;
            int clickthroughRate = 0;
            int onsiteAdClickthroughs = 0;
            int onsiteAdImpressions = 0;
            int events = 0;
            int articleRequest = 0;
            int feedRead = 0;
            double averagePageViews = 0;

            // iterate thru all metrics
            for (int index = 0; index < result.Metrics.Count(); index++)
            {
                KeyValuePair<Metric, string> _metric = result.Metrics.ElementAt(index);
                switch (_metric.Key)
                {
                    case "PageViews":
                        // Each case looks its value up again by the matching _metrics member with
                        // First, which throws if no key equals that member. Values that
                        // ReadIntegerValue or ReadDoubleValue cannot read become the default 0
                        // passed to them.
                        _metric = result.Metrics.First(m => m.Key == _metrics.pageviews);
                        pageViews = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "Kbytes":
                        _metric = result.Metrics.First(m => m.Key == _metrics.kBytes);
                        kBytes = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "ActiveVisits":
                        _metric = result.Metrics.First(m => m.Key == _metrics.activeVisits);
                        visits = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "Visits":
                        _metric = result.Metrics.First(m => m.Key == _metrics.visits);
                        visits = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "Clickthroughs":
                        _metric = result.Metrics.First(m => m.Key == _metrics.clickThrough);
                        clickThrough = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "Revenue":
                        _metric = result.Metrics.First(m => m.Key == _metrics.revenue);
                        revenue = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "Visitors":
                        _metric = result.Metrics.First(m => m.Key == _metrics.visitors);
                        visitors = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "MonthlyVisitors":
                        _metric = result.Metrics.First(m => m.Key == _metrics.monthlyVisitors);
                        monthlyVisitors = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "Views":
                        _metric = result.Metrics.First(m => m.Key == _metrics.views);
                        pageViews = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "ofVisits":
                        _metric = result.Metrics.First(m => m.Key == _metrics.percentOfVisits);
                        percentOfVisits = EkFunctions.ReadDoubleValue(_metric.Value, 0);
                        break;
                    case "Orders":
                        _metric = result.Metrics.First(m => m.Key == _metrics.orders);
                        orders = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "Units":
                        _metric = result.Metrics.First(m => m.Key == _metrics.units);
                        units = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "AverageUnitsperOrder":
                        _metric = result.Metrics.First(m => m.Key == _metrics.averageUnitsPerOrder);
                        averageUnitsPerOrder = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "ofAllVisits":
                        _metric = result.Metrics.First(m => m.Key == _metrics.percentOfTotalVisits);
                        percentOfVisits = EkFunctions.ReadDoubleValue(_metric.Value, 0);
                        break;
                    case "VisitDurationMinutes":
                        _metric = result.Metrics.First(m => m.Key == _metrics.timeOnSite);
                        timeOnSite = EkFunctions.ReadDoubleValue(_metric.Value, 0);
                        break;
                    case "AverageVisitDurationMinutes":
                        _metric = result.Metrics.First(m => m.Key == _metrics.averageVisitDuration);
                        timeOnSite = EkFunctions.ReadDoubleValue(_metric.Value, 0);
                        break;
                    case "AverageVisitPageViews":
                        _metric = result.Metrics.First(m => m.Key == _metrics.averageVisitPageViews);
                        averagePageViews = EkFunctions.ReadDoubleValue(_metric.Value, 0);
                        break;
                    case "Hits":
                        _metric = result.Metrics.First(m => m.Key == _metrics.hits);
                        pageViews = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "DailyCampaignVisitors":
                        _metric = result.Metrics.First(m => m.Key == _metrics.dailyCampaignVisitors);
                        dailyVisitors = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "MonthlyCampaignVisitors":
                        _metric = result.Metrics.First(m => m.Key == _metrics.monthlyCampaignVisitors);
                        monthlyVisitors = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "NewCampaignVisitors":
                        _metric = result.Metrics.First(m => m.Key == _metrics.newCampaignVisitors);
                        newVisitors = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "AverageRevenueperOrder":
                        _metric = result.Metrics.First(m => m.Key == _metrics.averageRevenuePerOrder);
                        averageRevenuePerOrder = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "Posts":
                        _metric = result.Metrics.First(m => m.Key == _metrics.posts);
                        posts = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "Comments":
                        _metric = result.Metrics.First(m => m.Key == _metrics.comments);
                        comments = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "VisitPageViews":
                        _metric = result.Metrics.First(m => m.Key == _metrics.visitPageViews);
                        pageViews = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "ViewTime":
                        _metric = result.Metrics.First(m => m.Key == _metrics.viewTime);
                        timeOnSite = EkFunctions.ReadDoubleValue(_metric.Value, 0);
                        break;
                    case "ViewTimeAverage":
                        _metric = result.Metrics.First(m => m.Key == _metrics.viewTimeAverage);
                        timeOnSite = EkFunctions.ReadDoubleValue(_metric.Value, 0);
                        break;
                    case "AverageTimeViewed":
                        _metric = result.Metrics.First(m => m.Key == _metrics.averageTimeViewed);
                        timeOnSite = EkFunctions.ReadDoubleValue(_metric.Value, 0);
                        break;
                    case "DailyVisitors":
                        _metric = result.Metrics.First(m => m.Key == _metrics.dailyVisitors);
                        dailyVisitors = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "ProductViews":
                        _metric = result.Metrics.First(m => m.Key == _metrics.productViews);
                        productImpressions = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "CartAdd":
                        _metric = result.Metrics.First(m => m.Key == _metrics.cartAdd);
                        cartAdd = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "CartRemove":
                        _metric = result.Metrics.First(m => m.Key == _metrics.cartRemove);
                        cartRemove = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "EmailCampaigns":
                        _metric = result.Metrics.First(m => m.Key == _metrics.emailCampaigns);
                        emailCampaigns = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "CheckoutsStarted":
                        _metric = result.Metrics.First(m => m.Key == _metrics.checkoutsStarted);
                        checkoutsStarted = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "CartCompletions":
                        _metric = result.Metrics.First(m => m.Key == _metrics.cartCompletions);
                        cartCompletions = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "ofPreviousStep":
                        _metric = result.Metrics.First(m => m.Key == _metrics.percentOfPreviousVisits);
                        percentOfPreviousStep = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "ScenarioConversionRate":
                        _metric = result.Metrics.First(m => m.Key == _metrics.percentOfFirstVisits);
                        conversionRate = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "Subscriptions":
                        _metric = result.Metrics.First(m => m.Key == _metrics.subscriptions);
                        subscriptions = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "DailyBuyers":
                        _metric = result.Metrics.First(m => m.Key == _metrics.dailyBuyers);
                        dailyBuyer = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "MonthlyBuyers":
                        _metric = result.Metrics.First(m => m.Key == _metrics.monthlyBuyers);
                        MonthlyBuyer = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;

                        
    
                    case "ClipEvents":
                        _metric = result.Metrics.First(m => m.Key == _metrics.clipEvents);
                        events = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "ClickthroughRate":
                        _metric = result.Metrics.First(m => m.Key == _metrics.clickThru_Hits);
                        clickthroughRate = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "OnsiteAdClickthroughs":
                        _metric = result.Metrics.First(m => m.Key == _metrics.adClicks_Hits);
                        onsiteAdClickthroughs = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "OnsiteAdImpressions":
                        _metric = result.Metrics.First(m => m.Key == _metrics.adViews_Hits);
                        onsiteAdImpressions = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "Events":
                        _metric = result.Metrics.First(m => m.Key == _metrics.events);
                        events = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "ArticleRequests":
                        _metric = result.Metrics.First(m => m.Key == _metrics.articleRequests);
                        articleRequest = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    case "FeedReads":
                        _metric = result.Metrics.First(m => m.Key == _metrics.feedReads);
                        feedRead = EkFunctions.ReadIntegerValue(_metric.Value, 0);
                        break;
                    default:
                        break;

                }
            }

            // When keyMetrics is present the item is named from the parsed date as in "MMMM dd
            // yyyy". With pages and a key that parses as a date, the raw key stays the name and
            // the date is attached; otherwise the item has no date.
            DateTime date = new DateTime();
            if (result.Dimensions.Exists(d => d.Key == _dimensions.keyMetrics))
            {
                date = ConvertWTDateTime(result);
                rptItem = new AnalyticsReportItem(date.ToString("MMMM dd yyyy"), 0, pageViews, 0, 0, 0, 0, activeVisits, 0, 0, date);
            }
            else if(result.Dimensions.Exists(d => d.Key == _dimensions.pages) &&
                                             DateTime.TryParse(key,out date))
            {                
                
                date.ToString("MMMM dd yyyy");
                rptItem = new AnalyticsReportItem(key, 0, pageViews, 0, 0, 0, 0, activeVisits, 0, 0, date);                
            }
            else
            {
                rptItem = new AnalyticsReportItem(key, 0, pageViews, 0, 0, 0, 0, activeVisits, 0, 0);
            }

            // Every collected local is copied onto the item after construction, including the
            // visits, visitors and time values the constructor did not receive.
            rptItem.Visits = visits;
            rptItem.Visitors = visitors;
            rptItem.DailyVisitors = dailyVisitors;
            rptItem.MonthlyVisitors = monthlyVisitors;
            rptItem.NewVisitors = newVisitors;
            rptItem.ClickThrough = clickThrough;
            rptItem.Revenue = revenue;
            rptItem.KBytes = kBytes;
            rptItem.TimeOnPage = timeOnPage;
            rptItem.PercentOfVisits = percentOfVisits;
            rptItem.Order = orders;
            rptItem.Units = units;
            rptItem.AverageUnitPerCycle = averageUnitsPerOrder;
            rptItem.TimeOnSite = timeOnSite;
            rptItem.AverageRevenue = averageRevenuePerOrder;
            rptItem.Post = posts;
            rptItem.Comments = comments;
            rptItem.ProductViews = productImpressions;
            rptItem.CartAdd = cartAdd;
            rptItem.CartRemove = cartRemove;
            rptItem.EmailCampaigns = emailCampaigns;
            rptItem.CheckoutsStarted = checkoutsStarted;
            rptItem.CartCompletions = cartCompletions;
            rptItem.PercentofPreviousStep = percentOfPreviousStep;
            rptItem.ConversionRate = conversionRate;
            rptItem.Subscriptions = subscriptions;
            rptItem.DailyBuyer = dailyBuyer;
            rptItem.MonthlyBuyer = MonthlyBuyer;
            rptItem.ClickthroughRate = clickthroughRate;
            rptItem.OnsiteAdClickthroughs = onsiteAdClickthroughs;
            rptItem.OnsiteAdImpressions = onsiteAdImpressions;
            rptItem.Events = events;
            rptItem.ArticleRequest = articleRequest;
            rptItem.FeedRead = feedRead;
            rptItem.AveragePageViews = averagePageViews;


            return rptItem;
        }

        /// <summary>
        /// Returns the value of the first aggregate whose name equals the metric, or 0 when none
        /// matches, so a missing total and a real total of zero look alike to callers.
        /// </summary>
        private double FindAggregateValue(WebTrendsReport report, Metric metric)
        {
            foreach (Aggregate aggregate in report.Aggregates)
            {
                if (aggregate.MetricName == metric)
                {
                    return aggregate.MetricValue;
                }
            }

            return 0;
        }

        /// <summary>
        /// Creates a trend item that has only a name and a date, both from the entry's keyMetrics
        /// value; callers set Value afterwards.
        /// </summary>
        private ReportItem GetTrendReportItem(GenericEntry result)
        {
            ReportItem redundantReportItem = new ReportItem();
            DateTime date = ConvertWTDateTime(result);
            redundantReportItem.Name = date.ToString();
            redundantReportItem.Date = date;
            return redundantReportItem;
        }

        /// <summary>
        /// This function attempts to convert a webtrends date/time into .Net time because the request/result order gets garbled, we have to find the index of KeyMetrics to get that result.
        /// </summary>
        /// <param name="result"></param>
        /// <returns></returns>
        private DateTime ConvertWTDateTime(GenericEntry result)
        {
            // First throws InvalidOperationException when the entry has no keyMetrics dimension,
            // and ParseExact throws FormatException unless the value is exactly eight digits of
            // year, month and day; the null provider means the current culture is used.
            string tempDate = result.Dimensions.First(d => d.Key == _dimensions.keyMetrics).Value;
            string format = "yyyyMMdd";  //Webtrends Format, Date only.

            return DateTime.ParseExact(tempDate, format, null);
        }
        #endregion
    }

}
