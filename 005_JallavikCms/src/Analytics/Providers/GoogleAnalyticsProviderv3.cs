/*
 * Implements an analytics data provider that answers the CMS's report calls with Google Analytics
 * data, fetched through one of two requestors. Initialize copies the provider configuration into
 * instance fields and one static cache interval. The requestors are created lazily from those
 * fields on first use, so Initialize must run before any report call. Ranked report methods add
 * their dimensions and filters to the caller's criteria and then use GetSiteReport, GetPageReport
 * or their own conversion loop. Trend methods request a date dimension with one or two metrics
 * through GetTrendReport. The request helpers use the OAuth2 requestor when an email address is
 * configured and the older requestor otherwise, and entries are converted metric by metric into
 * report items whose totals come from aggregates or summed rows.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;


using Jallavik.Cms.Analytics;
using Jallavik.Cms.Analytics.Reporting;
using Jallavik.Cms.Analytics.Providers.Google;
using Jallavik.Cms.Analytics.Providers.Google.OAuth2;

using Jallavik.Cms.Common;



namespace Jallavik.Cms.Analytics.Providers
{
    using IAnalytics = Jallavik.Cms.Interfaces.Analytics.Provider;
    /// <summary>
    /// The Google API Provider for Version 3.0
    /// </summary>
    public class GoogleAnalyticsProviderv3 : AnalyticsDataProvider, IGoogleAnalyticsProviderv3
    {
        /// <summary>
        /// Keys read from the provider's NameValueCollection in Initialize; the description,
        /// AuthValuesEncrypted and CacheInterval keys are used there as literals instead.
        /// </summary>
        private const string _USERATTRIBUTE = "Username";
        private const string _PWDATTRIBUTE = "Password";
        private const string _ENDPOINTATTRIBUTE = "Endpoint";
        private const string _APIKEYATTRIBUTE = "ApiKey";
        private const string _VERSIONATTRIBUTE = "Version";
        private const string _PROFILEIDATTRIBUTE = "ProfileId";
        private const string _USERACCOUNTATTRIBUTE = "UserAccount";
        private const string _ANALYTICSTRACKINGCODEATTRIBUTE = "GoogleAnalyticsTrackingCodePath";
        /// <summary>
        /// Settings for the OAuth2 requestor; a non-empty email address on its own switches every
        /// report request to that requestor (see IsOAuthConfigured).
        /// </summary>
        private const string __EMAILATTRIBUTE = "EmailAddress";
        private const string __KEYFILEPWDATTRIBUTE = "KeyFilePassword";
        private const string __KEYFILEPATHATTRIBUTE = "KeyFilePath";
        private const string _SITEURLATTRIBUTE = "SiteURL";

        /// <summary>
        /// OAuth2 credentials, filled by Initialize and passed to ReportRequestorOAuth2 the first
        /// time GaReport is read.
        /// </summary>
        private string _emailAddress = string.Empty;
        private string _keyFilePassword = string.Empty;
        private string _keyFilePath = string.Empty;

        /// <summary>
        /// When true, which is the default unless AuthValuesEncrypted is configured, Initialize
        /// passes the configured user name and password through EncodeString before storing them.
        /// </summary>
        private bool _authValuesEncrypted = true;

        /// <summary>
        /// Credentials for the non-OAuth requestors; GoogleReport and GoogleFeed both receive these
        /// values when they are created.
        /// </summary>
        private string _username = string.Empty;
        private string _password = string.Empty;

        /// <summary>
        /// Profile id parsed from config; it is sent with every non-OAuth report request, passed as
        /// a string to the OAuth2 requestor, and used to request the segment list.
        /// </summary>
        private int _profileid = 0;
        private string _useraccount = string.Empty;
        /// <summary>
        /// Default endpoint. Initialize replaces it with the Endpoint setting, then resets it to
        /// this same URL whenever the Version setting parses to 3 or more.
        /// </summary>
        private string _endpoint = "https://www.googleapis.com/analytics/v3/data/";
        private string _apikey = string.Empty;
        /// <summary>
        /// Starts at 3, but Initialize always overwrites it, because a missing Version is first
        /// written into the config as 0.2 and then read back.
        /// </summary>
        private decimal _version = 3;
        private string _analyticstrackingcodepath = string.Empty;
        private string _siteurl = string.Empty;
        /// <summary>
        /// Static, so every instance shares one value and the most recent Initialize that parses a
        /// CacheInterval sets it for all of them; only the OAuth2 requestor is given it.
        /// </summary>
        private static int _cacheinterval = 0;

        /// <summary>
        /// Static cookie name returned by GetSegmentFilterCookieName, identical for every instance.
        /// </summary>
        private static string _segmentFilterCookieName = "JallavikGoogleAnalyticsSegmentFilterIds";

        /// <summary>
        /// Requestors created lazily by GaReport, GoogleReport and GoogleFeed; each is built once
        /// and then reused, so later changes to the fields it was built from do not reach it.
        /// </summary>
        private ReportRequestorOAuth2 _oAuthGoogleReport;
        private ReportRequestorv3 googleReport;

        private FeedRequestorv3 googleFeed;

        /// <summary>
        /// Literal dimension values used as filters: direct traffic keeps source equal to (direct),
        /// referring sites and search engines keep medium equal to referral or organic, and the
        /// keyword, campaign and ad content reports drop rows whose value is (not set).
        /// </summary>
        const string _NOTSET = "(not set)";
        const string _DIRECT = "(direct)";
        const string _ORGANIC = "organic";
        const string _REFERRAL = "referral";

        /// <summary>
        /// Every report method takes its dimension and metric keys from these two instances, and
        /// GetDimensions and GetMetrics hand out the same objects.
        /// </summary>
        private IAnalytics.IDimensions _dimensions = new Google.GoogleDimensions();
        private IAnalytics.IMetrics _metrics = new Google.GoogleMetrics();
        /// <summary>
        /// Metric sets filled in the constructor from the _metrics instance, so they hold the same
        /// keys that the lookups below compare against.
        /// </summary>
        private IAnalytics.Metric[] CommonSiteMetrics;
        private IAnalytics.Metric[] CommonPageMetrics;
        /// <summary>
        /// Dimension and metric names handed out by GetDisAllowSegmentDimensionsMetrics; callers
        /// get the same list instance, so any change they make persists for later callers.
        /// </summary>
        List<string> _disallowedSegmentDimensionsMetrics;
        /// <summary>
        /// Constructor
        /// </summary>
        public GoogleAnalyticsProviderv3()
        {
            // Metric set requested by GetSiteReport and GetPageReport. It must contain every
            // metric that GetBaseReportItem and GetSiteReportItem read, because they look each one
            // up with First, which throws InvalidOperationException when a key is missing.
            CommonSiteMetrics = new IAnalytics.Metric[]
            {
                _metrics.visits,
                _metrics.pageviews,
                _metrics.uniquePageviews,
                _metrics.timeOnSite,
                _metrics.newVisits,
                _metrics.bounces,
                _metrics.exits,
                _metrics.entrances,
                _metrics.timeOnPage
            };

            // Page-level set: the site set without visits and timeOnSite.
            CommonPageMetrics = new IAnalytics.Metric[]
            {
                _metrics.pageviews,
                _metrics.uniquePageviews,
                _metrics.timeOnPage,
                _metrics.newVisits,
                _metrics.bounces,
                _metrics.exits,
                _metrics.entrances
            };

            // Plain-string names of dimensions and metrics, returned to callers through
            // GetDisAllowSegmentDimensionsMetrics.
            _disallowedSegmentDimensionsMetrics = new List<string>(new string[] {
                "date",
                "day",
                "latitude",
                "longitude",
                "month",
                "week",
                "year",
                "secondPagePath",
                "transactionId",
                "searchDestinationPage",
                "searchStartPage",
                "nextPagePath",
                "previousPagePath",
                "visitors",
                "adCost",
                "adClicks",
                "CPC",
                "CPM",
                "CTR",
                "impressions"
            });
        }

        /// <summary>
        /// Order matters here. Missing description, ApiKey, Version, UserAccount and ProfileId
        /// entries are written into config first, so the reads further down see those defaults
        /// instead of empty values, and base.Initialize receives the modified collection. For
        /// example, with no Version key the config gets 0.2, so _version becomes 0.2; that is below
        /// 3, so the endpoint stays as configured or at its default. A null config throws
        /// ArgumentNullException before anything is changed.
        /// </summary>
        public override void Initialize(string name, NameValueCollection config)
        {
            if (config == null)
            {
                throw new ArgumentNullException("config");
            }

            // A null or empty provider name falls back to Google before it reaches
            // base.Initialize.
            if (string.IsNullOrEmpty(name))
            {
                name = "Google";

            }
            if (string.IsNullOrEmpty(config["description"]))
            {
                // Remove before Add keeps a single value: NameValueCollection.Add appends to an
                // existing key, so a present but empty entry would otherwise end up holding two
                // values.
                config.Remove("description");
                config.Add("description", "GoogleAnalytics Provider");
            }
            if (string.IsNullOrEmpty(config["ApiKey"]))
            {
                config.Remove("ApiKey");
                config.Add("ApiKey", "YOUR_API_KEY");
            }

            if (string.IsNullOrEmpty(config["Version"]))
            {
                config.Remove("Version");
                config.Add("Version", "0.2");
            }
            if (string.IsNullOrEmpty(config["UserAccount"]))
            {
                config.Remove("UserAccount");
                config.Add("UserAccount", "YOUR_USER_ACCOUNT");
            }
            // Because this fills an empty ProfileId, the non-empty check before _profileid is read
            // always passes once Initialize reaches it.
            if (string.IsNullOrEmpty(config[_PROFILEIDATTRIBUTE]))
            {
                config.Remove(_PROFILEIDATTRIBUTE);
                config.Add(_PROFILEIDATTRIBUTE, "YOUR_PROFILE_ID");
            }
            // Only a present AuthValuesEncrypted key changes the flag, read through
            // GetBoolFromYesNo; an absent key leaves the flag true.
            if ((config["AuthValuesEncrypted"]) != null)
            {
                _authValuesEncrypted = EkFunctions.GetBoolFromYesNo(config["AuthValuesEncrypted"]);
            }

            #region User
            // Both branches read the user name and password through ReadDbString; the flagged
            // branch also passes the result to EncodeString with false as its first argument.
            // Empty settings leave both fields as empty strings.
            if (_authValuesEncrypted == true)
            {
                if (!(string.IsNullOrEmpty(config[_USERATTRIBUTE])))
                {
                    _username = EkFunctions.EncodeString(false, EkFunctions.ReadDbString(config[_USERATTRIBUTE]));
                }
                if (!(string.IsNullOrEmpty(config[_PWDATTRIBUTE])))
                {
                    _password = EkFunctions.EncodeString(false, EkFunctions.ReadDbString(config[_PWDATTRIBUTE]));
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
            // Parsed as an integer, with 0 given as the second argument to ReadIntegerValue.
            if (!(string.IsNullOrEmpty(config[_PROFILEIDATTRIBUTE])))
            {
                _profileid = EkFunctions.ReadIntegerValue(config[_PROFILEIDATTRIBUTE], 0);
            }
            if (!(string.IsNullOrEmpty(config[_USERACCOUNTATTRIBUTE])))
            {
                _useraccount = config[_USERACCOUNTATTRIBUTE].ToString();
            }
            // A configured Endpoint is stored here but can still be replaced by the Version check
            // below, because that check runs afterwards.
            if (!(string.IsNullOrEmpty(config[_ENDPOINTATTRIBUTE])))
            {
                _endpoint = config[_ENDPOINTATTRIBUTE].ToString();
            }
            if (!(string.IsNullOrEmpty(config[_APIKEYATTRIBUTE])))
            {
                _apikey = config[_APIKEYATTRIBUTE].ToString();
            }
            if (!(string.IsNullOrEmpty(config[__EMAILATTRIBUTE])))
            {
                _emailAddress = config[__EMAILATTRIBUTE].ToString();
            }
            if (!(string.IsNullOrEmpty(config[__KEYFILEPWDATTRIBUTE])))
            {
                _keyFilePassword = config[__KEYFILEPWDATTRIBUTE].ToString();
            }
            if (!(string.IsNullOrEmpty(config[__KEYFILEPATHATTRIBUTE])))
            {
                _keyFilePath = config[__KEYFILEPATHATTRIBUTE].ToString();

            }
            // Version is parsed as a decimal. A value of 3 or more forces the v3 data URL and
            // overrides any Endpoint setting, while lower values keep the endpoint read above.
            // With the default 0.2 written earlier, this branch runs but the override does not.
            if (!(string.IsNullOrEmpty(config[_VERSIONATTRIBUTE])))
            {
                _version = EkFunctions.ReadDecimalValue(config[_VERSIONATTRIBUTE].ToString(), 0);
                if (_version >= 3)
                {
                    //switch end point based on version
                    _endpoint = "https://www.googleapis.com/analytics/v3/data/";
                }
            }
            if (!(string.IsNullOrEmpty(config[_ANALYTICSTRACKINGCODEATTRIBUTE])))
            {
                _analyticstrackingcodepath = config[_ANALYTICSTRACKINGCODEATTRIBUTE].ToString();
            }
            if (!(string.IsNullOrEmpty(config[_SITEURLATTRIBUTE])))
            {
                _siteurl = config[_SITEURLATTRIBUTE].ToString();
            }
            #endregion
            // CacheInterval must parse as an int; a non-numeric value leaves the shared static
            // unchanged, so it keeps 0 or whatever another instance set.
            if (!(string.IsNullOrEmpty(config["CacheInterval"])))
            {
                int interval = 0;
                if (int.TryParse(config["CacheInterval"], out interval))
                {
                    _cacheinterval = interval;
                }
            }

            // Called last so the base provider sees the defaults added above.
            base.Initialize(name, config);
        }

        #region IGoogleAnalyticsProvider Members

        /// <summary>
        /// Built on first read from the user name, password, endpoint, version and API key as they
        /// stand at that moment, then reused. A read before Initialize captures the field
        /// initializers instead.
        /// </summary>
        public ReportRequestorv3 GoogleReport 
        { 
            get
            {
                if (googleReport == null)
                {
                    googleReport = new ReportRequestorv3(_username, _password, _endpoint, 0, _version, _apikey);                   
                }
                return googleReport;
            }        
        }

        /// <summary>
        /// OAuth2 requestor, built once from the email address, the key file password and path, the
        /// profile id as a string and the shared cache interval. The request helpers use it instead
        /// of GoogleReport whenever IsOAuthConfigured is true.
        /// </summary>
        public ReportRequestorOAuth2 GaReport
        {
            get
            {
                if (this._oAuthGoogleReport == null)
                {
                    this._oAuthGoogleReport = new ReportRequestorOAuth2(
                        _emailAddress
                        , _keyFilePassword
                        , _keyFilePath
                        , this._profileid.ToString()
                        , _cacheinterval
                        );
                }
                return _oAuthGoogleReport;
            }
        }

        /// <summary>
        /// Feed requestor built with the same arguments as GoogleReport, with the provider Name
        /// copied onto it at creation. GetSegments goes through it whether or not OAuth2 is
        /// configured.
        /// </summary>
        public FeedRequestorv3 GoogleFeed 
        {
            get
            {
                if (googleFeed == null)
                {
                    googleFeed = new FeedRequestorv3(_username, _password, _endpoint, 0, _version, _apikey);
                    googleFeed.Name = Name;
                }
                return googleFeed;
            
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

        public int GetProfileId()
        {
            return _profileid;
        }

        public string GetKeyFilePath()
        {
            return _keyFilePath;
        }

        public string GetEmailAddress()
        {
            return _emailAddress;
        }

        public override string GetURL()
        {
            return _siteurl;
        }

        /// <summary>
        /// Combines this provider's runtime type with the configured user account and tracking code
        /// path.
        /// </summary>
        public override BeaconData GetBeaconData()
        {
            return new BeaconData(this.GetType(), GetUserAccount(), GetTrackingCodePath());
        }

        /// <summary>
        /// Each call requests the segment list for the configured profile through GoogleFeed, and
        /// GetReportSegment calls this once per AnalyticsSegment lookup.
        /// </summary>
        public override List<SegmentData> GetSegments()
        {

            return GoogleFeed.RequestSegments(this._profileid);

        }

        public override bool AllowSorting()
        {
            return true;
        }

        public override IAnalytics.IMetrics GetMetrics()
        {

            return _metrics;
        }
        public override IAnalytics.IDimensions GetDimensions()
        {

            return _dimensions;
        }
        #endregion



        /// <summary>
        /// Returns the static value, so every instance reports the interval set by the last
        /// Initialize that parsed one.
        /// </summary>
        public int GetCacheInterval()
        {
            return GoogleAnalyticsProviderv3._cacheinterval;
        }

        public List<string> GetDisAllowSegmentDimensionsMetrics()
        {
            return _disallowedSegmentDimensionsMetrics;
        }
        public override string GetSegmentFilterCookieName()
        {
            return GoogleAnalyticsProviderv3._segmentFilterCookieName;
        }
        /// <summary>
        /// LIST ALL THE STANDARD REPORTS THIS PROVIDER SUPPORTS
        /// </summary>
        public override List<Jallavik.Cms.Analytics.Provider.ReportDefinition> GetReportDefinitions()
        {
            // A new empty list is returned on every call, so no standard report definitions are
            // listed by this provider.
            List<Jallavik.Cms.Analytics.Provider.ReportDefinition> supportedReports = new List<Jallavik.Cms.Analytics.Provider.ReportDefinition>();
            return supportedReports;
        }
        /// <summary>
        /// Get a List of locations for Site Traffic
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetLocations(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            // The dimension is added only when absent, so a criteria that already holds it gets no
            // duplicate. The caller's criteria is changed in place and keeps the dimension after
            // the call. Add appends, and GetBaseReportItem names each row from the first result
            // dimension, so dimensions the caller placed earlier can name the rows instead.
            if (!(criteria.Dimensions.Contains(_dimensions.country)))
            {
                criteria.Dimensions.Add(_dimensions.country);
            }

            return this.GetSiteReport(startDate, endDate, criteria);
            
        }

        public override AnalyticsReportData GetNewVsReturningVisitors(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {

            
            // Same pattern as GetLocations; visitorType splits the site report into new and
            // returning visitor rows.
            if (!(criteria.Dimensions.Contains(_dimensions.visitorType)))
            {
                criteria.Dimensions.Add(_dimensions.visitorType);
            }
            
            return this.GetSiteReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Get a List of Browser Languages for Site Traffic
        /// </summary>
        /// <param name="startDate"></param>
        /// <param name="endDate"></param>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public override AnalyticsReportData GetLanguages(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {

            // Same pattern as GetLocations, using the language dimension.
            if (!(criteria.Dimensions.Contains(_dimensions.language)))
            {
                criteria.Dimensions.Add(_dimensions.language);
            }
            return this.GetSiteReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Maps a trend ReportType to its method. AllContentTrend shares GetPageViewsTrend, and any
        /// type without a case here, such as the ranked report types, throws
        /// NotImplementedException.
        /// </summary>
        public override TrendReportData GetReportTrend(ReportType reportName, DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            switch (reportName)
            {
                case ReportType.VisitsTrend:
                    return GetVisitsTrend(startDate, endDate, criteria);                
                case ReportType.UniqueVisitorsTrend:
                    return GetAbsoluteUniqueVisitorsTrend(startDate, endDate, criteria);                
                case ReportType.PageViewsTrend:
                    return GetPageViewsTrend(startDate, endDate, criteria);
                case ReportType.AvgPageViewsTrend:
                    return GetAveragePageViewsTrend(startDate, endDate, criteria);
                case ReportType.TimeOnSiteTrend:
                    return GetTimeOnSiteTrend(startDate, endDate, criteria);
                case ReportType.BounceRateTrend:
                    return GetBounceRateTrend(startDate, endDate, criteria);
                case ReportType.AllContentTrend:
                    return GetPageViewsTrend(startDate, endDate, criteria);

                default:
                    throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Adds zero-valued items for days with no data. count is the whole days between the two
        /// dates, so a span of exactly seven days gives 7 and checks startDate through startDate
        /// plus 6; the endDate day itself is never checked, and an endDate before startDate gives a
        /// negative count and no padding. Padding runs only when the report has fewer items than
        /// count. For example, 5 items over 7 days adds an item for each checked day whose DayTotal
        /// is 0.
        /// </summary>
        private TrendReportData AddMissingDays(DateTime startDate, DateTime endDate, TrendReportData analyticsReport)
        {
            int count = endDate.Subtract(startDate).Days;
            if (count > analyticsReport.Items.Count)
            {
                for (int i = 0; i < count; i++)
                {

                    if (analyticsReport.DayTotal(startDate.AddDays(i)) == 0)
                    {
                        // The padding item is named by the date's ToString, the same naming
                        // GetTrendReportItem uses for real rows.
                        ReportItem tmpItem = new ReportItem(startDate.AddDays(i).ToString(), 0.0, startDate.AddDays(i));
                        analyticsReport.Add(tmpItem);
                    }
                }
            }

            return analyticsReport;
        }

        /// <summary>
        /// Requests visits by date. The total is the report's visits aggregate, or 0 if none is
        /// returned, not a sum of the rows. Each row becomes a dated ReportItem holding that day's
        /// visits.
        /// </summary>
        public override TrendReportData GetVisitsTrend(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            // Both locals are replaced by GetTrendReport's out parameters. That call sets the
            // segment but not Total or the items.
            GoogleAnalyticsReport report = new GoogleAnalyticsReport();
            TrendReportData analyticsReport = new TrendReportData();

            GetTrendReport(startDate, endDate, criteria, out report, out analyticsReport, new IAnalytics.Dimension[] { _dimensions.date }, new IAnalytics.Metric[] { _metrics.visits });

            analyticsReport.Total = FindAggregateValue(report, _metrics.visits);


            foreach (GenericEntry result in report.Entries)
            {
                // First throws InvalidOperationException if an entry has no visits metric; the
                // same holds for the other trend loops and their metrics.
                double dataValue = Convert.ToDouble(result.Metrics.First(m => m.Key == _metrics.visits).Value);
                ReportItem resultItem = GetTrendReportItem(result);
                resultItem.Value = dataValue;
                analyticsReport.Add(resultItem);

            }


            return AddMissingDays(startDate, endDate, analyticsReport);
        }

        /// <summary>
        /// Uses the visitors metric, with the same row and total handling as GetVisitsTrend.
        /// </summary>
        public override TrendReportData GetAbsoluteUniqueVisitorsTrend(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            GoogleAnalyticsReport report = new GoogleAnalyticsReport();
            TrendReportData analyticsReport = new TrendReportData();
            IAnalytics.Metric baseMetric = _metrics.visitors;

            GetTrendReport(startDate, endDate, criteria, out report, out analyticsReport, new IAnalytics.Dimension[] { _dimensions.date }, new IAnalytics.Metric[] { baseMetric });

            analyticsReport.Total = FindAggregateValue(report, baseMetric);


            foreach (GenericEntry result in report.Entries)
            {
                double dataValue = Convert.ToDouble(result.Metrics.First(m => m.Key == baseMetric).Value);
                ReportItem resultItem = GetTrendReportItem(result);
                resultItem.Value = dataValue;
                analyticsReport.Add(resultItem);

            }

            return AddMissingDays(startDate, endDate, analyticsReport);
        }

        /// <summary>
        /// Same handling as GetVisitsTrend with pageviews; GetReportTrend also routes
        /// AllContentTrend here.
        /// </summary>
        public override TrendReportData GetPageViewsTrend(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            GoogleAnalyticsReport report = new GoogleAnalyticsReport();
            TrendReportData analyticsReport = new TrendReportData();
            IAnalytics.Metric baseMetric = _metrics.pageviews;

            GetTrendReport(startDate, endDate, criteria, out report, out analyticsReport, new IAnalytics.Dimension[] { _dimensions.date }, new IAnalytics.Metric[] { baseMetric });

            analyticsReport.Total = FindAggregateValue(report, baseMetric);


            foreach (GenericEntry result in report.Entries)
            {
                double dataValue = Convert.ToDouble(result.Metrics.First(m => m.Key == baseMetric).Value);
                ReportItem resultItem = GetTrendReportItem(result);
                resultItem.Value = dataValue;
                analyticsReport.Add(resultItem);

            }

            return AddMissingDays(startDate, endDate, analyticsReport);
        }

        /// <summary>
        /// Each day is GetRatio(pageviews, visits). The total is GetRatio over the summed rows, not
        /// an aggregate and not an average of the daily values. For days of 10 pageviews over 5
        /// visits and 30 over 10, the total is computed from 40 and 15.
        /// </summary>
        public override TrendReportData GetAveragePageViewsTrend(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
                GoogleAnalyticsReport report = new GoogleAnalyticsReport();
            TrendReportData analyticsReport = new TrendReportData();

            GetTrendReport(startDate, endDate, criteria, out report, out analyticsReport, new IAnalytics.Dimension[] { _dimensions.date }, new IAnalytics.Metric[] { _metrics.pageviews, _metrics.visits });

            int totalPageviews = 0;
            int totalVisits = 0;

            foreach (GenericEntry result in report.Entries)
            {
                int pageviews = Convert.ToInt32(result.Metrics.First(m => m.Key == _metrics.pageviews).Value);
                int visits = Convert.ToInt32(result.Metrics.First(m => m.Key == _metrics.visits).Value);
                double dataValue = EkFunctions.GetRatio(pageviews, visits);
                ReportItem resultItem = GetTrendReportItem(result);
                resultItem.Value = dataValue;
                analyticsReport.Add(resultItem);

                // Sums are kept as int, so the total is built only from rows returned for the
                // requested range.
                totalPageviews += pageviews;
                totalVisits += visits;
            }


            analyticsReport.Total = EkFunctions.GetRatio(totalPageviews, totalVisits);
            
            return AddMissingDays(startDate, endDate, analyticsReport);
        }

        /// <summary>
        /// Each day is GetRatio(timeOnSite, visits), and the total is GetRatio of the summed time
        /// and the summed visits, as in GetAveragePageViewsTrend.
        /// </summary>
        public override TrendReportData GetTimeOnSiteTrend(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            GoogleAnalyticsReport report = new GoogleAnalyticsReport();
            TrendReportData analyticsReport = new TrendReportData();

            GetTrendReport(startDate, endDate, criteria, out report, out analyticsReport, new IAnalytics.Dimension[] { _dimensions.date }, new IAnalytics.Metric[] { _metrics.timeOnSite, _metrics.visits });

            // Time is summed as a double and visits as an int, matching the types passed to
            // GetRatio per row.
            double totalTimeOnSite = 0;
            int totalVisits = 0;

            foreach (GenericEntry result in report.Entries)
            {
                double timeOnSite = Convert.ToDouble(result.Metrics.First(m => m.Key == _metrics.timeOnSite).Value);
                int visits = Convert.ToInt32(result.Metrics.First(m => m.Key == _metrics.visits).Value);
                double dataValue = EkFunctions.GetRatio(timeOnSite, visits);
                ReportItem resultItem = GetTrendReportItem(result);
                resultItem.Value = dataValue;
                analyticsReport.Add(resultItem);

                totalTimeOnSite += timeOnSite;
                totalVisits += visits;
            }


            analyticsReport.Total = EkFunctions.GetRatio(totalTimeOnSite, totalVisits);
            
            return AddMissingDays(startDate, endDate, analyticsReport);
        }

        /// <summary>
        /// Requests bounces and entrances by date, and each day's value is GetPercent(bounces,
        /// entrances).
        /// </summary>
        public override TrendReportData GetBounceRateTrend(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            GoogleAnalyticsReport report = new GoogleAnalyticsReport();
            TrendReportData analyticsReport = new TrendReportData();

            GetTrendReport(startDate, endDate, criteria, out report, out analyticsReport, new IAnalytics.Dimension[] { _dimensions.date }, new IAnalytics.Metric[] { _metrics.bounces, _metrics.entrances });

            // Totals come from the report aggregates, cast to int so any fraction is dropped,
            // instead of from summing rows as the ratio trends do. A missing aggregate gives 0
            // through FindAggregateValue.
            int totalBounces = (int)FindAggregateValue(report, _metrics.bounces);
            int totalEntrances = (int)FindAggregateValue(report, _metrics.entrances);

            foreach (GenericEntry result in report.Entries)
            {
                int bounces = Convert.ToInt32(result.Metrics.First(m => m.Key == _metrics.bounces).Value);
                int entrances = Convert.ToInt32(result.Metrics.First(m => m.Key == _metrics.entrances).Value);
                double dataValue = EkFunctions.GetPercent(bounces, entrances);
                ReportItem resultItem = GetTrendReportItem(result);
                resultItem.Value = dataValue;
                analyticsReport.Add(resultItem);  
            }


            // The total is computed with GetPercent, as each daily point above is.
            analyticsReport.Total = EkFunctions.GetPercent(totalBounces, totalEntrances);
            
            return AddMissingDays(startDate, endDate, analyticsReport);
        }


        /// <summary>
        /// Same pattern as GetLocations, using the browser dimension.
        /// </summary>
        public override AnalyticsReportData GetBrowsers(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {

            if (!(criteria.Dimensions.Contains(_dimensions.browser)))
            {
                criteria.Dimensions.Add(_dimensions.browser);
            }
            return this.GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetOperatingSystems(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.operatingSystem)))
            {
                criteria.Dimensions.Add(_dimensions.operatingSystem);
            }

            return this.GetSiteReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Adds browser, then operating system, and names each row with the {0} / {1} format, so an
        /// entry's first two dimension values are joined with a slash. A criteria that already
        /// holds either dimension keeps its own order.
        /// </summary>
        public override AnalyticsReportData GetPlatforms(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.browser)))
            {
                criteria.Dimensions.Add(_dimensions.browser);
            }


            if (!(criteria.Dimensions.Contains(_dimensions.operatingSystem)))
            {
                criteria.Dimensions.Add(_dimensions.operatingSystem);
            }

            return this.GetSiteReport(startDate, endDate, criteria,"{0} / {1}");
        }

        /// <summary>
        /// The screen, Flash, Java, network, hostname, connection speed and user-defined reports
        /// below follow the GetLocations pattern, each with its own dimension.
        /// </summary>
        public override AnalyticsReportData GetScreenColors(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.screenColors)))
            {
                criteria.Dimensions.Add(_dimensions.screenColors);
            }

            return this.GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetScreenResolutions(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.screenResolution)))
            {
                criteria.Dimensions.Add(_dimensions.screenResolution);
            }
            return this.GetSiteReport(startDate, endDate, criteria);

        }

        public override AnalyticsReportData GetFlashVersions(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.flashVersion)))
            {
                criteria.Dimensions.Add(_dimensions.flashVersion);
            }
            return this.GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetJavaSupport(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.javaEnabled)))
            {
                criteria.Dimensions.Add(_dimensions.javaEnabled);
            }
            return this.GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetNetworkLocations(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.networkLocation)))
            {
                criteria.Dimensions.Add(_dimensions.networkLocation);
            }
            return this.GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetHostnames(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.hostname)))
            {
                criteria.Dimensions.Add(_dimensions.hostname);
            }
            return this.GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetConnectionSpeeds(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.connectionSpeed)))
            {
                criteria.Dimensions.Add(_dimensions.connectionSpeed);
            }

            return this.GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetUserDefinedValue(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.userDefinedValue)))
            {
                criteria.Dimensions.Add(_dimensions.userDefinedValue);
            }

            return this.GetSiteReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Keeps only rows whose source is exactly (direct). AddFilter is called every time, unlike
        /// the guarded dimension additions above.
        /// </summary>
        public override AnalyticsReportData GetDirectTraffic(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.source)))
            {
                criteria.Dimensions.Add(_dimensions.source);
            }

            criteria.DimensionFilters.AddFilter(_dimensions.source, IAnalytics.DimensionFilterOperator.EqualTo, _DIRECT);

            return this.GetSiteReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Rows are named by source, but the filter is on medium equal to referral, which is not
        /// added as a requested dimension.
        /// </summary>
        public override AnalyticsReportData GetReferringSites(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.source)))
            {
                criteria.Dimensions.Add(_dimensions.source);
            }

            criteria.DimensionFilters.AddFilter(_dimensions.medium, IAnalytics.DimensionFilterOperator.EqualTo, _REFERRAL);

            return this.GetSiteReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Same as GetReferringSites, but keeps rows whose medium is organic.
        /// </summary>
        public override AnalyticsReportData GetSearchEngines(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.source)))
            {

                criteria.Dimensions.Add(_dimensions.source);
            }

            criteria.DimensionFilters.AddFilter(_dimensions.medium, IAnalytics.DimensionFilterOperator.EqualTo, _ORGANIC);

            return this.GetSiteReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Adds source and medium, with no filter, and names each row source / medium through the
        /// {0} / {1} format.
        /// </summary>
        public override AnalyticsReportData GetAllTrafficSources(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.source)))
            {

                criteria.Dimensions.Add(_dimensions.source);
            }

            if (!(criteria.Dimensions.Contains(_dimensions.medium)))
            {

                criteria.Dimensions.Add(_dimensions.medium);
            }


            return this.GetSiteReport(startDate, endDate, criteria, "{0} / {1}");
        }

        /// <summary>
        /// Excludes rows whose keyword is (not set); the campaign and ad version reports below
        /// apply the same rule to their own dimension.
        /// </summary>
        public override AnalyticsReportData GetKeywords(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.keyword)))
            {
                criteria.Dimensions.Add(_dimensions.keyword);
            }

            criteria.DimensionFilters.AddFilter(_dimensions.keyword, IAnalytics.DimensionFilterOperator.NotEqualTo, _NOTSET);

            return this.GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetCampaigns(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {

            if (!(criteria.Dimensions.Contains(_dimensions.campaign)))
            {

                criteria.Dimensions.Add(_dimensions.campaign);
            }


            criteria.DimensionFilters.AddFilter(_dimensions.campaign, IAnalytics.DimensionFilterOperator.NotEqualTo, _NOTSET);

            return this.GetSiteReport(startDate, endDate, criteria);
        }

        public override AnalyticsReportData GetAdVersions(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.adContent)))
            {

                criteria.Dimensions.Add(_dimensions.adContent);
            }


            criteria.DimensionFilters.AddFilter(_dimensions.adContent, IAnalytics.DimensionFilterOperator.NotEqualTo, _NOTSET);

            return this.GetSiteReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Adds pagePath and builds rows through GetPageReport, so the items carry time on page.
        /// </summary>
        public override AnalyticsReportData GetTopContent(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.pagePath)))
            {
                criteria.Dimensions.Add(_dimensions.pagePath);
            }

            return this.GetPageReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Same as GetTopContent, naming rows by page title.
        /// </summary>
        public override AnalyticsReportData GetContentbyTitle(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.pageTitle)))
            {
                criteria.Dimensions.Add(_dimensions.pageTitle);
            }

            return this.GetPageReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// Requests only entrances and bounces, so each item carries those two counts and zeros
        /// elsewhere, in the same constructor positions GetBaseReportItem uses. The row name is the
        /// first result dimension, so it is the landing page only when nothing precedes
        /// landingPagePath in the criteria.
        /// </summary>
        public override AnalyticsReportData GetTopLandingPages(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            GoogleAnalyticsReport report = new GoogleAnalyticsReport();
            AnalyticsReportData analyticsReport = new AnalyticsReportData();


            if (!(criteria.Dimensions.Contains(_dimensions.landingPagePath)))
            {

                criteria.Dimensions.Add(_dimensions.landingPagePath);
            }

            // GetAnalyticsReport fills the totals, the segment and TotalResults before any rows
            // are added.
            GetAnalyticsReport(startDate, endDate, criteria, out report, out analyticsReport, criteria.Dimensions.ToArray()
                , new IAnalytics.Metric[] { _metrics.entrances, _metrics.bounces }
                );

            foreach (GenericEntry result in report.Entries)
            {
                string pagePath = result.Dimensions[0].Value;

                int bounces = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.bounces).Value);
                int entrances = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.entrances).Value);

                AnalyticsReportItem resultItem = null;

                // The date dimension is present only when the caller put date in the criteria. It
                // is parsed as eight digits in yyyyMMdd order with the current culture, and
                // ParseExact throws FormatException for any other shape.
                if (result.Dimensions.Exists(d => d.Key == _dimensions.date))
                {
                    DateTime date = DateTime.ParseExact(result.Dimensions.First(d => d.Key == _dimensions.date).Value, "yyyyMMdd", null);

                    resultItem = new AnalyticsReportItem(pagePath, 0, 0, 0, 0.00, 0.00, bounces, 0, entrances, 0, date);
                }
                else
                {
                    resultItem = new AnalyticsReportItem(pagePath, 0, 0, 0, 0.00, 0.00, bounces, 0, entrances, 0);
                }

                analyticsReport.Add(resultItem);
            }

            return analyticsReport;
        }

        /// <summary>
        /// Requests exits and pageviews. Items carry pageviews in the third constructor position
        /// and exits in the eighth, matching GetBaseReportItem, with the other counts left at zero.
        /// </summary>
        public override AnalyticsReportData GetTopExitPages(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            GoogleAnalyticsReport report = new GoogleAnalyticsReport();
            AnalyticsReportData analyticsReport = new AnalyticsReportData();

            if (!(criteria.Dimensions.Contains(_dimensions.exitPagePath)))
            {

                criteria.Dimensions.Add(_dimensions.exitPagePath);
            }

            GetAnalyticsReport(startDate, endDate, criteria, out report, out analyticsReport, criteria.Dimensions.ToArray()
                , new IAnalytics.Metric[] { _metrics.exits, _metrics.pageviews }
                );

            foreach (GenericEntry result in report.Entries)
            {
                string pagePath = result.Dimensions[0].Value;
                
                int pageviews = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.pageviews).Value);
                int exits = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.exits).Value);

                AnalyticsReportItem resultItem = null;

                if (result.Dimensions.Exists(d => d.Key == _dimensions.date))
                {
                    DateTime date = DateTime.ParseExact(result.Dimensions.First(d => d.Key == _dimensions.date).Value, "yyyyMMdd", null);

                    resultItem = new AnalyticsReportItem(pagePath, 0, pageviews, 0, 0.00, 0.00, 0, exits, 0, 0, date);
                }
                else
                {
                    resultItem = new AnalyticsReportItem(pagePath, 0, pageviews, 0, 0.00, 0.00, 0, exits, 0, 0);
                }

                analyticsReport.Add(resultItem);
            }
            return analyticsReport;
        }

        /// <summary>
        /// Requests only pageviews per nextPagePath. GetReportRanked has no case for it, so it is
        /// reached only by direct calls.
        /// </summary>
        public override AnalyticsReportData GetNextPagePaths(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            GoogleAnalyticsReport report = new GoogleAnalyticsReport();
            AnalyticsReportData analyticsReport = new AnalyticsReportData();


            if (!(criteria.Dimensions.Contains(_dimensions.nextPagePath)))
            {
                criteria.Dimensions.Add(_dimensions.nextPagePath);
            }

            GetAnalyticsReport(startDate, endDate, criteria, out report, out analyticsReport, criteria.Dimensions.ToArray()
                , new IAnalytics.Metric[] {_metrics.pageviews}
                );

            foreach (GenericEntry result in report.Entries)
            {
                string pagePath = result.Dimensions[0].Value;                
                int pageviews = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.pageviews).Value);

                AnalyticsReportItem resultItem = null;

                if (result.Dimensions.Exists(d => d.Key == _dimensions.date))
                {
                    DateTime date = DateTime.ParseExact(result.Dimensions.First(d => d.Key == _dimensions.date).Value, "yyyyMMdd", null);

                    resultItem = new AnalyticsReportItem(pagePath, 0, pageviews, 0, 0.00, 0.00, 0, 0, 0, 0, date);
                }
                else
                {
                    resultItem = new AnalyticsReportItem(pagePath, 0, pageviews, 0, 0.00, 0.00, 0, 0, 0, 0);
                }

                analyticsReport.Add(resultItem);
            }
            return analyticsReport;
        }

        /// <summary>
        /// Dispatches a ranked ReportType to its method. Each case passes the caller's criteria
        /// through, so the chosen method's dimension and filter additions land on that object.
        /// Types without a case, such as the trend types, throw NotImplementedException.
        /// </summary>
        public override AnalyticsReportData GetReportRanked(ReportType reportName, DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            switch (reportName)
            {
                case ReportType.SiteLocations:
                    return GetLocations(startDate, endDate, criteria);
                case ReportType.SiteNewVsReturning:
                    return GetNewVsReturningVisitors(startDate, endDate, criteria);
                case ReportType.SiteBrowserLanguages:
                    return GetLanguages(startDate, endDate, criteria);
                case ReportType.DeviceBrowsers:
                    return GetBrowsers(startDate, endDate, criteria);
                case ReportType.DeviceOperatingSystems:
                    return GetOperatingSystems(startDate,endDate,criteria);
                case ReportType.DeviceBrowserOs:
                    return GetPlatforms(startDate, endDate, criteria);
                case ReportType.DeviceScreenColors:
                    return GetScreenColors(startDate, endDate, criteria);
                case ReportType.DeviceScreenResolution:
                    return GetScreenResolutions(startDate, endDate, criteria);
                case ReportType.DeviceFlashVersions:
                    return GetFlashVersions(startDate, endDate, criteria);
                case ReportType.DeviceJavaSupport:
                    return GetJavaSupport(startDate, endDate, criteria);
                case ReportType.NetworkNetworkLocation:
                    return GetNetworkLocations(startDate, endDate, criteria);
                case ReportType.NetworkHostnames:
                    return GetHostnames(startDate, endDate, criteria);
                case ReportType.NetworkConnectionSpeeds:
                    return GetConnectionSpeeds(startDate, endDate, criteria);
                case ReportType.NetworkUserDefined:
                    return GetUserDefinedValue(startDate, endDate, criteria);
                case ReportType.TrafficDirect:
                    return GetDirectTraffic(startDate, endDate, criteria);
                case ReportType.TrafficReferringSites:
                    return GetReferringSites(startDate, endDate, criteria);
                case ReportType.TrafficSearchEngines:
                    return GetSearchEngines(startDate, endDate, criteria);
                case ReportType.TrafficAllSources:
                    return GetAllTrafficSources(startDate, endDate, criteria);
                case ReportType.TrafficKeywords:
                    return GetKeywords(startDate, endDate, criteria);
                case ReportType.TrafficCampaigns:
                    return GetCampaigns(startDate, endDate, criteria);
                case ReportType.TrafficAdVersions:
                    return GetAdVersions(startDate, endDate, criteria);
                case ReportType.ContentTopContent:
                    return GetTopContent(startDate, endDate, criteria);
                case ReportType.ContentTopContentByTitle:
                    return GetContentbyTitle(startDate, endDate, criteria);
                case ReportType.ContentTopLandingPages:
                    return GetTopLandingPages(startDate, endDate, criteria);
                case ReportType.ContentTopExitPages:
                    return GetTopExitPages(startDate, endDate, criteria);
                default:
                    throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Adds pagePath and then date, so each row is named by its page and GetBaseReportItem
        /// gives it the parsed date.
        /// </summary>
        public override AnalyticsReportData GetContentDetail(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            if (!(criteria.Dimensions.Contains(_dimensions.pagePath)))
            {

                criteria.Dimensions.Add(_dimensions.pagePath);
            }
            if (!(criteria.Dimensions.Contains(_dimensions.date)))
            {

                criteria.Dimensions.Add(_dimensions.date);
            }

            return this.GetPageReport(startDate, endDate, criteria);
        }

        /// <summary>
        /// The requestor is chosen by the email address alone. Key file settings without an email
        /// still use the older requestor, and an email without key file settings still selects
        /// OAuth2.
        /// </summary>
        private bool IsOAuthConfigured()
        {
            bool cofigured = false;

            if (!string.IsNullOrEmpty(this._emailAddress))
                cofigured = true;
            
            return cofigured;
        }

        /// <summary>
        /// Shared request step for trend methods. It returns a fresh TrendReportData with only
        /// Segment set and leaves Total and the items to the caller. On the OAuth2 path the segment
        /// comes from GaReport.GetSegmentData; otherwise it comes from GetReportSegment, which can
        /// issue a segment feed request.
        /// </summary>
        private void GetTrendReport(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria, out GoogleAnalyticsReport report, out TrendReportData analyticsReport
            , IAnalytics.Dimension[] dimensions
            , IAnalytics.Metric[] metrics
            )
        {
            analyticsReport = new TrendReportData();
            if (IsOAuthConfigured())
            {
                // The OAuth2 requestor was built with the profile id, so none is passed here,
                // while the other requestor takes _profileid on every call.
                report = this.GaReport.RequestReport(dimensions, metrics, startDate, endDate, criteria);
                analyticsReport.Segment = this.GaReport.GetSegmentData(criteria.SegmentFilter);
            }
            else
            {
                report = this.GoogleReport.RequestReport(_profileid, dimensions, metrics, startDate, endDate, criteria);
                analyticsReport.Segment = GetReportSegment(criteria.SegmentFilter);
            }


        }


        /// <summary>
        /// Same requestor choice as GetTrendReport, for ranked reports. The result is pre-filled
        /// with aggregate totals, the segment and TotalResults; the two paths differ only in where
        /// the segment comes from.
        /// </summary>
        private void GetAnalyticsReport(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria, out GoogleAnalyticsReport report, out AnalyticsReportData analyticsReport
            , IAnalytics.Dimension[] dimensions
            , IAnalytics.Metric[] metrics
            )
        {
            if (IsOAuthConfigured())
            {
                report = this.GaReport.RequestReport(dimensions, metrics, startDate, endDate, criteria);
                // Aggregates are read before any entry is converted, so the totals reflect the
                // whole report returned, not just the rows the caller later adds.
                analyticsReport = this.GetAnalyticsAggregates(report);
                analyticsReport.Segment = this.GaReport.GetSegmentData(criteria.SegmentFilter);
                analyticsReport.TotalResults = report.TotalResults;
            }
            else
            {
                report = this.GoogleReport.RequestReport(_profileid, dimensions, metrics, startDate, endDate, criteria);
                // CreateAnalyticsReportData performs the same three steps, taking the segment from
                // GetReportSegment.
                analyticsReport = this.CreateAnalyticsReportData(report, criteria.SegmentFilter);
            }
         
        }

        /// <summary>
        /// Get a SegmentData object given a segment filter
        /// </summary>
        /// <param name="segmentFilter"></param>
        /// <returns></returns>
        private SegmentData GetReportSegment(IAnalytics.SegmentFilter segmentFilter)
        {
            // An empty SegmentData is returned for a null filter or a field with no case here.
            SegmentData report = new SegmentData();
            if (segmentFilter != null)
            {
            switch (segmentFilter.Field)
            {
                // Looks up a predefined segment by Id in GetSegments, which fetches the list again
                // on every call; if no Id matches, the empty SegmentData stays.
                case SegmentProperty.AnalyticsSegment:

                    foreach (SegmentData cachedSegment in this.GetSegments())
                    {
                        if (cachedSegment.Id == segmentFilter.Value)
                        {
                            report = cachedSegment;
                            break;
                        }
                    }
                    break;
                case SegmentProperty.CampaignId:
                    // Id-based fields build a Custom segment named by kind and value, so a
                    // CampaignId filter with value 42 is named Campaign 42.
                    report = new SegmentData(segmentFilter.Value, "Campaign " + segmentFilter.Value, SegmentType.Custom);
                    break;
                case SegmentProperty.MemberId:
                    report = new SegmentData(segmentFilter.Value, "Member " + segmentFilter.Value, SegmentType.Custom);
                    break;
                case SegmentProperty.SubscriberId:
                    report = new SegmentData(segmentFilter.Value, "Subscriber " + segmentFilter.Value, SegmentType.Custom);
                    break;
                case SegmentProperty.UserId:
                    report = new SegmentData(segmentFilter.Value, "User " + segmentFilter.Value, SegmentType.Custom);
                    break;
                case SegmentProperty.VisitorId:
                    report = new SegmentData(segmentFilter.Value, "Visitor " + segmentFilter.Value, SegmentType.Custom);
                    break;
            }
            }

            return report;
        }


        
        /// <summary>
        /// Requests the criteria's dimensions with CommonSiteMetrics and turns each entry into a
        /// site item. The format controls how the row name is built and is empty when the overload
        /// below is used.
        /// </summary>
        private AnalyticsReportData GetSiteReport(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria, string format)
        {
            GoogleAnalyticsReport report = new GoogleAnalyticsReport();
            AnalyticsReportData analyticsReport = new AnalyticsReportData();

            GetAnalyticsReport(startDate, endDate, criteria, out report, out analyticsReport, criteria.Dimensions.ToArray()
                , CommonSiteMetrics
                );

            foreach (GenericEntry result in report.Entries)
            {
                analyticsReport.Add(GetSiteReportItem(result,format)); 
            }
            return analyticsReport;

        }

        /// <summary>
        /// An empty format names each row from its first dimension value only.
        /// </summary>
        private AnalyticsReportData GetSiteReport(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {
            return this.GetSiteReport(startDate, endDate, criteria,string.Empty);
        }

        /// <summary>
        /// Non-OAuth counterpart of the OAuth2 block in GetAnalyticsReport: aggregates first, then
        /// the segment from GetReportSegment, then TotalResults.
        /// </summary>
        private AnalyticsReportData CreateAnalyticsReportData(GoogleAnalyticsReport report, IAnalytics.SegmentFilter segmentFilter)
        {
            AnalyticsReportData report2 = this.GetAnalyticsAggregates(report);
            report2.Segment = this.GetReportSegment(segmentFilter);
            report2.TotalResults = report.TotalResults;

            return report2;
        }

        /// <summary>
        /// Maps aggregate metric names onto the totals of a new report. Count metrics are cast to
        /// int, dropping any fraction, while the two time metrics stay double. Names without a
        /// case, such as visitors, are ignored, and a repeated name keeps its last value.
        /// </summary>
        private AnalyticsReportData GetAnalyticsAggregates(GoogleAnalyticsReport report)
        {
            AnalyticsReportData analyticsReport = new AnalyticsReportData();
            foreach (Aggregate aggregate in report.Aggregates)
            {
                switch (aggregate.MetricName)
                {
                    case "visits":
                        analyticsReport.TotalVisits = (int)aggregate.MetricValue;
                        break;
                    case "pageviews":
                        analyticsReport.TotalPageViews = (int)aggregate.MetricValue;
                        break;
                    case "uniquePageviews":
                        analyticsReport.TotalUniqueViews = (int)aggregate.MetricValue;
                        break;
                    case "timeOnSite":
                        analyticsReport.TotalTimeOnSite = aggregate.MetricValue;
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

            return analyticsReport;
        }

        /// <summary>
        /// Adds time on site and visits to the base item. Both metrics are read with First, so each
        /// entry must carry them, as every CommonSiteMetrics request does.
        /// </summary>
        private AnalyticsReportItem GetSiteReportItem(GenericEntry result, string format)
        {
            AnalyticsReportItem resultItem = GetBaseReportItem(result,format);

            resultItem.TimeOnSite = EkFunctions.ReadDoubleValue(result.Metrics.First(m => m.Key == _metrics.timeOnSite).Value);
            resultItem.Visits = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.visits).Value);
           
            return resultItem;
        }

        private AnalyticsReportItem GetSiteReportItem(GenericEntry result)
        {
            return this.GetSiteReportItem(result, string.Empty);
        }

        /// <summary>
        /// Uses the same CommonSiteMetrics request as GetSiteReport, but its items get time on page
        /// instead of time on site and visits.
        /// </summary>
        private AnalyticsReportData GetPageReport(DateTime startDate, DateTime endDate, IAnalytics.AnalyticsCriteria criteria)
        {

            GoogleAnalyticsReport report = new GoogleAnalyticsReport();
            AnalyticsReportData analyticsReport = new AnalyticsReportData();

            GetAnalyticsReport(startDate, endDate, criteria, out report, out analyticsReport, criteria.Dimensions.ToArray()
                , CommonSiteMetrics
            );

            foreach (GenericEntry result in report.Entries)
            {
                analyticsReport.Add(GetPageReportItem(result));
            }
            return analyticsReport;

        }

        private AnalyticsReportItem GetPageReportItem(GenericEntry result)
        {

            AnalyticsReportItem resultItem = GetBaseReportItem(result, string.Empty);

            // timeOnPage is among CommonSiteMetrics, so every entry of a GetPageReport request
            // carries it.
            resultItem.TimeOnPage = EkFunctions.ReadDoubleValue(result.Metrics.Find(m => m.Key == _metrics.timeOnPage).Value);

            return resultItem;
        }

        /// <summary>
        /// Builds the common item: a name, six integer counts and an optional date. With an empty
        /// format the name is the first dimension value. Otherwise every dimension value is passed
        /// to string.Format in order, so {0} / {1} over values A and B gives A / B; extra values
        /// are ignored, and fewer values than placeholders throw FormatException. An entry with no
        /// dimensions gets an empty name.
        /// </summary>
        private AnalyticsReportItem GetBaseReportItem(GenericEntry result, string format)
        {
            string resultName = "";
            if (result.Dimensions.Count > 0)
            {
                if (string.IsNullOrEmpty(format))
                {
                    resultName = result.Dimensions[0].Value;

                }
                else
                {
                    string[] filters = new string[result.Dimensions.Count];
                    for (int i = 0; i < result.Dimensions.Count; i++)
                    {
                        filters[i] = result.Dimensions[i].Value;
                    }
                    resultName = string.Format(format,filters);
                }

            }

            // Each count is looked up with First, so an entry missing any of these six metrics
            // throws InvalidOperationException. The zero arguments in the constructor calls below
            // fill slots this method does not compute.
            int pageViews = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.pageviews).Value);
            int uniquePageViews = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.uniquePageviews).Value);
            int bounces = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.bounces).Value);
            int exits = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.exits).Value);
            int enterances = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.entrances).Value);
            int newVisits = EkFunctions.ReadIntegerValue(result.Metrics.First(m => m.Key == _metrics.newVisits).Value);

            // The dated constructor is used only when the entry carries a date dimension, which
            // must be in yyyyMMdd form.
            if (result.Dimensions.Exists(d => d.Key == _dimensions.date))
            {
                DateTime date = DateTime.ParseExact(result.Dimensions.First(d => d.Key == _dimensions.date).Value, "yyyyMMdd", null);

                return new AnalyticsReportItem(resultName, 0, pageViews, uniquePageViews, 0.00, 0.00, bounces, exits, enterances, newVisits, date);
            }


            return new AnalyticsReportItem(resultName, 0, pageViews, uniquePageViews, 0.00, 0.00, bounces, exits, enterances, newVisits);
        }

        /// <summary>
        /// Returns the first aggregate whose name matches the metric, or 0 when none does, so a
        /// missing aggregate reads as a zero total.
        /// </summary>
        private double FindAggregateValue(GoogleAnalyticsReport report, IAnalytics.Metric metric)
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
        /// Creates a dated ReportItem with no value and leaves Value for the caller to set. The
        /// entry must carry a date dimension, which every trend request in this class includes. The
        /// name is the parsed date's ToString, so it follows the current culture.
        /// </summary>
        private ReportItem GetTrendReportItem(GenericEntry result)
        {
            ReportItem resultItem = new ReportItem();

            DateTime resultDate = DateTime.ParseExact(result.Dimensions.Find(d => d.Key == _dimensions.date).Value, "yyyyMMdd", null);

            resultItem.Name = resultDate.ToString();
            resultItem.Date = resultDate;

            return resultItem;
        }
    }
}
