/*
 * Plain data holders for one analytics report result: a total count, aggregate metric values,
 * per-row entries and the raw data set. None of these types contains logic.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Analytics.Providers.WebTrends
{
    public class WebTrendsReport
    {
        public int TotalResults { get; set; }
        public IEnumerable<Aggregate> Aggregates { get; set; }
        public IEnumerable<GenericEntry> Entries { get; set; }
        public Jallavik.Cms.Analytics.Provider.AnalyticsRawData DataSet { get; set; }
    }

    public class Aggregate
    {
        public Aggregate()
        {
        }

        /// <summary>
        /// Pairs one metric with its numeric value.
        /// </summary>
        public Aggregate(Interfaces.Analytics.Provider.Metric metricName, double metricValue)
        {
            MetricName = metricName;
            MetricValue = metricValue;
        }

        public Interfaces.Analytics.Provider.Metric MetricName { get; set; }

        public double MetricValue { get; set; }
    }

    /// <summary>
    /// One report row, with dimension and metric values both kept as strings in ordered pair lists
    /// that allow a key to appear more than once. Both lists are null until they are assigned.
    /// </summary>
    public class GenericEntry
    {
        private List<KeyValuePair<Cms.Interfaces.Analytics.Provider.Dimension, string>> _dimensions;
        private List<KeyValuePair<Cms.Interfaces.Analytics.Provider.Metric, string>> _metrics;
        public List<KeyValuePair<Cms.Interfaces.Analytics.Provider.Dimension, string>> Dimensions
        {
            get { return _dimensions; }
            set { _dimensions = value; }
        }
        public List<KeyValuePair<Cms.Interfaces.Analytics.Provider.Metric, string>> Metrics
        {
            get { return _metrics; }
            set { _metrics = value; }
        }
    }
}
