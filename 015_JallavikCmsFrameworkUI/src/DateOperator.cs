/*
 * Comparison choices for a date field, with Unselected as the zero default.
 */
namespace Jallavik.Cms.Framework.UI
{
	public enum DateOperator
    {
        Unselected,
        On,
        Before,
        After,
        Between
    }
}
