/*
 * Comparison operators for validation, ranging from less-than through greater-than.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    public enum ValidationCompareMode
    {
        lessThan,
        lessThanOrEquals,
        equals,
        greaterThanOrEqual,
        greaterThan
    }
}
