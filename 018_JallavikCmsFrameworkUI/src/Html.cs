/*
 * Adds markup and controls to a page in the way the current request allows. The Add overloads put
 * literal HTML or controls into an UpdatePanel's content template, into the per-control callback
 * container during callbacks, or directly into the control tree. The selector overloads instead
 * emit a script that sets the inner HTML of elements matched on the client. GetCallbackResult then
 * renders the callback container and registered script controls into the string a callback
 * returns.
 */
namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.IO;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class Html
    {
        public static void Add(Control control, string html)
        {
            // The literal keeps no view state and takes no theme; it only carries the given
            // markup.
            var literal = new LiteralControl(html)
            {
                EnableViewState = false,
                EnableTheming = false
            };
            Add(control, literal);
        }

        public static void Add(Control control, Control controlToAdd)
        {
            if (control is UpdatePanel)
            {
                // Add to the update panel's content template
                ((UpdatePanel)control).ContentTemplateContainer.Controls.Add(controlToAdd);
            }
            else
            {
                
                // During a callback, controls are collected in the callback container.
                if (control.Page.IsCallback)
                {                    
                    // The container is created under control on first use. Every call during one
                    // callback with the same control therefore collects into one container, which
                    // GetCallbackResult later renders.
                    var callbackContainer = AjaxCallbackContainer.GetInstance(control);                    
                    callbackContainer.Controls.Add(controlToAdd);
                }
                else
                {
                    control.Controls.Add(controlToAdd);
                }
            }
        }

        /// <summary>
        /// Registered with the default ready wrapper. For example, selector "#box" and html
        /// "&lt;b&gt;x&lt;/b&gt;" yield $jallavik("#box").html("&lt;b&gt;x&lt;/b&gt;"); run once
        /// the client is ready.
        /// </summary>
        public static void Add(Control control, string selector, string html)
        {
            // Both values are escaped for a double-quoted literal; the html call runs on Jallavik
            // ready.
            JavaScriptResolver.RegisterJavaScriptBlock(control, String.Format(@"
                        $jallavik(""{0}"").html(""{1}"");
                  ", JavaScriptResolver.Escape(selector), JavaScriptResolver.Escape(html)));
        }
        
        public static void Add(Control control, string selector, Control controlToAdd)
        {
            // The control is added only for the moment it renders to a string and is then removed
            // again. Its HTML reaches the page solely through the script that the selector
            // overload registers.
            control.Controls.Add(controlToAdd);

            var sb = new StringBuilder();
            using (var html = new HtmlTextWriter(new StringWriter(sb)))
            {
                controlToAdd.RenderControl(html);
            }
            control.Controls.Remove(controlToAdd);

            Add(control, selector, sb.ToString());
        }

        public static string GetCallbackResult(Control control)
        {
            var sb = new StringBuilder();
            using (var html = new HtmlTextWriter(new StringWriter(sb)))
            {
                AjaxCallbackContainer container = AjaxCallbackContainer.GetCurrent(control);
                
                if (container != null)
                {
                    // If nothing was added during this callback, no container exists and only the
                    // registered scripts are rendered.
                    container.RenderControl(html);
                }
                
                // Render out any javascript controls on the page as well, because we never render them in their original
                // location.
                JavaScriptResolver.RenderRegisteredJs(control, html);
            }

            return sb.ToString();
        }

    }
}
