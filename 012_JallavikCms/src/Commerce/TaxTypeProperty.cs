using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for tax types.
    /// </summary>
    public enum TaxTypeProperty
    {
        Id,
        Name,
        Precedence
    }
}
