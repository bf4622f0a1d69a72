#region using
using System.Web.UI;
using System.Web.UI.Design;
using System.ComponentModel;
using Web = System.Web.UI;
#endregion

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// This is the designer for the BreadCrumb Control
    /// </summary>
    public class BreadCrumbDesigner : ControlDesigner
    {
        /// <summary>
        /// Standard Web.UI.Control.Designer property that returns the HTML markup to the Design View
        /// </summary>
        /// <returns></returns>
        public override string GetDesignTimeHtml()
        {
            string html = string.Empty;
            // The designer reads the live component, so the preview follows the current property
            // values at design time.
            BreadCrumb bcControl = (BreadCrumb)this.Component;

            switch (bcControl.DisplayStyle)
            {
                // Both styles go through the same generator, and an unknown style value gives an
                // empty preview.
                case BreadCrumb.DisplayStyles.Vertical: case BreadCrumb.DisplayStyles.Horizontal:
                    html = bcControl.GenerateTrail_HTML();
                    break;
            }
            return html;
        }
    }
}
