using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for regions. Id is pinned to zero.
    /// </summary>
    public enum RegionProperty
    {
        Id = 0,
        CountryId,
        AlphaCode,
        Name,
        IsEnabled,
        /// <summary>
        /// The name the targeting rule's region list uses.
        /// </summary>
        Active = IsEnabled,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        Code = AlphaCode,
        Enabled = IsEnabled
    }
}
