namespace Jallavik.Cms.Content
{
    using Jallavik.Cms.Common;
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Used for filtering content ratings by the properties specified by ContentRatingProperty, using criteria of the filter types specified.
    /// </summary>
    [DataContract]
    [Serializable]
    public class ContentRatingCriteria : Criteria<ContentRatingProperty>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ContentRatingCriteria" /> class.
        /// </summary>
        public ContentRatingCriteria()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContentRatingCriteria" /> class.
        /// </summary>
        /// <param name="orderByField">The order by field.</param>
        /// <param name="orderByDirection">The order by direction.</param>
        public ContentRatingCriteria(ContentRatingProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }
}
