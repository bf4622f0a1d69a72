/*
 * Operator choices for a boolean field, with Unselected as the zero default.
 */
namespace Jallavik.Cms.Framework.UI
{
	public enum BooleanOperator
    {
        Unselected,
        True,
        False
    }
}
