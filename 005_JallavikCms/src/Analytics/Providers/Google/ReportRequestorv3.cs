/*
 * Builds a Google Analytics data query URL from dimensions, metrics, dates, filters, segment, sort
 * and paging, then fetches the JSON response over HTTP and turns it into a GoogleAnalyticsReport.
 * RequestReport calls GetReport, which checks the credentials and metrics and assembles the query
 * string with the generateFilterCode overloads and convertOrderByField. GetReport then either
 * returns a cached response or sends the request with an auth token from the shared
 * TokenRequestor. Responses are cached in HttpRuntime.Cache under a key derived from the full
 * query URL, for an interval read from GoogleAnalyticsProvider and capped at one day. The
 * credentials, endpoint, API key and version all live on that one TokenRequestor, which the public
 * properties read and write through.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using System.Globalization;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using System.IO;
using Newtonsoft.Json;
using System.Web;
using System.Web.Configuration;
using Newtonsoft.Json.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Analytics.Reporting;

namespace Jallavik.Cms.Analytics.Providers.Google
{
    /// <summary>
    /// Callers must set Email, Password and ApiKey, through a constructor or the properties, before
    /// calling RequestReport, or GetReport throws. Version decides both the URL path and whether
    /// the response gets parsed.
    /// </summary>
    public class ReportRequestorv3
    {
        /// <summary>
        /// Sole holder of the login, endpoint, key and version state; the properties below read and
        /// write straight through to it, so there is no second copy to keep in sync.
        /// </summary>
        private readonly TokenRequestor _tokenRequestor;
        /// <summary>
        /// No-arg constructor.
        /// </summary>
        public ReportRequestorv3() { _tokenRequestor = new TokenRequestor(); }
        /// <summary>
        /// Create a new ReportRequestor and set all properties.
        /// </summary>
        /// <param name="email">Email address for login to google</param>
        /// <param name="password">Password for login to google</param>
        public ReportRequestorv3(string email, string password, string endpoint) : this() 
        {
            _tokenRequestor.Username = email;
            _tokenRequestor.Password = password;
            _tokenRequestor.Endpoint = endpoint;
        }
        /// <summary>
        /// Create a new ReportRequestor and set all properties.
        /// </summary>
        /// <param name="email">Email address for login to google</param>
        /// <param name="password">Password for login to google</param>
        /// <param name="profileId">Profile from which report data will be fetched</param>
        public ReportRequestorv3(string email, string password, string endpoint, int profileId) : this() 
            {
                _tokenRequestor.Username = email;
                _tokenRequestor.Password = password;
                _tokenRequestor.Endpoint = endpoint;
            }
        /// <summary>
        /// Create a new ReportRequestor and set all properties.
        /// </summary>
        /// <param name="email">Email address for login to google</param>
        /// <param name="password">Password for login to google</param>
        /// <param name="profileId">Profile from which report data will be fetched</param>
        /// <param name="version">Version for ga api</param>
        public ReportRequestorv3(string email, string password, string endpoint, int profileId, decimal version) : this() 
            {
                _tokenRequestor.Username = email;
                _tokenRequestor.Password = password;
                _tokenRequestor.Endpoint = endpoint;
                // Only the two longest constructors set Version, and only the last one sets
                // ApiKey. The others leave these values as TokenRequestor starts them, so ApiKey
                // must then be set through its property before a report is requested.
                _tokenRequestor.Version = version;
            }
        /// <summary>
        /// Create a new ReportRequestor and set all properties.
        /// </summary>
        /// <param name="email">Email address for login to google</param>
        /// <param name="password">Password for login to google</param>
        /// <param name="profileId">Profile from which report data will be fetched</param>
        /// <param name="version">Version for ga api</param>
        /// <param name="apikey">Api key to access GA</param>
        public ReportRequestorv3(string email, string password, string endpoint, int profileId, decimal version, string apikey) : this() 
            {
                _tokenRequestor.Username = email;
                _tokenRequestor.Password = password;
                _tokenRequestor.Endpoint = endpoint;
                _tokenRequestor.Version = version;
                _tokenRequestor.ApiKey = apikey;
            }
        /// <summary>
        /// Email/username for google account login.
        /// </summary>
        public string Email
        {
            get { return _tokenRequestor.Username; }
            set { _tokenRequestor.Username = value; }
        }
        /// <summary>
        /// Password for google account login.
        /// </summary>
        public string Password
        {
            get { return _tokenRequestor.Password; }
            set { _tokenRequestor.Password = value; }
        }
        /// <summary>
        /// ReportEndpoint for google account
        /// </summary>
        public string Endpoint
        {
            get { return _tokenRequestor.Endpoint; }
            set { _tokenRequestor.Endpoint = value; }
        }
        /// <summary>
        /// Api key to access GA
        /// </summary>
        public string ApiKey
        {
            get { return _tokenRequestor.ApiKey; }
            set { _tokenRequestor.ApiKey = value; }
        }
        /// <summary>
        /// Version of API
        /// </summary>
        public decimal Version
        {
            get { return _tokenRequestor.Version; }
            set { _tokenRequestor.Version = value; }
        }
        /// <summary>
        /// Main entry point for getting reports.
        /// </summary>
        /// <param name="profileId">Profile from which report data will be fetched</param>
        /// <param name="dimensions">The dimensions with which metrics are displayed/grouped.</param>
        /// <param name="metrics">The actual datapoints of a report.</param>
        /// <param name="startDate">The start of the report range (inclusive).</param>
        /// <param name="endDate">The end of the report range (inclusive).</param>
        /// <returns>An object with all report aggregates calculated and each entry with all dimensions and metricsValues</returns>
        public GoogleAnalyticsReport RequestReport(int profileId, Dimension[] dimensions, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            var report = new GoogleAnalyticsReport();
            var entries = new List<GenericEntry>();
            
            // GetReport may return a cached string, so repeated calls with the same query inside
            // the cache interval parse the same JSON.
            var resp = GetReport(profileId, dimensions, metrics, startDate, endDate, criteria);
            
            // Below version 3 the response is still fetched but is not parsed, so TotalResults,
            // Aggregates and Entries are not set here.
            if (this.Version >= 3)
            {
                JObject d = JObject.Parse(resp);

                // The response must carry totalResults; SelectToken returns null when it is
                // absent, and the ToString call on that null then throws.
                report.TotalResults = Convert.ToInt32(d.SelectToken("totalResults").ToString());
                   
                // Retrieve TOTALS.
                var aggregates = from e in d["totalsForAllResults"].Children()
                                 select new Aggregate(((JProperty)e).Name.Replace("ga:", ""), EkFunctions.ReadDbDouble((string)((JProperty)e).Value, 0.0));
                // The LINQ query is deferred, so each totalsForAllResults property becomes an
                // Aggregate only when Aggregates is enumerated, with the "ga:" prefix stripped
                // from its name, e.g. "ga:visits" becomes "visits".
                report.Aggregates = aggregates;
                //Loop rows, if rows are null that means there is no data
                JArray columnHeaders = (JArray)d.SelectToken("columnHeaders");

                // The "rows" token is missing when the query matched no data; Entries is then set
                // to an empty list rather than null.
                JArray rows = (JArray)d.SelectToken("rows");
                if (rows != null)
                {
                    foreach (JToken r in rows)
                    {
                        var entry = new GenericEntry();
                        var dim = new List<KeyValuePair<Dimension, string>>();
                        var met = new List<KeyValuePair<Metric, string>>();
                        // Each row is an array whose positions line up with columnHeaders, so i
                        // indexes the row value for the current header.
                        int i = 0;
                        foreach (JToken col in columnHeaders)
                        {
                            // The header name, stripped of "ga:", becomes a Dimension or Metric
                            // through the conversion from string, paired with the row value as
                            // text. Columns of any other type are skipped, but i still advances so
                            // that later columns stay aligned.
                            if (((JValue)col.SelectToken("columnType")).Value.ToString() == "DIMENSION")
                            {

                                dim.Add(new KeyValuePair<Dimension, string>(((JValue)col.SelectToken("name")).Value.ToString().Replace("ga:", ""), ((JValue)r[i]).Value.ToString()));
                            }
                            else if (((JValue)col.SelectToken("columnType")).Value.ToString() == "METRIC")
                            {
                                met.Add(new KeyValuePair<Metric, string>(((JValue)col.SelectToken("name")).Value.ToString().Replace("ga:", ""), ((JValue)r[i]).Value.ToString()));
                            }
                            i++;
                        }
                        entry.Dimensions = dim;
                        entry.Metrics = met;
                        entries.Add(entry);
                    }
                }
                report.Entries = entries;

            }
            
            return report;
        }
        /// <summary>
        /// Execute request and fetch resulting report data.
        /// </summary>
        /// <param name="profileId">Profile from which report data will be fetched</param>
        /// <param name="dimensions">The dimensions with which metrics are displayed/grouped.</param>
        /// <param name="metrics">The actual datapoints of a report.</param>
        /// <param name="startDate">The start of the report range (inclusive).</param>
        /// <param name="endDate">The end of the report range (inclusive).</param>
        /// <returns>The result of the query.</returns>
        private string GetReport(int profileId, Dimension[] dimensions, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            // Both checks run before any URL is built, so a missing credential or empty metric
            // list fails without a network call.
            if (string.IsNullOrEmpty(this.Email) || string.IsNullOrEmpty(this.Password) || string.IsNullOrEmpty(this.ApiKey))
            {
                throw new ArgumentNullException("Username, Password, ApiKey", "Username and/or password and/or Api key not set. Please update the AnalyticsDataProvider section on your web.config.");
            }

            if (metrics == null || metrics.Length == 0)
            {
                throw new ArgumentNullException("metrics", "A report request requires at least one metric.");
            }

            // Endpoint is concatenated with no separator, so it must end in its own slash. Version
            // 3 and above use the "ga" path; lower versions use "data".
            var reportRequest = new StringBuilder();

            // Setup base report query string.

            if (this.Version >= 3)
            { reportRequest.Append(_tokenRequestor.Endpoint + "ga?ids=ga:"); }
            else
            { reportRequest.Append(_tokenRequestor.Endpoint + "data?ids=ga:"); }
            // The profile id follows "ids=ga:" directly, e.g. profile 1234 gives "ids=ga:1234".
            reportRequest.Append(profileId);

            // Supplies the cache interval that is read after the URL is complete.
            GoogleAnalyticsProvider settings = new GoogleAnalyticsProvider();            
            settings.GetDisAllowSegmentDimensionsMetrics();

            bool useSegments = true;

            string dateDimension = "";
            // Daily adds ga:date as an extra dimension and Unrefined adds none. Any other period
            // throws before a request is made.
            switch (criteria.AggregationPeriod)
            {
                case AggregationTimePeriod.Unrefined:
                    dateDimension = "";
                    break;
                case AggregationTimePeriod.Daily:
                    dateDimension = "ga:date";
                    break;
                default:
                    throw new ArgumentOutOfRangeException(
                        "AnalyticsCritera.AggregationPeriod",
                        "Unknown AggregationTimePeriod: " + criteria.AggregationPeriod.ToString()
                    );
            }
            // Dimensions
            if (dimensions != null && dimensions.Length > 0)
            {
                // For example, dimensions {pagePath, browser} with Daily give
                // "&dimensions=ga:pagePath,ga:browser,ga:date"; ga:date needs no extra prefix
                // because dateDimension already carries it.
                reportRequest.Append("&dimensions=ga:");
                for (var i = 0; i < dimensions.Length; ++i)
                {
                    if (i > 0)
                    {
                        reportRequest.Append(",ga:");
                    }
                    reportRequest.Append((string)dimensions[i]);
                }

                if (dateDimension.Length > 0)
                {
                    reportRequest.Append(",").Append(dateDimension);
                }
            }
            else if (dateDimension.Length > 0)
            {
                // Without dimensions, Daily still yields "&dimensions=ga:date", so rows are
                // grouped by day alone.
                reportRequest.Append("&dimensions=");
                reportRequest.Append(dateDimension);
            }

            // Computed before the metrics are written because a chosen sort field is also appended
            // to the metric list below.
            string orderByField = this.convertOrderByField(criteria.OrderByField, dimensions);
            // Metrics
            if (metrics != null && metrics.Length > 0)
            {
                // For example, metrics {pageviews} with OrderByField Visits give
                // "&metrics=ga:pageviews,ga:visits", so the sort field is among the requested
                // metrics. With NoSortOrder nothing is added here, and the sort uses the first
                // dimension instead.
                reportRequest.Append("&metrics=ga:");
                for (var j = 0; j < metrics.Length; ++j)
                {
                    if (j > 0)
                    {
                        reportRequest.Append(",ga:");
                    }
                    reportRequest.Append((string)metrics[j]);
                }

                if (criteria.OrderByField != AnalyticsSortableField.NoSortOrder)
                {
                    reportRequest.Append(string.Format(",ga:{0}", orderByField));
                }
            }

            // Filters
            string dimensionFilterCode = this.generateFilterCode(criteria.DimensionFilters);
            string metricFilterCode = this.generateFilterCode(criteria.MetricFilters);
            // Each code is URL-encoded on its own and the two are joined by a literal ";", which
            // ANDs them. For example, "ga:pagePath==/home" and "ga:pageviews>10" become the
            // encoded first, ";", then the encoded second; a single non-empty code is sent alone.
            if (dimensionFilterCode.Length > 0 || metricFilterCode.Length > 0)
            {
                reportRequest.Append("&filters=");
                reportRequest.Append(EkFunctions.UrlEncode(dimensionFilterCode));
                if (dimensionFilterCode.Length > 0 && metricFilterCode.Length > 0)
                {
                    reportRequest.Append(";");
                }

                reportRequest.Append(EkFunctions.UrlEncode(metricFilterCode));
            }

            // Segments
            if (useSegments)
            {
                // The segment code is appended without URL-encoding; generateFilterCode already
                // writes its "==" as %3D%3D.
                string segmentCode = this.generateFilterCode(criteria.SegmentFilter);
                if (segmentCode.Length > 0)
                {
                    reportRequest.Append("&segment=");
                    reportRequest.Append(segmentCode);
                }
            }

            // Sort
            if (!string.IsNullOrEmpty(orderByField))
            {
                // Any direction other than Ascending gets the leading "-", which sorts descending.
                if (criteria.OrderByDirection == EkEnumeration.OrderByDirection.Ascending)
                {
                    reportRequest.Append("&sort=ga:");
                }
                else
                {
                    reportRequest.Append("&sort=-ga:");
                }

                reportRequest.Append(orderByField);
            }

            // Date Range.
            reportRequest.Append("&start-date=");
            // Only the date part is sent, so the time of day in startDate and endDate has no
            // effect.
            reportRequest.Append(startDate.ToString("yyyy-MM-dd"));
            reportRequest.Append("&end-date=");
            reportRequest.Append(endDate.ToString("yyyy-MM-dd"));
            // Paging info
            reportRequest.Append("&start-index=");
            // Paging values are passed through as given, with no range check.
            reportRequest.Append(criteria.PagingInfo.StartRow);
            reportRequest.Append("&max-results=");
            reportRequest.Append(criteria.PagingInfo.RecordsPerPage);
            //Set the api key to use for analytics
            reportRequest.Append("&key=");
            // The API key is part of the URL and therefore part of the cache key built below.
            reportRequest.Append(_tokenRequestor.ApiKey);

            string result = string.Empty;
            var response = string.Empty;
            var reportUri=reportRequest.ToString();
            // The key comes from the whole query URL lower-cased, so queries differing only in
            // letter case share one cache entry.
            var cacheKey = GetResponseIdCacheKey(reportUri);
             int cacheInterval= settings.GetCacheInterval();
            
            if (cacheInterval>0)
            {
                // Capped at 86400 seconds, one day. A zero or negative interval skips both the
                // cache read here and the insert below.
                if (cacheInterval > 86400)
                    cacheInterval = 86400;
                result = (string)HttpRuntime.Cache.Get(cacheKey.AbsoluteUri);
            }
            // A cached empty string counts as a miss and leads to a fresh request.
            if (!string.IsNullOrEmpty(result))
                return result;

            var reportRequestObj = (HttpWebRequest)WebRequest.Create(reportUri);

            // A token is requested from TokenRequestor for every uncached request; cached
            // responses skip this call.
            reportRequestObj.Headers.Add("Authorization: GoogleLogin auth=" + _tokenRequestor.GetAuthToken());
            // HttpWebRequest.GetResponse throws a WebException for an error status, so nothing is
            // cached when the request fails.
            var reportResponse = (HttpWebResponse)reportRequestObj.GetResponse();
            using (Stream stream = reportResponse.GetResponseStream())
            {
                using (var reader = new StreamReader(stream, Encoding.UTF8))
                {
                    response = reader.ReadToEnd();
                }
            }
            // Closed only after the stream has been read to the end.
            reportResponse.Close();
            result = response;
            if (cacheInterval > 0)
                HttpRuntime.Cache.Insert(cacheKey.AbsoluteUri, result, null, DateTime.UtcNow.AddSeconds(cacheInterval), System.Web.Caching.Cache.NoSlidingExpiration);
            return result;

            
        }
        /// <summary>
        /// Builds a URN from the ek_appName app setting and the lower-cased id; a null id throws at
        /// ToLower.
        /// </summary>
        private static Uri GetIdCacheKey(string id)
        {
            return new Uri(string.Format("{0}:{1}{2}",
                "urn:Jallavik",
                WebConfigurationManager.AppSettings["ek_appName"],
                ":Register:" + id.ToLower()
            ));
        }
        private static Uri GetResponseIdCacheKey(string id)
        {
            // Builds "urn:Jallavik:" followed by the app name, ":Register:Response" and the
            // lower-cased id. The Uri constructor throws UriFormatException if the result is not a
            // valid URI.
            return new Uri(string.Format("{0}:{1}{2}",
                "urn:Jallavik",
                WebConfigurationManager.AppSettings["ek_appName"],
                ":Register:Response" + id.ToLower()
            ));
        }
        /// <summary>
        /// Joins each filter as "ga:" + field + operator + value, separated by the group's
        /// operator. For example, pageviews &gt; 10 and visits &lt;= 5 under And give
        /// "ga:pageviews&gt;10;ga:visits&lt;=5". An empty group gives "".
        /// </summary>
        protected virtual string generateFilterCode(MetricFilterGroup filters)
        {
            var filterCode = new StringBuilder();
            // Evaluated even for an empty group, so Condition must be And or Or or this throws.
            string op = this.generateFilterCode(filters.Condition);
            for (var i = 0; i < filters.Count; ++i)
            {
                MetricFilter filter = filters[i];

                if (i > 0)
                {
                    filterCode.Append(op);
                }
                filterCode.Append("ga:").Append((string)filter.Field);

                switch (filter.Operator)
                {
                    case MetricFilterOperator.EqualTo:
                        filterCode.Append("==");
                        break;
                    case MetricFilterOperator.NotEqualTo:
                        filterCode.Append("!=");
                        break;
                    case MetricFilterOperator.GreaterThan:
                        filterCode.Append(">");
                        break;
                    case MetricFilterOperator.LessThan:
                        filterCode.Append("<");
                        break;
                    case MetricFilterOperator.GreaterThanOrEqualTo:
                        filterCode.Append(">=");
                        break;
                    case MetricFilterOperator.LessThanOrEqualTo:
                        filterCode.Append("<=");
                        break;
                    default:
                        throw new ArgumentOutOfRangeException(
                            "Operator", string.Format("Unknown MetricFilter Operator: {0}", filter.Operator.ToString())
                        );
                }

                // Invariant culture with "0.###" gives a period decimal, no grouping and at most
                // three decimals: 2.5 gives "2.5", 1234.56789 gives "1234.568" and 5 gives "5".
                filterCode.Append(filter.Value.ToString("0.###", CultureInfo.InvariantCulture));
            }
            return filterCode.ToString();
        }
        /// <summary>
        /// See <see cref="IAnalyticsReportRequestor"/>
        /// </summary>
        /// <param name="filters"></param>
        /// <returns></returns>
        protected virtual string generateFilterCode(DimensionFilterGroup filters)
        {
            var filterCode = new StringBuilder();
            string op = this.generateFilterCode(filters.Condition);
            for (var i = 0; i < filters.Count; ++i)
            {
                DimensionFilter filter = filters[i];

                if (i > 0)
                {
                    filterCode.Append(op);
                }
                filterCode.Append("ga:").Append((string)filter.Field);
                // Escaping runs before the operator is chosen, so every operator, including the
                // truncating ones below, works on the escaped text.
                string text = this.escapeReservedCharacters(filter.Value);
                switch (filter.Operator)
                {
                    case DimensionFilterOperator.EqualTo:
                        filterCode.Append("==").Append(text);
                        break;
                    case DimensionFilterOperator.NotEqualTo:
                        filterCode.Append("!=").Append(text);
                        break;
                    case DimensionFilterOperator.BeginsWith:
                        // Hard-limited to 32 characters for performance.
                        if (1 + text.Length > 32)
                        {
                            // Keeps at most 31 characters so that "^" plus the text is 32; a
                            // 40-character value keeps its first 31.
                            text = text.Substring(0, 31);
                        }
                        filterCode.Append("=~^").Append(text);
                        break;
                    case DimensionFilterOperator.EndsWith:
                        // Hard-limited to 32 characters for performance.
                        if (1 + text.Length > 32)
                        {
                            // Keeps the last 31 characters so that the text plus "$" is 32; a
                            // 40-character value drops its first 9.
                            text = text.Substring(text.Length - 31, 31);
                        }
                        filterCode.Append("=~").Append(text).Append("$");
                        break;
                    case DimensionFilterOperator.Contains:
                        // "=@" means contains and "!@" means does not contain; neither operator
                        // truncates.
                        filterCode.Append("=@").Append(text);
                        break;
                    case DimensionFilterOperator.DoesNotContain:
                        filterCode.Append("!@").Append(text);
                        break;
                    default:
                        throw new ArgumentOutOfRangeException(
                            "Operator", string.Format("Unknown DimensionFilter Operator: {0}", filter.Operator.ToString())
                        );
                }
            }
            return filterCode.ToString();
        }
        /// <summary>
        /// See <see cref="IAnalyticsReportRequestor"/>
        /// </summary>
        /// <param name="filter"></param>
        /// <returns></returns>
        protected virtual string generateFilterCode(SegmentFilter filter)
        {
            var filterCode = new StringBuilder();

            // A null filter or Value yields "", so no &segment is added. A field not listed below
            // adds no prefix.
            if (filter != null && filter.Value != null)
            {
                switch (filter.Field)
                {
                    case SegmentProperty.ContentId:
                        // ContentId takes the value right after "gaid::" with no "==", e.g. value
                        // "-3" gives "gaid::-3".
                        filterCode.Append("gaid::");
                        break;
                    case SegmentProperty.CustomVariable1:
                        filterCode.Append("dynamic::ga:customVarValue1");
                        break;
                    case SegmentProperty.CustomVariable2:
                        filterCode.Append("dynamic::ga:customVarValue2");
                        break;
                    case SegmentProperty.CustomVariable3:
                        filterCode.Append("dynamic::ga:customVarValue3");
                        break;
                    case SegmentProperty.CustomVariable4:
                        filterCode.Append("dynamic::ga:customVarValue4");
                        break;
                    case SegmentProperty.CustomVariable5:
                        filterCode.Append("dynamic::ga:customVarValue5");
                        break;
                }

                string value = filter.Value;

                // Only EqualTo appends a value; any other operator leaves just the field prefix.
                switch (filter.Operator)
                {
                    case SegmentFilterOperator.EqualTo:
                        bool customVarValue = false;
                        // For CustomVariable3, boolean text is inverted to a digit: "true" gives
                        // "%3D%3D0" and "false" gives "%3D%3D1". Text that is not boolean falls
                        // through to the general case.
                        if (filter.Field == SegmentProperty.CustomVariable3 && bool.TryParse(value, out customVarValue))
                        {
                            filterCode.Append("%3D%3D").Append(customVarValue ? "0" : "1");
                        }
                        else if (filter.Field == SegmentProperty.ContentId)
                        {
                            filterCode.Append(value);
                        }
                        else
                        {
                            // For example, CustomVariable1 with value "member" gives
                            // "dynamic::ga:customVarValue1%3D%3Dmember".
                            filterCode.Append("%3D%3D").Append(value);
                        }
                        break;
                }
            }

            return filterCode.ToString();
        }
        /// <summary>
        /// See <see cref="IAnalyticsReportRequestor"/>
        /// </summary>
        /// <param name="condition"></param>
        /// <returns></returns>
        protected virtual string generateFilterCode(LogicalOperation condition)
        {
            // And maps to ";" and Or maps to ","; GetReport uses ";" between the dimension and
            // metric filter groups in the same way.
            switch (condition)
            {
                case LogicalOperation.And:
                    return ";";

                case LogicalOperation.Or:
                    return ",";
            }

            throw new ArgumentOutOfRangeException("condition", string.Format("Unknown LogicalOperation: {0}", condition.ToString()));
        }
        /// <summary>
        /// See <see cref="IAnalyticsReportRequestor"/>
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        protected virtual string escapeReservedCharacters(string value)
        {
            // Backslash is doubled first so that the backslashes added for ";" and "," are not
            // doubled again; "a,b\c" becomes "a\,b\\c".
            return value.Replace("\\", "\\\\").Replace(";", "\\;").Replace(",", "\\,");
        }
        /// <summary>
        /// See <see cref="ReportRequestor"/>
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        protected virtual string convertOrderByField(AnalyticsSortableField value, Dimension[] dimensions)
        {
            // GetReport prepends "ga:" to whatever this returns, so the names taken from
            // GoogleMetrics go in without that prefix.
            IMetrics metrics = new GoogleMetrics();

            switch (value)
            {
                case AnalyticsSortableField.NoSortOrder:
                    // NoSortOrder falls back to the first dimension, so a query with dimensions is
                    // still sorted. Without dimensions "" is returned and no &sort parameter is
                    // added.
                    if (dimensions == null || dimensions.Length == 0)
                    {
                        return "";
                    }
                    return (string)dimensions[0];

                case AnalyticsSortableField.Visits:
                    return (string)metrics.visits;

                case AnalyticsSortableField.PageViews:
                    return (string)metrics.pageviews;

                case AnalyticsSortableField.UniquePageViews:
                    return (string)metrics.uniquePageviews;
                case AnalyticsSortableField.TimeOnSite:
                    return (string)metrics.timeOnSite;

                case AnalyticsSortableField.TimeOnPage:
                    return (string)metrics.timeOnPage;

                case AnalyticsSortableField.Bounces:
                    return (string)metrics.bounces;

                case AnalyticsSortableField.Exits:
                    return (string)metrics.exits;

                case AnalyticsSortableField.Entrances:
                    return (string)metrics.entrances;

                case AnalyticsSortableField.PercentNewVisits:
                    return (string)metrics.percentNewVisits;
                case AnalyticsSortableField.PageViewsPerVisit:
                    return (string)metrics.pageviewsPerVisit;
                case AnalyticsSortableField.AvgTimeOnSite:
                    return (string)metrics.averageTimeOnSite;

                case AnalyticsSortableField.AvgTimeOnPage:
                    return (string)metrics.averageTimeOnPage;

                case AnalyticsSortableField.BounceRate:
                    return (string)metrics.bounceRate;

                case AnalyticsSortableField.ExitRate:
                    return (string)metrics.exitRate;
            }

            // Any sortable field not listed above, including values outside the enum, ends here
            // and stops the request before it is built.
            throw new ArgumentOutOfRangeException("value", string.Format("Unknown AnalyticsReportValue: {0}", value.ToString()));
        }
    }
}
