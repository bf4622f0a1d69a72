/*
 * Carries an analytics report result: a total result count, aggregate metric values and report
 * entries. Aggregate pairs one Metric with its double value, and its parameterless constructor
 * leaves both properties unset for later assignment.
 */
using System.Collections.Generic;
using Jallavik.Cms.Interfaces.Analytics;
using Jallavik.Cms.Interfaces.Analytics.Provider;

namespace Jallavik.Cms.Analytics.Providers.Google
{
    public class GoogleAnalyticsReport
    {
        public int TotalResults { get; set; }
        public IEnumerable<Aggregate> Aggregates { get; set; }
        public IEnumerable<GenericEntry> Entries { get; set; }
    }

    public class Aggregate
    {
        public Aggregate() { }

        public Aggregate(Metric metricName, double metricValue)
        {
            MetricName = metricName;
            MetricValue = metricValue;
        }

        public Metric MetricName { get; set; }
        public double MetricValue { get; set; }
    }
}
