using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Hidden field accepted as a child of a <see cref="TabCollection"/>.
    /// </summary>
    internal class SelectedTabHiddenField : HiddenField
    {
    }
}
