namespace Jallavik.Cms.Interfaces.Analytics.Provider
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Analytics.Providers;
    using Jallavik.Cms.Analytics.Reporting;
    using Jallavik.Cms.Common;

    /// <summary>
    /// What an analytics report asks the provider for: the dimensions to break the data down by,
    /// the filters on dimensions and metrics, the visitor segment, the order, the page and the time
    /// aggregation.
    /// </summary>
    [Serializable]
    [DataContract]
    public class AnalyticsCriteria : Criteria<AnalyticsSortableField>
    {
        public AnalyticsCriteria()
        {
            this.Dimensions = new List<Dimension>();
            this.DimensionFilters = new DimensionFilterGroup();
            this.MetricFilters = new MetricFilterGroup();
        }

        [DataMember]
        public List<Dimension> Dimensions { get; set; }

        [DataMember]
        public DimensionFilterGroup DimensionFilters { get; set; }

        [DataMember]
        public MetricFilterGroup MetricFilters { get; set; }

        /// <summary>The visitor segment to report on; null for all visitors.</summary>
        [DataMember]
        public SegmentFilter SegmentFilter { get; set; }

        /// <summary>Names the provider's stored report to read, where the provider has such reports.</summary>
        [DataMember]
        public string ReportGUID { get; set; }

        [DataMember]
        public AggregationTimePeriod AggregationPeriod { get; set; }
    }

    /// <summary>A test on a dimension's value.</summary>
    [Serializable]
    [DataContract]
    public class DimensionFilter
    {
        public DimensionFilter() { }

        public DimensionFilter(Dimension field, DimensionFilterOperator filterOperator, string value)
        {
            this.Field = field;
            this.Operator = filterOperator;
            this.Value = value;
        }

        [DataMember]
        public Dimension Field { get; set; }

        [DataMember]
        public DimensionFilterOperator Operator { get; set; }

        [DataMember]
        public string Value { get; set; }
    }

    /// <summary>Dimension tests joined by <see cref="Condition"/>.</summary>
    [Serializable]
    [CollectionDataContract]
    public class DimensionFilterGroup : List<DimensionFilter>
    {
        public LogicalOperation Condition { get; set; }

        public DimensionFilter AddFilter(Dimension field, DimensionFilterOperator filterOperator, string value)
        {
            DimensionFilter filter = new DimensionFilter(field, filterOperator, value);
            this.Add(filter);
            return filter;
        }
    }

    /// <summary>A test on a metric's value.</summary>
    [Serializable]
    [DataContract]
    public class MetricFilter
    {
        [DataMember]
        public Metric Field { get; set; }

        [DataMember]
        public MetricFilterOperator Operator { get; set; }

        [DataMember]
        public double Value { get; set; }
    }

    /// <summary>Metric tests joined by <see cref="Condition"/>.</summary>
    [Serializable]
    [CollectionDataContract]
    public class MetricFilterGroup : List<MetricFilter>
    {
        public LogicalOperation Condition { get; set; }
    }
}
