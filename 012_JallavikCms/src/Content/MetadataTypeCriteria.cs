/*
 * Criteria over MetadataTypeProperty fields. Both constructors only pass through to the base; the
 * second one sets the field and direction to order by.
 */
namespace Jallavik.Cms.Content
{
    using Jallavik.Cms.Common;
    using System;
    using System.Runtime.Serialization;

    [DataContract]
    [Serializable]
    public class MetadataTypeCriteria : Criteria<MetadataTypeProperty>
    {
        public MetadataTypeCriteria() { }

        public MetadataTypeCriteria(MetadataTypeProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }
}
