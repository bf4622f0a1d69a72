/*
 * Wraps Widgets.DatepickerBase as a toolbox control named Datepicker; its runtime behaviour is
 * inherited from the base class.
 */
using System.Drawing;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    [ToolboxBitmap( typeof ( Datepicker ), "Resources.Jallavik.bmp" )]
    [ToolboxData( "<{0}:Datepicker runat=server></{0}:Datepicker>" )]
    public class Datepicker : Widgets.DatepickerBase
    {
        public Datepicker()
        {

        }
    }
}
