/*
 * Finds a server control by ID in widening scopes: first the control's own descendants, then its
 * parent's, then the whole page. Each scope is searched with a recursive depth-first walk.
 * FindRoot walks up to the ancestor that sits directly under the form.
 */
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Utilities
{
    public class ControlUtilities
    {
        public static Control FindControl(Control control, string id)
        {

            // The search starts inside the control, so a match among its own descendants wins over
            // any control with the same ID elsewhere on the page.
            Control result = FindInnerControl(control.Controls, id);
            if (result == null)
            {
                // The parent scope is skipped when the parent is the form, because the page-wide
                // search below already reaches everything under the form.
                if ((control.Parent is System.Web.UI.HtmlControls.HtmlForm) == false)
                {
                    result = FindInnerControl(control.Parent.Controls, id);
                }
            }
            
            if (result == null)
            {
                result = FindInnerControl(control.Page.Controls, id);
            }

            return result;
        }

        private static Control FindInnerControl(ControlCollection collection, string id)
        {
            // Depth-first: a matching control is returned without searching its children, and a
            // control's whole subtree is searched before its later siblings.
            foreach (Control finder in collection)
            {
                if (finder.ID == id)
                {
                    return finder;
                }
                else if (finder.HasControls())
                {
                    Control returnControl = FindInnerControl(finder.Controls, id);
                    if (returnControl != null) { return returnControl;}
                }
            }

            return null;
        }

        /// <summary>
        /// Returns the control itself when its parent is exactly HtmlForm, otherwise recurses
        /// upward; a subclass of HtmlForm does not end the climb.
        /// </summary>
        public static Control FindRoot(Control control)
        {
            if (control.Parent.GetType() == typeof(HtmlForm))
            {
                return control;
            }
            else
            {
                return FindRoot(control.Parent);
            }
        }

    }
}
