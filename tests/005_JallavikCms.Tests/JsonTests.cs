/*
 * Tests JSON mapping in both directions. A report request is serialized with the paging values it
 * carries by default, and a nested report response is deserialized. A Graph user is also read over
 * HTTP by GetJsonData. That second test gets its JSON from OneShotJsonServer, which binds a free
 * loopback port and answers exactly one request before it is disposed.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using GraphUtilities = Jallavik.Facebook.Graph.Utilities;
using Jallavik.Facebook.Graph.User;
using Newtonsoft.Json;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    public class JsonTests
    {
        [Fact]
        public void ReportRequestCarriesItsDefaultsAndTheResponseReadsBackNested()
        {
            var request = new reportDescription
            {
                reportSuiteID = "suite1",
                metrics = new[] { new reportDefinitionMetric { id = "pageviews" } },
                elements = new[] { new reportDefinitionElement { id = "page" } }
            };
            var sent = JsonConvert.SerializeObject(request);
            Assert.Contains("\"reportSuiteID\":\"suite1\"", sent);
            // Neither top nor startingWith is set above, so both come from the request type's own
            // defaults, and they are written as JSON strings.
            Assert.Contains("\"top\":\"50\"", sent);
            Assert.Contains("\"startingWith\":\"1\"", sent);

            // The response nests a report suite, totals and data rows, and each row has its own
            // breakdown, so each level is checked once below.
            var json = "{\"status\":\"done\",\"report\":{\"type\":\"ranked\",\"reportSuite\":{\"id\":\"suite1\",\"name\":\"Site\"}," +
                       "\"totals\":[12.5],\"data\":[{\"name\":\"Home\",\"url\":\"/\",\"counts\":[10]," +
                       "\"breakdown_total\":[10],\"breakdown\":[{\"name\":\"Mobile\",\"counts\":[4]}]}]}}";
            var response = JsonConvert.DeserializeObject<reportResponse>(json);
            Assert.Equal("done", response.status);
            Assert.Equal("Site", response.report.reportSuite.name);
            Assert.Equal(12.5, response.report.totals[0]);
            Assert.Equal(10, response.report.data[0].breakdown_total[0]);
            Assert.Equal("Mobile", response.report.data[0].breakdown[0].name);
        }

        [Fact]
        public void GetJsonDataReadsAGraphUserFromTheUrl()
        {
            var json = "{\"id\":1234,\"name\":\"Ann Lee\",\"first_name\":\"Ann\",\"hometown\":{\"id\":7,\"name\":\"Akureyri\"}," +
                       "\"work\":[{\"employer\":{\"id\":9,\"name\":\"Acme\"},\"start_date\":\"2010-01\"}],\"verified\":true," +
                       "\"interested_in\":[\"books\"]}";
            using (var server = new OneShotJsonServer(json))
            {
                // The URL points at the one-shot server, so this is the only request it will
                // answer.
                var user = GraphUtilities.GetJsonData<FacebookUserInfo>(server.Url);
                Assert.Equal(1234L, user.id);
                Assert.Equal("Ann", user.first_name);
                Assert.Equal("Akureyri", user.hometown.name);
                Assert.Equal("Acme", user.work[0].employer.name);
                Assert.True(user.verified);
                Assert.Equal("books", user.interested_in[0]);
                // Photo is not in the JSON: it is built from the id that was read, 1234 here.
                Assert.Equal("http://graph.facebook.com/1234/picture?type=large", user.Photo);
            }
        }

        /// <summary>Answers one request on 127.0.0.1 with the given JSON.</summary>
        private sealed class OneShotJsonServer : IDisposable
        {
            /// <summary>
            /// Prefixed with the URL chosen in the constructor and started there, so it is
            /// listening before any client connects.
            /// </summary>
            private readonly HttpListener _listener = new HttpListener();
            private readonly Task _serving;

            public OneShotJsonServer(string json)
            {
                // HttpListener needs a concrete port in its prefix, so a TcpListener on port 0
                // first asks the system for a free one and is then stopped to release it.
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                var port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                // HttpListener prefixes must end in a slash, hence the trailing "/me/".
                Url = "http://127.0.0.1:" + port + "/me/";
                _listener.Prefixes.Add(Url);
                _listener.Start();
                // GetContext blocks this task until the first request arrives; that request is
                // written the JSON body and closed, and no second request is served.
                _serving = Task.Run(() =>
                {
                    var context = _listener.GetContext();
                    var body = Encoding.UTF8.GetBytes(json);
                    context.Response.ContentType = "application/json";
                    context.Response.OutputStream.Write(body, 0, body.Length);
                    context.Response.Close();
                });
            }

            public string Url { get; private set; }

            public void Dispose()
            {
                // Waits at most five seconds for the request to be answered, so a test that never
                // calls the URL still finishes; closing the listener afterwards stops it either
                // way.
                _serving.Wait(TimeSpan.FromSeconds(5));
                _listener.Close();
            }
        }
    }
}
