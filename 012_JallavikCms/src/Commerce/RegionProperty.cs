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
        IsEnabled
    }
}
