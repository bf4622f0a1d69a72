/*
 * Builds Google Analytics report and segment requests from CMS analytics criteria, fetches them
 * through an IGaRequest, and turns the returned data into GoogleAnalyticsReport and SegmentData
 * objects. RequestReport calls GetGoogleReport, which converts dimensions, metrics, sort order,
 * filters and segment into the ga:-prefixed strings of one shared GaDataRequest and then checks
 * HttpRuntime.Cache before fetching. GetSegmentData reuses that same GaDataRequest, so it sees
 * whatever the last report call left on it. Both paths cache results under a URN key built from
 * the request fields, but only while CacheInterval is above zero, and both cap the interval at
 * 86400 seconds.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using Jallavik.Cms.ThirdParty.Google.OAuth2;
using System.Security.Cryptography.X509Certificates;
using System.Web;
using System.Globalization;
using Jallavik.Cms.Common;
using System.Web.Caching;
using System.Web.Configuration;
using Jallavik.Cms.Analytics.Reporting;

namespace Jallavik.Cms.Analytics.Providers.Google.OAuth2
{
    public class ReportRequestorOAuth2
    {
        /// <summary>
        /// Loaded once on first read of Certificate and reused for every later request made by this
        /// instance.
        /// </summary>
        private X509Certificate2 _certificate;
        /// <summary>
        /// Resolved through ObjectFactory on first read of Request and kept for the life of this
        /// instance.
        /// </summary>
        private IGaRequest _request;
        /// <summary>
        /// A single request object shared by both report and segment calls; GetGoogleReport
        /// overwrites all of its fields on each call, so its values always reflect the most recent
        /// report request.
        /// </summary>
        private GaDataRequest _gaDataRequest;
        /// <summary>
        /// Holds the result of the last GetGoogleReport call, whether it came from the cache or
        /// from a fresh fetch.
        /// </summary>
        private GoogleData _gaData;
        private string _scope = "https://www.googleapis.com/auth/analytics";
        /// <summary>
        /// Leaves every setting empty and CacheInterval at 0, and since both cache paths only act
        /// when the interval is above zero, caching stays off until a value is set.
        /// </summary>
        public ReportRequestorOAuth2()
        {
            EmailAddress = string.Empty;
            KeyFilePassword = string.Empty;
            KeyFilePath = string.Empty;
            ProfileId = string.Empty;
            CacheInterval = 0;
        }
        /// <summary>
        /// Stores the values exactly as given; the profileIds string becomes ProfileId unchanged.
        /// </summary>
        public ReportRequestorOAuth2(string emailAddress, string password, string keyFilePath, string profileIds, int cacheInterval)
        {
            EmailAddress = emailAddress;
            KeyFilePassword = password;
            KeyFilePath = keyFilePath;
            ProfileId = profileIds;
            CacheInterval = cacheInterval;
        }
        public string ProfileId { get; set; }

        public string EmailAddress { get; set; }

        public string KeyFilePath { get; set; }

        public string KeyFilePassword { get; set; }

        public int CacheInterval { get; set; }

        public string Scope
        {
            get { return _scope; }
        }

        /// <summary>
        /// Resolves KeyFilePath through the current HttpContext, so the first read must happen
        /// during a web request. The key is loaded into the machine key store and marked exportable
        /// and persisted.
        /// </summary>
        public X509Certificate2 Certificate
        {
            get
            {
                if (_certificate == null)
                {
                    _certificate = new X509Certificate2(HttpContext.Current.Server.MapPath(KeyFilePath), KeyFilePassword,
                        X509KeyStorageFlags.MachineKeySet | X509KeyStorageFlags.Exportable | X509KeyStorageFlags.PersistKeySet);
                }
                return _certificate;
            }
        }

        public IGaRequest Request
        {
            get { return _request = _request ?? ObjectFactory.Get<IGaRequest>(); }
        }

        public GaDataRequest GaDataRequest
        {
            get { return _gaDataRequest = _gaDataRequest ?? new GaDataRequest(); }
        }

        /// <summary>
        /// Returns null when no data comes back; otherwise every row becomes a GenericEntry whose
        /// dimension and metric pairs are keyed by column name without the "ga:" prefix.
        /// </summary>
        public GoogleAnalyticsReport RequestReport(Dimension[] dimensions, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
			GoogleAnalyticsReport report = null;
            GoogleData data = GetGoogleReport(dimensions, metrics, startDate, endDate, criteria);
            if (data != null)
            {
                report = new GoogleAnalyticsReport();

                List<GenericEntry> entries = new List<GenericEntry>();
                // TotalResults is read through Value, so it must hold a number whenever data is
                // returned.
                report.TotalResults = int.Parse(data.TotalResults.Value.ToString());

                // Totals are keyed by column name with the "ga:" prefix removed, so callers match
                // them against plain metric names; Double.Parse uses the invariant culture, so the
                // server's decimal point is read the same under every culture.
                report.Aggregates =
                    (from KeyValuePair<string, string> entry in data.TotalsForAllResults
                     select new Aggregate(entry.Key.Replace("ga:", ""), Double.Parse(entry.Value, CultureInfo.InvariantCulture))).ToList();

                // With no rows, Entries is still set below, to an empty list rather than null.
                if (data.Rows != null)
                {
                    foreach (IList<string> item in data.Rows)
                    {
                        GenericEntry entry = new GenericEntry();
                        List<KeyValuePair<Dimension, string>> dimensionList = new List<KeyValuePair<Dimension, string>>();
                        List<KeyValuePair<Metric, string>> metricList = new List<KeyValuePair<Metric, string>>();
                        // Row cells line up with ColumnHeaders by position, so i advances once per
                        // header, even for a header that is neither dimension nor metric. Example:
                        // headers ga:pagePath (DIMENSION) and ga:pageviews (METRIC) with row
                        // "/home","12" give Dimensions [pagePath="/home"] and Metrics
                        // [pageviews="12"].
                        int i = 0;

                        foreach (ColumnHeadersData header in data.ColumnHeaders)
                        {
                            // Lowercasing lets the header type match whatever letter case the
                            // server uses.
                            switch (header.ColumnType.ToLower())
                            {
                                case "dimension":
                                    dimensionList.Add(new KeyValuePair<Dimension, string>(header.Name.Replace("ga:", ""), item[i].ToString()));
                                    break;
                                case "metric":
                                    metricList.Add(new KeyValuePair<Metric, string>(header.Name.Replace("ga:", ""), item[i].ToString()));
                                    break;
                            }
                            i++;
                        }
                        entry.Dimensions = dimensionList;
                        entry.Metrics = metricList;

                        entries.Add(entry);
                    }
                }

                report.Entries = entries;
            }

            return report;
		}

        /// <summary>
        /// Answers from the cache when possible; otherwise fetches the profile's segment list with
        /// the shared GaDataRequest, so the credentials and profile set by the last report request
        /// are what get sent.
        /// </summary>
        public SegmentData GetSegmentData(SegmentFilter segmentFilter)
        {
            SegmentData segment = null;
            // This placeholder is replaced by the lookup result in the Segment case and is not
            // used otherwise.
            SegmentItem segmentItem = new SegmentItem();
            // A null filter (all visitors) gives an empty SegmentData, as the providers' own
            // segment lookups do.
            if (segmentFilter == null)
            {
                return new SegmentData();
            }
            // The key is built from segmentFilter and the last report request, so different
            // filters keep separate cached segments.
            Uri uri = GetResponseIdCacheKey(string.Format("segmentFilter: {0} {1} {2}", segmentFilter.Field, segmentFilter.Value, GetCacheKey(GaDataRequest)));
            if (CacheInterval > 0)
            {
                // A day cap.
                if (CacheInterval > 86400)
                {
                    // The cap is written back to the property, so the Insert below and all later
                    // calls use the capped value.
                    CacheInterval = 86400;
                }

                segment = (SegmentData)HttpRuntime.Cache.Get(uri.AbsoluteUri);
            }

            if (segment != null)
            {
                return segment;
            }

            // An empty SegmentData stands in when nothing matches, such as an unknown Id or an
            // unlisted Field, and that empty result is cached like any other.
            segment = new SegmentData();
            SegmentsData data = Request.FetchSegmentData(GaDataRequest);
          
            // For all named Segment in Google Analytics server
            switch (segmentFilter.Field)
            {
                case SegmentProperty.Segment:
                    // Get the segment with the ID from the returned query
                    segmentItem = data.Items.Where(x => x.Id == segmentFilter.Value).FirstOrDefault();
                    if (segmentItem != null)
                    {
                        // The Id must parse as a long or this throws; for example, Id "12345"
                        // gives Custom and Id "-3" gives BuiltIn.
                        SegmentType type = long.Parse(segmentItem.Id) > 0 ? SegmentType.Custom : SegmentType.BuiltIn;
                        segment = new SegmentData(segmentItem.Id, segmentItem.Name, type);                    
                    }
                    break;

                // Each custom variable case builds a Dynamic segment straight from the filter
                // value with no server lookup; for example, value "42" here gives Id "42" and Name
                // "Campaign 42".
                case SegmentProperty.CustomVariable5: // Campaign ID
                    segment = new SegmentData(segmentFilter.Value, $"Campaign {segmentFilter.Value}", SegmentType.Dynamic);
                    break;

                case SegmentProperty.CustomVariable3: // Member ID
                    segment = new SegmentData(segmentFilter.Value, $"Member {segmentFilter.Value}", SegmentType.Dynamic);
                    break;

                case SegmentProperty.CustomVariable4: // Subscriber ID
                    segment = new SegmentData(segmentFilter.Value, $"Subscriber {segmentFilter.Value}", SegmentType.Dynamic);
                    break;

                case SegmentProperty.CustomVariable1: // User ID
                    segment = new SegmentData(segmentFilter.Value, $"User {segmentFilter.Value}", SegmentType.Dynamic);
                    break;

                case SegmentProperty.CustomVariable2: // Visitor ID
                    segment = new SegmentData(segmentFilter.Value, $"Visitor {segmentFilter.Value}", SegmentType.Dynamic);
                    break;

                default:
                    // Do Nothing
                    break;
            }

            if (CacheInterval > 0)
            {
                HttpRuntime.Cache.Insert(uri.AbsoluteUri, segment, null, DateTime.UtcNow.AddSeconds(CacheInterval), Cache.NoSlidingExpiration);
            }

            return segment;
        }

        /// <summary>
        /// criteria and its PagingInfo must be non-null, because both are read without checks.
        /// </summary>
        private GoogleData GetGoogleReport(Dimension[] dimensions, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            string dimensionRequestString = "";
            string metricRequestString = "";
            string sortRequestString = "";
            string filterRequestString = "";
            string segmentRequestString = "";
            string dateTimePeriodSelector;

            // A report request requires at least one metric.
            if (metrics == null || metrics.Length == 0)
            {
                throw new ArgumentNullException("metrics", "A report request requires at least one metric.");
            }

            // Set the corresponding dimension string that will be date-time based.
            switch (criteria.AggregationPeriod)
            {
                // All adds no time dimension, while Daily adds the "date" dimension, so each row
                // holds one day's numbers.
                case AggregationTimePeriod.All:
                    dateTimePeriodSelector = "";
                    break;
                case AggregationTimePeriod.Daily:
                    dateTimePeriodSelector = "date";
                    break;
                default:
                    throw new ArgumentOutOfRangeException("AnalyticsCritera.AggregationPeriod", "Unknown AggregationTimePeriod: " + criteria.AggregationPeriod.ToString());
            }

            string dimensionPrefix = "ga:";
            // Example: dimensions pagePath and country with Daily give
            // "ga:pagePath,ga:country,ga:date"; with no dimensions Daily gives "ga:date", and All
            // gives an empty string.
            if (dimensions != null && dimensions.Length > 0)
            {
                foreach (Dimension dimension in dimensions)
                {
                    if (dimensionRequestString.Length == 0)
                    {
                        dimensionRequestString = dimensionPrefix + dimension.Name;
                    }
                    else
                    {
                        dimensionRequestString += "," + dimensionPrefix + dimension.Name;
                    }
                }

                // For Time-based groupings, add the distinctive date-time dimension to the request.
                if (dateTimePeriodSelector.Length > 0)
                {
                    dimensionRequestString += "," + dimensionPrefix + dateTimePeriodSelector;
                }
            }
            else if (dateTimePeriodSelector.Length > 0) //For Time-based report what have no specified dimensions to dissect by.
            {
                dimensionRequestString = dimensionPrefix + dateTimePeriodSelector;
            }

            // The result is a bare field name with no prefix: the first dimension when sorting by
            // Name, an empty string for Name with no dimensions, or a metric name otherwise.
            sortRequestString = convertOrderByField(criteria.OrderByField, dimensions);

            // Example: metrics visits sorted by Pageviews give "ga:visits,ga:pageviews", because
            // the sort field has to be among the requested columns.
            if (metrics != null && metrics.Length > 0)
            {

                for (int i = 0; i < metrics.Length; i++)
                {
                    if (metricRequestString.Length == 0)
                    {
                        metricRequestString = dimensionPrefix + (string)metrics[i];
                    }
                    else
                    {
                        metricRequestString = metricRequestString + "," + dimensionPrefix + (string)metrics[i];
                    }
                }
                // Also request the sort field as a metric unless sorting by the first dimension.
                if (criteria.OrderByField != AnalyticsSortableField.Name)
                {
                    metricRequestString = String.Format("{0},{1}{2}", metricRequestString, dimensionPrefix, sortRequestString);
                }
            }

            // Example: sorting by Pageviews with Descending gives "-ga:pageviews"; an empty sort
            // string stays empty and no sort is sent.
            if (sortRequestString.Length > 0)
            {
                // Only Ascending gets no "-"; every other direction gets a leading "-", which
                // makes the sort descending.
                if (criteria.OrderByDirection == EkEnumeration.OrderByDirection.Ascending)
                {
                    sortRequestString = dimensionPrefix + sortRequestString;
                }
                else
                {
                    sortRequestString = "-" + dimensionPrefix + sortRequestString;
                }
            }

            // Dimension and metric filters are joined with ";". Example: "ga:country==Sweden" with
            // no metric filters first becomes "ga:country==Sweden;" and is then trimmed.
            string dimensionFilters = generateFilterCode(criteria.DimensionFilters);
            string metricFilters = generateFilterCode(criteria.MetricFilters);

            if (dimensionFilters.Length > 0 || metricFilters.Length > 0)
            {
                filterRequestString = dimensionFilters.Length > 0 ? dimensionFilters : "";
                filterRequestString = filterRequestString.Length > 0 ? filterRequestString + ";" + metricFilters : metricFilters;
                // When there are dimension filters but no metric filters, the trailing
                // semicolon has to be truncated, or the query will fail.
                filterRequestString = filterRequestString.TrimEnd(new char[] { ';', '\\' });
            }

            // Generate segment string from Advanced Segmentataion setting.
            segmentRequestString = generateFilterCode(criteria.SegmentFilter);

            // build request.
            GaDataRequest.EmailAddress = EmailAddress;
            // The email, scope and certificate sent here are not part of the cache key built
            // below.
            GaDataRequest.Scope = Scope;
            GaDataRequest.Certificate = Certificate;
            GaDataRequest.Dimensions = dimensionRequestString;
            GaDataRequest.EndDate = endDate;
            GaDataRequest.Filters = filterRequestString;
            GaDataRequest.StartDate = startDate;
            // Paging values pass straight through, so the page size and start row come from the
            // caller's PagingInfo.
            GaDataRequest.MaxResults = criteria.PagingInfo.RecordsPerPage;
            GaDataRequest.Metrics = metricRequestString;
            GaDataRequest.ProfileId = ProfileId;
            GaDataRequest.Segment = segmentRequestString;
            GaDataRequest.Sort = sortRequestString;
            GaDataRequest.StartIndex = criteria.PagingInfo.StartRow;
            // Cleared first so a stale result from an earlier call can never be returned when the
            // cache lookup misses.
            _gaData = null;

            Uri uri = GetResponseIdCacheKey(GetCacheKey(GaDataRequest));
            if (CacheInterval > 0)
            {
                // A day cap.
                if (CacheInterval > 86400)
                {
                    CacheInterval = 86400;
                }

                _gaData = (GoogleData)HttpRuntime.Cache.Get(uri.AbsoluteUri);
            }

            if (_gaData != null)
            {
                return _gaData;
            }

            // A fresh fetch is cached with an absolute expiry of CacheInterval seconds from now
            // and no sliding renewal, so the entry ages out even if it is read often.
            _gaData = Request.FetchGaData(GaDataRequest);

            if (CacheInterval > 0)
            {
                HttpRuntime.Cache.Insert(uri.AbsoluteUri, _gaData, null, DateTime.UtcNow.AddSeconds(CacheInterval), Cache.NoSlidingExpiration);
            }

            return _gaData;
        }

        /// <summary>
        /// Formats the request fields that shape the query into a single string, so two requests
        /// that match on all of them share one cache entry.
        /// </summary>
        private string GetCacheKey(GaDataRequest request)
        {
            StringBuilder b = new StringBuilder();
            string format = "Dimension :{0} Metric:{1} Filter:{2} S_Date:{3} E_Date:{4} Max:{5} Sort:{6} Profile:{7} Index:{8} Segment:{9}";
            b.AppendFormat(format, request.Dimensions, request.Metrics, request.Filters, request.StartDate, request.EndDate
                , request.MaxResults, request.Sort, request.ProfileId, request.StartIndex, request.Segment);

            return b.ToString();
        }

        /// <summary>
        /// Prefixes the id with the ek_appName application setting and lowercases it before
        /// building the URI whose AbsoluteUri serves as the cache key.
        /// </summary>
        private static Uri GetResponseIdCacheKey(string id)
        {
            return new Uri("urn:Jallavik:" + WebConfigurationManager.AppSettings["ek_appName"] + ":Register:Response" + id.ToLower());
        }

        /// <summary>
        /// Joins each filter as ga:field, operator and value, with the group condition between
        /// filters. Example: visits greater than 10 and pageviews at most 5.5 under And give
        /// "ga:visits&gt;10;ga:pageviews&lt;=5.5". The condition is converted before the loop, so
        /// an unknown condition throws even for an empty group, and an empty group otherwise gives
        /// an empty string.
        /// </summary>
        private string generateFilterCode(MetricFilterGroup filters)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            String cond = generateFilterCode(filters.Condition);
            for (int i = 0; i < filters.Count; i++)
            {
                MetricFilter filter = filters[i];
                if (i > 0)
                {
                    sb.Append(cond);
                }
                sb.Append("ga:").Append((string)filter.Field);
                switch (filter.Operator)
                {
                    case MetricFilterOperator.EqualTo:
                        sb.Append("==");
                        break;
                    case MetricFilterOperator.NotEqualTo:
                        sb.Append("!=");
                        break;
                    case MetricFilterOperator.GreaterThan:
                        sb.Append(">");
                        break;
                    case MetricFilterOperator.LessThan:
                        sb.Append("<");
                        break;
                    case MetricFilterOperator.GreaterThanOrEqualTo:
                        sb.Append(">=");
                        break;
                    case MetricFilterOperator.LessThanOrEqualTo:
                        sb.Append("<=");
                        break;
                    default:
                        throw new ArgumentOutOfRangeException("Operator", String.Format("Unknown MetricFilter Operator: {0}", filter.Operator.ToString()));
                }
                // Format "0.###" rounds to three decimals and prints zero as "0", so the filter
                // "ga:visits>0" is sent as "ga:visits>0".
                sb.Append(filter.Value.ToString("0.###", CultureInfo.InvariantCulture));
            }
            return sb.ToString();
        }

        /// <summary>
        /// Same joining as the metric version, but values are escaped first and each operator
        /// writes its own value form.
        /// </summary>
        private string generateFilterCode(DimensionFilterGroup filters)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            String cond = generateFilterCode(filters.Condition);
            for (int i = 0; i < filters.Count; i++)
            {
                DimensionFilter filter = filters[i];
                if (i > 0)
                {
                    sb.Append(cond);
                }
                sb.Append("ga:").Append((string)filter.Field);
                // Escaping runs before the length limits below, so any added backslashes count
                // toward the length.
                string value = escapeReservedCharacters(filter.Value);
                switch (filter.Operator)
                {
                    case DimensionFilterOperator.EqualTo:
                        sb.Append("==").Append(value);
                        break;
                    case DimensionFilterOperator.NotEqualTo:
                        sb.Append("!=").Append(value);
                        break;
                    case DimensionFilterOperator.BeginWith:
                        // A value longer than 31 characters keeps only its first 31; for example,
                        // a 40-character value keeps characters 0 to 30 after "=~^".
                        if (1 + value.Length > 32)
                            value = value.Substring(0, 31);
                        sb.Append("=~^").Append(value);
                        break;
                    case DimensionFilterOperator.EndWith:
                        // Here the last 31 characters are kept instead, followed by "$".
                        if (value.Length + 1 > 32)
                            value = value.Substring(value.Length - 31, 31);
                        sb.Append("=~").Append(value).Append("$");
                        break;
                    case DimensionFilterOperator.Contains:
                        sb.Append("=@").Append(value);
                        break;
                    case DimensionFilterOperator.DoesNotContain:
                        sb.Append("!@").Append(value);
                        break;
                    default:
                        throw new ArgumentOutOfRangeException("Operator", String.Format("Unknown DimensionFilter Operator: {0}", filter.Operator.ToString()));
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Builds the segment string from a prefix and a value. Example: Segment with value "-3"
        /// gives "gaid::-3"; CustomVariable1 with "42" gives "dynamic::ga:customVarValue1%3D%3D42",
        /// where %3D%3D is the percent-encoded form of "==".
        /// </summary>
        private string generateFilterCode(SegmentFilter filter)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            // A null filter or Value gives an empty segment string, meaning no segment; an unlisted
            // Field adds no prefix and only the value is appended.
            if (filter != null && filter.Value != null)
            {
                switch (filter.Field)
                {
                    case SegmentProperty.Segment:
                        sb.Append("gaid::");
                        break;
                    case SegmentProperty.CustomVariable1:
                        sb.Append("dynamic::ga:customVarValue1");
                        break;
                    case SegmentProperty.CustomVariable2:
                        sb.Append("dynamic::ga:customVarValue2");
                        break;
                    case SegmentProperty.CustomVariable3:
                        sb.Append("dynamic::ga:customVarValue3");
                        break;
                    case SegmentProperty.CustomVariable4:
                        sb.Append("dynamic::ga:customVarValue4");
                        break;
                    case SegmentProperty.CustomVariable5:
                        sb.Append("dynamic::ga:customVarValue5");
                        break;
                }

                string value = filter.Value;

                // Only EqualTo adds a value; any other operator leaves just the prefix.
                switch (filter.Operator)
                {
                    case SegmentFilterOperator.EqualTo:
                        bool val;
                        bool isBool = bool.TryParse(value, out val);
                        // For the member variable, a boolean value is turned into a digit: "true"
                        // appends "0" and "false" appends "1".
                        if (filter.Field == SegmentProperty.CustomVariable3 && isBool) // Member ID
                        {
                            sb.Append("%3D%3D").Append(val ? "0" : "1");
                        }
                        else if (filter.Field == SegmentProperty.Segment)
                        {
                            sb.Append(value);
                        }
                        else
                        {
                            sb.Append("%3D%3D").Append(value);
                        }
                        break;
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Gives the separator that joins filters within a group: ";" for And and "," for Or.
        /// </summary>
        private string generateFilterCode(LogicalOperation condition)
        {
            switch (condition)
            {
                case LogicalOperation.And:
                    return ";";
                case LogicalOperation.Or:
                    return ",";
                default:
                    throw new ArgumentOutOfRangeException("condition", String.Format("Unknown LogicalOperation: {0}", condition.ToString()));
            }
        }

        /// <summary>
        /// Virtual so a subclass can change the escaping. Backslashes are doubled first so the
        /// backslashes added for ";" and "," are not doubled again; for example, "a,b;c" becomes
        /// "a\,b\;c".
        /// </summary>
        protected virtual string escapeReservedCharacters(string value)
        {
            // Escape reserved characters, i.e. backslash, comma, and semi-colon; replacement MUST start with backslash.
            return (value.Replace(@"\", @"\\").Replace(";", @"\;").Replace(",", @"\,"));
        }

        /// <summary>
        /// Maps the sortable field to a metric name from a new GoogleMetrics instance; several
        /// names differ from the enum members, such as AvgPageviews mapping to pageviewsPerVisit
        /// and AvgOutboundPages mapping to exitRate.
        /// </summary>
        private string convertOrderByField(AnalyticsSortableField value, Dimension[] dimensions)
        {
            // Creates instance for Google Analytics Metrics.
            IMetrics googleMetrics = new GoogleMetrics();
            switch (value)
            {
                case AnalyticsSortableField.Name:
                    if (dimensions == null || dimensions.Length == 0)
                    {
                        return "";
                    }
                    return dimensions[0];
                //Metrics
                case AnalyticsSortableField.Visits:
                    return googleMetrics.visits;
                case AnalyticsSortableField.Pageviews:
                    return googleMetrics.pageviews;
                case AnalyticsSortableField.UniquePageviews:
                    return googleMetrics.uniquePageviews;
                case AnalyticsSortableField.TimeOnSite:
                    return googleMetrics.timeOnSite;
                case AnalyticsSortableField.TimeOnPage:
                    return googleMetrics.timeOnPage;
                case AnalyticsSortableField.Bounces:
                    return googleMetrics.bounces;
                case AnalyticsSortableField.Exits:
                    return googleMetrics.exits;
                case AnalyticsSortableField.Entrances:
                    return googleMetrics.entrances;
                case AnalyticsSortableField.PercentNewVisits:
                    return googleMetrics.percentNewVisits;
                case AnalyticsSortableField.AvgPageviews:
                    return googleMetrics.pageviewsPerVisit;
                case AnalyticsSortableField.AvgTimeOnSite:
                    return googleMetrics.averageTimeOnSite;
                case AnalyticsSortableField.AvgTimeOnPage:
                    return googleMetrics.averageTimeOnPage;
                case AnalyticsSortableField.AvgBounceRate:
                    return googleMetrics.bounceRate;
                case AnalyticsSortableField.AvgOutboundPages:
                    return googleMetrics.exitRate;
                default:
                    throw new ArgumentOutOfRangeException("value", String.Format("Unknown AnalyticsReportValue: {0}", value.ToString()));
            }
        }

    }
}
