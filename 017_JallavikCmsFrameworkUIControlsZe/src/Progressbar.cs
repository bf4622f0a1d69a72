/*
 * Progress bar control ready for the toolbox, adding nothing to ProgressbarBase; its toolbox
 * bitmap is found relative to ButtonSet's type.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System.Drawing;
    using System.Web.UI;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
    [
        ToolboxData ("<{0}:Progressbar runat=server></{0}:Progressbar>" ),
        ToolboxBitmap( typeof( ButtonSet ), "Resources.Jallavik.bmp" )
    ]
    public class Progressbar : ProgressbarBase
    {
        public Progressbar()
        {
        }
    }
}
