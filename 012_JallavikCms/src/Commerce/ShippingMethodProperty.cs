using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for shipping methods.
    /// </summary>
    public enum ShippingMethodProperty
    {
        Id,
        Name,
        IsActive,
        ProviderService,
        DisplayOrder,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        id = Id
    }
}
