/*
 * Comparison choices for numeric fields, with Unselected as the zero default.
 */
namespace Jallavik.Cms.Framework.UI
{
	public enum DecimalOperator
    {
        Unselected,
        Equals,
        LessThanEquals,
        GreaterThanEquals,
        Between
    }
}
