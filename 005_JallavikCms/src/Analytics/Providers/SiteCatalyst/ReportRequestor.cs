namespace Jallavik.Cms.Analytics.Providers.SiteCatalyst
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Net;
    using System.Security.Cryptography;
    using System.Text;
    using System.Threading;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Interfaces.Analytics.Provider;
    using Newtonsoft.Json.Linq;

    /// <summary>
    /// Requests a report from the SiteCatalyst web services (the REST endpoint of the provider's
    /// configuration): queues an "overtime", "ranked" or "trended" report with the dimensions as
    /// elements, waits until the service has it ready, and reads it into an
    /// OmnitureSiteCatalystReport. Every call is signed with the user's WSSE token.
    /// </summary>
    public class ReportRequestor
    {
        private const int _POLLINTERVAL = 2000;
        private const int _MAXPOLLS = 60;

        private readonly string _username;
        private readonly string _secret;
        private readonly string _endpoint;

        public ReportRequestor(string username, string secret, string endpoint)
        {
            _username = username ?? string.Empty;
            _secret = secret ?? string.Empty;
            _endpoint = endpoint ?? string.Empty;
        }

        /// <summary>
        /// Queues the report, waits for it and returns its rows and totals.
        /// </summary>
        public OmnitureSiteCatalystReport RequestReport(string reportSuiteId, Dimension[] dimensions, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria, string reportType)
        {
            JObject description = BuildReportDescription(reportSuiteId, dimensions, metrics, startDate, endDate, criteria, reportType);
            string method = "Report.Queue" + CultureInfo.InvariantCulture.TextInfo.ToTitleCase(reportType.ToLowerInvariant());
            JObject queued = JObject.Parse(Post(method, new JObject(new JProperty("reportDescription", description)).ToString()));
            string reportId = (string)queued["reportID"];
            if (string.IsNullOrEmpty(reportId))
            {
                throw new CmsException("SiteCatalyst did not queue the report: " + (string)queued["statusMsg"]);
            }

            JObject idRequest = new JObject(new JProperty("reportID", reportId));
            for (int poll = 0; poll < _MAXPOLLS; poll++)
            {
                string status = ((string)JObject.Parse(Post("Report.GetStatus", idRequest.ToString()))["status"] ?? string.Empty).ToLowerInvariant();
                if (status == "done" || status == "ready")
                {
                    return ParseReport(Post("Report.GetReport", idRequest.ToString()), dimensions, metrics, reportType);
                }
                if (status == "failed" || status == "error")
                {
                    throw new CmsException("SiteCatalyst report " + reportId + " failed.");
                }
                Thread.Sleep(_POLLINTERVAL);
            }
            throw new CmsException("SiteCatalyst report " + reportId + " was not ready in time.");
        }

        /// <summary>
        /// The report description of the queue call: suite, dates, the metrics and elements the
        /// service offers (those without a name are left out), the element filters and the page.
        /// </summary>
        internal static JObject BuildReportDescription(string reportSuiteId, Dimension[] dimensions, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria, string reportType)
        {
            bool overtime = string.Equals(reportType, "overtime", StringComparison.OrdinalIgnoreCase);
            JObject description = new JObject(
                new JProperty("reportSuiteID", reportSuiteId),
                new JProperty("dateFrom", startDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)),
                new JProperty("dateTo", endDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)),
                new JProperty("metrics", new JArray(metrics.Where(m => m.Name != null).Select(m => new JObject(new JProperty("id", m.Name))))));

            if (overtime)
            {
                description.Add("dateGranularity", "day");
            }

            JArray elements = new JArray();
            // An over-time report is broken down by date (its first dimension) through its
            // granularity, not by an element.
            foreach (Dimension dimension in dimensions.Skip(overtime ? 1 : 0))
            {
                if (dimension.Name == null)
                {
                    continue;
                }
                JObject element = new JObject(new JProperty("id", dimension.Name));
                if (criteria != null && criteria.PagingInfo != null && criteria.PagingInfo.RecordsPerPage > 0 && elements.Count == 0)
                {
                    element.Add("top", criteria.PagingInfo.RecordsPerPage);
                    element.Add("startingWith", criteria.PagingInfo.StartRow);
                }
                JObject search = BuildSearch(dimension, criteria);
                if (search != null)
                {
                    element.Add("search", search);
                }
                elements.Add(element);
            }
            if (elements.Count > 0)
            {
                description.Add("elements", elements);
            }
            return description;
        }

        /// <summary>
        /// The criteria's filters on one dimension as the element's keyword search: an equal test
        /// matches the whole value, starts/ends with anchor it, a negative test makes the search a
        /// "not" search; the filter group's condition joins the keywords.
        /// </summary>
        private static JObject BuildSearch(Dimension dimension, AnalyticsCriteria criteria)
        {
            if (criteria == null || criteria.DimensionFilters == null)
            {
                return null;
            }
            List<DimensionFilter> filters = criteria.DimensionFilters.Where(f => f.Field == dimension && !string.IsNullOrEmpty(f.Value)).ToList();
            if (filters.Count == 0)
            {
                return null;
            }
            bool negative = filters.Any(f => f.Operator == DimensionFilterOperator.NotEqualTo || f.Operator == DimensionFilterOperator.DoesNotContain);
            JArray keywords = new JArray();
            foreach (DimensionFilter filter in filters)
            {
                switch (filter.Operator)
                {
                    case DimensionFilterOperator.EqualTo:
                    case DimensionFilterOperator.NotEqualTo:
                        keywords.Add("^" + filter.Value + "$");
                        break;
                    case DimensionFilterOperator.StartsWith:
                        keywords.Add("^" + filter.Value);
                        break;
                    case DimensionFilterOperator.EndsWith:
                        keywords.Add(filter.Value + "$");
                        break;
                    default:
                        keywords.Add(filter.Value);
                        break;
                }
            }
            string type = negative ? "not" : (criteria.DimensionFilters.Condition == LogicalOperation.Or ? "or" : "and");
            return new JObject(new JProperty("type", type), new JProperty("keywords", keywords));
        }

        /// <summary>
        /// Reads the answer of Report.GetReport: one entry a row (the rows of a breakdown flattened,
        /// each with the values of the elements along its path), the metric counts of the row, and
        /// the report's totals as aggregates. An over-time row's date is given as yyyyMMdd under the
        /// first requested dimension.
        /// </summary>
        internal static OmnitureSiteCatalystReport ParseReport(string json, Dimension[] dimensions, Metric[] metrics, string reportType)
        {
            JObject report = (JObject)JObject.Parse(json)["report"] ?? new JObject();
            bool overtime = string.Equals(reportType, "overtime", StringComparison.OrdinalIgnoreCase);

            List<Metric> metricIds = report["metrics"] is JArray reportMetrics
                ? reportMetrics.Select(m => (Metric)(string)m["id"]).ToList()
                : metrics.Where(m => m.Name != null).ToList();
            List<Dimension> elementIds = dimensions.Skip(overtime ? 1 : 0).Where(d => d.Name != null).ToList();

            List<GenericEntry> entries = new List<GenericEntry>();
            AddEntries(report["data"] as JArray, new List<KeyValuePair<Dimension, string>>(), 0, overtime, dimensions.Length > 0 ? dimensions[0] : default(Dimension), elementIds, metricIds, entries);

            List<Aggregate> aggregates = new List<Aggregate>();
            if (report["totals"] is JArray totals)
            {
                for (int i = 0; i < totals.Count && i < metricIds.Count; i++)
                {
                    aggregates.Add(new Aggregate(metricIds[i], EkFunctions.ReadDoubleValue((string)totals[i], 0)));
                }
            }

            int totalResults = report["totalCount"] != null ? (int)report["totalCount"] : entries.Count;
            return new OmnitureSiteCatalystReport { TotalResults = totalResults, Aggregates = aggregates, Entries = entries };
        }

        private static void AddEntries(JArray rows, List<KeyValuePair<Dimension, string>> path, int level, bool overtime, Dimension dateDimension, List<Dimension> elementIds, List<Metric> metricIds, List<GenericEntry> entries)
        {
            if (rows == null)
            {
                return;
            }
            foreach (JObject row in rows)
            {
                List<KeyValuePair<Dimension, string>> rowPath = new List<KeyValuePair<Dimension, string>>(path);
                if (overtime && level == 0)
                {
                    DateTime date = new DateTime((int)row["year"], (int)row["month"], (int)row["day"]);
                    rowPath.Add(new KeyValuePair<Dimension, string>(dateDimension, date.ToString("yyyyMMdd", CultureInfo.InvariantCulture)));
                }
                else if (level - (overtime ? 1 : 0) < elementIds.Count)
                {
                    rowPath.Add(new KeyValuePair<Dimension, string>(elementIds[level - (overtime ? 1 : 0)], (string)row["name"]));
                }

                if (row["breakdown"] is JArray breakdown && breakdown.Count > 0)
                {
                    AddEntries(breakdown, rowPath, level + 1, overtime, dateDimension, elementIds, metricIds, entries);
                    continue;
                }

                List<KeyValuePair<Metric, string>> values = new List<KeyValuePair<Metric, string>>();
                JArray counts = row["counts"] as JArray ?? new JArray();
                for (int i = 0; i < counts.Count && i < metricIds.Count; i++)
                {
                    values.Add(new KeyValuePair<Metric, string>(metricIds[i], (string)counts[i]));
                }
                entries.Add(new GenericEntry { Dimensions = rowPath, Metrics = values });
            }
        }

        /// <summary>
        /// The WSSE header of a call: a fresh nonce, the creation time and the digest of both with
        /// the shared secret (Base64 of SHA-1).
        /// </summary>
        internal static string CreateWsseHeader(string username, string secret, byte[] nonce, DateTime createdUtc)
        {
            string created = createdUtc.ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture);
            string nonceText = Convert.ToBase64String(nonce);
            string digest;
            using (SHA1 sha = SHA1.Create())
            {
                digest = Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(nonceText + created + secret)));
            }
            return string.Format("UsernameToken Username=\"{0}\", PasswordDigest=\"{1}\", Nonce=\"{2}\", Created=\"{3}\"", username, digest, nonceText, created);
        }

        private string Post(string method, string body)
        {
            byte[] nonce = new byte[16];
            using (RandomNumberGenerator random = RandomNumberGenerator.Create())
            {
                random.GetBytes(nonce);
            }
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(_endpoint + (_endpoint.Contains("?") ? "&" : "?") + "method=" + method);
            request.Method = "POST";
            request.ContentType = "application/json";
            request.Headers.Add("X-WSSE", CreateWsseHeader(_username, _secret, nonce, DateTime.UtcNow));
            byte[] data = Encoding.UTF8.GetBytes(body);
            using (Stream stream = request.GetRequestStream())
            {
                stream.Write(data, 0, data.Length);
            }
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            using (StreamReader reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
            {
                return reader.ReadToEnd();
            }
        }
    }
}
