using System.ComponentModel;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Base of the ZenteTo GridView column styles: set in markup as inner properties and data bound
    /// (DataBind) before the column reads them.
    /// </summary>
    [ToolboxItem(false)]
    public abstract class GridViewStyle : Control
    {
    }
}
