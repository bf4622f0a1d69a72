namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.Interfaces.Context;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    /// <summary>
    /// CSS Base
    /// </summary>
    public abstract class CssBase : RegistrationFileControlBase
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public CssBase()
        {
            // By default the file targets all browsers and has no media attribute.
            this.BrowserTarget = BrowserTarget.All;
            this.Media = string.Empty;
        }

        /// <summary>
        /// Gets a value indicating whether control is a block or not.
        /// </summary>
        protected override bool IsBlock
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets or sets the browser
        /// </summary>
        public BrowserTarget BrowserTarget { get; set; }

        /// <summary>
        /// Gets or sets the media type attribute.
        /// </summary>
        public string Media { get; set; }

        /// <inheritdoc />
        protected override void OnInit(EventArgs e)
        {
            // Refused inside the head so that registration always runs from within a server form.
            if (this.Parent is HtmlHead)
            {
                throw new System.NotSupportedException("ZenteTo.Css control must be placed inside <form> tag.  This control cannot be placed inside <head>.");
            }
        }

        /// <inheritdoc />
        protected override void Register()
        {
            // With an empty Path nothing is registered, not even the core script.
            if (!string.IsNullOrEmpty(this.Path))
            {
                Packages.JallavikCoreJS.Register(this, true);

                // The path goes through VirtualPath before it is handed to CssResolver, together
                // with the BrowserTarget, Aggregate and Media settings.
                ICmsContextService cmsContextService = ServiceFactory.CreateCmsContextService();
                CssResolver.Register(
                    this,
                    cmsContextService.VirtualPath(this.Path),
                    this.BrowserTarget,
                    this.Aggregate,
                    this.Media);
            }
        }
    }
}
