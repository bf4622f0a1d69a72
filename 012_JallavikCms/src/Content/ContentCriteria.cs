namespace Jallavik.Cms.Content
{
    using System;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Used for filtering content items by the properties specified by ContentProperty, using criteria of the filter types specified.
    /// </summary>
    [DataContract]
    [KnownType(typeof(ContentCollectionCriteria))]
    [KnownType(typeof(ContentMetadataCriteria))]
    [KnownType(typeof(ContentTaxonomyCriteria))]
    [Serializable]
    public class ContentCriteria : ContentCriteria<ContentProperty>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ContentCriteria" /> class.
        /// </summary>
        public ContentCriteria()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContentCriteria" /> class.
        /// </summary>
        /// <param name="orderByField">The order by field.</param>
        /// <param name="orderByDirection">The order by direction.</param>
        public ContentCriteria(ContentProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }
}
