using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for tax classes.
    /// </summary>
    public enum TaxClassProperty
    {
        Id,
        Name
    }
}
