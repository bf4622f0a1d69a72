/*
 * Dirty field record that also carries the chosen option's text and value.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class GridViewSelectListFieldDirtyField : GridViewDirtyField
    {
        public GridViewSelectListFieldSelectedOption SelectedOption { get; set; }
    }
}
