/*
 * Turns a GaDataRequest into a Google Analytics v3 call and maps the JSON answer onto plain result
 * objects. FetchGaData builds an escaped query string for the report address, and FetchSegmentData
 * uses the fixed segments address. Both hand the address to Get, which makes a new service-account
 * credential on every call, so no token or other state is kept between calls. The JSON is then
 * copied field by field. A missing text becomes an empty string, a missing number 0 and a missing
 * flag false. A missing array or nested object becomes null rather than an empty list.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Google.Apis.Auth.OAuth2;
using Jallavik.Cms.ThirdParty.Google.OAuth2;
using Newtonsoft.Json.Linq;

namespace Jallavik.Cms.Analytics.Providers.Google.OAuth2
{
    /// <summary>
    /// The request to Google Analytics' reporting API (v3) for ReportRequestorOAuth2: the request's
    /// service account (EmailAddress, Certificate, Scope) signs in with Google.Apis.Auth, and the
    /// answer's JSON is read into GoogleData (a report) or SegmentsData (the saved segments).
    /// </summary>
    public class GaRequest : IGaRequest
    {
        private const string DataAddress = "https://www.googleapis.com/analytics/v3/data/ga";
        private const string SegmentsAddress = "https://www.googleapis.com/analytics/v3/management/segments";

        public GoogleData FetchGaData(GaDataRequest request)
        {
            // The query starts with '?' here, and Append always prefixes '&', so the ids pair must
            // come first. A ProfileId of "12345" gives "?ids=ga:12345", and a null one gives a
            // bare "?ids=ga:".
            var query = new StringBuilder("?ids=ga:").Append(Uri.EscapeDataString(request.ProfileId ?? string.Empty));
            // Invariant culture and this pattern keep the year, month and day digits fixed
            // whatever the thread culture is.
            Append(query, "start-date", request.StartDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
            Append(query, "end-date", request.EndDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
            Append(query, "metrics", request.Metrics);
            Append(query, "dimensions", request.Dimensions);
            Append(query, "filters", request.Filters);
            Append(query, "segment", request.Segment);
            Append(query, "sort", request.Sort);
            // A MaxResults or StartIndex of zero or less becomes null, which Append drops, so the
            // parameter is left out of the query.
            Append(query, "max-results", request.MaxResults > 0 ? request.MaxResults.ToString() : null);
            Append(query, "start-index", request.StartIndex > 0 ? request.StartIndex.ToString() : null);
            // The values are already escaped, so the address is plain concatenation.
            JObject json = Get(request, DataAddress + query);

            // The 'as' cast yields null when the section is absent or is not an object, and the
            // matching result property is then null.
            JObject profile = json["profileInfo"] as JObject;
            JObject echo = json["query"] as JObject;
            // A total or cell that is not text is read through the string cast, so a number
            // arrives as its text form.
            return new GoogleData
            {
                Kind = (string)json["kind"] ?? string.Empty,
                Id = (string)json["id"] ?? string.Empty,
                SelfLink = (string)json["selfLink"] ?? string.Empty,
                NextLink = (string)json["nextLink"] ?? string.Empty,
                PreviousLink = (string)json["previousLink"] ?? string.Empty,
                ItemsPerPage = (long?)json["itemsPerPage"] ?? 0,
                TotalResults = (long?)json["totalResults"] ?? 0,
                ContainsSampledData = (bool?)json["containsSampledData"] ?? false,
                ColumnHeaders = json["columnHeaders"] == null ? null : json["columnHeaders"].Select(header => new ColumnHeadersData
                {
                    Name = (string)header["name"] ?? string.Empty,
                    ColumnType = (string)header["columnType"] ?? string.Empty,
                    DataType = (string)header["dataType"] ?? string.Empty,
                }).ToList(),
                Rows = json["rows"] == null ? null : json["rows"].Select(row => (IList<string>)row.Select(cell => (string)cell).ToList()).ToList(),
                TotalsForAllResults = json["totalsForAllResults"] is JObject totals
                    ? totals.Properties().Select(total => new KeyValuePair<string, string>(total.Name, (string)total.Value)).ToList()
                    : null,
                ProfileInfo = profile == null ? null : new ProfileInfoData
                {
                    AccountId = (string)profile["accountId"] ?? string.Empty,
                    InternalWebPropertyId = (string)profile["internalWebPropertyId"] ?? string.Empty,
                    ProfileId = (string)profile["profileId"] ?? string.Empty,
                    ProfileName = (string)profile["profileName"] ?? string.Empty,
                    TableId = (string)profile["tableId"] ?? string.Empty,
                    WebPropertyId = (string)profile["webPropertyId"] ?? string.Empty,
                },
                Query = echo == null ? null : new QueryData
                {
                    Ids = (string)echo["ids"] ?? string.Empty,
                    StartDate = (string)echo["start-date"] ?? string.Empty,
                    EndDate = (string)echo["end-date"] ?? string.Empty,
                    Dimensions = (string)echo["dimensions"] ?? string.Empty,
                    Filters = (string)echo["filters"] ?? string.Empty,
                    Segment = (string)echo["segment"] ?? string.Empty,
                    Metrics = echo["metrics"] == null ? null : echo["metrics"].Select(metric => (string)metric).ToList(),
                    Sort = echo["sort"] == null ? null : echo["sort"].Select(sort => (string)sort).ToList(),
                    StartIndex = (long?)echo["start-index"] ?? 0,
                    MaxResults = (long?)echo["max-results"] ?? 0,
                },
            };
        }

        /// <summary>
        /// Only the request's credentials and scope are used here. No paging parameters are sent,
        /// and the answer's nextLink is copied but not followed.
        /// </summary>
        public SegmentsData FetchSegmentData(GaDataRequest request)
        {
            JObject json = Get(request, SegmentsAddress);
            return new SegmentsData
            {
                Kind = (string)json["kind"] ?? string.Empty,
                Username = (string)json["username"] ?? string.Empty,
                NextLink = (string)json["nextLink"] ?? string.Empty,
                PreviousLink = (string)json["previousLink"] ?? string.Empty,
                ItemsPerPage = (long?)json["itemsPerPage"] ?? 0,
                StartIndex = (long?)json["startIndex"] ?? 0,
                TotalResults = (long?)json["totalResults"] ?? 0,
                Items = json["items"] == null ? null : json["items"].Select(item => new SegmentItem
                {
                    Id = (string)item["id"] ?? string.Empty,
                    SegmentId = (string)item["segmentId"] ?? string.Empty,
                    Kind = (string)item["kind"] ?? string.Empty,
                    Name = (string)item["name"] ?? string.Empty,
                    Definition = (string)item["definition"] ?? string.Empty,
                    Created = (string)item["created"] ?? string.Empty,
                    Updated = (string)item["updated"] ?? string.Empty,
                    SelfLink = (string)item["selfLink"] ?? string.Empty,
                }).ToList(),
            };
        }

        /// <summary>
        /// Null or empty values add nothing. Otherwise the value is escaped as a URI data string,
        /// so "ga:sessions" under "metrics" appends "&amp;metrics=ga%3Asessions".
        /// </summary>
        private static void Append(StringBuilder query, string name, string value)
        {
            if (!string.IsNullOrEmpty(value))
            {
                query.Append('&').Append(name).Append('=').Append(Uri.EscapeDataString(value));
            }
        }

        /// <summary>
        /// Signs the service account in (an access token for the request's scope) and reads the
        /// address's JSON answer; an error status comes back as the WebException it raises.
        /// </summary>
        private static JObject Get(GaDataRequest request, string address)
        {
            // The certificate's private key signs the service account's token request, and only
            // the request's single Scope is asked for.
            var credential = new ServiceAccountCredential(new ServiceAccountCredential.Initializer(request.EmailAddress)
            {
                Scopes = new[] { request.Scope },
            }.FromCertificate(request.Certificate));
            // This blocks the calling thread until the async token call completes; the address is
            // passed as the URI the token is for.
            string token = credential.GetAccessTokenForRequestAsync(address, CancellationToken.None).GetAwaiter().GetResult();

            var web = (HttpWebRequest)WebRequest.Create(address);
            // The token travels as a Bearer value in the Authorization header of a plain GET.
            web.Headers[HttpRequestHeader.Authorization] = "Bearer " + token;
            using (var response = (HttpWebResponse)web.GetResponse())
            using (var reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
            {
                // JObject.Parse throws if the body's root is not a JSON object, for example an
                // array.
                return JObject.Parse(reader.ReadToEnd());
            }
        }
    }
}
