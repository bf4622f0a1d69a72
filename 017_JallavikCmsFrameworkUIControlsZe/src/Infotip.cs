using System;
using System.ComponentModel;
using System.Drawing;
using System.Web.UI;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Help indicator for a single page element. Use this when the text is too long to place directly on the page.
    /// </summary>
    [
    ToolboxBitmap(typeof(Message), "Resources.Jallavik.bmp"),
    ToolboxData("<{0}:Infotip runat=\"server\"></{0}:Infotip>"),
    Description("Help indicator for a single page element. Use this when the text is too long to place directly on the page.")
    ]
    public class Infotip : TooltipBase
    {
        /// <summary>
        /// These are fixed in the constructor and exposed read-only, so the template and the
        /// selector built in OnPreRender agree on the class names.
        /// </summary>
        string controlClass = string.Empty;
        string iconClass = string.Empty;

        string initScript = string.Empty;

        /// <summary>
        /// The infotip constructor
        /// </summary>
        public Infotip()
            : base()
        {
            // Only supplies an ID when none is set yet, so a Tooltip default never overrides an ID
            // from markup.
            if (string.IsNullOrEmpty(this.ID)) this.ID = "Tooltip";
            controlClass = "zenteto-tooltip";
            iconClass = "ui-icon";
        }

        /// <summary>
        /// The CSS class used by the help icon
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false), Bindable(false)]
        public string ControlClass
        {
            get { return controlClass; }
        }

        /// <summary>
        /// The CSS class used by the tooltip
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false), Bindable(false)]
        public string IconClass
        {
            get { return iconClass; }
        }


        /// <summary>
        /// The jQuery selector for the help trigger
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false), Bindable(false)]
        public override string Selector
        {
            get { return Builder.Selector; }
            set { Builder.Selector = value; }
        }


        /// <summary>
        /// Render the server control on the page.
        /// </summary>
        /// <param name="writer"></param>
        public override void RenderControl(HtmlTextWriter writer)
        {
            // The script is registered at render time because it is only built during OnPreRender;
            // registering earlier would emit an empty block.
            if (!this.DesignMode && this.Visible)
            {               
                JavaScriptResolver.RegisterJavaScriptBlock(this, initScript, true);
            }
            base.RenderControl(writer);
        }
        protected override void SetInitializationScript()
        {
            initScript = Builder.GetTooltip();
        }

        /// <summary>
        /// Registers JavaScript and CSS resources.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            // In the designer no template is loaded and base initialization is skipped entirely.
            if (!this.DesignMode)
            {
                ICmsContextService cmsContextService = ServiceFactory.CreateCmsContextService();
                Control templateControl = this.Page.LoadControl(cmsContextService.ServerControlTemplatePath + "/ZenteTo/Infotip.ascx");
                this.Controls.Add(templateControl);

                base.OnInit(e);
            }
        }

        /// <summary>
        /// Pre-renders the control.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPreRender(EventArgs e)
        {
            // Hidden controls build no script, which keeps RenderControl from registering one.
            if (this.Visible)
            {
                // The selector is scoped by ClientID so several Infotips on one page each bind
                // only their own icon; ClientID is final by pre-render.
                Selector = "#" + this.ClientID + " .ui-icon";
                SetInitializationScript();
                base.OnPreRender(e);
            }
        }
    }
}
