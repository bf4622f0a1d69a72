/*
 * Tests reports and filter strings built by the analytics providers. A stub service feeds a canned
 * Site Catalyst report into the top-landing-pages call. Two small subclasses call the protected
 * generateFilterCode of the current and older Google report requestors.
 */
using System;
using Jallavik.Cms.Analytics.Providers;
using Jallavik.Cms.Analytics.Providers.Google;
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    /// <summary>Reports that the analytics providers build from plain answers.</summary>
    public class AnalyticsReportsTests
    {
        [Fact]
        public void TopLandingPagesShowEachPagesViewsAndTheReportsTotalPageViews()
        {
            // Counts match the metrics by position: [30, 9] means 30 pageViews and 9 visits for
            // "/home".
            var report = "{\"report\":{\"metrics\":[{\"id\":\"pageViews\"},{\"id\":\"visits\"}],\"totals\":[30,9]," +
                         "\"data\":[{\"name\":\"/home\",\"counts\":[30,9]}]}}";
            // The stub service is given two answers, a status of "done" and then the report
            // itself.
            using (var service = new SiteCatalystTests.AnalyticsService("{\"status\":\"done\"}", report))
            {
                var data = SiteCatalystTests.CreateProvider(service.Endpoint).GetTopLandingPages(DateTime.Today.AddDays(-7), DateTime.Today, new AnalyticsCriteria());

                var item = Assert.Single(data.ReportItems);
                Assert.Equal("/home", item.Name);
                Assert.Equal(30, item.PageViews);
                // The report has no bounce metric, so Bounces keeps its default of 0.
                Assert.Equal(0, item.Bounces);
                // The total of 30 matches the pageViews entry in the report's totals.
                Assert.Equal(30, data.TotalPageViews);
            }
        }

        [Fact]
        public void AGoogleMetricFilterOnZeroVisitsSendsTheZero()
        {
            var filters = new MetricFilterGroup { Condition = LogicalOperation.And };
            filters.Add(new MetricFilter { Field = "visits", Operator = MetricFilterOperator.GreaterThan, Value = 0 });

            // A value of 0 is written out, not treated as missing: "ga:visits>0".
            Assert.Equal("ga:visits>0", new FilterCode().Of(filters));
        }

        [Fact]
        public void AGoogleReportOfAllVisitorsSendsNoSegment()
        {
            // A null segment means all visitors, and both requestor versions send an empty string
            // for it.
            Assert.Equal(string.Empty, new FilterCode().Of((SegmentFilter)null));
            Assert.Equal(string.Empty, new OlderFilterCode().Of(null));
        }

        /// <summary>
        /// Exposes the current requestor's generateFilterCode overloads to the tests.
        /// </summary>
        private sealed class FilterCode : ReportRequestorv3
        {
            public string Of(MetricFilterGroup filters)
            {
                return generateFilterCode(filters);
            }

            public string Of(SegmentFilter filter)
            {
                return generateFilterCode(filter);
            }
        }

        /// <summary>
        /// Exposes the older requestor's segment overload, so both versions can be checked on a
        /// null segment.
        /// </summary>
        private sealed class OlderFilterCode : ReportRequestor
        {
            public string Of(SegmentFilter filter)
            {
                return generateFilterCode(filter);
            }
        }
    }
}
