namespace Jallavik.Cms.Framework.UI.Controls
{
    using System;
    using System.Drawing.Design;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    using Jallavik.Cms;
    using Jallavik.Cms.Interfaces.Context;
    using Jallavik.Cms.Core;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Represents a container control for creating an Jallavik access point.
    /// </summary>
    [Obsolete("Jallavik.Cms.Framework.UI.Controls.AccessPoint control has been deprecated.  Use Jallavik.Cms.Framework.UI.Controls.EditorsMenu instead.")]
    public class AccessPoint : WebControl
    {
        Jallavik.Cms.ToolBar.IToolBarManager _toolbarManager;
        Jallavik.Cms.Interfaces.Context.ICmsContextService cmsContextService = Framework.UI.ServiceFactory.CreateCmsContextService();

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the AccessPoint class.
        /// </summary>
        public AccessPoint()
        {
            Title = "Title";
        }
        #endregion Constructor

        #region Properties

        /// <summary>
        /// Gets or sets the ID of the object.
        /// </summary>
        public long ObjectId { get; set; }

        /// <summary>
        /// Gets or sets the content type of the object.
        /// </summary>
        public EkEnumeration.CMSContentType ContentType { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the Content asset, the Collection associated with Content, or the folder hierarchy should be shown.
        /// </summary>
        public MenuDisplayType DisplayType { get; set; }

        /// <summary>
        /// Gets or sets the title of the control in the workarea.
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets the text of the Add button tooltip. You can create a menu item for users to directly create a new content asset.
        /// </summary>
        public string AddText { get; set; }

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
        public long FolderId { get; set; }

        private bool IsPresentationServer
        {
            get
            {
                return Framework.UI.ServiceFactory.CreateCmsContextService().IsPresentationServer;
            }
        }

        private Jallavik.Cms.ToolBar.IToolBarManager ToolBarManager
        {
            get
            {
                if (null == _toolbarManager)
                {
                    _toolbarManager = Jallavik.Cms.Framework.UI.ApiServiceFactory.Get<Jallavik.Cms.ToolBar.IToolBarManager>();
                }

                return _toolbarManager;
            }
        }
        #endregion
        #region Events
        /// <summary>
        /// Registers the scripts and styles used by the access point.
        /// </summary>
        /// <param name="e">Event argument</param>
        protected override void OnLoad(EventArgs e)
        {
            Css.Register(this, cmsContextService.WorkareaPath + "/Analytics/overlay/css/jallavik.analytics.overlay.css");
            Css.Register(this.Page, cmsContextService.WorkareaPath + "/csslib/ektroneditorsmenu.css");
            Css.Register(this.Page, cmsContextService.WorkareaPath + "/java/plugins/cluetip/jquery.cluetip.css");

            Packages.Jallavik.Context.Cms.Register(this);
            Packages.JallavikCoreJS.Register(this, true);
            Packages.jQuery.jQueryUI.Core.RegisterJS(this, true);

            JavaScript.Register(this, cmsContextService.WorkareaPath + "/java/webtoolbar.js", true);
            JavaScript.Register(this, cmsContextService.WorkareaPath + "/Analytics/overlay/jallavik.analytics.overlay.js", true);
            JavaScript.Register(this, cmsContextService.WorkareaPath + "/java/plugins/cluetip/jallavik.cluetip.js", true);

            base.OnLoad(e);
        }

        /// <summary>
        /// Processes the access point markup when the server control is rendered.
        /// </summary>
        /// <param name="writer">The writer that receives the markup.</param>
        protected override void Render(HtmlTextWriter writer)
        {
            writer.Write(GetBullet());
            base.Render(writer);
        }

        #endregion

        #region Helpers

        private string GetBullet()
        {
            if ((true == DesignTime) || IsPresentationServer)
            {
                return "";
            }

            string sRetVal = "";

            try
            {
                // If they didn't define the type in the Web-Site.Master or other control.
                if (ContentType == EkEnumeration.CMSContentType.None)
                {
                    ContentType = EkEnumeration.CMSContentType.NonContentWithTaxonomy;
                }

                Jallavik.Cms.ToolBar.EkWebMenuObjInfo content = new Jallavik.Cms.ToolBar.EkWebMenuObjInfo();

                content.EnableEditInContext = false;
                content.ControlId = this.ClientID;
                content.ObjectUniqueId = this.UniqueID;
                content.ObjectType = ((int)ContentType).ToString();
                content.ObjectStatus = "A";
                content.ObjectLanguage = ToolBarManager.RequestInformation.DefaultContentLanguage;
                content.ObjectTitle = Title;
                content.AddText = AddText;
                content.DisplayType = new Jallavik.Cms.ToolBar.EkWebMenuDisplays();
                content.ContentType = this.ContentType;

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

                sRetVal = ToolBarManager.GetToolbarMarkup(content);
            }
            catch
            {
                sRetVal = "";
            }

            return sRetVal;
        }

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

        #endregion
    }
}
