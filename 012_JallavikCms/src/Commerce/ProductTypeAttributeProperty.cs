/*
 * Names the product type attribute fields, including data type, default value, display order and
 * active status, for criteria.
 */
using System.Runtime.Serialization;

namespace Jallavik.Cms.Commerce
{
    public enum ProductTypeAttributeProperty
    {
        [EnumMember]
        Id,
        [EnumMember]
        ProductTypeId,
        [EnumMember]
        Name,
        [EnumMember]
        DisplayOrder,
        [EnumMember]
        DataType,
        [EnumMember]
        DefaultValue,
        [EnumMember]
        ActiveStatus
    }
}
