namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System.Drawing;
    using System.Web.UI;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

    /// <summary>An autocomplete widget that allows users to select items from a predefined set.</summary>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.AutocompleteBase" />
    [ToolboxBitmap(typeof(Autocomplete), "Resources.Jallavik.bmp")]
    [ToolboxData("<{0}:Autocomplete runat=server></{0}:Autocomplete>")]
    public class Autocomplete : AutocompleteBase
    {
    }
}
