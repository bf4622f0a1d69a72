/*
 * Event arguments extending the base data-field arguments with a checkbox's visibility and checked
 * state.
 */
using System.Web;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public class GridViewCheckBoxFieldEventArgs : GridViewDataControlFieldEventArgs
    {
        public GridViewCheckBoxFieldEventArgs()
            : base()
        { }

        public bool CheckboxVisible { get; set; }

        public bool Checked { get; set; }
    }
}
