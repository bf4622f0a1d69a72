/*
 * Builds a WebTrends v3 report URL from a profile, dimensions, date range, filters and paging, and
 * fetches the JSON over HTTP with account-qualified network credentials. It then turns the JSON
 * into a WebTrendsReport. RequestReport hands off to RequestAllReports, which calls GetReport for
 * the raw text and walks its "SubRows" and "measures" nodes. From them it builds GenericEntry
 * objects, a DataTable ending in a Total row, optional drill-down child tables and per-metric
 * aggregates. GetReport checks credentials first and caches response text in the ASP.NET runtime
 * cache under a URN built from the lowercased URL. Credentials and the base endpoint are stored
 * only in the shared TokenRequestor, which the public properties read and write.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using Jallavik.Cms.Analytics.Provider;
using Jallavik.Cms.Analytics.Providers.WebTrends;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using Newtonsoft.Json.Linq;

namespace Jallavik.Cms.Analytics.Providers.WebTrends
{
    /// <summary>
    /// Request a predefined report from WebTrends based on the WebTrendsV3 analytics data provider config 
    /// </summary>
    public class ReportRequestorV3
    {
        /// <summary>
        /// Holds the user account, username, password and endpoint; every credential property below
        /// forwards to it, and GetReport reads them back from it for the URL and the network
        /// credential.
        /// </summary>
        readonly TokenRequestor _tokenRequestor;

        /// <summary>
        /// Default Constructor
        /// </summary>
        public ReportRequestorV3()
        {
            // Created here so the four-argument constructor, which chains to this one, can assign
            // through it straight away.
            _tokenRequestor = new TokenRequestor();
        }

        /// <summary>
        /// Constructor taking url_auth request parameters
        /// </summary>
        /// <param name="useracct"></param>
        /// <param name="username"></param>
        /// <param name="password"></param>
        /// <param name="endpoint"></param>
        public ReportRequestorV3(string useracct, string username, string password, string endpoint)
            : this()
        {
            _tokenRequestor.UserAccount = useracct;
            _tokenRequestor.Username = username;
            _tokenRequestor.Password = password;
            _tokenRequestor.Endpoint = endpoint;
        }

        /// <summary>
        /// User Account
        /// </summary>
        public string UserAccount
        {
            // Reads and writes go straight to the token requestor, so this class keeps no separate
            // copy of any credential.
            get { return _tokenRequestor.UserAccount; }
            set { _tokenRequestor.UserAccount = value; }
        }

        /// <summary>
        /// Username
        /// </summary>
        public string Username
        {
            get { return _tokenRequestor.Username; }
            set { _tokenRequestor.Username = value; }
        }

        /// <summary>
        /// Password
        /// </summary>
        public string Password
        {
            get { return _tokenRequestor.Password; }
            set { _tokenRequestor.Password = value; }
        }

        /// <summary>
        /// Base Endpoint
        /// </summary>
        public string Endpoint
        {
            get
            {
                // GetReport uses this value verbatim as the URL prefix and appends "profiles/"
                // directly, so it needs its own trailing slash.
                return _tokenRequestor.Endpoint;
            }
            set { _tokenRequestor.Endpoint = value; }
        }

        /// <summary>
        /// Request an aggregate report
        /// </summary>
        /// <param name="profileId">WebTrends v3 profileId</param>
        /// <param name="dimensions">Dimension Array</param>
        /// <param name="metrics">Metric Array</param>
        /// <param name="startDate">Start Date</param>
        /// <param name="endDate">End Date</param>
        /// <param name="criteria">Analytics Criteria with filters and paging</param>
        /// <returns>WebTrendsReport</returns>
        public WebTrendsReport RequestReport(string profileId, string[] dimensions, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            WebTrendsReport objWebTrendsReport;
            // Pure delegation; the result is null when GetReport yields no text, otherwise a
            // report possibly with zero results.
            objWebTrendsReport = RequestAllReports(profileId, dimensions, metrics, startDate, endDate, criteria);
            return objWebTrendsReport;
        }

        /// <summary>
        /// Parses the JSON into entries, aggregates and tables. It returns null for null text, and
        /// a report with TotalResults 0 and no ResponseDataSet when the JSON has no "data" token or
        /// no rows under the first data element's "SubRows".
        /// </summary>
        private WebTrendsReport RequestAllReports(string profileId, string[] dimensions, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {
            var webTrendsReport = new WebTrendsReport();

            var jsonData = GetReport(profileId, dimensions, metrics, startDate, endDate, criteria);
            if (jsonData != null)
            {
                try
                {
                    // Any parse error, missing token or bad cast inside this block reaches the
                    // outer catch, which logs and rethrows a plain Exception holding only the
                    // message.
                    var data = JObject.Parse(jsonData);

                    // Dimension and Data
                    webTrendsReport.TotalResults = 0;
                    webTrendsReport.DataSet = new AnalyticsRawData();
                    webTrendsReport.DataSet.Title = data.SelectToken("definition").SelectToken("name").ToString();
                    webTrendsReport.DataSet.RawResponse = jsonData;
                    var containsSubRowData = false;
                    // Only the first requested dimension matters here: its name becomes the first
                    // table column and its ID decides the time-period label handling below.
                    var requestedDimensionName = data.SelectToken("definition").SelectToken("dimensions").First.SelectToken("name").ToString();
                    var requestedDimensionId = data.SelectToken("definition").SelectToken("dimensions").First.SelectToken("ID").ToString();
                    var responseDataSet = new DataSet("rawTable");
                    var isTimePeriod = "timeperiod" == (requestedDimensionId.ToLower());
                    // Collects, across every "data" element, the values of the properties under
                    // "SubRows"; the number of items becomes TotalResults. It is null only when
                    // the "data" token itself is missing.
                    var totals = (data.SelectToken("data")?.Children()["SubRows"].Children().Children()
                            .Select(
                                p =>
                                    p.Count())); // summarize data for total row, where data property is "SubRows" - should be only one data object with totals property
                    if (totals != null)
                    {
                        // The first data element's "SubRows" node; it may be an object keyed by
                        // dimension value or an array of such objects, and each branch below
                        // checks its Type for that.
                        var row = data.SelectToken("data").Children().First().SelectToken("SubRows");
                        // Yields one item per measure property, so its count is the number of
                        // metric columns.
                        var columnC =
                            data.SelectToken("data")
                                .Children()["measures"]
                                .Children()
                                .Select(dataMeasure => dataMeasure.Count()); // count of total columns - metrics
                        // Metric names in JSON order; column order, summedValues and
                        // columnHeaderArray all share this indexing.
                        var columnArray =
                            data.SelectToken("data")
                                .Children()["measures"]
                                .Children()
                                .Select(measures => ((JProperty) measures).Name).ToArray();
                        // Row keys are the property names of "SubRows": taken directly when it is
                        // an object, or gathered from every element when it is an array; an absent
                        // node gives an empty array.
                        var rowArray = (row == null ? new string[0] : row.Type.ToString() == "Object" ? row.Children().Select(subRow => ((JProperty)subRow).Name).ToArray() : row.Children().Children().Select(subRow => ((JProperty)subRow).Name).ToArray());

                        if (row != null && totals.Count() > 0) // should only be one total row
                        { 
                            // From here on, TotalResults is both the number of data rows and the
                            // index of the Total row appended after the loop.
                            webTrendsReport.TotalResults = EkFunctions.ReadIntegerValue(totals.Count(), 0);
                            var dataTable = new DataTable("data");
                            int columnCount = 0;
                            int rowColumCount = 0;
                            if (columnC != null)
                                columnCount = columnC.Count();

                            var columnHeaderArray = new string[columnCount];
                            // Column 0 holds the dimension value and metric columns start at index
                            // 1; the weighted-total formulas below read fixed positions in this
                            // layout.
                            dataTable.Columns.Add(requestedDimensionName);
                            
                            foreach (var rowCol in columnArray) // metric headers
                            {
                                string columnHeader = rowCol.ToString();
                                dataTable.Columns.Add(columnHeader);
                                columnHeaderArray[rowColumCount] = columnHeader;
                                rowColumCount++;
                            }

                            // avg visit duration calc
                            dataTable.Columns.Add("TotalAvgVisitDuration", typeof (decimal));
                            // Helper columns hold per-row products used for the weighted averages
                            // in the Total row; they are removed before the table is published.
                            dataTable.Columns.Add("TotalBounceRate", typeof (decimal));
                            // Running totals per metric column; the three ratio metrics are left
                            // at zero here and computed separately for the Total row.
                            var summedValues = new decimal[columnCount];

                            // Entries for API callers run in parallel with the DataTable rows,
                            // both indexed by i.
                            var rtnDataArray = new GenericEntry[webTrendsReport.TotalResults]; // for api
                            for (int i = 0; i < webTrendsReport.TotalResults; i++) // for each data section
                            {
                                var row1 = dataTable.NewRow(); // data table for UI
                                dataTable.Rows.Add(row1);
                                rtnDataArray[i] = new GenericEntry();
                                rtnDataArray[i].Dimensions = new List<KeyValuePair<Dimension, string>>();
                                // Sized to TotalResults although only slot i is used; when the
                                // dimension is "pageTitle" the slot keeps its default pair, and
                                // that pair is still added to the entry.
                                var dim = new KeyValuePair<Dimension, string>[webTrendsReport.TotalResults];
                                string dimValue = string.Empty;
                                // For "pageTitle" the dimension cell is left empty instead of
                                // filled from the row key.
                                if (dimensions[0] != "pageTitle")
                                {
                                    var dimensionType = rowArray[i];
                                    if (isTimePeriod && dimensionType.Length <= 5)
                                    {
                                        // A short time-period label gains the start date's year
                                        // and loses its slashes, so a label like "03/05" becomes
                                        // the start year followed by "0305".
                                        dimensionType = startDate.Year + dimensionType.Replace("/", "");
                                    }
                                    dim[i] = new KeyValuePair<Dimension, string>(dimensions[0], dimensionType);
                                    dimValue = WebUtility.HtmlDecode(dimensionType);
                                }
                                dataTable.Rows[i][requestedDimensionName] = dimValue;
                                rtnDataArray[i].Dimensions.Add(dim[i]);
                                rtnDataArray[i].Metrics = new List<KeyValuePair<Metric, string>>();
                                var measurem = new KeyValuePair<Metric, string>[columnCount];

                                if (rowArray.Length > 0) // using first node's info for "total" data
                                {
                                    Aggregate[] metricsWithIndividualAggregates = null;
                                    // Reads this row's "measures" properties in JSON order,
                                    // casting each name to Metric and treating an empty value as
                                    // 0. The loop below indexes the result by column j, so the row
                                    // must list its measures in the same order as the header list.
                                    metricsWithIndividualAggregates =
                                        (row.Type.ToString() == "Object"
                                            ? (IJEnumerable<JToken>)row[rowArray[i]]["measures"].Children()
                                            : row.Children()[rowArray[i]]["measures"].Children()).
                                            Select(
                                                entry =>
                                                    new Aggregate((Metric) ((JProperty) entry).Name,
                                                        Convert.ToDouble(
                                                            (string.IsNullOrEmpty(Convert.ToString(((JProperty)entry).Value)) ? "0" : Convert.ToString((decimal)((JProperty)entry).Value))))).ToArray();

                                    // end of first node's info for total row
                                    for (int j = 0; j < columnCount; j++)
                                    {
                                        // Stripping non-word characters gives the key used to spot
                                        // special metrics; for example "Avg Visit Duration (Min)"
                                        // becomes "AvgVisitDurationMin".
                                        var name = Regex.Replace(columnArray[j], @"\W", "");
                                        var metricValue = Convert.ToString(metricsWithIndividualAggregates[j].MetricValue);
                                        // A "null" text value becomes "0" and is not summed;
                                        // otherwise every metric except the three averages is
                                        // added to its running total.
                                        if (metricValue == "null")
                                        {
                                            metricValue = "0";
                                        }
                                        //Bounce Rate should be avg - set calc field to be sum - will calc when output on list
                                        else
                                        {
                                            // do not want to add values for avg duration, views per vist, or bounce rate until getting calc'd totals
                                            if (!new[] {"AvgVisitDurationMin", "ViewsperVisit", "BounceRate" }.Contains(name))
                                                summedValues[j] += Convert.ToDecimal(metricsWithIndividualAggregates[j].MetricValue);
                                        }

                                        measurem[j] = new KeyValuePair<Metric, string>(name, metricValue);
                                        rtnDataArray[i].Metrics.Add(measurem[j]);
                                       
                                        // Average metrics are shown rounded to two places, away
                                        // from zero; all other metrics keep their returned text.
                                        if (new [] {"AvgVisitDurationMin", "ViewsperVisit", "BounceRate"}.Contains(name))
                                        {
                                            dataTable.Rows[i][columnHeaderArray[j]] = Convert.ToString(Math.Round(Convert.ToDecimal(metricValue), 2, MidpointRounding.AwayFromZero));
                                        }
                                        else
                                        {
                                            dataTable.Rows[i][columnHeaderArray[j]] = metricValue;
                                        }

                                        if (name.Equals("AvgVisitDurationMin", StringComparison.CurrentCultureIgnoreCase))
                                        {
                                            // Multiplies the first metric column by the column at
                                            // index 5. For a row with 10 in the first metric and
                                            // 2.5 at index 5, this stores 25, and the Total row
                                            // later divides the summed products by the summed
                                            // first metric. Index 5 must already be filled when
                                            // this column is reached.
                                            dataTable.Rows[i]["TotalAvgVisitDuration"] = Convert.ToDecimal(dataTable.Rows[i].ItemArray[1]) * Convert.ToDecimal(dataTable.Rows[i].ItemArray[5]);
                                        }

                                        if (name.Equals("BounceRate", StringComparison.CurrentCultureIgnoreCase))
                                        {
                                            // Weights this row's bounce rate by the first metric
                                            // column, so 10 and 40 give 400 to be averaged over
                                            // the first metric's total.
                                            dataTable.Rows[i]["TotalBounceRate"] = Convert.ToDecimal(dataTable.Rows[i].ItemArray[1]) * Convert.ToDecimal(dataTable.Rows[i][columnHeaderArray[j]]);
                                        }
                                    }
                                }
                                // now go after the subRow drilldown for each first node item
                                try
                                {
                                    // Looks up this row's nested "SubRows"; any missing key or
                                    // cast error here drops into the empty catch and leaves the
                                    // row without a drill-down.
                                    var subRow = row.Type.ToString() == "Object"
                                        ? (IJEnumerable<JToken>)row[rowArray[i]]["SubRows"]
                                        : row.Children()[rowArray[i]]["SubRows"];
                                    // A JSON null first child means no drill-down data for this
                                    // row, so no child table is built and the flag stays as it
                                    // was.
                                    if (
                                        !Convert.ToString(subRow.First().Type).Equals("null",
                                            StringComparison.CurrentCultureIgnoreCase))
                                    {
                                        containsSubRowData = true; // check to ensure there is data - otherwise don't allow drill down
                                        var subRowArray =
                                            subRow.Children()
                                                .Select(subRowDrillName => ((JProperty) subRowDrillName).Name)
                                                .ToArray();

                                        // The child table is named after the row's dimension text;
                                        // DataSet table names must be unique, so a repeated name
                                        // makes Tables.Add throw and the empty catch skips that
                                        // row's drill-down.
                                        var childTable = new DataTable(dataTable.Rows[i][requestedDimensionName].ToString());
                                        childTable.Columns.Add(requestedDimensionName);
                                        for (var ctC = 0; ctC < columnCount; ctC++)
                                        {
                                            childTable.Columns.Add(columnHeaderArray[ctC]);
                                        }

                                        for (var s = 0; s < subRowArray.Length; s++)
                                        {
                                            var row2 = childTable.NewRow();
                                            childTable.Rows.Add(row2);
                                            childTable.Rows[s][requestedDimensionName] = WebUtility.HtmlDecode(subRowArray[s]);

                                            // get metrics for each subRow
                                            if (subRow[subRowArray[s]]["measures"].Children() != null)
                                            {
                                                // Same conversion as the parent row: measure names
                                                // cast to Metric, empty values as 0, matched to
                                                // header columns by position.
                                                var metricsWithSubRowAggregate = (subRow[subRowArray[s]]["measures"].Children()
                                                    .Select(
                                                        dataSubRow =>
                                                            new Aggregate((Metric) ((JProperty) dataSubRow).Name,
                                                                Convert.ToDouble(
                                                                    (string.IsNullOrEmpty(
                                                                        Convert.ToString(
                                                                            ((JProperty) dataSubRow).Value))
                                                                        ? "0"
                                                                        : Convert.ToString(
                                                                            (decimal) ((JProperty) dataSubRow).Value))))).ToArray());
                                                for (var sr = 0; sr < columnCount; sr++)
                                                {
                                                    childTable.Rows[s][columnHeaderArray[sr]] =
                                                        Math.Round(metricsWithSubRowAggregate[sr].MetricValue, 2, MidpointRounding.AwayFromZero);
                                                }
                                            }
                                        }
                                        // Child tables are added during the loop, so the main data
                                        // table is always the last table in the DataSet.
                                        responseDataSet.Tables.Add(childTable);
                                    }
                                }
                                catch (Exception)
                                {
                                    //Do nothing, no drilldown on this node.
                                }
                                // end subRows
                            }
                            // The loop has filled every slot, so Entries holds exactly
                            // TotalResults items.
                            webTrendsReport.Entries = rtnDataArray.AsEnumerable();
                            var row0 = dataTable.NewRow();
                            dataTable.Rows.Add(row0);
                            // The Total row sits at index TotalResults, right after the data rows.
                            dataTable.Rows[webTrendsReport.TotalResults][requestedDimensionName] = "Total";
                            var aggregatesArray = new Aggregate[columnCount];
                            webTrendsReport.DataSet.HasDrillDownData = containsSubRowData;
                            for (var c = 0; c < columnCount; c++)
                            {
                                aggregatesArray[c] = new Aggregate();
                                // Metric names for aggregates come from the first entry, which
                                // exists because this branch needs at least one row.
                                aggregatesArray[c].MetricName = webTrendsReport.Entries.ElementAt(0).Metrics.ElementAt(c).Key; // row aggregate - just get first node row for this
                                aggregatesArray[c].MetricValue = (double)summedValues[c]; // calctotal

                                if (((string)webTrendsReport.Entries.ElementAt(0).Metrics.ElementAt(c).Key).Equals("AvgVisitDurationMin", StringComparison.CurrentCultureIgnoreCase))
                                {
                                    // Weighted average of the first metric column: for rows (10 ×
                                    // 2.0) and (30 × 4.0), the sum 140 divided by 40 gives 3.5.
                                    // The result is rounded to three places, then to two. A zero
                                    // first-metric total raises DivideByZeroException, which
                                    // reaches the outer catch.
                                    dataTable.Rows[webTrendsReport.TotalResults][columnHeaderArray[c]] = Math.Round(Math.Round((Convert.ToDecimal(Math.Round(Convert.ToDecimal((dataTable.Compute("Sum(TotalAvgVisitDuration)", ""))), 2)) / Convert.ToDecimal(summedValues[0])), 3, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero);
                                }
                                else if (((string)webTrendsReport.Entries.ElementAt(0).Metrics.ElementAt(c).Key).Equals("ViewsperVisit", StringComparison.CurrentCultureIgnoreCase))
                                {
                                    // Ratio of the second summed column to the first, for example
                                    // 120 over 40 giving 3; it uses the same three-then-two-place
                                    // rounding.
                                    dataTable.Rows[webTrendsReport.TotalResults][columnHeaderArray[c]] = Math.Round(Math.Round((Convert.ToDecimal(summedValues[1]) / Convert.ToDecimal(summedValues[0])), 3, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero);
                                }
                                else if (((string)webTrendsReport.Entries.ElementAt(0).Metrics.ElementAt(c).Key).Equals("BounceRate", StringComparison.CurrentCultureIgnoreCase))
                                {
                                    // Sums the weighted bounce products and divides by the first
                                    // metric total, weighting each row's rate by its share.
                                    dataTable.Rows[webTrendsReport.TotalResults][columnHeaderArray[c]] = Math.Round(Math.Round((Convert.ToDecimal(Math.Round(Convert.ToDecimal((dataTable.Compute("Sum(TotalBounceRate)", ""))), 2, MidpointRounding.AwayFromZero)) / Convert.ToDecimal(summedValues[0])), 3, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero);
                                }
                                else
                                {
                                    // Ordinary metrics show their plain column sum in the Total
                                    // row.
                                    dataTable.Rows[webTrendsReport.TotalResults][columnHeaderArray[c]] = summedValues[c]; // calc total
                                }

                            }
                            // Aggregate values hold the raw sums, so the three average metrics
                            // have zero here even though the Total row shows computed figures.
                            webTrendsReport.Aggregates = aggregatesArray.AsEnumerable();

                            // Helper columns are dropped so consumers see only the dimension and
                            // metric columns.
                            dataTable.Columns.Remove("TotalAvgVisitDuration");
                            dataTable.Columns.Remove("TotalBounceRate");
                            responseDataSet.Tables.Add(dataTable);
                            webTrendsReport.DataSet.ResponseDataSet = responseDataSet;
                        }

                    }
                }
                catch (Exception ex)
                {
                    // Logs the message, then rethrows a new Exception with the same text; the
                    // original type and stack trace are not carried over.
                    Jallavik.Cms.EkException.LogException(ex.Message);
                    throw new Exception(ex.Message);
                }

            }
            else
            {
                // Returned only when GetReport gives null text.
                return null;
            }
            return webTrendsReport;
        }

        /// <summary>
        /// Builds the report URL, serves cached text when caching is enabled, and otherwise
        /// performs an authenticated GET. The text is returned after control characters are
        /// replaced; any failure becomes a plain Exception carrying the server's error body when
        /// one exists.
        /// </summary>
        private string GetReport(string profileId, string[] dimensions, Metric[] metrics, DateTime startDate, DateTime endDate, AnalyticsCriteria criteria)
        {

            var provider = new WebTrendsProviderV3();
            string data = string.Empty;
            // Runs before any URL building, so missing credentials or profile fail with
            // ArgumentNullException before a request is made.
            ValidateRequestInfo(profileId, startDate, endDate);
            var url = new StringBuilder(_tokenRequestor.Endpoint);

            //Append report parameters to the URL
            url.Append("profiles/");
            url.Append(profileId);
            url.Append("/reports/");
            // A report GUID in the criteria takes priority; otherwise the first dimension name
            // selects the report.
            if (!string.IsNullOrEmpty(criteria.ReportGUID))
            {
                url.Append(criteria.ReportGUID);
            }
            else
            {
                url.Append(dimensions[0]);
            }
            url.Append("/?totals=all&format=json");
            url.Append("&language=en-US");
            DimensionFilterGroup dimensionFilterGroup = criteria.DimensionFilters;
            // Filters whose Field matches the measures field of WebTrendsDimensions add
            // "&measures=". Only the filter at index 0 can add "&search="; every other
            // non-measures filter is joined with an encoded plus. Each value is URL-encoded.
            if (dimensionFilterGroup.Count() > 0)
            {
                for (int i = 0; i < dimensionFilterGroup.Count(); i++)
                {
                    if ((string)((IDimensions)new WebTrendsDimensions()).measures == (string)dimensionFilterGroup.ElementAt(i).Field)
                        url.Append("&measures=");
                    else if (i == 0)
                        url.Append("&search=");
                    else
                        url.Append(EkFunctions.UrlEncode("+"));
                    url.Append(EkFunctions.UrlEncode(dimensionFilterGroup.ElementAt(i).Value));
                }
            }
            url.Append("&start_period=");
            // Dates go out as year, "m", two-digit month, "d", two-digit day, for example
            // "2020m01d09" for the ninth of January.
            url.Append(startDate.ToString("yyyy") + "m" + startDate.ToString("MM") + "d" + startDate.ToString("dd"));
            url.Append("&end_period=");
            url.Append(endDate.ToString("yyyy") + "m" + endDate.ToString("MM") + "d" + endDate.ToString("dd"));

            // A second dimension of "datetime" asks for trend data broken down by period.
            if (dimensions.Count() > 1 && "datetime" == dimensions[1]) // adding for trend data per http://ts-wtd-hq.webtrends.com/webtrends/wwhelp/wwhimpl/js/html/wwhelp.htm#href=API_Reports/Time_Period_Trending_Reports-V3.html
            {
                url.Append("&period_type=trend"); 
            }
            
            int startRow = criteria.PagingInfo.StartRow;
            int endRow = criteria.PagingInfo.EndRow;
            url.Append("&range=");
            // The range is "start*end" only when the start row is above 1; start 11 and end 20
            // give "11*20", while start 1 and end 20 give just "20".
            if (startRow > 1)
                url.Append(startRow + "*");
            url.Append(endRow);

            var urlData = url.ToString();
            // The cache key is built from the full lowercased URL, so requests differing only in
            // letter case share one cached entry.
            var id = GetIdCacheKey(urlData);
            var iInterval = provider.GetCacheInterval();
            if (iInterval > 0) // need a default
            {
                // Cache lifetimes are capped at one day (86400 seconds); zero or negative
                // intervals disable both lookup and insert.
                if (iInterval > (int)((TimeSpan)TimeSpan.FromDays(1)).TotalSeconds)
                {
                    iInterval = (int)((TimeSpan)TimeSpan.FromDays(1)).TotalSeconds;
                }
                data = (HttpRuntime.Cache.Get(id.AbsoluteUri) != null ? (string)HttpRuntime.Cache.Get(id.AbsoluteUri) : null);
            }
            // A cached non-empty string short-circuits the network call.
            if (!string.IsNullOrEmpty(data))
            {
                return data;
            }

            try
            {
                var requestObj = (HttpWebRequest)WebRequest.Create(urlData);
                // The network credential user is the account and username joined by a backslash.
                requestObj.Credentials = new NetworkCredential(_tokenRequestor.UserAccount + @"\" + _tokenRequestor.Username, _tokenRequestor.Password);
                requestObj.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;
                requestObj.Method = "Get";
                requestObj.AllowAutoRedirect = true;

                using (var response = requestObj.GetResponse())
                {
                    using (var responseStream = response.GetResponseStream())
                    {
                        using (var streamRdr = new System.IO.StreamReader(responseStream, Encoding.UTF8))
                        {
                            var strResp = streamRdr.ReadToEnd();
                            // Characters with codes 30 and 11 are replaced by spaces; each
                            // replacement runs only when that character occurs after the first
                            // position of the text.
                            var recSep = (char)30;
                            var unitSep = (char)11;
                            if (strResp.IndexOf(unitSep) > 0)
                            {
                                strResp = strResp.Replace(unitSep, ' ');
                            }
                            if (strResp.IndexOf(recSep) > 0)
                            {
                                strResp = strResp.Replace(recSep, ' ');
                            }
                           
                            data = strResp;
                        }
                    }
                }
                // Only freshly fetched text is cached, with absolute expiry after the capped
                // interval and no sliding renewal.
                if (iInterval > 0 && data != null)
                {
                    HttpRuntime.Cache.Insert(id.AbsoluteUri, data, 
                        null, DateTime.UtcNow.Add(TimeSpan.FromSeconds(iInterval)), 
                        System.Web.Caching.Cache.NoSlidingExpiration);
                }               
          }
            catch (WebException webEx)
            {
                // Without a response, for example on a connection failure, only the exception
                // message survives.
                if (webEx.Response == null)
                {
                    throw new Exception(webEx.Message);
                }
                // When the server did answer, its error body becomes the message of the new
                // exception; the catch below does not see it, because sibling catch clauses do not
                // handle each other's exceptions.
                using (var responseStream = webEx.Response)
                {
                    var streamRdr = new System.IO.StreamReader(responseStream.GetResponseStream(), Encoding.UTF8);
                    throw new Exception(streamRdr.ReadToEnd());
                }
            }
            catch (Exception ex)
            {
                // Covers non-web failures in the request block, prefixing their message.
                throw new Exception("Error in deserializing the response into the report." + ex.Message);
            }

            return data;
        }

        /// <summary>
        /// Wraps the lowercased URL in a URN that includes the "ek_appName" app setting, so
        /// applications sharing a cache keep separate entries.
        /// </summary>
        private static Uri GetIdCacheKey(string id)
        {
            return new Uri("urn:Jallavik:" + System.Web.Configuration.WebConfigurationManager.AppSettings["ek_appName"] + ":Register:" + id.ToLower());
        }

        /// <summary>
        /// Requires username, password, user account and profile ID to be non-empty, and throws
        /// ArgumentNullException naming the missing pair otherwise.
        /// </summary>
        private void ValidateRequestInfo(string profileId, DateTime startDate, DateTime endDate)
        {
            if (string.IsNullOrEmpty(Username) || string.IsNullOrEmpty(Password))
            {
                throw new ArgumentNullException("Username, Password", "Username and/or password not set. Please update the WebTrendsV3 provider in the AnalyticsDataProvider section on your web.config.");
            }
            if (string.IsNullOrEmpty(UserAccount) || string.IsNullOrEmpty(profileId))
            {
                throw new ArgumentNullException("User Account, Profile File Name", "User Account and/or Profile File Name not set. Please update the WebTrendsV3 provider in the AnalyticsDataProvider section on your web.config.");
            }
        }
    }
}
