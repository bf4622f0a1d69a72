/*
 * Pairs a template control with the select-list field event arguments for one cell.
 */
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class GridViewSelectListData
    {
        public Control Template { get; set; }
        public GridViewSelectListFieldEventArgs FieldArgs { get; set; }
    }
}
