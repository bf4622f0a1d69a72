using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.Widget
{
    /// <summary>
    /// Looks up widgets of a given type on the page that contains a widget.
    /// </summary>
    public class WidgetPage<T>
    {
        /// <summary>
        /// Retrieves the widgets from the containing page which are of type T.
        /// </summary>
        /// <param name="widget"></param>
        /// <returns></returns>
        public static T[] SelectWidgets(IWidget widget)
        {
            List<T> list = new List<T>();
            // This is fragile and could break between product updates if our page template 
            // changes in the future; but for now it gets the job done.
            System.Web.UI.Control parent = (System.Web.UI.UserControl)widget;
            // The page is found by walking exactly 14 parents up from the widget; this depth must
            // match the page's control nesting.
            for (int i = 0; i < 14; i++)
            {
                parent = parent.Parent;
            }
            IWidgetListContainerView page = parent as IWidgetListContainerView;
            // The page must contain "pnlWidgetLists", each list must contain "pnlWidgets", and
            // each widget must have a "UserControls" child with at least one control; otherwise
            // this throws.
            System.Web.UI.Control control = (page as System.Web.UI.Control).FindControl("pnlWidgetLists");
            foreach (System.Web.UI.Control widgetList in control.Controls)
            {
                System.Web.UI.Control widgetsPanel = widgetList.FindControl("pnlWidgets");
                foreach (System.Web.UI.Control item in widgetsPanel.Controls)
                {
                    // Only the first child of "UserControls" is checked against T.
                    object userControl = item.FindControl("UserControls").Controls[0];
                    if (userControl is T)
                    {
                        list.Add((T)userControl);
                    }
                }
            }
            return list.ToArray<T>();
        }
    }
}
