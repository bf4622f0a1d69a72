/*
 * Pairs a template control with the radio-button field event arguments for one cell.
 */
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class GridViewRadioButtonCellData
    {
        public Control Template { get; set; }
        public GridViewRadioButtonFieldEventArgs FieldArgs { get; set; }

    }
}
