using System.Collections.Generic;
using Jallavik.Cms.Interfaces.Analytics.Provider;

namespace Jallavik.Cms.Analytics.Providers.SiteCatalyst {
    /// <summary>
    /// A results object from Omniture SiteCatalyst
    /// </summary>
    public class OmnitureSiteCatalystReport {
        /// <summary>
        /// Returns a count of the total number of results
        /// </summary>
        public int TotalResults { get; set; }
        /// <summary>
        /// An enumerable list of aggregates
        /// </summary>
        public IEnumerable<Aggregate> Aggregates { get; set; }
        /// <summary>
        /// An enumerable list of entries
        /// </summary>
        public IEnumerable<GenericEntry> Entries { get; set; }
    }

    /// <summary>
    /// Pairs one metric with its total across the report, as opposed to the per-row values held in
    /// GenericEntry.Metrics.
    /// </summary>
    public class Aggregate {
        /// <summary>
        /// Default aggreagate constructor
        /// </summary>
        public Aggregate() { }

        /// <summary>
        /// Constructor with metric name and value
        /// </summary>
        /// <param name="metricName"></param>
        /// <param name="metricValue"></param>
        public Aggregate(string metricName, double metricValue) {
            // The cast to Metric goes through a conversion from string that Metric declares, so
            // which names are accepted and what happens for an unknown or null name is decided
            // there, not here.
            MetricName = (Metric)metricName;
            MetricValue = metricValue;
        }

        /// <summary>
        /// The Metric name of the aggregate such as pages visisted or unique visitors
        /// </summary>
        public Metric MetricName { get; set; }
        /// <summary>
        /// The total number of this metric
        /// </summary>
        public double MetricValue { get; set; }
    }

    /// <summary>
    /// A generic return object for a returned row
    /// </summary>
    public class GenericEntry {
        /// <summary>
        /// Dimensions are things you can span this report with
        /// </summary>
        private List<KeyValuePair<Dimension, string>> _Dimensions;
        /// <summary>
        /// Metrics are things you can measure (pages visited, unique visitos, etc.)
        /// </summary>
        private List<KeyValuePair<Metric, string>> _Metrics;

        /// <summary>
        /// Public access to the dimensions field
        /// </summary>
        public List<KeyValuePair<Dimension, string>> Dimensions { 
            // Returns the stored list itself, not a copy, so callers that add pairs change this
            // entry; it stays null until set.
            get {
                return _Dimensions;
            } 
            set {
                _Dimensions = value;
            } 
        }

        /// <summary>
        /// Public access to the metrics field
        /// </summary>
        public List<KeyValuePair<Metric, string>> Metrics {
            // Values are kept as strings, so numeric metrics must be parsed by the reader; the
            // list is null until assigned.
            get {
                return _Metrics;
            } 
            set {
                _Metrics = value;
            } 
        }
    }
}
