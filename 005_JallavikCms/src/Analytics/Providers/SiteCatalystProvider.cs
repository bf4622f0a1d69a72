/*
 * Adapts a report-suite-based web analytics service to the CMS analytics provider contract.
 * Initialize reads the credentials, endpoint, report suite ID, tracking script path, site URL and
 * cache interval from a name/value configuration, and the SiteCatalystReport property builds one
 * ReportRequestor from those values on first use. Each implemented report method picks its metrics
 * and appends a dimension or filter to the caller's AnalyticsCriteria, then requests either an
 * "overtime" report keyed by the date dimension (the trend methods) or a "ranked" report (the
 * other reports). Ranked results go through CreateAnalyticsReportData for totals and GetReportItem
 * for each row. Trend results become ReportItem rows through GetTrendReportItem and are then
 * padded by AddMissingDays. The requestor keeps whatever credential and endpoint values the fields
 * hold when it is first accessed, so Initialize must run before any report call.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Analytics;
using Jallavik.Cms.Analytics.Providers.SiteCatalyst;
using Jallavik.Cms.Analytics.Reporting;
using Jallavik.Cms.Interfaces.Analytics.Provider;

namespace Jallavik.Cms.Analytics.Providers
{
    #region SiteCatalyst Provider

    /// <summary>
    /// Holds the parsed configuration in instance fields, except the cache interval and cookie
    /// name, which are static and shared by every instance. Report methods change the
    /// AnalyticsCriteria they receive by appending dimensions and filters. Reusing one criteria
    /// object across calls therefore adds those dimensions and filters again.
    /// </summary>
    public class SiteCatalystProvider : AnalyticsDataProvider
    {

        /// <summary>
        /// Configuration attribute for Omniture login user name
        /// </summary>
        private const string _USERATTRIBUTE = "Username";

        /// <summary>
        /// Configuration attribute for Omniture author SharedSecret
        /// </summary>
        private const string _SECRETATTRIBUTE = "Secret";

        /// <summary>
        /// Configuration attribute for Omniture webservice endpoint URL.
        /// </summary>
        private const string _ENDPOINTATTRIBUTE = "Endpoint";

        /// <summary>
        /// Configuration attribute for Omniture company name
        /// </summary>
        private const string _COMPANYNAMEATTRIBUTE = "CompanyName";

        /// <summary>
        /// Configuration attribute for Omniture report suite ID for site tracking generated
        /// </summary>
        private const string _REPORTSUITEIDATTRIBUTE = "ReportSuiteID";

        /// <summary>
        /// Configuration attribute for Omniture Analytics tracking code javascript source location.
        /// </summary>
        private const string _ANALYTICSTRACKINGCODEATTRIBUTE = "AnalyticsTrackingCodePath";

        /// <summary>
        /// Configuration attribute for site URL
        /// </summary>
        private const string _SITEURLATTRIBUTE = "SiteURL";

        /// <summary>
        /// Used internally for requesting reports.
        /// </summary>
        private ReportRequestor omniReport;

        /// <summary>
        /// Used as the default "no format" argument for report items and as the comparison value in
        /// the DoesNotEqual filters of GetKeywords, GetCampaigns and GetAdVersions.
        /// </summary>
        private const string _NOTSET = "";
        /// <summary>
        /// These labels are compared with values of the medium dimension by the traffic-source
        /// filters. GetDirectTraffic uses both _DIRECT and _SELF, GetReferringSites uses _REFERRAL,
        /// and GetSearchEngines uses _ORGANIC.
        /// </summary>
        private const string _DIRECT = "Typed/Bookmarked";
        private const string _SELF = "Hard Drive";
        private const string _ORGANIC = "Search Engine";
        private const string _REFERRAL = "Other Web Site";
        /// <summary>
        /// Static, so every provider instance shares it. The last Initialize call that parses a
        /// CacheInterval sets it for all of them, and it stays 0 until some Initialize call parses
        /// one.
        /// </summary>
        private static int _cacheinterval = 0;
        /// <summary>
        /// Static and never reassigned in this class. GetSegmentFilterCookieName hands it out as
        /// the cookie name for segment filter IDs.
        /// </summary>
        static string _segmentFilterCookieName = "JallavikSiteCatalystSegmentFilterIds";

        /// <summary>
        /// Default metric sets filled in by the constructor. The GetSiteReport overloads that take
        /// no metrics use CommonSiteMetrics, and the GetPageReport overload that takes no metrics
        /// uses CommonPageMetrics.
        /// </summary>
        private Metric[] CommonSiteMetrics;
        private Metric[] CommonPageMetrics;

        /// <summary>
        /// Defaults to true. When the configuration has no AuthValuesEncrypted entry, the username
        /// and secret still go through the EncodeString path in Initialize.
        /// </summary>
        private bool _authValuesEncrypted = true;
        /// <summary>
        /// Each of these stays string.Empty when its configuration attribute is missing or empty,
        /// and is then passed as it stands to the requestor or to callers.
        /// </summary>
        private string _username = string.Empty;
        private string _secret = string.Empty;
        private string _companyname = string.Empty;
        private string _reportsuiteid = string.Empty;
        private string _endpoint = string.Empty;
        private string _analyticstrackingcodepath = string.Empty;
        private string _siteurl = string.Empty;
        /// <summary>
        /// One dimension set and one metric set per provider. Every report method reads its metric
        /// and dimension keys from these two objects.
        /// </summary>
        private IDimensions _dimensions = new OmnitureDimensions();
        private IMetrics _metrics = new OmnitureMetrics();

        // ----------------------------------------------------------------------
        public SiteCatalystProvider()
        {
            // Field initializers run before the constructor body, so _metrics is already populated
            // when these arrays read its members.
            CommonSiteMetrics = new Metric[]
            {
                _metrics.visits,                
                _metrics.pageviews,
                _metrics.newVisits,
                _metrics.bounces,
                _metrics.exits,
                _metrics.entrances
            };
            CommonPageMetrics = new Metric[]
            {   
                _metrics.pageviews,
                _metrics.timeOnPage,
                _metrics.newVisits,
                _metrics.bounces,
                _metrics.exits,
                _metrics.entrances
            };
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Initializes the SiteCatalystProvider.
        /// </summary>
        public override void Initialize(string name, System.Collections.Specialized.NameValueCollection config)
        {
            // A null configuration is rejected at once, before any field is touched.
            if (config == null)
            {
                throw new System.ArgumentNullException("config");
            }
            // Null or empty names fall back to "SiteCatalyst", and the result is what
            // base.Initialize receives.
            if (string.IsNullOrEmpty(name) == true)                                                     // Assign the provider a default name if it doesn't have one            
            {
                name = "SiteCatalyst";
            }
            // The key is removed before Add because NameValueCollection.Add appends to an existing
            // key's values instead of replacing them. Without the Remove, an empty description
            // entry would become a combined value.
            if (string.IsNullOrEmpty(config["description"]) == true)                                    // Add description if needed
            {
                config.Remove("description");
                config.Add("description", "SiteCatalyst Provider");
            }

            // The flag is read only when the entry is present and non-empty. GetBoolFromYesNo
            // turns it into a bool; otherwise the default of true is kept.
            if (config["AuthValuesEncrypted"] != null && config["AuthValuesEncrypted"] != "")
            {
                _authValuesEncrypted = Jallavik.Cms.Common.EkFunctions.GetBoolFromYesNo(config["AuthValuesEncrypted"]);
            }

            // With the flag on, the username and secret are first read by ReadDbString and then
            // passed through EncodeString with false as its first argument. With the flag off,
            // only ReadDbString is applied.
            if (_authValuesEncrypted)
            {
                if (config[_USERATTRIBUTE] != null && config[_USERATTRIBUTE] != "")
                {
                    // Runs only for a non-empty Username entry, so a missing entry leaves
                    // _username as string.Empty instead of an encoded empty value.
                    _username = Jallavik.Cms.Common.EkFunctions.EncodeString(false, EkFunctions.ReadDbString(config[_USERATTRIBUTE]));
                }

                if (config[_SECRETATTRIBUTE] != null && config[_SECRETATTRIBUTE] != "")
                {
                    _secret = Jallavik.Cms.Common.EkFunctions.EncodeString(false, EkFunctions.ReadDbString(config[_SECRETATTRIBUTE]));
                }

            }
            else
            {
                // Plain branch: the stored values are the ReadDbString results, with no
                // EncodeString step.
                if (config[_USERATTRIBUTE] != null && config[_USERATTRIBUTE] != "")
                {
                    _username = EkFunctions.ReadDbString(config[_USERATTRIBUTE]);
                }

                if (config[_SECRETATTRIBUTE] != null && config[_SECRETATTRIBUTE] != "")
                {
                    _secret = EkFunctions.ReadDbString(config[_SECRETATTRIBUTE]);
                }
            }

            // The remaining attributes are copied as given whenever they are non-empty. ToString
            // on a string returns the same value, so no conversion happens here.
            if (config[_COMPANYNAMEATTRIBUTE] != null && config[_COMPANYNAMEATTRIBUTE] != "")
            {
                _companyname = config[_COMPANYNAMEATTRIBUTE].ToString();
            }
            if (config[_REPORTSUITEIDATTRIBUTE] != null && config[_REPORTSUITEIDATTRIBUTE] != "")
            {
                _reportsuiteid = config[_REPORTSUITEIDATTRIBUTE].ToString();
            }
            if (config[_ENDPOINTATTRIBUTE] != null && config[_ENDPOINTATTRIBUTE] != "")
            {
                _endpoint = config[_ENDPOINTATTRIBUTE].ToString();
            }
            if (config[_ANALYTICSTRACKINGCODEATTRIBUTE] != null && config[_ANALYTICSTRACKINGCODEATTRIBUTE] != "")
            {
                _analyticstrackingcodepath = config[_ANALYTICSTRACKINGCODEATTRIBUTE].ToString();
            }
            if (config[_SITEURLATTRIBUTE] != null && config[_SITEURLATTRIBUTE] != "")
            {
                _siteurl = config[_SITEURLATTRIBUTE].ToString();
            }
            // CacheInterval must parse as an int. For example "30" sets the shared interval to 30,
            // while "abc" fails TryParse and leaves the previous static value in place.
            if (config["CacheInterval"] != null && config["CacheInterval"] != "")
            {
                int icacheinterval = 0;
                if(int.TryParse(config["CacheInterval"], out icacheinterval))
                {
                     _cacheinterval = icacheinterval;
                }
            }
            // Called last so the base provider sees the default name and the description added
            // above.
            base.Initialize(name, config);
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Gets the report-communicator
        /// </summary>
        public Jallavik.Cms.Analytics.Providers.SiteCatalyst.ReportRequestor SiteCatalystReport
        {
            // The requestor is created once, from the username, secret and endpoint held at first
            // access. A later Initialize call does not rebuild it, because omniReport is already
            // set.
            get
            {
                if (omniReport == null)
                {
                    omniReport = new Jallavik.Cms.Analytics.Providers.SiteCatalyst.ReportRequestor(_username, _secret, _endpoint);
                }
                return omniReport;
            }
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Gets the URL that is required to implement Omniture event tracking.
        /// </summary>
        /// <returns>string</returns>
        public override string GetTrackingCodePath()
        {
            // Returns the configured script path, or string.Empty when none was configured.
            return _analyticstrackingcodepath;
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Gets the report suite ID that is used as the tracking account.
        /// </summary>
        public override string GetUserAccount()
        {
            // The report suite ID serves both as the tracking account reported to callers and as
            // the suite named in every report request below.
            return _reportsuiteid;
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Gets the URL of the site being tracked.
        /// </summary>
        public override string GetURL()
        {
            // Returns the configured site URL, or string.Empty when none was configured.
            return _siteurl;
        }

        public override Jallavik.Cms.Analytics.BeaconData GetBeaconData()
        {
            // Built from the runtime type of this provider, the report suite ID and the tracking
            // script path.
            return new BeaconData(this.GetType(), this.GetUserAccount(), this.GetTrackingCodePath());
        }

        public override bool AllowSorting()
        {
            // Always false for this provider.
            return false;
        }

        public override Jallavik.Cms.Interfaces.Analytics.Provider.IMetrics GetMetrics()
        {
            // Returns the instance's own metric object, so callers share the same metric keys that
            // the report methods compare against.
            return _metrics;
        }

        public override Jallavik.Cms.Interfaces.Analytics.Provider.IDimensions GetDimensions()
        {
            // Returns the instance's own dimension object, the same one the report methods append
            // to criteria.
            return _dimensions;
        }        

        public override List<Jallavik.Cms.Analytics.Providers.SegmentData> GetSegments()
        {
            // A new empty list on every call, so callers can modify it without affecting the
            // provider.
            return new List<SegmentData>();
        }

        public int GetCacheInterval()
        {
            // Returns the static interval shared by all instances, 0 unless some Initialize call
            // parsed a value.
            return _cacheinterval;
        }

        public override string GetSegmentFilterCookieName()
        {
           // Returns the shared static cookie name.
           return _segmentFilterCookieName;
        }

        /// <summary>
        /// Gets the list of reports from the provider. Each provider has different types of 
        /// reports available from the Omniture servers.
        /// </summary>
        public override List<Jallavik.Cms.Analytics.Provider.ReportDefinition> GetReportDefinitions()
        {
            // A new empty list on every call; this provider exposes no report definitions.
            return new List<Jallavik.Cms.Analytics.Provider.ReportDefinition>();
        }

        public override AnalyticsReportData GetLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Country rows with the daily visitors metric. Add appends, so country comes after any
            // dimensions the caller already placed in criteria. The row label in GetReportItem is
            // taken from the entry's first dimension.
            Metric[] metrics = new Metric[]
            {
                _metrics.dailyVisitors
            };
            criteria.Dimensions.Add(_dimensions.country);
            return GetSiteReport(metrics, startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetNewVsReturningVisitors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Same ranked site-report pattern as GetLocations, with the language dimension and both
        /// daily visitors and page views.
        /// </summary>
        public override AnalyticsReportData GetLanguages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            Metric[] metrics = new Metric[]
            {
                _metrics.dailyVisitors,
                _metrics.pageviews
            };
            criteria.Dimensions.Add(_dimensions.language);
            return GetSiteReport(metrics, startDate, endDate, criteria);
        }

        private TrendReportData AddMissingDays(DateTime startDate, DateTime endDate, TrendReportData analyticsReport)
        {
            // Subtract(...).Days counts whole days between the two values. For example, a start at
            // midnight and an end seven days later give 7.
            int diff = endDate.Subtract(startDate).Days;
            // Padding runs only when fewer items came back than the day count. For example, with
            // diff 7 and 5 items, each day offset 0 through 6 is checked, and the days whose
            // DayTotal is 0 get a zero-valued item.
            if (diff > analyticsReport.Items.Count)
            {
                for (int i = 0; i < diff; i++)
                {
                    if (analyticsReport.DayTotal(startDate.AddDays(i)) == 0)
                    {
                        // The Name uses DateTime.ToString(), the same current-culture form
                        // GetTrendReportItem uses, so padded rows and fetched rows share one label
                        // style.
                        ReportItem item = new ReportItem(startDate.AddDays(i).ToString(), 0, startDate.AddDays(i));
                        // Padded items are appended after the fetched entries through Add, not
                        // inserted at their calendar position.
                        analyticsReport.Add(item);
                    }
                }
            }
            return analyticsReport;
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Retrieves a list of total visits to the website sorted by day.
        /// </summary>
        public override TrendReportData GetVisitsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            TrendReportData analyticsReport = new TrendReportData();
            OmnitureSiteCatalystReport report;

            // Date is the only dimension and visits the only metric. The "overtime" report type
            // yields one entry per date.
            report = this.SiteCatalystReport.RequestReport(_reportsuiteid, new Dimension[] { _dimensions.date }, new Metric[] { _metrics.visits }, startDate, endDate, criteria, "overtime");

            // The total comes from the report's aggregates, not from summing entries. If no
            // aggregate matches visits, FindAggregateValue returns 0.0.
            analyticsReport.Total = this.FindAggregateValue(report, _metrics.visits); // total visits metric            

            foreach (GenericEntry result in report.Entries)
            {
                double resultMetric;
                ReportItem resultItem;

                resultMetric = Convert.ToDouble(result.Metrics.First(m => (string)m.Key == (string)_metrics.visits).Value);
                // GetTrendReportItem supplies the Name and Date from the entry's date dimension;
                // the value is set separately on the next line.
                resultItem = GetTrendReportItem(result);
                resultItem.Value = resultMetric;
                analyticsReport.Add(resultItem);
            }

            // Pads days the service returned no non-zero entry for, using the same start and end
            // dates as the request.
            return this.AddMissingDays(startDate, endDate, analyticsReport);
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Retrieves a list of absolute unique visitors to the website sorted by day.
        /// </summary>
        public override TrendReportData GetAbsoluteUniqueVisitorsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Same flow as GetVisitsTrend, but keyed to the daily visitors metric for the request,
            // the aggregate total and each entry's value.
            Metric baseMetric = _metrics.dailyVisitors;

            TrendReportData analyticsReport = new TrendReportData();
            OmnitureSiteCatalystReport report;

            report = this.SiteCatalystReport.RequestReport(_reportsuiteid, new Dimension[] { _dimensions.date }, new Metric[] { baseMetric }, startDate, endDate, criteria, "overtime");

            // Taken from the aggregate for dailyVisitors, or 0.0 when the report carries no such
            // aggregate.
            analyticsReport.Total = this.FindAggregateValue(report, baseMetric); // total unique visitors metric            

            foreach (GenericEntry result in report.Entries)
            {
                double resultMetric;
                ReportItem resultItem;

                // The lambda compares against the baseMetric local, which stays dailyVisitors for
                // the whole loop.
                resultMetric = Convert.ToDouble(result.Metrics.First(m => (string.Equals((string)m.Key, (string)baseMetric))).Value);
                resultItem = GetTrendReportItem(result);
                resultItem.Value = resultMetric;
                analyticsReport.Add(resultItem);
            }

            return this.AddMissingDays(startDate, endDate, analyticsReport);
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Retrieves a list of pageviews the website sorted by day.
        /// </summary>
        public override TrendReportData GetPageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Same flow as GetVisitsTrend, keyed to page views.
            Metric baseMetric = _metrics.pageviews;

            TrendReportData analyticsReport = new TrendReportData();
            OmnitureSiteCatalystReport report;

            report = this.SiteCatalystReport.RequestReport(_reportsuiteid, new Dimension[] { _dimensions.date }, new Metric[] { baseMetric }, startDate, endDate, criteria, "overtime");

            // Taken from the aggregate for pageviews, or 0.0 when the report carries no such
            // aggregate.
            analyticsReport.Total = this.FindAggregateValue(report, baseMetric); // total page views metric            

            foreach (GenericEntry result in report.Entries)
            {
                double resultMetric;
                ReportItem resultItem;

                resultMetric = Convert.ToDouble(result.Metrics.First(m => (string.Equals((string)m.Key, (string)baseMetric))).Value);
                resultItem = GetTrendReportItem(result);
                resultItem.Value = resultMetric;
                analyticsReport.Add(resultItem);
            }

            return this.AddMissingDays(startDate, endDate, analyticsReport);
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Retrieves a list of average page views the website sorted by day.
        /// </summary>
        public override TrendReportData GetAveragePageViewsTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            TrendReportData analyticsReport = new TrendReportData();
            OmnitureSiteCatalystReport report;

            // Both page views and visits are requested, so each dated entry carries the two values
            // needed for its own ratio.
            report = this.SiteCatalystReport.RequestReport(_reportsuiteid, new Dimension[] { _dimensions.date }, new Metric[] { _metrics.pageviews, _metrics.visits }, startDate, endDate, criteria, "overtime");

            // The running sums feed the overall total below. Aggregates are not used here, because
            // the total is itself a ratio.
            int totalPageViews = 0;
            int totalVisits = 0;
            foreach (GenericEntry result in report.Entries) // we have to loop through and find the totals we want and do our custom calculations
            {
                int resultPageViewsMetric;
                int resultVisitsMetric;
                double resultAveragePageViewsMetric;
                ReportItem resultItem;

                // Convert.ToInt32 expects whole-number strings. A value such as "12.5" throws
                // FormatException instead of being rounded.
                resultPageViewsMetric = Convert.ToInt32(result.Metrics.First(m => (string.Equals((string)m.Key, (string)_metrics.pageviews))).Value);
                resultVisitsMetric = Convert.ToInt32(result.Metrics.First(m => (string.Equals((string)m.Key, (string)_metrics.visits))).Value);
                // The daily value is page views divided by visits through GetRatio. For example,
                // 10 page views and 2 visits give 5.
                resultAveragePageViewsMetric = EkFunctions.GetRatio((double)resultPageViewsMetric, (double)resultVisitsMetric);

                resultItem = GetTrendReportItem(result);                
                resultItem.Value = resultAveragePageViewsMetric;
                analyticsReport.Add(resultItem);
                totalPageViews += resultPageViewsMetric;
                totalVisits += resultVisitsMetric;
            }
            // The total is the ratio of the summed counts, not the mean of the daily ratios. Days
            // of 10/2 (5) and 30/10 (3) give 40/12, about 3.33, rather than 4.
            analyticsReport.Total = EkFunctions.GetRatio((double)totalPageViews, (double)totalVisits); // our custom total            

            // Padded days get a value of 0. They do not affect the total, which was computed
            // before padding.
            return this.AddMissingDays(startDate, endDate, analyticsReport);
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Retrieves a list of average time on site from the website sorted by day.
        /// </summary>
        public override TrendReportData GetTimeOnSiteTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            throw new NotImplementedException();
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Retrieves a list of bounce rates from the website sorted by day.
        /// </summary>
        public override TrendReportData GetBounceRateTrend(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            throw new NotImplementedException();
        }

        // ----------------------------------------------------------------------
        /// <summary>
        /// Retrieves a trend report.
        /// </summary>
        public override TrendReportData GetReportTrend(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Placeholder value. Every case that reaches the request below assigns baseMetric
            // first.
            Metric baseMetric = (Metric)(string)null;
            switch (reportName)
            {
                // The first four report types return straight from their dedicated methods, which
                // also compute Total.
                case ReportType.Visits:
                    return GetVisitsTrend(startDate, endDate, criteria);
                case ReportType.AbsoluteUniqueVisitors:
                    return GetAbsoluteUniqueVisitorsTrend(startDate, endDate, criteria);
                case ReportType.PageViews:
                    return GetPageViewsTrend(startDate, endDate, criteria);
                case ReportType.AveragePageViews:
                    return GetAveragePageViewsTrend(startDate, endDate, criteria);
                // RepeatVisitors is the only case that falls through to the shared code below, and
                // it queries the daily visitors metric.
                case ReportType.RepeatVisitors:
                    baseMetric = _metrics.dailyVisitors;
                    break;
                // Any other report type throws before a request is made.
                default:
                    throw new NotImplementedException();
            }
            TrendReportData analyticsReport = new TrendReportData();
            OmnitureSiteCatalystReport report;

            // Same "overtime" request shape as the dedicated trend methods, with the chosen
            // baseMetric as the single metric.
            report = this.SiteCatalystReport.RequestReport(_reportsuiteid, new Dimension[] { _dimensions.date }, new Metric[] { baseMetric }, startDate, endDate, criteria, "overtime");
            
            // Unlike the dedicated methods, this path never assigns analyticsReport.Total.
            foreach (GenericEntry result in report.Entries) // we have to loop through and find the totals we want and do our custom calculations
            {
                double resultMetric;
                ReportItem resultItem;

                // Convert.ToInt32 requires a whole-number string; the int result is then widened
                // to double.
                resultMetric = Convert.ToInt32(result.Metrics.First(m => (string.Equals((string)m.Key, (string)baseMetric))).Value);
                resultItem = GetTrendReportItem(result);
                resultItem.Value = resultMetric;
                analyticsReport.Add(resultItem);
            }            

            // Pads days without entries, just like the dedicated trend methods.
            return this.AddMissingDays(startDate, endDate, analyticsReport);
        }

        public override AnalyticsReportData GetBrowsers(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Ranked browser rows with page views and daily visitors; the browser dimension is
            // appended after any existing criteria dimensions.
            Metric[] metrics = new Metric[]
            {
                _metrics.pageviews,
                _metrics.dailyVisitors
            };
            criteria.Dimensions.Add(_dimensions.browser);
            return GetSiteReport(metrics, startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetOperatingSystems(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Same pattern with the operating system dimension, daily visitors and page views.
            Metric[] metrics = new Metric[]
            {
                _metrics.dailyVisitors,
                _metrics.pageviews
            };
            criteria.Dimensions.Add(_dimensions.operatingSystem);
            return GetSiteReport(metrics, startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetPlatforms(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            throw new NotImplementedException();
        }

        public override AnalyticsReportData GetScreenColors(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Screen-color rows counted by daily visitors.
            Metric[] metrics = new Metric[]
            {
                _metrics.dailyVisitors
            };
            criteria.Dimensions.Add(_dimensions.screenColors);
            return GetSiteReport(metrics, startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetScreenResolutions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Screen-resolution rows counted by daily visitors.
            Metric[] metrics = new Metric[]
            {
                _metrics.dailyVisitors
            };
            criteria.Dimensions.Add(_dimensions.screenResolution);
            return GetSiteReport(metrics, startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetFlashVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            throw new NotImplementedException();
        }

        public override AnalyticsReportData GetJavaSupport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Java-enabled rows counted by daily visitors.
            Metric[] metrics = new Metric[]
            {
                _metrics.dailyVisitors
            };
            criteria.Dimensions.Add(_dimensions.javaEnabled);
            return GetSiteReport(metrics, startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetNetworkLocations(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Network-location rows with daily visitors and page views.
            Metric[] metrics = new Metric[]
            {
                _metrics.dailyVisitors,
                _metrics.pageviews
            };
            criteria.Dimensions.Add(_dimensions.networkLocation);
            return GetSiteReport(metrics, startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetHostnames(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            throw new NotImplementedException();
        }

        public override AnalyticsReportData GetConnectionSpeeds(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Connection-speed rows counted by daily visitors.
            Metric[] metrics = new Metric[]
            {
                _metrics.dailyVisitors
            };
            criteria.Dimensions.Add(_dimensions.connectionSpeed);
            return GetSiteReport(metrics, startDate, endDate, criteria);            
        }

        public override AnalyticsReportData GetUserDefinedValue(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            throw new NotImplementedException();
        }

        public override AnalyticsReportData GetDirectTraffic(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Source rows restricted by two EqualTo filters on medium, one for _DIRECT and one for
            // _SELF. How the two filters combine is decided by the criteria's filter collection
            // and the requestor. No metrics are passed, so CommonSiteMetrics is used.
            criteria.Dimensions.Add(_dimensions.source);
            criteria.DimensionFilters.AddFilter(_dimensions.medium, DimensionFilterOperator.EqualTo, _DIRECT);
            criteria.DimensionFilters.AddFilter(_dimensions.medium, DimensionFilterOperator.EqualTo, _SELF);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetReferringSites(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Source rows restricted to the medium value _REFERRAL, with CommonSiteMetrics.
            criteria.Dimensions.Add(_dimensions.source);
            criteria.DimensionFilters.AddFilter(_dimensions.medium, DimensionFilterOperator.EqualTo, _REFERRAL);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetSearchEngines(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Source rows restricted to the medium value _ORGANIC, with CommonSiteMetrics.
            criteria.Dimensions.Add(_dimensions.source);
            criteria.DimensionFilters.AddFilter(_dimensions.medium, DimensionFilterOperator.EqualTo, _ORGANIC);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetAllTrafficSources(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Source is added before medium, so in the "{0} / {1}" format the source fills {0} and
            // the medium fills {1}. For example, values "alpha" and "Search Engine" give the label
            // "alpha / Search Engine".
            criteria.Dimensions.Add(_dimensions.source);
            criteria.Dimensions.Add(_dimensions.medium);
            return GetSiteReport(startDate, endDate, criteria, "{0} / {1}");
        }

        public override AnalyticsReportData GetKeywords(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // The same dimension is both reported and filtered with DoesNotEqual against _NOTSET,
            // so rows whose keyword equals that constant are excluded by the filter.
            criteria.Dimensions.Add(_dimensions.keyword);
            criteria.DimensionFilters.AddFilter(_dimensions.keyword, DimensionFilterOperator.DoesNotEqual, _NOTSET);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetCampaigns(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Same pattern as GetKeywords, applied to the campaign dimension.
            criteria.Dimensions.Add(_dimensions.campaign);
            criteria.DimensionFilters.AddFilter(_dimensions.campaign, DimensionFilterOperator.DoesNotEqual, _NOTSET);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetAdVersions(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Same pattern as GetKeywords, applied to the ad content dimension.
            criteria.Dimensions.Add(_dimensions.adContent);
            criteria.DimensionFilters.AddFilter(_dimensions.adContent, DimensionFilterOperator.DoesNotEqual, _NOTSET);
            return GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetReportRanked(ReportType reportName, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Each case sets both the metric list and the dimension appended to criteria. The
            // shared GetSiteReport call at the end then issues one ranked request.
            Metric[] metrics = null;
            switch (reportName)
            {
                // Days and TimeOfDay both use the timeVisit dimension, but Days requests visits
                // and page views while TimeOfDay requests instances.
                case ReportType.Days:
                    metrics = new Metric[]
                    {
                        _metrics.visits,
                        _metrics.pageviews                        
                    };
                    criteria.Dimensions.Add(_dimensions.timeVisit);
                    break;
                case ReportType.PageSections:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.siteSection);
                    break;
                // Pages and PageReloads both use the pageTitle dimension; PageReloads swaps page
                // views for the reloads metric.
                case ReportType.Pages:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.pageTitle);
                    break;
                case ReportType.Subdomains:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.hostname);
                    break;
                case ReportType.ExitPaths:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.exitPagePath);
                    break;
                case ReportType.OutgoingFileDownloads:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.linkDownload);
                    break;
                case ReportType.OutgoingLinks:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.linkCustom);
                    break;
                case ReportType.PagesNotFound:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.pagesNotFound);
                    break;
                // The mobile cases from DeviceName through InformationPush all use the mobileViews
                // metric and differ only in the device-attribute dimension.
                case ReportType.DeviceName:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileDeviceName);
                    break;
                case ReportType.DeviceManufacturer:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileManufacturer);
                    break;
                case ReportType.ScreenSize:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileScreenSize);
                    break;
                case ReportType.ScreenHeight:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileScreenHeight);
                    break;
                case ReportType.ScreenWidth:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileScreenWidth);
                    break;
                case ReportType.CookiesSupport:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileCookieSupport);
                    break;
                case ReportType.ImageSupport:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileImageSupport);
                    break;
                case ReportType.ColorDepth:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileColorDepth);
                    break;
                case ReportType.Audio:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileAudioSupport);
                    break;
                case ReportType.Video:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileVideoSupport);
                    break;
                case ReportType.DRM:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileDRM);
                    break;
                case ReportType.NetProtocol:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileNetProtocols);
                    break;
                case ReportType.MobileOS:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileOS);
                    break;
                case ReportType.JavaVM:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileJavaVM);
                    break;
                case ReportType.MaxBookmarkurlLength:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileMaxBookmarkUrlLength);
                    break;
                case ReportType.MaxMailUrlLength:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileMaxMailUrlLength);
                    break;
                case ReportType.BrowserMaxURL:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileMaxBrowserUrlLength);
                    break;
                case ReportType.DeviceID:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileDeviceNumberTransmit);
                    break;
                case ReportType.PushToTalk:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobilePushToTalk);
                    break;
                case ReportType.MailCapabilities:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileMailDecoration);
                    break;
                case ReportType.InformationPush:
                    metrics = new Metric[]
                    { 
                        _metrics.mobileViews
                    };
                    criteria.Dimensions.Add(_dimensions.mobileInformationServices);
                    break;
                // Page titles ranked by reloads. GetReportItem copies that value into the item's
                // Reloads.
                case ReportType.PageReloads:
                    metrics = new Metric[]
                    { 
                        _metrics.reloads
                    };
                    criteria.Dimensions.Add(_dimensions.pageTitle);
                    break;
                // Page depth rows carry both visits and page views.
                case ReportType.PageDepth:
                    metrics = new Metric[]
                    { 
                        _metrics.visits,
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.pageDepth);
                    break;
                // Time-of-visit rows counted by instances, which GetReportItem reads as a double.
                case ReportType.TimeOfDay:
                    metrics = new Metric[]
                    { 
                        _metrics.instances
                    };
                    criteria.Dimensions.Add(_dimensions.timeVisit);
                    break;
                // Entry page and search-related cases from here through ReferringDomainOriginals
                // all use page views as their only metric.
                case ReportType.EntryPages:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.landingPagePath);
                    break;
                case ReportType.EntryPageOriginal:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.entryPageOriginal);
                    break;
                case ReportType.SearchKeywords:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.searchKeyword);
                    break;
                case ReportType.PaidSearchKeywords:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.searchEnginePaidKeyword);
                    break;
                case ReportType.NaturalSearchKeywords:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.searchEngineNaturalKeyword);
                    break;
                case ReportType.SearchEngines:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.searchEngine);
                    break;
                case ReportType.PaidSearchEngines:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.searchEnginePaid);
                    break;
                case ReportType.NaturalSearchEngines:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.searchEngineNatural);
                    break;
                case ReportType.SearchEngineRanks:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.searchEngineNaturalPageRank);
                    break;
                case ReportType.ReferringDomains:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.referringDomain);
                    break;
                case ReportType.ReferringDomainOriginals:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.referringDomainOriginal);
                    break;
                // Tracking and Medium rank the source and medium dimensions by visits.
                case ReportType.Tracking:
                    metrics = new Metric[]
                    { 
                        _metrics.visits
                    };
                    criteria.Dimensions.Add(_dimensions.source);
                    break;
                case ReportType.Medium:
                    metrics = new Metric[]
                    { 
                        _metrics.visits
                    };
                    criteria.Dimensions.Add(_dimensions.medium);
                    break;
                // Product names ranked by page views.
                case ReportType.Product:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.productName);
                    break;
                // ReturnFrequency uses visits; CountOfVisits below requests both page views and
                // visits.
                case ReportType.ReturnFrequency:
                    metrics = new Metric[]
                    { 
                        _metrics.visits
                    };
                    criteria.Dimensions.Add(_dimensions.returnFrequency);
                    break;
                case ReportType.CountOfVisits:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews,
                        _metrics.visits
                    };
                    criteria.Dimensions.Add(_dimensions.countOfVisits);
                    break;
                // Region, City and Metropolitan are geographic dimensions counted by daily
                // visitors.
                case ReportType.Region:
                    metrics = new Metric[]
                    { 
                        _metrics.dailyVisitors
                    };
                    criteria.Dimensions.Add(_dimensions.region);
                    break;
                case ReportType.City:
                    metrics = new Metric[]
                    { 
                        _metrics.dailyVisitors
                    };
                    criteria.Dimensions.Add(_dimensions.city);
                    break;
                case ReportType.Metropolitan:
                    metrics = new Metric[]
                    { 
                        _metrics.dailyVisitors
                    };
                    criteria.Dimensions.Add(_dimensions.geoDMA);
                    break;
                // Home page rows counted by visits.
                case ReportType.HomePage:
                    metrics = new Metric[]
                    { 
                        _metrics.visits
                    };
                    criteria.Dimensions.Add(_dimensions.homePage);
                    break;
                // Language and Timezone use the visitors metric here, while GetLanguages above
                // uses daily visitors. GetReportItem writes either one into the item's Visitors.
                case ReportType.Language:
                    metrics = new Metric[]
                    { 
                        _metrics.visitors,
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.language);
                    break;
                case ReportType.Timezone:
                    metrics = new Metric[]
                    { 
                        _metrics.visitors,
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.timezone);
                    break;
                // From DomainName through CookieSupport, daily visitors is the metric, with page
                // views added only for DomainName.
                case ReportType.DomainName:
                    metrics = new Metric[]
                    { 
                        _metrics.dailyVisitors,
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.topLevelDomain);
                    break;
                case ReportType.BrowserType:
                    metrics = new Metric[]
                    { 
                        _metrics.dailyVisitors
                    };
                    criteria.Dimensions.Add(_dimensions.browserType);
                    break;
                case ReportType.BrowserWidth:
                    metrics = new Metric[]
                    { 
                        _metrics.dailyVisitors
                    };
                    criteria.Dimensions.Add(_dimensions.browserWidth);
                    break;
                case ReportType.BrowserHeight:
                    metrics = new Metric[]
                    { 
                        _metrics.dailyVisitors
                    };
                    criteria.Dimensions.Add(_dimensions.browserHeight);
                    break;
                case ReportType.JavaScriptSupport:
                    metrics = new Metric[]
                    { 
                        _metrics.dailyVisitors
                    };
                    criteria.Dimensions.Add(_dimensions.javaScriptEnabled);
                    break;
                case ReportType.JavaScriptVersion:
                    metrics = new Metric[]
                    { 
                        _metrics.dailyVisitors
                    };
                    criteria.Dimensions.Add(_dimensions.javaScriptVersion);
                    break;
                case ReportType.CookieSupport:
                    metrics = new Metric[]
                    { 
                        _metrics.dailyVisitors
                    };
                    criteria.Dimensions.Add(_dimensions.cookiesEnabled);
                    break;
                // State and ZipCode rank by page views.
                case ReportType.State:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.state);
                    break;
                case ReportType.ZipCode:
                    metrics = new Metric[]
                    { 
                        _metrics.pageviews
                    };
                    criteria.Dimensions.Add(_dimensions.zip);
                    break;
                // Unsupported report types throw before criteria is changed, because the switch
                // reaches default without adding a dimension.
                default:
                    throw new NotImplementedException();
            }
            // Called without a format, so each row label is the entry's first dimension value.
            return GetSiteReport(metrics, startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetTopContent(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            throw new NotImplementedException();
        }

        public override AnalyticsReportData GetContentbyTitle(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // The only caller of GetPageReport: page titles with page views as the single metric.
            criteria.Dimensions.Add(_dimensions.pageTitle);
            Metric[] metrics = new Metric[]
            {
                _metrics.pageviews
            };
            return GetPageReport(metrics, startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetTopLandingPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            criteria.Dimensions.Add(_dimensions.landingPagePath);
            // Ranked request with every dimension in criteria, including any the caller supplied
            // before landing page path was appended.
            var report = this.SiteCatalystReport.RequestReport(
                _reportsuiteid,
                criteria.Dimensions.ToArray(),
                new Metric[] { _metrics.pageviews, _metrics.visits },
                startDate,
                endDate,
                criteria,
                "ranked");
            // Totals are filled from the report aggregates before the rows are added.
            AnalyticsReportData analyticsReport = CreateAnalyticsReportData(report);
                   
            foreach (var entry in report.Entries)
            {
                // The row label is always the first dimension. It is the landing page only when
                // criteria had no dimensions before this call, and an entry with no dimensions
                // makes the index throw.
                string resultUrl = entry.Dimensions[0].Value;
                // ReadIntegerValue is called with 0 as its second argument for both metrics. First
                // throws if an entry lacks either metric.
                int pv = EkFunctions.ReadIntegerValue(entry.Metrics.First(m => (string.Equals((string)m.Key, (string)_metrics.pageviews))).Value, 0);
                int visits = EkFunctions.ReadIntegerValue(entry.Metrics.First(m => (string.Equals((string)m.Key, (string)_metrics.visits))).Value, 0);

                // Builds the item directly instead of through GetReportItem, passing page views
                // and visits at the positions shown with zeros in the other numeric slots.
                AnalyticsReportItem item = new AnalyticsReportItem(resultUrl, 0, pv, 0, 0, 0, 0, 0, visits, 0);
                analyticsReport.Add(item);
            }

            return analyticsReport;
        }

        public override AnalyticsReportData GetTopExitPages(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            throw new NotImplementedException();
        }

        public override AnalyticsReportData GetNextPagePaths(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            throw new NotImplementedException();
        }

        public override AnalyticsReportData GetContentDetail(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            throw new NotImplementedException();
        }

        private AnalyticsReportData GetSiteReport(Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria, string format)
        {
            // The central ranked request: dimensions are sent in criteria order, and the report
            // suite ID comes from configuration.
            var report = this.SiteCatalystReport.RequestReport(
                _reportsuiteid,
                criteria.Dimensions.ToArray(),
                metrics,
                startDate,
                endDate,
                criteria,
                "ranked");

            // Totals come from the report aggregates, so they reflect the service's figures, not
            // sums of the returned rows.
            AnalyticsReportData analyticsReport = CreateAnalyticsReportData(report);

            foreach (var result in report.Entries)
            {
                // Each entry becomes one item, labelled using the format passed in.
                analyticsReport.Add(GetSiteReportItem(result, format));
            }

            return analyticsReport;
        }

        private AnalyticsReportData GetSiteReport(Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // No-format overload: labels come from the first dimension.
            return GetSiteReport(metrics, startDate, endDate, criteria, _NOTSET);
        }

        private AnalyticsReportData GetSiteReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria, string format)
        {
            // Uses the constructor's CommonSiteMetrics with the caller's format.
            return GetSiteReport(this.CommonSiteMetrics, startDate, endDate, criteria, format);
        }

        private AnalyticsReportData GetSiteReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Uses CommonSiteMetrics with no format; the traffic-source and keyword methods go
            // through this overload.
            return GetSiteReport(this.CommonSiteMetrics, startDate, endDate, criteria, _NOTSET);
        }

        private AnalyticsReportData CreateAnalyticsReportData(OmnitureSiteCatalystReport report)
        {
            AnalyticsReportData analyticsReport = new AnalyticsReportData();

            // Only aggregate names matching the switch labels are recorded; other aggregates, such
            // as daily visitors, are ignored.
            foreach (var aggregate in report.Aggregates)
            {
                switch ((string)aggregate.MetricName)
                {
                    case "visits":
                        // The (int) cast truncates the double toward zero, so an aggregate of 12.9
                        // becomes 12. Only timeOnPage keeps its double value.
                        analyticsReport.TotalVisits = (int)aggregate.MetricValue;
                        break;
                    case "pageViews":
                        analyticsReport.TotalPageViews = (int)aggregate.MetricValue;
                        break;
                    case "timeOnPage":
                        analyticsReport.TotalTimeOnPage = aggregate.MetricValue;
                        break;
                    case "bounces":
                        analyticsReport.TotalBounces = (int)aggregate.MetricValue;
                        break;
                    case "exits":
                        analyticsReport.TotalExits = (int)aggregate.MetricValue;
                        break;
                    case "entrances":
                        analyticsReport.TotalEntrances = (int)aggregate.MetricValue;
                        break;
                    case "newVisits":
                        analyticsReport.TotalNewVisits = (int)aggregate.MetricValue;
                        break;
                }
            }

            // The result count is copied from the report, independent of how many entries were
            // returned.
            analyticsReport.TotalResults = report.TotalResults;

            return analyticsReport;
        }

        private AnalyticsReportItem GetSiteReportItem(GenericEntry result, string format)
        {
            // contained in the GenericEntry are Metrics and Dimensions.
            // It's up to us to parse out the ones we want for the report.
            return GetReportItem(result, format);
        }

        private AnalyticsReportItem GetSiteReportItem(GenericEntry result)
        {
            // Convenience overload that labels rows from the first dimension.
            return GetSiteReportItem(result, _NOTSET);
        }

        private AnalyticsReportData GetPageReport(Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Same ranked request as GetSiteReport, but rows are built with GetPageReportItem,
            // which never applies a format.
            var report = this.SiteCatalystReport.RequestReport(
                _reportsuiteid,
                criteria.Dimensions.ToArray(),
                metrics,
                startDate,
                endDate,
                criteria,
                "ranked");

            AnalyticsReportData analyticsReport = CreateAnalyticsReportData(report);

            foreach (var result in report.Entries)
            {
                analyticsReport.Add(GetPageReportItem(result));
            }

            return analyticsReport;
        }

        private AnalyticsReportData GetPageReport(DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Page report using CommonPageMetrics.
            return GetPageReport(this.CommonPageMetrics, startDate, endDate, criteria);
        }

        private AnalyticsReportItem GetPageReportItem(GenericEntry result)
        {
            // Always passes an empty format, so the label is the first dimension value.
            return GetReportItem(result, string.Empty);
        }

        private AnalyticsReportItem GetReportItem(GenericEntry result, string format)
        {
            AnalyticsReportItem reportItem;
            // Every count starts at zero, so metrics absent from the entry stay 0 on the returned
            // item.
            string resultDimension = "";
            int pageViews = 0;
            int exits = 0;
            double instances = 0.0;
            int entries = 0;
            int visitors = 0;            
            double timeOnPage = 0.0;
            int visits = 0;
            int mobileViews = 0;
            int reloads = 0;

            // This is the value for the row's dimension
            if (result.Dimensions.Count > 0)
            {
                // Without a format, the label is the first dimension's value; any further
                // dimensions do not appear in the label.
                if (string.IsNullOrEmpty(format))
                {
                    resultDimension = result.Dimensions[0].Value;
                }
                else
                {
                    // The string array is passed to string.Format as its argument array, so
                    // dimension i fills placeholder {i}. A format with more placeholders than
                    // dimensions throws FormatException.
                    string[] formatArgs = new string[result.Dimensions.Count];
                    for (int i=0; i<result.Dimensions.Count; i++)
                    {
                        formatArgs[i] = result.Dimensions[i].Value;
                    }
                    resultDimension = string.Format(format, formatArgs);
                }
            }

            // Here we start to add up our metrics that we want to display
            for (int j = 0; j < result.Metrics.Count(); j++)
            {
                // Walks the entry's metrics in their stored order. A metric is copied only when
                // its key string matches one of the case labels below.
                KeyValuePair<Metric, string> m = result.Metrics.ElementAt(j); 
                switch ((string)m.Key)
                {
                    case "pageViews":
                        // Each case fetches its value again through the matching _metrics key,
                        // then parses it with 0 as the fallback argument.
                        m = result.Metrics.First(mm => (string.Equals((string)mm.Key, (string)_metrics.pageviews)));
                        pageViews = EkFunctions.ReadIntegerValue(m.Value, 0);
                        break;

                    case "mobileViews":
                        m = result.Metrics.First(mm => (string.Equals((string)mm.Key, (string)_metrics.mobileViews)));
                        mobileViews = EkFunctions.ReadIntegerValue(m.Value, 0);
                        break;

                    case "exits":
                        m = result.Metrics.First(mm => (string.Equals((string)mm.Key, (string)_metrics.exits)));
                        exits = EkFunctions.ReadIntegerValue(m.Value, 0);
                        break;

                    // The "entries" label is read through the _metrics.entrances key.
                    case "entries":
                        m = result.Metrics.First(mm => (string.Equals((string)mm.Key, (string)_metrics.entrances)));
                        entries = EkFunctions.ReadIntegerValue(m.Value, 0);
                        break;

                    case "instances":
                        m = result.Metrics.First(mm => (string.Equals((string)mm.Key, (string)_metrics.instances)));
                        // Instances is the one metric parsed as a double, with 0.0 as the fallback
                        // argument.
                        instances = EkFunctions.ReadDoubleValue(m.Value, 0.0);
                        break;

                    case "visits":
                        m = result.Metrics.First(mm => (string.Equals((string)mm.Key, (string)_metrics.visits)));
                        visits = EkFunctions.ReadIntegerValue(m.Value, 0);
                        break;

                    case "reloads":
                        m = result.Metrics.First(mm => (string.Equals((string)mm.Key, (string)_metrics.reloads)));
                        reloads = EkFunctions.ReadIntegerValue(m.Value, 0);
                        break;

                    // Both visitors and visitorsDaily write to the same local. If an entry has
                    // both, the one enumerated later wins.
                    case "visitors":
                        m = result.Metrics.First(mm => (string.Equals((string)mm.Key, (string)_metrics.visitors)));
                        visitors = EkFunctions.ReadIntegerValue(m.Value, 0);
                        break;

                    case "visitorsDaily":
                        m = result.Metrics.First(mm => (string.Equals((string)mm.Key, (string)_metrics.dailyVisitors)));
                        visitors = EkFunctions.ReadIntegerValue(m.Value, 0);
                        break;

                }
            }
            // Items get a Date only when the entry carries the date dimension. Ranked reports
            // built here normally do not request it.
            if (result.Dimensions.Exists(d => (string.Equals((string)d.Key, (string)_dimensions.date))))
            {
                // The date value must be exactly eight digits in year, month, day order;
                // ParseExact throws FormatException otherwise.
                DateTime date1 = DateTime.ParseExact(result.Dimensions.First(d => (string.Equals((string)d.Key, (string)_dimensions.date))).Value, "yyyyMMdd", null);
                reportItem = new AnalyticsReportItem(resultDimension, 0, pageViews, 0, 0.0, 0.0, 0, exits, entries, 0, date1);    
            }
            else
            {
                reportItem = new AnalyticsReportItem(resultDimension, 0, pageViews, 0, 0.0, 0.0, 0, exits, entries, 0);
            }
            
            // Values not covered by the constructor arguments are set through properties, after
            // the item has been built.
            reportItem.TimeOnPage = timeOnPage;
            reportItem.Instances = instances;
            reportItem.Visits = visits;
            reportItem.MobileViews = mobileViews;
            reportItem.Reloads = reloads;
            reportItem.Visitors = visitors;
            
            return reportItem;
        }

        /// <summary>
        /// A helper method that is used when processing trend reports to find the
        /// total values. Since all we know is the metric, we need to find the total
        /// from that metric and return it.
        /// </summary>
        /// <param name="report">The report</param>
        /// <param name="metric">The metric we're looking for in the results</param>
        private double FindAggregateValue(OmnitureSiteCatalystReport report, Metric metric)
        {
            // Returns the value of the first aggregate whose name matches the metric key, compared
            // ordinally.
            foreach (var result in report.Aggregates)
            {
                if (string.Equals((string)result.MetricName, (string)metric))
                {
                    return result.MetricValue;
                }
            }

            // 0.0 is returned when no aggregate matches, so a missing total reads as zero instead
            // of failing.
            return 0.0;
        }

        private ReportItem GetTrendReportItem(GenericEntry result) // used by GetVisitsTrend, GetAbsoluteUniqueVisitorsTrend, GetPageVIewsTrend, GetAveragePageViewsTrend and GetReportTrend
        {
            ReportItem retItem = new ReportItem();
            // Requires the date dimension: First throws when it is absent, and ParseExact throws
            // when the value is not in year, month, day digit form.
            DateTime resultDimension = DateTime.ParseExact(result.Dimensions.First(d => string.Equals((string)d.Key, (string)_dimensions.date)).Value, "yyyyMMdd", null);
            // The Name uses current-culture DateTime.ToString(), the same form AddMissingDays
            // gives the rows it pads.
            retItem.Name = resultDimension.ToString();
            retItem.Date = resultDimension;
            // The Value is left unset here; each caller assigns it from the metric it requested.
            return retItem;
        }
    }

    #endregion
}
