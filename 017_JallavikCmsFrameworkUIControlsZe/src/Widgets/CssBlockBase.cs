namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using System.Text;
    using System.IO;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    /// <summary>
    /// CSS Block Base
    /// </summary>
    [ParseChildren(ChildrenAsProperties = true, DefaultProperty = "CssTemplate")]
    public abstract class CssBlockBase : RegistrationControlBase
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public CssBlockBase()
            : base()
        {
            // The template is built inside this private holder control, which is never added to
            // the page tree, so the CSS text reaches the page only through Register.
            this.CssControl = new Control();
        }

        /// <summary>
        /// Gets or sets the inner block template.
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        [TemplateInstance(TemplateInstance.Single)]
        [TemplateContainer(typeof(JavaScriptBlockBase))]
        public ITemplate CssTemplate { get; set; }

        /// <summary>
        /// Gets or sets the browser target.
        /// </summary>
        public BrowserTarget BrowserTarget { get; set; }

        /// <summary>
        /// Gets control for the inner text.
        /// </summary>
        private Control CssControl { get; set; }

        /// <summary>
        /// Gets a value indicating whether control is a block.
        /// </summary>
        protected override bool IsBlock
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Gets or sets the media type.
        /// </summary>
        public string Media { get; set; }

        /// <inheritdoc />
        protected override void OnInit(EventArgs e)
        {
            // Refused inside the head because Register adds style elements to Page.Header, and
            // rendering requires a server form.
            if (this.Parent is HtmlHead)
            {
                throw new System.NotSupportedException("ZenteTo.CssBlock control must be placed inside <form> tag.  This control cannot be placed inside <head>.");
            }
        }

        /// <inheritdoc />
        protected override void Register()
        {
            if (this.CssTemplate != null)
            {
                this.CssTemplate.InstantiateIn(this.CssControl);
                // Data binding runs before rendering so that binding expressions in the template
                // are resolved in the captured CSS text.
                this.CssControl.DataBind();

                StringBuilder content = new StringBuilder();
                HtmlTextWriter writer = new HtmlTextWriter(new StringWriter(content));
                this.CssControl.RenderControl(writer);
                // Nothing is registered when the current browser does not match BrowserTarget,
                // when the control is hidden, or when the template renders empty text.
                bool isBrowserTarget = RegisterUtilities.IsBrowserTarget(this.BrowserTarget);

                if (this.Visible && !string.IsNullOrEmpty(content.ToString()) && isBrowserTarget)
                {
                    // A read-only header collection is handled like an async postback, because a
                    // style element can then only be added to the head through client script.
                    bool isAsyncPostback = ((ScriptManager.GetCurrent(this.Page) != null && ScriptManager.GetCurrent(this.Page).IsInAsyncPostBack) || this.Page.Header.Controls.IsReadOnly);

                    if (isAsyncPostback)
                    {
                        // Registered before the block because the script depends on the $jallavik
                        // function.
                        Packages.JallavikCoreJS.Register(this, true);
                        string media = string.Empty;

                        if (!string.IsNullOrEmpty(this.Media))
                        {
                            media = " media=\"" + this.Media + "\"";
                        }

                        StringBuilder script = new StringBuilder();
                        // Line breaks are removed because the CSS goes inside a single-quoted
                        // script string; backslashes and single quotes in the CSS are escaped.
                        script.Append("$jallavik('head').append('<style type=\"text/css\"" + media + ">" + content.ToString().Trim().Replace(Environment.NewLine, string.Empty).Replace("\\", "\\\\").Replace("'", "\\'") + "</style>');");
                        JavaScriptResolver.RegisterJavaScriptBlock(this, script.ToString(), false);
                    }
                    else
                    {
                        // On a normal request the style element is added straight to the page
                        // header and is rendered with the head.
                        HtmlGenericControl css = new HtmlGenericControl();
                        css.TagName = "style";
                        css.Attributes.Add("type", "text/css");

                        if (!string.IsNullOrEmpty(this.Media))
                        {
                            css.Attributes.Add("media", this.Media);
                        }

                        css.InnerHtml = content.ToString();
                        this.Page.Header.Controls.Add(css);
                    }
                }
            }
        }
        
        /// <inheritdoc />
        protected override void Render(HtmlTextWriter writer)
        {
            this.Page.VerifyRenderingInServerForm(this);
            base.Render(writer);
        }
    }
}
