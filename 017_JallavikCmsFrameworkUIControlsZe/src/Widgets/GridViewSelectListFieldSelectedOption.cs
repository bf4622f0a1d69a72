/*
 * Holds one select-list option's display text and value as strings.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class GridViewSelectListFieldSelectedOption
    {
        public string Text { get; set; }
        public string Value { get; set; }
    }
}
