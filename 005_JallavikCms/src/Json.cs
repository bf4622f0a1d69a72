/*
 * Defines Newtonsoft.Json contracts for a reporting service. reportDescription describes a report
 * request, with its metrics, elements and nested searches. The response side covers the queued
 * report id, the report status and the finished report, whose data rows nest recursively through
 * breakdown. Every class uses opt-in serialization, so only members with JsonProperty are read or
 * written, under the exact key names given there. Most string members start as empty strings, so a
 * field that is never set is written as "" instead of null.
 */
using Newtonsoft.Json;

/// <summary>
/// Top-level request body. The metrics and elements arrays start as null and stay null until the
/// caller assigns them.
/// </summary>
[JsonObject(MemberSerialization.OptIn)]
public class reportDescription
{
    [JsonProperty("metrics")]
    public reportDefinitionMetric[] metrics;
    [JsonProperty("elements")]
    public reportDefinitionElement[] elements;
    [JsonProperty("reportSuiteID")]
    public string reportSuiteID = "";
    [JsonProperty("dateFrom")]
    public string dateFrom = "";
    [JsonProperty("dateTo")]
    public string dateTo = "";
    [JsonProperty("dateGranularity")]
    public string dateGranularity = "";
    [JsonProperty("sortBy")]
    public string sortBy = "";
    [JsonProperty("locale")]
    public string locale = "";

    public reportDescription() { }
}

[JsonObject(MemberSerialization.OptIn)]
public class reportDefinitionMetric
{
    [JsonProperty("segment")]
    public string[] segment;
    [JsonProperty("id")]
    public string id = "";

    public reportDefinitionMetric() { }
}

[JsonObject(MemberSerialization.OptIn)]
public class reportDefinitionElement
{
    [JsonProperty("search")]
    public reportDefinitionSearch search;
    [JsonProperty("expanded")]
    public string[] expanded;
    [JsonProperty("id")]
    public string id = "";
    [JsonProperty("classification")]
    public string classification = "";
    /// <summary>
    /// top and startingWith are strings that default to "50" and "1", so a request without explicit
    /// paging asks for 50 rows starting at row 1.
    /// </summary>
    [JsonProperty("top")]
    public string top = "50";
    [JsonProperty("startingWith")]
    public string startingWith = "1";
    [JsonProperty("selected")]
    public string selected = "";

    public reportDefinitionElement() { }
}

[JsonObject(MemberSerialization.OptIn)]
public class reportDefinitionSearch
{
    [JsonProperty("keywords")]
    public string[] keywords;
    /// <summary>
    /// searches holds more reportDefinitionSearch objects, so search conditions can nest to any
    /// depth.
    /// </summary>
    [JsonProperty("searches")]
    public reportDefinitionSearch[] searches;
    [JsonProperty("type")]
    public string type = "";

    public reportDefinitionSearch() { }
}

[JsonObject(MemberSerialization.OptIn)]
public class reportQueueResponse
{
    /// <summary>
    /// The id of the queued report, used when asking for its status or its result later. It is 0
    /// when absent from the response.
    /// </summary>
    [JsonProperty("reportID")]
    public int reportID;
    [JsonProperty("status")]
    public string status = "";
    [JsonProperty("statusMsg")]
    public string statusMsg = "";

    public reportQueueResponse() { }
}

/// <summary>
/// Status record with snake_case keys, unlike the camelCase classes around it. Its key names must
/// match the JSON exactly.
/// </summary>
[JsonObject(MemberSerialization.OptIn)]
public class report_status
{
    [JsonProperty("result_size")]
    public int result_size;
    [JsonProperty("report_type")]
    public string report_type = "";
    [JsonProperty("queue_time")]
    public string queue_time = "";
    [JsonProperty("status")]
    public string status = "";
    [JsonProperty("error_code")]
    public string error_code = "";
    [JsonProperty("error_msg")]
    public string error_msg = "";

    public report_status() { }
}

[JsonObject(MemberSerialization.OptIn)]
public class reportResponse
{
    /// <summary>
    /// The finished report. It stays null when the response carries only a status and message.
    /// </summary>
    [JsonProperty("report")]
    public report report;
    [JsonProperty("status")]
    public string status = "";
    [JsonProperty("statusMsg")]
    public string statusMsg = "";

    public reportResponse() { }
}

[JsonObject(MemberSerialization.OptIn)]
public class report
{
    [JsonProperty("reportSuite")]
    public reportReportSuite reportSuite;
    [JsonProperty("elements")]
    public reportElement[] elements;
    [JsonProperty("metrics")]
    public reportMetric[] metrics;
    [JsonProperty("data")]
    public reportData[] data;
    [JsonProperty("totals")]
    public double[] totals;
    [JsonProperty("period")]
    public string period = "";
    [JsonProperty("type")]
    public string type = "";

    public report() { }
}

[JsonObject(MemberSerialization.OptIn)]
public class reportReportSuite
{
    [JsonProperty("id")]
    public string id = "";
    [JsonProperty("name")]
    public string name = "";

    public reportReportSuite() { }
}

[JsonObject(MemberSerialization.OptIn)]
public class reportElement
{
    [JsonProperty("id")]
    public string id = "";
    [JsonProperty("name")]
    public string name = "";
    [JsonProperty("classification")]
    public string classification = "";

    public reportElement() { }
}

[JsonObject(MemberSerialization.OptIn)]
public class reportMetric
{
    [JsonProperty("type")]
    public string type;
    [JsonProperty("id")]
    public string id = "";
    [JsonProperty("name")]
    public string name = "";

    public reportMetric() { }
}

[JsonObject(MemberSerialization.OptIn)]
public class reportData
{
    /// <summary>
    /// The time parts are plain ints, so any part absent from a row deserializes as 0.
    /// </summary>
    [JsonProperty("year")]
    public int year;
    [JsonProperty("month")]
    public int month;
    [JsonProperty("day")]
    public int day;
    [JsonProperty("hour")]
    public int hour;
    [JsonProperty("counts")]
    public double[] counts;
    [JsonProperty("breakdown_total")]
    public double[] breakdown_total;
    /// <summary>
    /// Each row can carry nested rows of the same type, which forms a tree of breakdown levels,
    /// with breakdown_total holding the totals for that level.
    /// </summary>
    [JsonProperty("breakdown")]
    public reportData[] breakdown;
    [JsonProperty("name")]
    public string name = "";
    [JsonProperty("url")]
    public string url = "";

    public reportData() { }
}
