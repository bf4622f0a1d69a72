/*
 * The tests start an HTTP listener on a free loopback port that plays the analytics REST service,
 * point a provider at it, and check both the requests sent and the results built from the replies.
 * Each report takes three calls in order: the listener answers any Report.Queue call with report
 * id 4711, Report.GetStatus with the given status JSON, and any other method with the report JSON.
 * The service records each call's method, JSON body and X-WSSE header in order. IsSignedWith then
 * recomputes each header's digest from the shared Secret.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Analytics.Providers;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    /// <summary>The SiteCatalyst provider asks a loopback stand-in of the analytics web services for its reports.</summary>
    public class SiteCatalystTests
    {
        /// <summary>
        /// CreateProvider and IsSignedWith share this value, so the test can recompute the digest
        /// the provider must send.
        /// </summary>
        private const string Secret = "s3cret";

        internal static SiteCatalystProvider CreateProvider(string endpoint)
        {
            var provider = new SiteCatalystProvider();
            // The endpoint points at the listener, and the other values are what the assertions
            // expect back in request bodies and headers.
            provider.Initialize("SiteCatalyst", new NameValueCollection
            {
                { "Username", "reporter:Company" },
                { "Secret", Secret },
                { "Endpoint", endpoint },
                { "ReportSuiteID", "suite1" },
                { "AuthValuesEncrypted", "no" }
            });
            return provider;
        }

        [Fact]
        public void VisitsTrendQueuesADailyReportSignedWithTheSecretAndPadsTheMissingDays()
        {
            // The totals give 12 visits, but the data covers only the first and third day of the
            // range, with counts 5 and 7, so the middle day is absent.
            var report = "{\"report\":{\"metrics\":[{\"id\":\"visits\"}],\"totals\":[12]," +
                         "\"data\":[{\"year\":2024,\"month\":3,\"day\":1,\"counts\":[5]},{\"year\":2024,\"month\":3,\"day\":3,\"counts\":[7]}]}}";
            using (var service = new AnalyticsService("{\"status\":\"done\"}", report))
            {
                var trend = CreateProvider(service.Endpoint).GetVisitsTrend(new DateTime(2024, 3, 1), new DateTime(2024, 3, 4), new AnalyticsCriteria());

                // The provider must queue, then poll the status, then fetch the report, in exactly
                // this order.
                Assert.Equal(new[] { "Report.QueueOvertime", "Report.GetStatus", "Report.GetReport" }, service.Methods);
                // Every request must carry an X-WSSE header that verifies against the username and
                // the secret.
                Assert.All(service.Headers, header => Assert.True(IsSignedWith(header, "reporter:Company", Secret), header));
                var description = (JObject)service.Bodies[0]["reportDescription"];
                Assert.Equal("suite1", (string)description["reportSuiteID"]);
                Assert.Equal("2024-03-01", (string)description["dateFrom"]);
                Assert.Equal("day", (string)description["dateGranularity"]);
                Assert.Equal("visits", (string)description["metrics"][0]["id"]);
                // A trend report sends elements as JSON null rather than an empty array.
                Assert.Equal(JTokenType.Null, description["elements"].Type);
                // The status call asks about the id that the queue answer returned.
                Assert.Equal(4711, (int)service.Bodies[1]["reportID"]);

                Assert.Equal(12.0, trend.Total);
                // Three items come back: the two reported days, plus the middle day padded with a
                // value of zero.
                Assert.Equal(3, trend.Items.Count);
                Assert.Equal(5.0, trend.Items.Single(i => i.Date == new DateTime(2024, 3, 1)).Value);
                Assert.Equal(7.0, trend.Items.Single(i => i.Date == new DateTime(2024, 3, 3)).Value);
                Assert.Equal(0.0, trend.Items.Single(i => i.Date == new DateTime(2024, 3, 2)).Value);
            }
        }

        [Fact]
        public void DirectTrafficSearchesTheMediumAndCountsOnlyTheSourcesOfAMatchingMedium()
        {
            var report = "{\"report\":{\"metrics\":[{\"id\":\"visits\"},{\"id\":\"pageViews\"}],\"totals\":[9,30],\"data\":[" +
                         "{\"name\":\"google\",\"counts\":[20,50],\"breakdown\":[{\"name\":\"Typed/Bookmarked\",\"counts\":[9,30]}]}," +
                         "{\"name\":\"bing\",\"counts\":[4,8],\"breakdown\":[]}]}}";
            using (var service = new AnalyticsService("{\"status\":\"done\"}", report))
            {
                var criteria = new AnalyticsCriteria();
                // A page size of 10 and page 2 turn into top 10 and startingWith 11 below, because
                // the second page begins at the eleventh row.
                criteria.PagingInfo = new PagingInfo(10, 2);
                var data = CreateProvider(service.Endpoint).GetDirectTraffic(DateTime.Today.AddDays(-7), DateTime.Today, criteria);

                Assert.Equal("Report.QueueRanked", service.Methods[0]);
                var description = (JObject)service.Bodies[0]["reportDescription"];
                // Exits and entries are requested in addition to visits and page views.
                Assert.Equal(new[] { "visits", "pageViews", "exits", "entries" }, description["metrics"].Select(m => (string)m["id"]));
                var elements = (JArray)description["elements"];
                Assert.Equal(new[] { "referrer", "referrerType" }, elements.Select(e => (string)e["id"]));
                Assert.Equal("10", (string)elements[0]["top"]);
                Assert.Equal("11", (string)elements[0]["startingWith"]);
                Assert.Equal("or", (string)elements[1]["search"]["type"]);
                // An "or" search with anchored patterns matches a medium that is exactly either of
                // the two names.
                Assert.Equal(new[] { "^Typed/Bookmarked$", "^Hard Drive$" }, elements[1]["search"]["keywords"].Select(k => (string)k));

                // Google's counts come from its matching breakdown row (9 visits, 30 views), not
                // from its own 20 and 50. Bing has an empty breakdown, so it is left out.
                var item = Assert.Single(data.ReportItems);
                Assert.Equal("google", item.Name);
                Assert.Equal(9, item.Visits);
                Assert.Equal(30, item.PageViews);
                // The total of 9 matches the first entry of the report's totals.
                Assert.Equal(9, data.TotalVisits);
            }
        }

        [Fact]
        public void AFailedReportIsAnErrorWithTheServicesMessage()
        {
            // The status reply says failed and carries an error message, while the report reply is
            // an empty object.
            using (var service = new AnalyticsService("{\"status\":\"failed\",\"error_msg\":\"Bad element\"}", "{}"))
            {
                var error = Assert.Throws<CmsException>(() => CreateProvider(service.Endpoint).GetBrowsers(DateTime.Today.AddDays(-1), DateTime.Today, new AnalyticsCriteria()));
                Assert.Contains("Bad element", error.Message);
                // Only the queue and status calls happen, because the report is never fetched
                // after the failed status.
                Assert.Equal(2, service.Methods.Count);
            }
        }

        /// <summary>The WSSE rule: the digest is Base64(SHA-1(nonce + created + secret)), the nonce sent in Base64.</summary>
        private static bool IsSignedWith(string header, string username, string secret)
        {
            // Collects each key="value" pair of the header into a dictionary, and ToDictionary
            // throws if a key repeats.
            var fields = Regex.Matches(header, "(\\w+)=\"([^\"]*)\"").Cast<Match>().ToDictionary(m => m.Groups[1].Value, m => m.Groups[2].Value);
            using (var sha = SHA1.Create())
            {
                // The nonce is hashed as the header text carries it, in Base64 and not decoded,
                // followed by the created stamp and the UTF-8 secret.
                var digest = Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(fields["Nonce"] + fields["Created"] + secret)));
                // The header must also begin with the UsernameToken scheme and name the expected
                // user.
                return header.StartsWith("UsernameToken ") && fields["Username"] == username && fields["PasswordDigest"] == digest;
            }
        }

        /// <summary>
        /// Answers the queue call with report 4711, the status call and the report call with the
        /// given JSON, on 127.0.0.1; keeps what each call sent.
        /// </summary>
        internal sealed class AnalyticsService : IDisposable
        {
            private readonly HttpListener _listener = new HttpListener();
            private readonly Thread _thread;

            /// <summary>
            /// The listener thread appends to these lists before it closes each response, so once
            /// the provider has its reply, the call is already recorded.
            /// </summary>
            public readonly List<string> Methods = new List<string>();
            public readonly List<JObject> Bodies = new List<JObject>();
            public readonly List<string> Headers = new List<string>();

            public AnalyticsService(string status, string report)
            {
                // Binding port 0 makes the system pick a free port, and stopping the probe frees
                // that port so HttpListener can take it.
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                var port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                // HttpListener prefixes must end with a slash, and the provider is given this same
                // string as its endpoint.
                Endpoint = "http://127.0.0.1:" + port + "/admin/rest/";
                _listener.Prefixes.Add(Endpoint);
                _listener.Start();
                _thread = new Thread(() =>
                {
                    try
                    {
                        while (true)
                        {
                            // GetContext blocks until the next request arrives.
                            var context = _listener.GetContext();
                            var method = context.Request.QueryString["method"];
                            using (var reader = new StreamReader(context.Request.InputStream))
                            {
                                Bodies.Add(JObject.Parse(reader.ReadToEnd()));
                            }
                            Methods.Add(method);
                            Headers.Add(context.Request.Headers["X-WSSE"]);
                            // Any method starting with Report.Queue gets the fixed id 4711, the
                            // status call gets the given status, and every other method gets the
                            // report.
                            var answer = method.StartsWith("Report.Queue") ? "{\"reportID\":4711,\"status\":\"queued\"}" : method == "Report.GetStatus" ? status : report;
                            var body = Encoding.UTF8.GetBytes(answer);
                            context.Response.ContentType = "application/json";
                            context.Response.OutputStream.Write(body, 0, body.Length);
                            // Closing the response sends it and ends this request.
                            context.Response.Close();
                        }
                    }
                    catch (HttpListenerException)
                    {
                    }
                    catch (ObjectDisposedException)
                    {
                    }
                }) { IsBackground = true };
                // The thread is a background thread, so it cannot keep the process alive if
                // Dispose is never called.
                _thread.Start();
            }

            public string Endpoint { get; private set; }

            public void Dispose()
            {
                // Closing the listener unblocks GetContext, which ends the thread.
                _listener.Close();
            }
        }
    }
}
