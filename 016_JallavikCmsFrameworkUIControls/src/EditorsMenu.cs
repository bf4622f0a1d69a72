/*
 * Renders an editor menu for one CMS object in one of two modes. When the template has the toolbar
 * enabled and the device is HTML5, the menu is built as a data object, serialized to JSON and
 * placed in a data attribute on a hand-written div. Otherwise, legacy toolbar markup is written
 * ahead of the control's own tag. Both modes describe the object the same way in GetToolbar, using
 * ObjectId, FolderId, ContentType, DisplayType, Title and AddText. Scripts, styles and the menu
 * itself are only emitted for a logged-in CMS user on a visible control, and
 * JallavikOnBeforeDataBind subscribers can change the data before it is serialized.
 */
namespace Jallavik.Cms.Framework.UI.Controls
{
    using System;
    using System.ComponentModel;
    using System.Drawing.Design;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Interfaces.Context;
    using Jallavik.Cms.ToolBar;
    using Framework.UI;
    using Newtonsoft.Json;

    /// <summary>
    /// Represents a container control for creating an Jallavik access point.
    /// </summary>
    [PersistChildren(true)]
    [ParseChildren(false)]
    public class EditorsMenu : WebControl, INamingContainer
    {
        /// <summary>
        /// Created once per control in the constructor; supplies the workarea path for resource
        /// URLs and the template and device flags read by IsUXEnabled.
        /// </summary>
        ICmsContextService cmsContextService;
        Jallavik.Cms.User.IUser userService;

        public EditorsMenu()
        {
            cmsContextService = Framework.UI.ServiceFactory.CreateCmsContextService();
            userService = Jallavik.Cms.ObjectFactory.GetUser();
            Title = "Title";
        }

        /// <summary>
        /// Picks JSON mode (true) or legacy markup mode (false). It is recomputed on every read, so
        /// OnPreRender, RenderBeginTag, RenderEndTag and Render each query the context service
        /// again and must agree for the div to be opened and closed consistently.
        /// </summary>
        private bool IsUXEnabled
        {
            get
            {
                bool isEnabled = false;

                if (cmsContextService.IsToolbarEnabledForTemplate && cmsContextService.IsDeviceHTML5)
                {
                    isEnabled = true;
                }

                return isEnabled;
            }
        }

        /// <summary>
        /// Both flags are required; a logged-in user who is not a CMS user gets no scripts and no
        /// menu.
        /// </summary>
        private bool IsCmsUserLoggedIn
        {
            get
            {
                bool isLoggedIn = false;

                if (userService.IsLoggedIn && userService.IsCmsUser)
                {
                    isLoggedIn = true;
                }

                return isLoggedIn;
            }
        }

        /// <summary>
        /// Gets or sets the ID of the object.
        /// </summary>
        [Category("Jallavik")]
        public long ObjectId { get; set; }

