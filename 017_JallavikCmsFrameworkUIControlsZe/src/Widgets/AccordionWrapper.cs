using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Accordion Wrapper
    /// </summary>
    /// <remarks>
    /// The goal of the Accordion is to have a trigger for navigating the document, yet not throw off screen readers. Normally this wouldn't be an issue.
    /// However, both Jaws and NVDA use certain logic in handling use for nested divs that are triggered by links.  This control's sole function is to prevent
    /// the offending logic from taking the user to the wrong location.
    /// </remarks>
    public class AccordionWrapper : WebControl
    {
        public AccordionWrapper() : base()
        {
            // A fixed ID, so several wrappers in one naming container end up with the same ID.
            ID = "AccordionWrapper";
        }

        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            // Writes a bare div instead of the WebControl tag, so ID, style and attributes are not
            // rendered on the wrapper.
            writer.Write(@"<div class=""zenteto-accordion-selector "">");
        }

        public override void RenderEndTag(HtmlTextWriter writer)
        {
            writer.Write("</div>");
        }
    }
}
