using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for tax classes.
    /// </summary>
    public enum TaxClassProperty
    {
        Id,
        Name,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        TaxClassId = Id
    }
}