        /// <summary>
        /// Gets or sets the content type of the object.
        /// </summary>
        [Category("Jallavik")]
        public EkEnumeration.CMSContentType ContentType { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the Content asset, the Collection associated with Content, or the folder hierarchy should be shown.
        /// </summary>
        [Category("Jallavik")]
        public MenuDisplayType DisplayType { get; set; }

        /// <summary>
        /// Gets or sets the title of the control in the workarea.
        /// </summary>
        [Category("Jallavik")]
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets the text of the Add button tooltip. You can create a menu item for users to directly create a new content asset.
        /// </summary>
        [Category("Jallavik")]
        public string AddText { get; set; }

        /// <summary>
        /// Treats a missing HttpContext as design time, which makes GetToolbar return an empty
        /// string.
        /// </summary>
        private bool DesignTime
        {
            get
            {
                return (null == HttpContext.Current);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating the Folder ID of the Content.
        /// </summary>
        [Category("Jallavik")]
        public long FolderId { get; set; }

        private bool IsPresentationServer
        {
            get
            {
                return Framework.UI.ServiceFactory.CreateCmsContextService().IsPresentationServer;
            }
        }

        /// <summary>
        /// Fetched on first use and cached in _toolbarManager for the rest of this control's
        /// lifetime.
        /// </summary>
        private Jallavik.Cms.ToolBar.IToolBarManager ToolBarManager
        {
            get
            {
                if (null == this._toolbarManager)
                {
                    this._toolbarManager = Jallavik.Cms.Framework.UI.ApiServiceFactory.Get<Jallavik.Cms.ToolBar.IToolBarManager>();
                }

                return this._toolbarManager;
            }
        }

        private Jallavik.Cms.ToolBar.IToolBarManager _toolbarManager = null;

        /// <summary>
        /// Each read runs GetToolbar again, rebuilding the menu description and, in JSON mode,
        /// raising JallavikOnBeforeDataBind again.
        /// </summary>
        private string Toolbar
        {
            get
            {
                String retValue = String.Empty;

                if (this.IsUXEnabled)
                {
                    retValue = this.GetToolbar(false);
                }
                else
                {
                    retValue = this.GetToolbar(true);
                }

                return retValue;
            }
        }

        /// <summary>
        /// Filled only by the JSON path of GetToolbar, so it stays null in legacy mode or until the
        /// toolbar has been built.
        /// </summary>
        public ToolbarData ToolbarData { get; set; }

        /// <summary>
        /// Nothing is registered for anonymous users or hidden controls. The editorsmenu stylesheet
        /// and webtoolbar.js are added only in legacy mode, because JSON mode renders no legacy
        /// markup.
        /// </summary>
        protected override void OnPreRender(EventArgs e)
        {
            if (this.IsCmsUserLoggedIn && this.Visible)
            {
                Packages.Jallavik.Context.Cms.Register(this);
                Packages.JallavikCoreJS.Register(this, true);
                Packages.jQuery.jQueryUI.Complete.Register(this, true);

                JavaScript.Register(this, this.cmsContextService.WorkareaPath + "/Analytics/overlay/jallavik.analytics.overlay.js", true);
                Css.Register(this, this.cmsContextService.WorkareaPath + "/Analytics/overlay/css/jallavik.analytics.overlay.css");
                JavaScript.Register(this, this.cmsContextService.WorkareaPath + "/java/plugins/cluetip/jallavik.cluetip.js", true);
                Css.Register(this.Page, this.cmsContextService.WorkareaPath + "/java/plugins/cluetip/jquery.cluetip.css");

                if (!this.IsUXEnabled)
                {
                    Css.Register(this.Page, this.cmsContextService.WorkareaPath + "/csslib/ektroneditorsmenu.css");
                    JavaScript.Register(this, this.cmsContextService.WorkareaPath + "/java/webtoolbar.js", true);
                }
            }

            base.OnPreRender(e);
        }

        /// <summary>
        /// In JSON mode the WebControl's own tag is replaced by a div whose id is ClientID. Only a
        /// logged-in CMS user gets the HTML-encoded JSON in data-jallavik-editors-menu; others get
        /// an empty div. Legacy mode falls back to the normal WebControl begin tag.
        /// </summary>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            if (this.IsUXEnabled && this.Visible)
            {
                if (this.IsCmsUserLoggedIn)
                {
                    writer.Write("<div id=\"" + this.ClientID + "\" data-jallavik-editors-menu='" + HttpUtility.HtmlEncode(this.Toolbar) + "'>");
                }
                else
                {
                    writer.Write("<div id=\"" + this.ClientID + "\">");
                }
            }
            else
            {
                base.RenderBeginTag(writer);
            }
        }

        /// <summary>
        /// Uses the same test as RenderBeginTag so that the div written there is closed here, and
        /// the base end tag is used otherwise.
        /// </summary>
        public override void RenderEndTag(HtmlTextWriter writer)
        {
            if (this.IsUXEnabled && this.Visible)
            {
                writer.Write("</div>");
            }
            else
            {
                base.RenderEndTag(writer);
            }
        }

        /// <summary>
        /// In legacy mode the toolbar markup is written before base.Render, so it appears ahead of
        /// the control's begin tag and its child content. In JSON mode the menu travels in the
        /// div's attribute, so nothing extra is written here.
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            if (!this.IsUXEnabled && this.IsCmsUserLoggedIn && this.Visible)
            {
                writer.Write(this.Toolbar);
            }

            base.Render(writer);
        }

        /// <summary>
        /// Returns legacy HTML when isLegacy is true, otherwise JSON of ToolbarData. It returns an
        /// empty string at design time or on a presentation server. Any exception, including the
        /// one thrown for an unsupported DisplayType or one raised by an event handler, is caught
        /// and also yields an empty string.
        /// </summary>
        private string GetToolbar(bool isLegacy)
        {
            if ((true == DesignTime) || IsPresentationServer)
            {
                return "";
            }

            string retValue;

            try
            {
                // If they didn't define the type in the Web-Site.Master or other control.
                if (ContentType == EkEnumeration.CMSContentType.None)
                {
                    // Writes back to the ContentType property, so the replacement value also
                    // applies to later reads within the same request.
                    ContentType = EkEnumeration.CMSContentType.NonContentWithTaxonomy;
                }

                Jallavik.Cms.ToolBar.EkWebMenuObjInfo content = new Jallavik.Cms.ToolBar.EkWebMenuObjInfo();

                content.EnableEditInContext = false;
                content.ControlId = this.ClientID;
                content.ObjectUniqueId = this.UniqueID;
                // The type is sent as the numeric enum value in text form.
                content.ObjectType = ((int)ContentType).ToString();
                content.ObjectStatus = "A";
                content.ObjectLanguage = ToolBarManager.RequestInformation.DefaultContentLanguage;
                content.ObjectTitle = Title;
                content.AddText = AddText;
                content.DisplayType = new Jallavik.Cms.ToolBar.EkWebMenuDisplays();
                content.ContentType = this.ContentType;

                // ObjectId is routed differently per mode. For example, with Folder and ObjectId
                // 12, FolderId becomes 12 and content.ObjectId is left unset. With Taxonomy,
                // ObjectId 12 becomes SelTaxonomyId and the FolderId property supplies FolderId.
                // Folder and Taxonomy both use the ListSummary display.
                switch (DisplayType)
                {
                    case MenuDisplayType.Content:
                        content.DisplayType.DisplayType = content.DisplayType.Content;
                        content.ObjectId = ObjectId;
                        break;
                    case MenuDisplayType.Collection:
                        content.DisplayType.DisplayType = content.DisplayType.Collection;
                        content.ObjectId = ObjectId;
                        content.FolderId = FolderId;
                        break;
                    case MenuDisplayType.Folder:
                        content.DisplayType.DisplayType = content.DisplayType.ListSummary;
                        content.FolderId = ObjectId;
                        break;
                    case MenuDisplayType.Taxonomy:
                        content.DisplayType.DisplayType = content.DisplayType.ListSummary;
                        content.SelTaxonomyId = ObjectId;
                        content.FolderId = FolderId;
                        break;
                    default:
                        throw new Exception("Invalid MenuDisplayType");
                }

                retValue = string.Empty;

                if (isLegacy)
                {
                    retValue = this.ToolBarManager.GetToolbarMarkup(content);
                }
                else
                {
                    this.ToolbarData = this.ToolBarManager.GetToolbarData(content);
                    // Subscribers run synchronously with the same ToolbarData instance, so any
                    // change they make is reflected in the JSON produced on the next line.
                    if (this.JallavikOnBeforeDataBind != null)
                    {
                        JallavikOnBeforeDataBind(this, this.ToolbarData);
                    }
                    retValue = JsonConvert.SerializeObject(this.ToolbarData);
                }
            }
            catch
            {
                retValue = "";
            }

            return retValue;
        }

        [Category("Jallavik")]
        public event EventHandler<ToolbarData> JallavikOnBeforeDataBind;

        /// <summary>
        /// Maps the menu mode to a display setting on its own. Folder maps to the Folder display
        /// here, whereas GetToolbar uses ListSummary for that case, and Taxonomy is not accepted.
        /// </summary>
        private Jallavik.Cms.ToolBar.EkWebMenuDisplays GetDisplayType(MenuDisplayType menuDisplayType)
        {
            Jallavik.Cms.ToolBar.EkWebMenuDisplays displayType = new Jallavik.Cms.ToolBar.EkWebMenuDisplays();
            switch (menuDisplayType)
            {
                case MenuDisplayType.Content:
                    displayType.DisplayType = displayType.Content;
                    break;
                case MenuDisplayType.Collection:
                    displayType.DisplayType = displayType.Collection;
                    break;
                case MenuDisplayType.Folder:
                    displayType.DisplayType = displayType.Folder;
                    break;
                default:
                    throw new Exception("Invalid MenuDisplayType");
            }

            return displayType;
        }
    }
}
