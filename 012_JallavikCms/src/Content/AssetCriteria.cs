namespace Jallavik.Cms.Content
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Used for filtering assets by the properties specified by AssetProperty, using criteria of the filter types specified.
    /// </summary>
    [DataContract]
    [Serializable]
    public class AssetCriteria : ContentCriteria<AssetProperty>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AssetCriteria" /> class.
        /// </summary>
        public AssetCriteria()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AssetCriteria" /> class.
        /// </summary>
        /// <param name="orderByField">The order by field.</param>
        /// <param name="orderByDirection">The order by direction.</param>
        public AssetCriteria(AssetProperty orderByField, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }
}
