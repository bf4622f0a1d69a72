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
    using Newtonsoft.Json;

    /// <summary>
    /// Requests a report from the SiteCatalyst web services (the REST endpoint of the provider's
    /// configuration): queues an "overtime", "ranked" or "trended" report with the dimensions as
    /// elements, waits until the service has it ready, and reads it into an
    /// OmnitureSiteCatalystReport. The calls carry the JSON types of Json.cs and are signed with
    /// the user's WSSE token.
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
            bool overtime = string.Equals(reportType, "overtime", StringComparison.OrdinalIgnoreCase);
            List<Dimension> elements = GetElements(dimensions, criteria, overtime);
            reportDescription description = BuildReportDescription(reportSuiteId, elements, metrics, startDate, endDate, criteria, overtime);
            string method = "Report.Queue" + CultureInfo.InvariantCulture.TextInfo.ToTitleCase(reportType.ToLowerInvariant());
            reportQueueResponse queued = JsonConvert.DeserializeObject<reportQueueResponse>(Post(method, JsonConvert.SerializeObject(new { reportDescription = description })));
            if (queued == null || queued.reportID == 0)
            {
                throw new CmsException("SiteCatalyst did not queue the report: " + (queued == null ? string.Empty : queued.statusMsg));
            }

            string idRequest = JsonConvert.SerializeObject(new { reportID = queued.reportID });
            for (int poll = 0; poll < _MAXPOLLS; poll++)
            {
                report_status status = JsonConvert.DeserializeObject<report_status>(Post("Report.GetStatus", idRequest));
                string state = (status.status ?? string.Empty).ToLowerInvariant();
                if (state == "done" || state == "ready")
                {
                    reportResponse response = JsonConvert.DeserializeObject<reportResponse>(Post("Report.GetReport", idRequest));
                    return ParseReport(response.report, overtime ? dimensions[0] : default(Dimension), elements, metrics);
                }
                if (state == "failed" || state == "error")
                {
                    throw new CmsException("SiteCatalyst report " + queued.reportID + " failed: " + status.error_msg);
                }
                Thread.Sleep(_POLLINTERVAL);
            }
            throw new CmsException("SiteCatalyst report " + queued.reportID + " was not ready in time.");
        }

        /// <summary>
        /// The elements of the report: the requested dimensions the service offers (an over-time
        /// report is broken down by date, its first dimension, through its granularity, not by an
        /// element), then the dimensions that only the criteria's filters name, so that their
        /// searches apply.
        /// </summary>
        internal static List<Dimension> GetElements(Dimension[] dimensions, AnalyticsCriteria criteria, bool overtime)
        {
            List<Dimension> elements = dimensions.Skip(overtime ? 1 : 0).Where(d => d.Name != null).ToList();
            if (criteria != null && criteria.DimensionFilters != null)
            {
                elements.AddRange(criteria.DimensionFilters.Select(f => f.Field).Where(d => d.Name != null && !elements.Contains(d)).Distinct().ToList());
            }
            return elements;
        }

        /// <summary>
        /// The report description of the queue call: suite, dates, the metrics the service offers
        /// (those without a name are left out), the elements with their filters, and the page on
        /// the first element.
        /// </summary>
        internal static reportDescription BuildReportDescription(string reportSuiteId, List<Dimension> elements, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria, bool overtime)
        {
            reportDescription description = new reportDescription
            {
                reportSuiteID = reportSuiteId,
                dateFrom = startDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture),
                dateTo = endDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture),
                dateGranularity = overtime ? "day" : string.Empty,
                metrics = metrics.Where(m => m.Name != null).Select(m => new reportDefinitionMetric { id = m.Name }).ToArray()
            };
            if (elements.Count > 0)
            {
                description.elements = elements.Select(d => new reportDefinitionElement { id = d.Name, search = BuildSearch(d, criteria) }).ToArray();
                if (criteria != null && criteria.PagingInfo != null && criteria.PagingInfo.RecordsPerPage > 0)
                {
                    description.elements[0].top = criteria.PagingInfo.RecordsPerPage.ToString(CultureInfo.InvariantCulture);
                    description.elements[0].startingWith = criteria.PagingInfo.StartRow.ToString(CultureInfo.InvariantCulture);
                }
            }
            return description;
        }

        /// <summary>
        /// The criteria's filters on one dimension as the element's keyword search: an equal test
        /// matches the whole value, starts/ends with anchor it, a negative test makes the search a
        /// "not" search; equal tests are alternatives, other tests are joined by the filter
        /// group's condition.
        /// </summary>
        private static reportDefinitionSearch BuildSearch(Dimension dimension, AnalyticsCriteria criteria)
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
            List<string> keywords = new List<string>();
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
            bool alternatives = criteria.DimensionFilters.Condition == LogicalOperation.Or || filters.All(f => f.Operator == DimensionFilterOperator.EqualTo);
            string type = negative ? "not" : (alternatives ? "or" : "and");
            return new reportDefinitionSearch { type = type, keywords = keywords.ToArray() };
        }

        /// <summary>
        /// Reads a report of Report.GetReport: one entry a row (the rows of a breakdown flattened,
        /// each with the values of the elements along its path), the metric counts of the row, and
        /// the report's totals as aggregates. The rows of an over-time report are days, given as
        /// yyyyMMdd under the date dimension.
        /// </summary>
        internal static OmnitureSiteCatalystReport ParseReport(report report, Dimension dateDimension, List<Dimension> elements, Metric[] metrics)
        {
            report = report ?? new report();
            bool overtime = dateDimension.Name != null;
            List<Metric> metricIds = report.metrics != null
                ? report.metrics.Select(m => (Metric)m.id).ToList()
                : metrics.Where(m => m.Name != null).ToList();

            List<GenericEntry> entries = new List<GenericEntry>();
            AddEntries(report.data, new List<KeyValuePair<Dimension, string>>(), overtime ? -1 : 0, dateDimension, elements, metricIds, entries);

            List<Aggregate> aggregates = new List<Aggregate>();
            for (int i = 0; report.totals != null && i < report.totals.Length && i < metricIds.Count; i++)
            {
                aggregates.Add(new Aggregate(metricIds[i], report.totals[i]));
            }

            return new OmnitureSiteCatalystReport { TotalResults = entries.Count, Aggregates = aggregates, Entries = entries };
        }

        /// <summary>
        /// Level -1 is the days of an over-time report, 0 and on the elements in order.
        /// </summary>
        private static void AddEntries(reportData[] rows, List<KeyValuePair<Dimension, string>> path, int element, Dimension dateDimension, List<Dimension> elements, List<Metric> metricIds, List<GenericEntry> entries)
        {
            if (rows == null)
            {
                return;
            }
            foreach (reportData row in rows)
            {
                List<KeyValuePair<Dimension, string>> rowPath = new List<KeyValuePair<Dimension, string>>(path);
                if (element < 0)
                {
                    rowPath.Add(new KeyValuePair<Dimension, string>(dateDimension, new DateTime(row.year, row.month, row.day).ToString("yyyyMMdd", CultureInfo.InvariantCulture)));
                }
                else if (element < elements.Count)
                {
                    rowPath.Add(new KeyValuePair<Dimension, string>(elements[element], row.name));
                }

                // A row broken down is counted in its sub-rows only (an empty breakdown: none of
                // them passed the element's search).
                if (row.breakdown != null)
                {
                    AddEntries(row.breakdown, rowPath, element + 1, dateDimension, elements, metricIds, entries);
                    continue;
                }

                List<KeyValuePair<Metric, string>> values = new List<KeyValuePair<Metric, string>>();
                for (int i = 0; row.counts != null && i < row.counts.Length && i < metricIds.Count; i++)
                {
                    values.Add(new KeyValuePair<Metric, string>(metricIds[i], row.counts[i].ToString()));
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
