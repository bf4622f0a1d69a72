using System.Runtime.Serialization;

namespace Jallavik.Cms
{
    /// <summary>
    /// Indicates the property of an <see cref="Jallavik.Cms.ThumbnailDefaultData"/> instance.
    /// </summary>
    public enum ThumbnailDefaultProperty: int
    {
        /// <summary>
        /// The ID for the thumbnail.
        /// </summary>
        [EnumMember]
        Id,
        /// <summary>
        /// The product  ID for the thumbnail.
        /// </summary>
        [EnumMember]
        ProductTypeId,
        /// <summary>
        /// The thumbnail title.
        /// </summary>
        [EnumMember]
        Title,
        /// <summary>
        /// The thumbnail file name format.
        /// </summary>
        [EnumMember]
        FileNameFormat,
        /// <summary>
        /// The thumbnail MIME type.
        /// </summary>
        [EnumMember]
        MimeType,
        /// <summary>
        /// The thumbnail width.
        /// </summary>
        [EnumMember]
        Width,
        /// <summary>
        /// The thumbnail height.
        /// </summary>
        [EnumMember]
        Height,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        [EnumMember] DisplayOrder
    }
}
