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
        DisplayOrder
    }
}
