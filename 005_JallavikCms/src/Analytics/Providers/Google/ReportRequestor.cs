/*
 * Builds Google Analytics data-feed query URLs from dimensions, metrics, dates and an
 * AnalyticsCriteria, fetches the response and parses the XML feed into a GoogleAnalyticsReport.
 * RequestReport calls GetReport, which checks the credentials, assembles the query string and
 * either returns a cached response or downloads a fresh one. The download is authorised with a
 * token from the shared TokenRequestor. Several generateFilterCode overloads and
 * convertOrderByField turn the criteria into the feed's filter, segment and sort syntax. Every
 * credential property reads and writes straight through to that one TokenRequestor, so setting
 * them before the first request is what configures it.
 */
namespace Jallavik.Cms.Analytics.Providers.Google
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Net;
    using System.IO;
    using System.Xml.Linq;
    using System.Data;
    using System.Text;
    using System.Web;
    using System.Web.Caching;
    using System.Web.Configuration;
    using System.Globalization;

    using Jallavik.Cms.Analytics.Reporting;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Interfaces.Analytics.Provider;

    /// <summary>
    /// Public properties and the longer constructors only forward values to the token requestor;
    /// this class keeps no credentials of its own.
    /// </summary>
    public class ReportRequestor
    {
        #region - Constructors -
        /// <summary>
        /// Holds username, password, endpoint, version and API key for every request, and supplies
        /// the auth token used in the Authorization header.
        /// </summary>
        private readonly TokenRequestor _tokenRequestor;

        public ReportRequestor()
        {
            _tokenRequestor = new TokenRequestor();
        }
        /// <summary>
        /// Each overload chains to the parameterless constructor first, so _tokenRequestor exists
        /// before any property on it is assigned.
        /// </summary>
        public ReportRequestor(string email, string password, string endpoint) : this()
        {
            this._tokenRequestor.Username = email;
            this._tokenRequestor.Password = password;
            this._tokenRequestor.Endpoint = endpoint;
        }
        public ReportRequestor(string email, string password, string endpoint, int profileId) : this()
        {
            this._tokenRequestor.Username = email;
            this._tokenRequestor.Password = password;
            this._tokenRequestor.Endpoint = endpoint;
        }
        /// <summary>
        /// Only this overload and the next one set Version; with the shorter ones Version keeps
        /// whatever default the token requestor has.
        /// </summary>
        public ReportRequestor(string email, string password, string endpoint, int profileId, decimal version) : this()
        {
            this._tokenRequestor.Username = email;
            this._tokenRequestor.Password = password;
            this._tokenRequestor.Endpoint = endpoint;
            this._tokenRequestor.Version = version;
        }

        public ReportRequestor(string email, string password, string endpoint, int profileId, decimal version, string apikey) : this()
        {
            this._tokenRequestor.Username = email;
            this._tokenRequestor.Password = password;
            this._tokenRequestor.Endpoint = endpoint;
            this._tokenRequestor.Version = version;
            this._tokenRequestor.ApiKey = apikey;
        }
        #endregion

        /// <summary>
        /// The five properties below are pass-throughs: a value set here is the one GetReport
        /// checks and the token requestor uses for authentication.
        /// </summary>
        public string Email
        {
            get
            {
                return this._tokenRequestor.Username;
            }
            set
            {
                this._tokenRequestor.Username = value;
            }
        }
        public string Password
        {
            get
            {
                return this._tokenRequestor.Password;
            }
            set
            {
                this._tokenRequestor.Password = value;
            }
        }
        public string Endpoint
        {
            get
            {
                return this._tokenRequestor.Endpoint;
            }
            set
            {
                this._tokenRequestor.Endpoint = value;
            }
        }
        public string ApiKey
        {
            get
            {
                return this._tokenRequestor.ApiKey;
            }
            set
            {
                this._tokenRequestor.ApiKey = value;
            }
        }
        public decimal Version
        {
            get
            {
                return this._tokenRequestor.Version;
            }
            set
            {
                this._tokenRequestor.Version = value;
            }
        }

        /// <summary>
        /// Fetches the raw response through GetReport (which may throw on missing credentials,
        /// metrics or unknown enum values) and parses it. Null comes back when the response is
        /// empty, has no root element, or Version is 3 or higher, because only the XML feed format
        /// is parsed here.
        /// </summary>
        public GoogleAnalyticsReport RequestReport(int profileId, Dimension[] dimensions, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            String reportData = this.GetReport(profileId, dimensions, metrics, startDate, endDate, criteria);

            // Versions below 3 use the "data" feed path in GetReport and return Atom-style XML,
            // which is what the parsing below reads.
            if (this.Version < 3)
            {
                XDocument doc = null;
                if (string.IsNullOrEmpty(reportData) == false)
                {
                    doc = XDocument.Parse(reportData);
                }

                if (doc != null && doc.Root != null)
                {
                    GoogleAnalyticsReport report = new GoogleAnalyticsReport();

                    XNamespace dxpSpace = doc.Root.GetNamespaceOfPrefix("dxp");
                    XNamespace openSearchSpace = doc.Root.GetNamespaceOfPrefix("openSearch");
                    XNamespace defaultSpace = doc.Root.GetDefaultNamespace();

                    // The total row count comes from the openSearch element, whose namespace is
                    // looked up from the prefix declared on the root rather than hard-coded.
                    report.TotalResults = EkFunctions.ReadIntegerValue(doc.Root.Element(openSearchSpace + "totalResults").Value, 0);

                    // Each dxp:metric inside dxp:aggregates becomes one Aggregate; the "ga:"
                    // prefix is stripped so "ga:visits" is converted from "visits". This query is
                    // deferred and is only evaluated when the caller enumerates Aggregates.
                    var aggregates = from aggregatesRecord in doc.Root.Descendants(dxpSpace + "aggregates").Elements(dxpSpace + "metric")
                                     select new Aggregate
                                     {
                                         MetricName = (Metric)aggregatesRecord.Attribute("name").Value.Replace("ga:", ""),
                                         MetricValue = (EkFunctions.ReadDoubleValue(aggregatesRecord.Attribute("value").Value, 0d))
                                     };
                    report.Aggregates = aggregates;

                    // One GenericEntry per Atom entry element; like the aggregates, the outer
                    // query runs lazily each time Entries is enumerated.
                    var values = from reportRow in doc.Root.Descendants(defaultSpace + "entry")
                                 select new GenericEntry
                                 {
                                     // Within an entry the dimension and metric pairs are copied
                                     // into lists, so each entry's values are fixed once that
                                     // entry is produced. A missing name or value attribute throws
                                     // at that point.
                                     Dimensions = new List<KeyValuePair<Dimension, string>>(from rowData in reportRow.Elements(dxpSpace + "dimension")
                                                                                            select new KeyValuePair<Dimension, string>((Dimension)rowData.Attribute("name").Value.Replace("ga:", ""),
                                                                                                rowData.Attribute("value").Value)),

                                     Metrics = new List<KeyValuePair<Metric, string>>(from rowData in reportRow.Elements(dxpSpace + "metric")
                                                                                      select new KeyValuePair<Metric, string>((Metric)rowData.Attribute("name").Value.Replace("ga:", ""),
                                                                                          rowData.Attribute("value").Value))
                                 };
                    report.Entries = values;
                    return report;
                }
            }
            return null;
        }
        /// <summary>
        /// Builds the query URL from the arguments and criteria, then returns the response text
        /// from the runtime cache or from the endpoint. Both RequestReport and the cache key depend
        /// on this exact URL, so any change to parameter order or format also changes which cache
        /// entries match.
        /// </summary>
        private string GetReport(int profileId, Dimension[] dimensions, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Checked before any URL work, so a misconfigured instance fails fast without a
            // network call.
            if (String.IsNullOrEmpty(this.Email) || String.IsNullOrEmpty(this.Password) || String.IsNullOrEmpty(this.ApiKey))
            {
                throw new ArgumentNullException("Username, Password, ApiKey", "Username and/or password and/or Api key not set. Please update the AnalyticsDataProvider section on your web.config.");
            }

            // The metrics parameter is mandatory, so an empty array is rejected here rather than
            // sending a request without one.
            if (metrics == null || metrics.Length == 0)
            {
                throw new ArgumentNullException("metrics", "A report request requires at least one metric.");
            }

            StringBuilder reportAddress = new StringBuilder();
            // The endpoint is joined directly with the path and no separator is added. Version 3
            // and up use the "ga" path; older versions use "data".
            if (this.Version >= 3)
            {
                reportAddress.Append(this._tokenRequestor.Endpoint + "ga?ids=ga:");
            }
            else
            {
                reportAddress.Append(this._tokenRequestor.Endpoint + "data?ids=ga:");
            }

            reportAddress.Append(profileId);

            // The provider instance is used further down for the cache interval.
            GoogleAnalyticsProvider provider = new GoogleAnalyticsProvider();
            provider.GetDisAllowSegmentDimensionsMetrics();

            bool isEnabledSegmentGroups = true;
            string timeDimensionCode;

            // None adds no time dimension; Daily adds ga:date. Any other period throws before a
            // request is made.
            switch (criteria.AggregationPeriod)
            {
                case AggregationTimePeriod.None:
                    timeDimensionCode = "";
                    break;

                case AggregationTimePeriod.Daily:
                    timeDimensionCode = "ga:date";
                    break;

                default:
                    throw new ArgumentOutOfRangeException(
                        "AnalyticsCritera.AggregationPeriod",
                        "Unknown AggregationTimePeriod: " + criteria.AggregationPeriod);
            }

            // Dimensions are joined as "ga:a,ga:b" and the time dimension goes last. For example,
            // pagePath with Daily gives "&dimensions=ga:pagePath,ga:date".
            if (dimensions != null && dimensions.Length > 0)
            {
                reportAddress.Append("&dimensions=ga:");
                for (int d = 0; d < dimensions.Length; d++)
                {
                    if (d > 0)
                    {
                        reportAddress.Append(",ga:");
                    }
                    reportAddress.Append(dimensions[d]);
                }

                if (timeDimensionCode.Length > 0)
                {
                    reportAddress.Append(",").Append(timeDimensionCode);
                }
            }
            else if (timeDimensionCode.Length > 0)
            {
                // With no caller dimensions but a Daily period, ga:date becomes the only
                // dimension; timeDimensionCode already carries its own "ga:" prefix.
                reportAddress.Append("&dimensions=");
                reportAddress.Append(timeDimensionCode);
            }

            // Computed before the metrics are written because a metric sort field also has to
            // appear in the metrics list. With no explicit sort it falls back to the first
            // dimension, or "" when there are none.
            string sortField = this.convertOrderByField(criteria.OrderByField, dimensions);
            if (metrics != null && metrics.Length > 0)
            {
                reportAddress.Append("&metrics=ga:");
                for (int m = 0; m < metrics.Length; m++)
                {
                    if (m > 0)
                    {
                        reportAddress.Append(",ga:");
                    }
                    reportAddress.Append(metrics[m]);
                }

                // A chosen sort metric is added to the metrics list; e.g. metrics visits,pageviews
                // sorted by Bounces give "&metrics=ga:visits,ga:pageviews,ga:bounces". With None
                // the fallback sort is a dimension, so nothing is added.
                if (criteria.OrderByField != AnalyticsSortableField.None)
                {
                    reportAddress.Append(string.Format(",ga:{0}", sortField));
                }
            }

            // Both groups are rendered first so the code can tell whether a filters parameter is
            // needed at all.
            string dimensionFilterCode = this.generateFilterCode(criteria.DimensionFilters);
            string metricFilterCode = this.generateFilterCode(criteria.MetricFilters);
            // Dimension and metric filters share one URL-encoded filters parameter. They are
            // joined with ";", which the filter syntax treats as AND, e.g.
            // "ga:pagePath=@news;ga:visits>10" before encoding.
            if (dimensionFilterCode.Length > 0 || metricFilterCode.Length > 0)
            {
                reportAddress.Append("&filters=");
                reportAddress.Append(EkFunctions.UrlEncode(dimensionFilterCode));

                if (dimensionFilterCode.Length > 0 && metricFilterCode.Length > 0)
                {
                    reportAddress.Append(";");
                }
                reportAddress.Append(EkFunctions.UrlEncode(metricFilterCode));
            }

            // The segment code is appended as built and is not passed through UrlEncode; the
            // segment generator already writes "==" as %3D%3D.
            if (isEnabledSegmentGroups)
            {
                string segmentFilterCode = this.generateFilterCode(criteria.SegmentFilter);
                if (segmentFilterCode.Length > 0)
                {
                    reportAddress.Append("&segment=");
                    reportAddress.Append(segmentFilterCode);
                }
            }

            // A leading "-" asks for descending order, so any direction other than Ascending sorts
            // descending.
            if (!string.IsNullOrEmpty(sortField))
            {
                if (criteria.OrderByDirection == EkEnumeration.OrderByDirection.Ascending)
                {
                    reportAddress.Append("&sort=ga:");
                }
                else
                {
                    reportAddress.Append("&sort=-ga:");
                }

                reportAddress.Append(sortField);
            }

            // Dates are written as yyyy-MM-dd, and paging uses the criteria's StartRow and
            // RecordsPerPage as start-index and max-results.
            reportAddress.Append("&start-date=");
            reportAddress.Append(startDate.ToString("yyyy-MM-dd"));
            reportAddress.Append("&end-date=");
            reportAddress.Append(endDate.ToString("yyyy-MM-dd"));
            reportAddress.Append("&start-index=");
            reportAddress.Append(criteria.PagingInfo.StartRow);
            reportAddress.Append("&max-results=");
            reportAddress.Append(criteria.PagingInfo.RecordsPerPage);
            reportAddress.Append("&v=2");

            // The API key is part of the URL and so also becomes part of the cache key below.
            reportAddress.Append("&key=");
            reportAddress.Append(this._tokenRequestor.ApiKey);

            string responseFromServer = String.Empty;
            String content = "";

            // The finished URL is both the request address and the basis of the cache key, so
            // identical queries share one cached response.
            string GAURL = reportAddress.ToString();

            // get cache gap
            Uri idKey = GetResponseIdCacheKey(GAURL);

            // A zero or negative interval turns caching off entirely: the cache is neither read
            // nor written.
            int cacheInterval = provider.GetCacheInterval();

            if (cacheInterval > 0)
            {
                // Intervals are capped at one day. For example, a configured 172800 seconds
                // becomes 86400, so an entry expires at most 24 hours after it is stored.
                if (cacheInterval > 86400)
                {
                    cacheInterval = 86400; // 1 day max
                }

                // The cache is keyed on the URN string; a miss yields null, which leads to a fresh
                // download.
                responseFromServer = (String)HttpRuntime.Cache[idKey.AbsoluteUri];
            }

            // A cached empty string counts as a miss, so the report is fetched again.
            if (!string.IsNullOrEmpty(responseFromServer))
            {
                return responseFromServer;
            }
            else
            {
                // get from server
                HttpWebRequest request;
                request = (HttpWebRequest)WebRequest.Create(GAURL);

                // The auth token is requested from the token requestor for each uncached call and
                // sent in the GoogleLogin header format.
                request.Headers.Add("Authorization: GoogleLogin auth=" + this._tokenRequestor.GetAuthToken());

                HttpWebResponse response;
                // HttpWebRequest.GetResponse throws a WebException for error status codes, so a
                // failed request leaves this method with an exception and caches nothing.
                response = (HttpWebResponse)request.GetResponse();
                using (Stream stream = response.GetResponseStream())
                using (StreamReader sr = new StreamReader(stream, Encoding.UTF8))
                {
                    // Read the content.
                    content = sr.ReadToEnd();
                }
                // Close
                response.Close();
            }

            responseFromServer = content;

            // Fresh responses are stored with an absolute expiry in UTC and no sliding renewal, so
            // reads do not extend their lifetime.
            if (cacheInterval > 0)
            {
                // cache it
                HttpRuntime.Cache.Insert(idKey.AbsoluteUri, responseFromServer, null, DateTime.UtcNow.AddSeconds(cacheInterval), Cache.NoSlidingExpiration);
            }
            return responseFromServer;
        }

        #region Caching helpers

        private static Uri GetIdCacheKey(string id)
        {
            return new Uri("" + "urn:Jallavik:" + WebConfigurationManager.AppSettings["ek_appName"] + ":" + "Register:" + id.ToLower());
        }

        /// <summary>
        /// Forms a URN from the ek_appName app setting and the lower-cased URL, so URLs that differ
        /// only in letter case share one cache entry and different applications keep separate keys.
        /// </summary>
        private static Uri GetResponseIdCacheKey(string id)
        {
            return new Uri("" + "urn:Jallavik:" + WebConfigurationManager.AppSettings["ek_appName"] + ":" + "Register:" + "Response" + id.ToLower());
        }

        #endregion



        #region GA Report-Filtering

        /// <summary>
        /// Renders each metric filter as "ga:field" + operator + number, joined by the group's
        /// AND/OR separator; e.g. visits &gt; 10 and bounces &lt;= 2.5 under And give
        /// "ga:visits&gt;10;ga:bounces&lt;=2.5". An empty group yields "".
        /// </summary>
        protected virtual string generateFilterCode(MetricFilterGroup filters)
        {
            StringBuilder filterCode = new StringBuilder();
            // The separator is resolved before the loop, so an unknown Condition throws even when
            // the group has no filters.
            string groupCondition = this.generateFilterCode(filters.Condition);
            for (int f = 0; f < filters.Count; f++)
            {
                MetricFilter filter = filters[f];
                if (f > 0)
                {
                    filterCode.Append(groupCondition);
                }
                filterCode.Append("ga:").Append(filter.Field);

                switch (filter.Operator)
                {
                    case MetricFilterOperator.Equal:
                        filterCode.Append("==");
                        break;

                    case MetricFilterOperator.NotEqual:
                        filterCode.Append("!=");
                        break;

                    case MetricFilterOperator.GreaterThan:
                        filterCode.Append(">");
                        break;

                    case MetricFilterOperator.LessThan:
                        filterCode.Append("<");
                        break;

                    case MetricFilterOperator.GreaterThanOrEqual:
                        filterCode.Append(">=");
                        break;

                    case MetricFilterOperator.LessThanOrEqual:
                        filterCode.Append("<=");
                        break;

                    default:
                        throw new ArgumentOutOfRangeException("Operator",
                            string.Format("Unknown MetricFilter Operator: {0}", filter.Operator.ToString()));
                }
                // The invariant culture always gives a dot as the decimal separator, whatever the
                // server culture. At most three decimals are kept, so 1.23456 becomes 1.235 and
                // 2.5 stays 2.5. A value of zero is written as 0.
                filterCode.Append(filter.Value.ToString("0.###", CultureInfo.InvariantCulture));
            }

            return filterCode.ToString();
        }

        /// <summary>
        /// Renders dimension filters the same way as metric filters, but with string operators, and
        /// escapes the values first so they cannot break the separators.
        /// </summary>
        protected virtual string generateFilterCode(DimensionFilterGroup filters)
        {
            StringBuilder filterCode = new StringBuilder();
            string groupCondition = this.generateFilterCode(filters.Condition);
            for (int f = 0; f < filters.Count; f++)
            {
                DimensionFilter filter = filters[f];
                if (f > 0)
                {
                    filterCode.Append(groupCondition);
                }
                filterCode.Append("ga:").Append(filter.Field);

                // Escaping comes before truncation and operator selection, so the length limits
                // below count the escaped characters.
                string value = this.escapeReservedCharacters(filter.Value);

                switch (filter.Operator)
                {
                    case DimensionFilterOperator.Equal:
                        filterCode.Append("==").Append(value);
                        break;

                    case DimensionFilterOperator.NotEqual:
                        filterCode.Append("!=").Append(value);
                        break;

                    // BeginsWith becomes a "=~^" regular expression. Values longer than 31
                    // characters keep their first 31, so with "^" the pattern is at most 32
                    // characters.
                    case DimensionFilterOperator.BeginsWith:
                        if (value.Length + 1 > 32)
                        {
                            value = value.Substring(0, 31);
                        }
                        filterCode.Append("=~^").Append(value);
                        break;

                    // EndsWith keeps the last 31 characters of a long value and anchors it with
                    // "$"; e.g. a 40-character value drops its first 9 characters.
                    case DimensionFilterOperator.EndsWith:
                        if (value.Length + 1 > 32)
                        {
                            value = value.Substring(value.Length - 31, 31);
                        }
                        filterCode.Append("=~").Append(value).Append("$");
                        break;

                    case DimensionFilterOperator.Contains:
                        filterCode.Append("=@").Append(value);
                        break;

                    case DimensionFilterOperator.ExcludesString:
                        filterCode.Append("!@").Append(value);
                        break;

                    default:
                        throw new ArgumentOutOfRangeException("Operator",
                            string.Format("Unknown DimensionFilter Operator: {0}", filter.Operator.ToString()));
                }
            }

            return filterCode.ToString();
        }

        protected virtual string generateFilterCode(SegmentFilter filter)
        {
            StringBuilder filterCode = new StringBuilder();
            // A null filter or value gives an empty code, so the caller adds no segment parameter.
            if (filter != null && filter.Value != null)
            {
                // A property without a case here adds no prefix, so only the comparison part is
                // written.
                switch (filter.Field)
                {
                    // http://code.google.com/intl/en/apis/analytics/docs/gdata/2.1/gdataAccountFeedReporting.html#userSegments
                    // http://code.google.com/intl/en/apis/analytics/docs/gdata/2.1/gdataAccountFeedReporting.html#PropertyNameCondition
                    // http://code.google.com/intl/en/apis/analytics/docs/gdata/2.1/gdataAccountFeedReporting.html#OperatorCondition

                    case SegmentProperty.VisitorGAIdValue:
                        // predefined
                        filterCode.Append("gaid::");
                        break;

                    case SegmentProperty.VisitorType:
                        filterCode.Append("dynamic::ga:customVarValue1");
                        break;

                    case SegmentProperty.VisitorIPAddress:
                        filterCode.Append("dynamic::ga:customVarValue2");
                        break;

                    case SegmentProperty.VisitorIsLoggedIn:
                        filterCode.Append("dynamic::ga:customVarValue3");
                        break;

                    case SegmentProperty.VisitorUserName:
                        filterCode.Append("dynamic::ga:customVarValue4");
                        break;

                    case SegmentProperty.VisitorUserId:
                        filterCode.Append("dynamic::ga:customVarValue5");
                        break;
                }

                // Only Equal writes a comparison; any other operator leaves the code as just the
                // property prefix.
                string val = filter.Value;
                switch (filter.Operator)
                {
                    case SegmentFilterOperator.Equal:
                        bool v1;
                        // For the logged-in property a value that parses as a boolean is written
                        // as a digit: true becomes "0" and false becomes "1". Values that do not
                        // parse fall through to the plain comparison.
                        if (filter.Field == SegmentProperty.VisitorIsLoggedIn && bool.TryParse(val, out v1))
                        {
                            filterCode.Append("%3D%3D").Append(v1 ? "0" : "1");
                        }
                        else if (filter.Field == SegmentProperty.VisitorGAIdValue)
                        {
                            filterCode.Append(val);
                        }
                        else
                        {
                            filterCode.Append("%3D%3D").Append(val);
                        }
                        break;
                }
            }

            return filterCode.ToString();
        }

        /// <summary>
        /// Maps And to ";" and Or to ","; these are the same characters escapeReservedCharacters
        /// protects inside dimension values.
        /// </summary>
        protected virtual string generateFilterCode(LogicalOperation condition)
        {
            switch (condition)
            {
                case LogicalOperation.And:
                    return ";";

                case LogicalOperation.Or:
                    return ",";

                default:
                    throw new ArgumentOutOfRangeException("condition",
                        string.Format("Unknown LogicalOperation: {0}", condition.ToString()));
            }
        }

        /// <summary>
        /// Backslashes are doubled first so the backslashes added for ";" and "," are not escaped
        /// again; e.g. "a,b;c" becomes "a\,b\;c". A null value throws here.
        /// </summary>
        protected virtual string escapeReservedCharacters(string value)
        {
            return value.Replace("\\", "\\\\").Replace(";", "\\;").Replace(",", "\\,");
        }

        #endregion
        #region Convertes

        /// <summary>
        /// Maps the requested sort field to the name used after "ga:" in the URL, taking metric
        /// names from a GoogleMetrics instance. Any unlisted value throws.
        /// </summary>
        protected virtual string convertOrderByField(AnalyticsSortableField value, Dimension[] dimensions)
        {
            IMetrics metrics = new GoogleMetrics();

            switch (value)
            {
                // With no explicit sort the first dimension is used, so the report is ordered by
                // it; with no dimensions the result is "" and GetReport adds no sort parameter.
                case AnalyticsSortableField.None:
                    if (dimensions == null || dimensions.Length == 0)
                    {
                        return "";
                    }
                    return dimensions[0];

                case AnalyticsSortableField.Visits:
                    return metrics.visits;

                case AnalyticsSortableField.Pageviews:
                    return metrics.pageviews;

                case AnalyticsSortableField.PageviewsUnique:
                    return metrics.uniquePageviews;

                case AnalyticsSortableField.TimeOnSite:
                    return metrics.timeOnSite;

                case AnalyticsSortableField.TimeOnPage:
                    return metrics.timeOnPage;

                case AnalyticsSortableField.Bounces:
                    return metrics.bounces;

                case AnalyticsSortableField.Exits:
                    return metrics.exits;

                case AnalyticsSortableField.Entrances:
                    return metrics.entrances;

                case AnalyticsSortableField.PercentNewVisits:
                    return metrics.percentNewVisits;

                case AnalyticsSortableField.PageviewsPerVisit:
                    return metrics.pageviewsPerVisit;

                case AnalyticsSortableField.TimeOnSitePerVisit:
                    return metrics.averageTimeOnSite;

                case AnalyticsSortableField.TimeOnPagePerVisit:
                    return metrics.averageTimeOnPage;

                case AnalyticsSortableField.BounceRate:
                    return metrics.bounceRate;

                case AnalyticsSortableField.ExitRate:
                    return metrics.exitRate;

                default:
                    // unknown sort field...
                    throw new ArgumentOutOfRangeException("value",
                        string.Format("Unknown AnalyticsReportValue: {0}", value.ToString()));
            }
        }

        #endregion
    }
}
