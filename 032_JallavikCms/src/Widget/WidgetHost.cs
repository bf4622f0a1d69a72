using Jallavik.Cms.Widget;
using System.Web.UI;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms;

namespace Jallavik.Cms.Widget
{
    public class WidgetHost
    {
        protected WidgetHost() { }

        /// <summary>
        /// Return a host for a given widget
        /// </summary>
        /// <param name="widget">The widget whose parent should be converted into a host</param>
        /// <returns></returns>
        public static IWidgetHost GetHost(System.Web.UI.UserControl widget)
        {
            // Outside PageBuilder pages, the host is assumed to be the widget's grandparent; if it
            // is not an IWidgetHost, the result is null.
            return
                widget.Page is Jallavik.Cms.PageBuilder.PageBuilder ?
                    PageFactory.GetHost(widget) :
                    widget.Parent.Parent as IWidgetHost;
        }
    }
}
