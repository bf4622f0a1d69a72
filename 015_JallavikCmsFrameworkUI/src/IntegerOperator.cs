/*
 * Integer comparison choices with the same members as DecimalOperator; Unselected is the zero
 * default.
 */
namespace Jallavik.Cms.Framework.UI
{
	public enum IntegerOperator
    {
        Unselected,
        Equals,
        LessThanEquals,
        GreaterThanEquals,
        Between
    }
}
