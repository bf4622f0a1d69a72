/*
 * Names the package fields, including weight limit and dimensions with their units, that criteria
 * sort or filter by.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    public enum PackageProperty
    {
        Id,
        Name,
        WeightUnit,
        MaxWeight,
        LinearUnit,
        Height,
        Length,
        Width
    }
}
