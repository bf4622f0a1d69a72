using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Jallavik.Cms.Analytics.Providers;
using Jallavik.Cms.Analytics.Providers.Google;
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    /// <summary>Issue 34: reports that the analytics providers build from plain answers.</summary>
    public class TestsMends34A
    {
        [Fact]
        public void TopLandingPagesShowEachPagesViewsAndTheReportsTotalPageViews()
        {
            var report = "{\"report\":{\"metrics\":[{\"id\":\"pageViews\"},{\"id\":\"visits\"}],\"totals\":[30,9]," +
                         "\"data\":[{\"name\":\"/home\",\"counts\":[30,9]}]}}";
            using (var service = new RankedReportService(report))
            {
                var provider = new SiteCatalystProvider();
                provider.Initialize("SiteCatalyst", new NameValueCollection
                {
                    { "Username", "reporter:Company" },
                    { "Secret", "s3cret" },
                    { "Endpoint", service.Endpoint },
                    { "ReportSuiteID", "suite1" },
                    { "AuthValuesEncrypted", "no" }
                });
                var data = provider.GetTopLandingPages(DateTime.Today.AddDays(-7), DateTime.Today, new AnalyticsCriteria());

                var item = Assert.Single(data.ReportItems);
                Assert.Equal("/home", item.Name);
                Assert.Equal(30, item.PageViews);
                Assert.Equal(0, item.Bounces);
                Assert.Equal(30, data.TotalPageViews);
            }
        }

        [Fact]
        public void AGoogleMetricFilterOnZeroVisitsSendsTheZero()
        {
            var filters = new MetricFilterGroup { Condition = LogicalOperation.And };
            filters.Add(new MetricFilter { Field = "visits", Operator = MetricFilterOperator.GreaterThan, Value = 0 });

            Assert.Equal("ga:visits>0", new FilterCode().Of(filters));
        }

        private sealed class FilterCode : ReportRequestorv3
        {
            public string Of(MetricFilterGroup filters)
            {
                return generateFilterCode(filters);
            }
        }

        /// <summary>
        /// Answers a queue call with report 4711, the status call with "done" and the report call
        /// with the given JSON, on 127.0.0.1.
        /// </summary>
        private sealed class RankedReportService : IDisposable
        {
            private readonly HttpListener _listener = new HttpListener();

            public RankedReportService(string report)
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                var port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                Endpoint = "http://127.0.0.1:" + port + "/admin/rest/";
                _listener.Prefixes.Add(Endpoint);
                _listener.Start();
                new Thread(() =>
                {
                    try
                    {
                        while (true)
                        {
                            var context = _listener.GetContext();
                            var method = context.Request.QueryString["method"];
                            using (var reader = new StreamReader(context.Request.InputStream))
                            {
                                reader.ReadToEnd();
                            }
                            var answer = method.StartsWith("Report.Queue") ? "{\"reportID\":4711,\"status\":\"queued\"}" : method == "Report.GetStatus" ? "{\"status\":\"done\"}" : report;
                            var body = Encoding.UTF8.GetBytes(answer);
                            context.Response.ContentType = "application/json";
                            context.Response.OutputStream.Write(body, 0, body.Length);
                            context.Response.Close();
                        }
                    }
                    catch (HttpListenerException)
                    {
                    }
                    catch (ObjectDisposedException)
                    {
                    }
                }) { IsBackground = true }.Start();
            }

            public string Endpoint { get; private set; }

            public void Dispose()
            {
                _listener.Close();
            }
        }
    }
}
