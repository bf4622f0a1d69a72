namespace Jallavik.Cms.Analytics.Providers
{
    using System;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Interfaces.Analytics.Provider;

    /// <summary>A visitor segment of an analytics provider: the visitors a report is limited to.</summary>
    [Serializable]
    [DataContract]
    public class SegmentData
    {
        public SegmentData() { }

        public SegmentData(string id, string name, SegmentType segmentType)
        {
            this.Id = id;
            this.Name = name;
            this.SegmentType = segmentType;
        }

        /// <summary>The provider's id of the segment, or the value that defines a dynamic segment.</summary>
        [DataMember]
        public string Id { get; set; }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public SegmentType SegmentType { get; set; }
    }
}

namespace Jallavik.Cms.Interfaces.Analytics.Provider
{
    using System;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Analytics.Providers;

    /// <summary>Limits a report to the visitors whose segment property has a value.</summary>
    [Serializable]
    [DataContract]
    public class SegmentFilter
    {
        [DataMember]
        public SegmentProperty Field { get; set; }

        [DataMember]
        public SegmentFilterOperator Operator { get; set; }

        [DataMember]
        public string Value { get; set; }
    }
}
