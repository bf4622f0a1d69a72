using System;
using System.Linq;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Base class for the widget type controls to inherit from.
    /// </summary>
    public abstract class WidgetBase : System.Web.UI.WebControls.WebControl
    {
        private bool isDataBound;

        /// <summary>
        /// Constructor for the control.
        /// </summary>
        public WidgetBase()
        {
            isDataBound = false;
        }

        /// <summary>
        /// Called when the observed component is data bound.
        /// </summary>
        /// <param name="e">Event arguments.</param>
        protected override void OnDataBinding(EventArgs e)
        {
            isDataBound = true;
            base.OnDataBinding(e);
        }

        /// <summary>
        /// Called when the observed component is about to be rendered.
        /// </summary>
        /// <param name="e">Event arguments.</param>
        protected override void OnPreRender(EventArgs e)
        {
            // A widget that nobody bound explicitly binds itself once before rendering.
            if (!isDataBound)
            {
                this.DataBind();
            }
            base.OnPreRender(e);
        }

        /// <summary>
        /// Writes the opening HTML tag. Overriden to noop. 
        /// </summary>
        /// <param name="writer">The HtmlTextWriter object that receives the control content.</param>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            // No wrapper element is written, so the subclass markup alone forms the output.
            writer.Write(string.Empty);
        }

        /// <summary>
        /// Writes the closing HTML tag. Overriden to noop. 
        /// </summary>
        /// <param name="writer">The HtmlTextWriter object that receives the control content.</param>
        public override void RenderEndTag(HtmlTextWriter writer)
        {
            writer.Write(string.Empty);
        }
    }
}
