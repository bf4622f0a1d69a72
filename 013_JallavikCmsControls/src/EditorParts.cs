/*
 * Supplies two web part base classes and two ASP.NET controls that show a web folder through the
 * browser's httpFolder behavior. Both web part bases keep their catalog and title metadata in
 * ViewState, return empty strings for unset values, and give the Web Parts editor one EkEditorPart
 * that edits the part itself. ExplorerDragDrop reads site and application paths from app settings
 * in OnInit and registers CSS and scripts in OnLoad. During rendering it checks a license feature,
 * writes browser-specific markup, and registers a startup script. That script carries folder
 * settings and a DAV URL, which is built from the current request, the user and the CMS folder
 * path. ExplorerView does the same with a caller-supplied Path and an embedded script resource,
 * and at design time both controls write a sized placeholder box instead.
 */
using System;
using System.Collections;
using System.Web.UI;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.WebControls;
using System.ComponentModel;
using System.Security.Permissions;
using System.Web;
using Jallavik.Cms.Controls.Personalization;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Defines the base class for Jallavik web parts
    /// </summary>
    public abstract class EkWebPart : EkWebControl, IWebEditable, IWebPart
    {
        /// <summary>
        /// Read from ViewState, so a value set once is kept across postbacks. An unset key yields
        /// null, which the getter turns into an empty string so callers never see null.
        /// </summary>
        public String Description
        {
            get
            {
                object description = ViewState["Description"];
                return description == null ? String.Empty : (string) description;
            }
            set { ViewState["Description"] = value; }
        }

        public string Title
        {
            get
            {
                object title = ViewState["Title"];
                return title == null ? string.Empty : (string)title;
            }
            set { ViewState["Title"] = value; }
        }

        public string Subtitle
        {
            // Always empty and read-only, so a subtitle can never be set on these parts.
            get { return ""; }
        }

        public string TitleIconImageUrl
        {
            get
            {
                object url = ViewState["TitleIconImageUrl"];
                return url == null ? string.Empty : (string)url;
            }
            set { ViewState["TitleIconImageUrl"] = value; }
        }

        public string TitleUrl
        {
            get
            {
                object url = ViewState["TitleUrl"];
                return url == null ? String.Empty : (string) url;
            }
            set { ViewState["TitleUrl"] = value; }
        }

        public string CatalogIconImageUrl
        {
            get
            {
                object url = ViewState["CatalogIconImageUrl"];
                return url == null ? String.Empty : (string) url;
            }
            set { ViewState["CatalogIconImageUrl"] = value; }
        }

        /// <summary>
        /// Builds a collection with exactly one EkEditorPart. Its ID matches this part's ID and its
        /// title is the runtime class name, so a subclass named NewsPart shows the title
        /// "NewsPart".
        /// </summary>
        public EditorPartCollection CreateEditorParts()
        {

            ArrayList editors = new ArrayList();
            EkEditorPart ekEditor = new EkEditorPart();
            ekEditor.ID = ID;
            ekEditor.Title = GetType().Name;
            editors.Add(ekEditor);
            return new EditorPartCollection(editors);
        }

        /// <summary>
        /// Hidden from the property grid. The editor only needs this object to know that editor
        /// parts work on the web part's own properties.
        /// </summary>
        [Browsable(false)]
        public object WebBrowsableObject
        {
            // Returns the part itself, so editor parts read and write this instance's properties
            // directly.
            get { return this; }
        }
    }

    /// <summary>
    /// Defines the base class for Jallavik XSLT web parts
    /// </summary>
    public abstract class EkXsltWebPart : EkXsltBase, IWebPart, IWebEditable
    {
        /// <summary>
        /// Same ViewState-backed metadata as EkWebPart, but placed on the XSLT base class, with the
        /// same empty-string default for unset keys.
        /// </summary>
        public string Description
        {
            get
            {
                object description = ViewState["Description"];
                return description == null ? string.Empty : (string)description;
            }
            set { ViewState["Description"] = value; }
        }

        public string Title
        {
            get
            {
                object title = ViewState["Title"];
                return title == null ? string.Empty : (string)title;
            }
            set { ViewState["Title"] = value; }
        }

        public string Subtitle
        {
            get { return ""; }
        }

        public string TitleIconImageUrl
        {
            get
            {
                object url = ViewState["TitleIconImageUrl"];
                return url == null ? string.Empty : (string)url;
            }
            set { ViewState["TitleIconImageUrl"] = value; }
        }

        public string TitleUrl
        {
            get
            {
                object url = ViewState["TitleUrl"];
                return url == null ? string.Empty : (string)url;
            }
            set { ViewState["TitleUrl"] = value; }
        }

        public string CatalogIconImageUrl
        {
            get
            {
                object url = ViewState["CatalogIconImageUrl"];
                return url == null ? string.Empty : (string)url;
            }
            set { ViewState["CatalogIconImageUrl"] = value; }
        }

        /// <summary>
        /// Builds the same single EkEditorPart as EkWebPart: its ID is taken from this part and its
        /// title is the runtime type name.
        /// </summary>
        public EditorPartCollection CreateEditorParts()
        {
            ArrayList editors = new ArrayList();
            EkEditorPart ekEditor = new EkEditorPart();
            ekEditor.ID = ID;
            ekEditor.Title = GetType().Name;
            editors.Add(ekEditor);
            return new EditorPartCollection(editors);
        }

        public object WebBrowsableObject
        {
            // Returns this instance as the object that the editor parts edit.
            get { return this; }
        }
    }

    /// <summary>
    /// WebControl that Displays the Webfolder at indicated path.
    /// </summary>
    [DefaultProperty("Path")]
    [ToolboxData("<{0}:ExplorerView runat=\"server\"></{0}:ExplorerView>")]
    [ToolboxItem(false), AspNetHostingPermissionAttribute(SecurityAction.Demand,Level=AspNetHostingPermissionLevel.Minimal) ]
    public class ExplorerDragDrop : System.Web.UI.WebControls.WebControl
    {
        /// <summary>
        /// Site root URL path. OnInit makes sure it ends with "/".
        /// </summary>
        private string _sitePath = String.Empty;
        /// <summary>
        /// Site path plus the configured application folder, also ending with "/". Used as the
        /// prefix for images and for ExplorerView.js.
        /// </summary>
        private string _appPath = String.Empty;

        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            // Adds a trailing slash unless the value is exactly "/" or already ends with one, so
            // "/cms" becomes "/cms/".
            _sitePath = System.Configuration.ConfigurationManager.AppSettings["ek_SitePath"];
            if (_sitePath != "/" && _sitePath.Substring(_sitePath.Length - 1) != "/")
                _sitePath += "/";
            // Concatenated after the slash fix, so "/cms/" plus "workarea" gives "/cms/workarea/",
            // which the next check leaves as it is.
            _appPath = _sitePath + System.Configuration.ConfigurationManager.AppSettings["ek_AppPath"];
            if (_appPath != "/" && _appPath.Substring(_appPath.Length - 1) != "/")
                _appPath += "/";
        }
        protected override void OnLoad(EventArgs e)
        {
            // Stylesheets and scripts are registered before base.OnLoad runs, so they are in place
            // before any handler of this control's Load event.
            RegisterResources();
            base.OnLoad(e);
        }
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);

        }
        /// <summary>
        /// Writes a bare div and skips WebControl's usual attribute rendering, so the control's ID,
        /// CssClass and inline style do not appear on this outer tag.
        /// </summary>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            writer.RenderBeginTag(HtmlTextWriterTag.Div);
        }
        public override void RenderEndTag(HtmlTextWriter writer)
        {
            writer.RenderEndTag();
        }
        protected override void RenderContents(HtmlTextWriter output)
        {
            string divID = "divDAV_" + this.ID;
            string iframeID = "iframeDAV_" + this.ID;
            if (!DesignMode)
            {
                Jallavik.Cms.ContentAPI api = new Jallavik.Cms.ContentAPI();
                // When the drag-and-drop license feature is off, the control writes only a
                // localized lock message followed by the feature name, and registers no script.
                if (Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(api.RequestInformationRef,
                                                                                    Jallavik.Cms.DataIO.LicenseManager.
                                                                                        Feature.
                                                                                        DragandDropEnterpriseControl))
                {
                    output.Write(CreateWebFolderHTML(ID));
                    // FolderID is a long, so this calls the public long overload of GetFolderPath.
                    // The script key combines "WebDAV_" and ClientID, so each instance registers
                    // its script once per page.
                    this.Page.ClientScript.RegisterStartupScript(this.GetType(), "WebDAV_" + this.ClientID, CreateWebFolderJS(ID, GetFolderPath(this.FolderID)));
                }
                else
                    output.Write(api.EkMsgRef.GetMessage("feature locked error") + " - " + Jallavik.Cms.DataIO.LicenseManager.Feature.DragandDropEnterpriseControl.ToString()); 
                return;
            }
            // Reached only in design mode. It draws a gray box sized by the control's Width and
            // Height, with the text line-height set to the height so it sits centered vertically.
            output.WriteLine("<div style=\"border: 1px outset gray; background-color: #E0DFE4; width: " + Width +
                             "; height: " + Height +
                             ";text-align:center;\"><span style=\"line-height: " + Height +
                             "\">Explorer View (Enterprise or Professional key is required.)</span></div>");
        }


        #region properties
        [System.ComponentModel.Bindable(true),
         System.ComponentModel.Category("Jallavik"),
         System.ComponentModel.DefaultValue(1L),
         System.ComponentModel.Localizable(true)]
        public long FolderID
        {
            get
            {
                // Returns 0 when FolderID has never been set. That value flows into the DAV URL
                // and into the metadata queries.
                return ViewState["FolderID"] != null ? (long)ViewState["FolderID"] : 0;
            }
            set
            {
                ViewState["FolderID"] = value;
            }
        }

        [System.ComponentModel.Bindable(true),
         System.ComponentModel.Category("Jallavik"),
         System.ComponentModel.DefaultValue("-1"),
         System.ComponentModel.Localizable(true)]
        public string AssetID
        {
            get
            {
                // Both null and an empty string come back as "-1", and that value becomes a
                // segment of the DAV URL.
                string assetID = (string)ViewState["AssetID"];
                if (assetID == "" || assetID == null)
                    return "-1";
                return (string)ViewState["AssetID"];
            }
            set
            {
                ViewState["AssetID"] = value;
            }
        }

        [System.ComponentModel.Bindable(true),
            System.ComponentModel.Category("Jallavik"),
            System.ComponentModel.DefaultValue(1033),
            System.ComponentModel.Localizable(true)]
        public int ContentLanguage
        {
            get
            {
                // If no value is stored, each read creates a ContentAPI and returns its
                // DefaultContentLanguage. That result is never written back to ViewState.
                return ViewState["ContentLanguage"] != null ? (int)ViewState["ContentLanguage"] : new ContentAPI().DefaultContentLanguage;
            }
            set
            {
                ViewState["ContentLanguage"] = value;
            }
        }

        [Bindable(true),
         Category("Jallavik"),
         DefaultValue(-1L),
         Localizable(true)]
        public long TaxonomyId
        {
            get
            {
                // Defaults to -1 when unset. It is emitted both in the DAV URL and as g_TaxId in
                // the script.
                return ViewState["TaxonomyId"] != null ? (long)ViewState["TaxonomyId"] : -1;
            }
            set
            {
                ViewState["TaxonomyId"] = value;
            }
        }

        [Category("Jallavik"),
        DefaultValue("0"),
        Description("Used to specify only images.")]
        public int IsImage
        {
            get
            {
                // Only the value 1 changes behavior: CreateWebFolderJS then takes file types from
                // the ek_DDImageTypes setting.
                return ViewState["IsImage"] != null ? (int)ViewState["IsImage"] : 0;
            }
            set
            {
                ViewState["IsImage"] = value;
            }
        }

        [System.ComponentModel.Category("Jallavik"),
        System.ComponentModel.DefaultValue("0"),
        System.ComponentModel.Description("Extension the uploaded file should be.")]
        public string OverrideExtension
        {
            get
            {
                // Empty when unset. A non-empty value is read as a comma-separated list of
                // extensions and is also a segment of the DAV URL.
                if (ViewState["OverrideExtension"] != null)
                {
                    return (string)ViewState["OverrideExtension"];
                }
                else
                    return "";
            }
            set
            {
                ViewState["OverrideExtension"] = value;
            }
        }

	    /// <summary>
	    /// Held in a plain field rather than ViewState, so a value set in code lasts only for the
	    /// current request. It is emitted to script as "true" or "false".
	    /// </summary>
	    private bool _UseOriginalUrl;
	    public bool UseOriginalUrl
        {
		    get { return _UseOriginalUrl; }
		    set { _UseOriginalUrl = value; }
	    }
		#endregion

        /// <summary>
        /// Registers the accessibility stylesheet and two managed scripts on this control. It is
        /// called from OnLoad.
        /// </summary>
        private void RegisterResources()
        {
            API.Css.RegisterCss(this, Cms.API.Css.ManagedStyleSheet.cmsSiteDeveloperAccessibility);
            API.JS.RegisterJS(this, Cms.API.JS.ManagedScript.JallavikJS);
            API.JS.RegisterJS(this, Cms.API.JS.ManagedScript.JallavikAutoCompleteJS);
        }

        /// <summary>
        /// Parses the id text and falls back to folder 0 when the text is not a number, so "abc"
        /// resolves as folder 0. It then delegates to the long overload.
        /// </summary>
        private string GetFolderPath(string szId)
        {
            long id;
            if (!long.TryParse(szId, out id))
            {
                id = 0;
            }
            return GetFolderPath(id);
        }

        /// <summary>
        /// Returns the content API's folder path with its backslash separators. CreateWebFolderJS
        /// doubles those backslashes before placing the path in a JavaScript string.
        /// </summary>
        private string GetCMSFolderPath(long folderId)
        {
            string returnString = new ContentAPI().EkContentRef.GetFolderPath(folderId);
            if (returnString.LastIndexOf("\\") == returnString.Length)
                returnString = returnString.Substring(0, returnString.Length - 1);
            return returnString;
        }

        public string GetFolderPath(long Id)
        {
            string DAVpath = "ekdavroot";
            ContentAPI api = new ContentAPI();
            SiteAPI siteAPI = new SiteAPI();
            // Leading and trailing slashes are trimmed and then exactly one slash is appended, so
            // "/cms/" becomes "cms/", while "/" becomes "" and gets no slash.
            String JallavikSitePath = siteAPI.SitePath.ToString().TrimEnd('/').TrimStart('/');
            if (JallavikSitePath != "")
                JallavikSitePath += "/";
            DAVpath = DAVpath.TrimEnd('/').TrimStart('/');

            // When the ek_UseOffloadingSSL setting is true the URL always uses https. Otherwise it
            // reuses the scheme of the current request.
            bool isLoadBalancingViaSSL = Jallavik.Cms.Common.EkFunctions.GetConfigBoolean("ek_UseOffloadingSSL", false);
            string httpScheme = isLoadBalancingViaSSL ? "https" : this.Context.Request.Url.Scheme;

            // For a localhost request the host is replaced by the machine's DNS name and no port
            // is added. The other branch uses Url.Authority, which keeps any non-default port.
            if (this.Context.Request.Url.Host.ToLower().Equals("localhost"))
            {
                DAVpath = httpScheme + "://" + System.Net.Dns.GetHostName() + "/" + JallavikSitePath + DAVpath + "_" +
                          siteAPI.UserId + "_" +
                          siteAPI.UniqueId + "_" +
                          ContentLanguage + "_" +
                          TaxonomyId + "_" +
                          AssetID + "_" +
                          IsImage + "_" +
                          OverrideExtension + "/";
            }
            else
            {
                DAVpath = httpScheme + "://" + this.Context.Request.Url.Authority + "/" + JallavikSitePath + DAVpath + "_" +
                          siteAPI.UserId + "_" +
                          siteAPI.UniqueId + "_" +
                          ContentLanguage + "_" +
                          TaxonomyId + "_" +
                          AssetID + "_" +
                          IsImage + "_" +
                          OverrideExtension + "/";
            }
            // The folder path has its backslashes turned into forward slashes and its leading
            // slashes trimmed, so "\Docs\Reports\" is appended as "Docs/Reports/".
            string cmsFolderPath = api.EkContentRef.GetFolderPath(Id);

            cmsFolderPath = DAVpath + cmsFolderPath.Replace("\\", "/").TrimStart('/');
            return cmsFolderPath;
        }

        /// <summary>
        /// True when the folder, in the current ContentLanguage, requires metadata or taxonomy.
        /// CreateWebFolderJS turns this into g_metaRequired "Yes" or "No".
        /// </summary>
        public bool IsMetaDataRequired(long folderId)
        {
            ContentAPI api = new ContentAPI();
            return api.EkContentRef.DoesFolderRequireMetadataOrTaxonomy(folderId, ContentLanguage);
        }

        /// <summary>
        /// Like IsMetaDataRequired, but asks whether the folder has any metadata or taxonomy at
        /// all. The result becomes g_hasMetaData.
        /// </summary>
        public bool IsMetaData(long folderId)
        {
            ContentAPI api = new ContentAPI();
            return api.EkContentRef.DoesFolderHaveMetadataOrTaxonomy(folderId, ContentLanguage);
        }

        public string GetAllowedDMSTypes()
        {
            // Returns the file-type list held by the DocumentManagerData singleton. It is used
            // whenever no image-specific list applies.
            return Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.FileTypes;
        }

        private string CreateWebFolderHTML(string ID)
        {
            string divID = "divDAV_" + ID;
            string iframeID = "iframeDAV_" + ID;
            string outputHTML;
            // Treats the browser as Firefox if the browser Id is "mozillafirefox", if the Id
            // contains "firefox" in any case, or if the user agent contains "firefox". Any one
            // match selects the notice branch.
            if (this.Page.Request.Browser.Id != "mozillafirefox" && !this.Page.Request.Browser.Id.ToLower().Contains("firefox") && !this.Page.Request.UserAgent.ToLower().Contains("firefox"))
            {
                // Non-Firefox markup: the outer auth_ div starts hidden and holds the
                // httpFolder-behavior div, an off-screen wait image, a loading bar, and an iframe.
                // That iframe is 9999px square and anchored to the bottom of an 8em-high wrapper
                // with overflow hidden.
                outputHTML = "<style type=\"text/css\">\n" +
                            "<!--\n" +
                            "body {font-size: 75% !important; color: #222; background: #fff; font-family: Arial, Tahoma, sans-serif;}" +
                            "div.ek_DMSOuterWrapper {width: 100%; background: #ffffff; border: solid 0px #999;}\n" +
                            "div.ek_DMSDivDav {behavior: url(#default#httpFolder);}\n" +
                            "div.ek_DMScontrols {padding: 0;}\n" +
                            "div.ek_DMSWaitLoad {padding: 0 auto;margin-top: 50px;text-align:center;}\n" +
                            "div.ek_DMSIframeWrapper {position: relative; width: 100%; height: 8em; display: block; overflow: hidden; margin: 0em; border: solid 0px #999;}\n" +
                            "iframe.ek_DMSIframeDAV {position: absolute; bottom: 0; width: 9999px; height: 9999px; margin-right: -400px; margin-left: -400px;}\n" +
                            "-->\n" +
                            "</style>\n" +
                            "<div id=\"auth_" + ID + "\" class=\"ek_DMSOuterWrapper\" style=\"visibility: hidden\">\n" +
                            "    <div id=\"" + divID + "\" class=\"ek_DMSDivDav\"></div>\n" +
                            "    <div class=\"ek_DMScontrols\"><img style=\"position:absolute;left:-1000px;\" src=\"" + _appPath + "images/application/loading_small.gif\" id=\"ek_DmsWaitImage\"/>\n" +
                            "    </div>\n" +
				            " <div class=\"ek_DMSWaitLoad\" id=\"ek_DmsLoadWait\" > Please wait until Drag Drop finishes loading <br /> <img src=\"" + _appPath + "images/application/loading_bar.gif\" /></div>\n" +
                            "    <div id=\"container_ExplorerDragDrop\" class=\"ek_DMSIframeWrapper\">\n" +
                            "        <iframe ondragover=\"return false;\" ondrop=\"return false;\" class=\"ek_DMSIframeDAV\" name=\"" + iframeID + "\" id=\"" + iframeID + "\" src=\"about:blank\" scrolling=\"no\" frameborder=\"0\"></iframe>\n" +
                            "    </div>\n" +
                            "</div>\n";
            }
            else
            {
                // The Firefox markup has no httpFolder behavior and no iframe. A divDavStatus div
                // shows a fixed notice in its place.
                outputHTML = "<style type=\"text/css\">\n" +
                            "<!--\n" +
                            "body {font-size: 75% !important; color: #222; background: #fff; font-family: Arial, Tahoma, sans-serif;}" +
                            "div.ek_DMSOuterWrapper {width: 100%; background: #ffffff; border: solid 0px #999;}\n" +
                            "div.ek_DMScontrols {padding: 0;}\n" +
                            "div.ek_DMSWaitLoad {padding: 0 auto;margin-top: 50px;text-align:center;}\n" +
                            "div.ek_DMSIframeWrapper {width: 100%; height: 8em; display: block; overflow: hidden; margin: 0em; border: solid 1px #999;}\n" +
                            "div.ek_DMSIframeDAV {width: 100%; height: 100%; background-color: white; margin-right: -400px;}\n" +
                            "-->\n" +
                            "</style>\n" +
                            "<div id=\"auth_" + ID + "\" class=\"ek_DMSOuterWrapper\">\n" +
                            "    <div id=\"" + divID + "\" class=\"ek_DMSDivDav\"></div>\n" +
                            "    <div class=\"ek_DMScontrols\">\n" +
                            "    </div>\n" +
                            "    <div id=\"container_ExplorerDragDrop\" class=\"ek_DMSIframeWrapper\">\n" +
                            "        <div class=\"ek_DMSIframeDAV\" name=\"divDavStatus\" id=\"divDavStatus\">\n" +
                            "          Jallavik Drag Drop Extension no longer exists on FireFox.\n" +
                            "        </div>\n" +
                            "    </div>\n" +
                            "</div>\n";
            }
            return outputHTML;
        }

        /// <summary>
        /// Collects everything the client script needs: the metadata flags as "Yes" or "No", the
        /// raw CMS folder path, an allowed file-type list, and the DAV path passed in as Path.
        /// </summary>
        private string CreateWebFolderJS(string ID, string Path)
        {
            string divID = "divDAV_" + ID;
            string iframeID = "iframeDAV_" + ID;

            string showMetaForm = "No";
            string hasMetaData = "No";
            string cmsFolderPath;
            if (IsMetaDataRequired(FolderID))
            {
                showMetaForm = "Yes";
            }
            if (IsMetaData(FolderID))
            {
                hasMetaData = "Yes";
            }
            cmsFolderPath = GetCMSFolderPath(FolderID);

            string localFileTypes = "";
            // This test only matches a browser Id of exactly "mozillafirefox". Each
            // comma-separated extension becomes a wildcard, so "pdf,doc" gives "*.pdf,*.doc,"
            // including the trailing comma.
            if (this.Page.Request.Browser.Id == "mozillafirefox" && OverrideExtension != "")
            {
                string[] extensions = OverrideExtension.Split(',');
                for (int i = 0; i < extensions.Length; i++)
                {
                    localFileTypes += "*." + extensions[i] + ",";
                }
            }
            else
            {
                // With IsImage equal to 1, the ek_DDImageTypes app setting is used, and an empty
                // setting falls back to the document-manager types. Any other IsImage value goes
                // straight to the document-manager types.
                if (IsImage == 1)
                {
                    localFileTypes = System.Configuration.ConfigurationManager.AppSettings["ek_DDImageTypes"].ToString();
                    if (localFileTypes == "")
                    {
                        localFileTypes = GetAllowedDMSTypes();
                    }
                }
                else
                {
                    localFileTypes = GetAllowedDMSTypes();
                }
            }

            // Loads ExplorerView.js from the application path and defines blockWindowClick, which
            // ignores any error. It then sets the g_ globals. If the user agent contains "Firefox"
            // it pings the path into the iframe; otherwise it schedules ExplorerView_Show and
            // ExplorerView_StartPoll after 500 ms.
            var sinkStatusJS = 
                "<script type=\"text/javascript\" language=\"JavaScript\" src=\"" + _appPath + "java/ExplorerView.js\"></script>\n" +
                "<script language=\"javascript\" type=\"text/javascript\">\n" +
                "<!--\n" +
                "function blockWindowClick(bBlock)\n" +
                "{\n" +
                "    try\n" +
                "    {\n" +
                "        if(bBlock)\n" +
                "        {\n" +
                "            ektb_show_no_url();\n" +
                "        }\n" +
                "        else\n" +
                "        {\n" +
                "            ektb_remove();\n" +
                "        }\n" +
                "    }\n" +
                "    catch(e)\n" +
                "    {\n" +
                "        ;\n" +
                "    }\n" +
                "}\n" +
                "\n" +
                "var g_folderId = \"" + FolderID + "\";\n" +
                "var g_langType = \"" + ContentLanguage + "\";\n" +
                "var g_TaxId = \"" + TaxonomyId + "\";\n" +
                "var g_metaRequired = \"" + showMetaForm + "\";\n" +
                "var g_hasMetaData = \"" + hasMetaData + "\";\n" +
                "var g_fileTypes = \"" + localFileTypes + "\";\n" +
                "var g_viewPath = \"" + Path + "\";\n" +
                "var g_cmsFolderPath = \"" + cmsFolderPath.Replace("\\", "\\\\") + "\";\n" +
                "var g_useOriginalUrl = \"" + UseOriginalUrl.ToString().ToLower() + "\";\n" +
                "if (navigator.userAgent.indexOf(\"Firefox\")!=-1)\n" +
                "{\n" +
                "    ExplorerView_Ping(\"" + Path + "\", \"" + iframeID + "\");\n" +
                "}\n" +
                "else\n" +
                "{\n" +
                "    setTimeout('ExplorerView_Show(\"" + ID + "\", \"" + Path + "\", \"" + FolderID + "\")', 500);\n" +
                "    setTimeout('ExplorerView_StartPoll()', 500);\n" +
                "}\n" +
                "-->\n" +
                "</script>\n";
            return sinkStatusJS;
        }
    }

    /// <summary>
    /// WebControl that Displays the Webfolder at indicated path.
    /// </summary>
    [DefaultProperty("Path")]
    [ToolboxData("<{0}:ExplorerView runat=\"server\"></{0}:ExplorerView>")]
    [ToolboxItem(false), AspNetHostingPermissionAttribute(SecurityAction.Demand,Level=AspNetHostingPermissionLevel.Minimal)]
    public class ExplorerView : System.Web.UI.WebControls.WebControl
    {
        #region properties

        [Bindable(true), Category("Jallavik"), DefaultValue(""), Localizable(true)]
        public string Path
        {
            get
            {
                string path = (string) ViewState["Path"];
                return path == null ? string.Empty : path;
            }
            set { ViewState["Path"] = value; }
        }
        #endregion

        /// <summary>
        /// Registers the embedded script resource by name, looked up in the assembly that contains
        /// this control's type. It is registered during PreRender so it is on the page before
        /// rendering.
        /// </summary>
        protected override void OnPreRender(EventArgs e)
        {
            base.OnPreRender(e);
            string js = "Jallavik.Cms.Controls.ExplorerView.ExplorerView.js";
            this.Page.ClientScript.RegisterClientScriptResource(this.GetType(), js);

        }

        #region properties

        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(1L),
        Localizable(true)]
        public long FolderID
        {
            get
            {
                return (long)ViewState["FolderID"];
            }
            set
            {
                ViewState["FolderID"] = value;
            }
        }
        #endregion

        /// <summary>
        /// Uses the same license gate and design-time placeholder as ExplorerDragDrop, but passes
        /// the Path property straight through as the folder URL.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter output)
        {
            string divID = "divDAV_" + this.ID;
            string iframeID = "iframeDAV_" + this.ID;
            if (!DesignMode)
            {
                Jallavik.Cms.ContentAPI api = new Jallavik.Cms.ContentAPI();
                if (Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(api.RequestInformationRef,
                                                                                    Jallavik.Cms.DataIO.LicenseManager.
                                                                                        Feature.
                                                                                        DragandDropEnterpriseControl))
                {
                    output.Write(CreateWebFolderHTML(ID));
                    this.Page.ClientScript.RegisterStartupScript(this.GetType(), "WebDAV_" + this.ClientID, CreateWebFolderJS(ID, Path));
                }
                else
                    output.Write(api.EkMsgRef.GetMessage("feature locked error") + " - " + Jallavik.Cms.DataIO.LicenseManager.Feature.DragandDropEnterpriseControl.ToString());
                return;
            }
            output.WriteLine("<div style=\"border: 1px outset gray; background-color: #E0DFE4; width: " + Width +
                             "; height: " + Height +
                             ";text-align:center;\"><span style=\"line-height: " + Height +
                             "\">Explorer View (Enterprise or Professional key is required.)</span></div>");
        }

        private string CreateWebFolderHTML(string ID)
        {
            string divID = "divDAV_" + ID;
            string iframeID = "iframeDAV_" + ID;
            string outputHTML;
            // Only a browser Id of exactly "mozillafirefox" gets the fallback. In that case an
            // anchor with AnchorClick behavior and a folder attribute, both set to Path, replaces
            // the httpFolder div and iframe.
            if (this.Page.Request.Browser.Id != "mozillafirefox")
            {
                outputHTML = "<div id=\"" + divID + "\" style=\"behavior: url(#default#httpFolder);\">\n" +
                            "</div>\n" +
                            "<iframe name=\"" + iframeID + "\" id=\"" + iframeID + "\" src=\"about:blank\" width=\"100%\" style=\"height:100%\" frameborder=\"0\">\n" +
                            "</iframe>\n";
            }
            else
            {
                outputHTML = "<div style=\"width: 100%; height: 100%;border: 1px solid black; background-color: #E0DFE4; text-align: center; vertical-align: middle;\"><a href=\"" + Path + "\" style=\"behavior: url(#default#AnchorClick)\" folder=\"" + Path + "\" style=\"width: 100%;line-height: 100%\">Open Explorer View</a></div>";
            }
            return outputHTML;
        }

        /// <summary>
        /// Defines a Load_ function named with the control ID, so several controls on one page do
        /// not clash. Bound to window onload through attachEvent, it writes placeholder text into
        /// the iframe and calls navigateFrame on the behavior div to open Path there. Any error is
        /// ignored.
        /// </summary>
        private string CreateWebFolderJS(string ID, string Path)
        {
            string divID = "divDAV_" + ID;
            string iframeID = "iframeDAV_" + ID;
            return "<script language=\"javascript\" type=\"text/javascript\">\n" +
                "function Load_" + ID + "() {\n" +
                "try\n" +
                "{\n" +
                "    iframeDoc = GetIframeDoc(\"" + iframeID + "\");\n" +
                "    iframeDoc.body.innerHTML = 'Explorer View';\n" +
                "    iframeDoc.body.style.backgroundColor = '#E0DFE4';\n" +
                "    iframeDoc.body.style.textAlign = 'center';\n" +
                "    document.getElementById(\"" + divID + "\").navigateFrame(\"" + Path + "\", \"" + iframeID + "\");\n" +
                "}\n" +
                "catch(e)\n" +
                "{\n" +
                "}\n" +
                "}\n" +
                "window.attachEvent(\"onload\", Load_" + ID + ");\n" +
                "</script>\n";
        }

        /// <summary>
        /// Returns the names of the folder's taxonomies, each followed by "&lt;br/&gt;". It returns
        /// an empty string when the folder lookup returns null or the folder does not require a
        /// category.
        /// </summary>
        private string CreateFormHTML(long folderID)
        {
            string localFormFields = "";

            var currentFolder = new Jallavik.Cms.ContentAPI().GetFolderById(folderID);
            if (currentFolder is object && currentFolder.CategoryRequired)
            {
                foreach (var locTax in currentFolder.FolderTaxonomy)
                {
                    localFormFields += locTax.Name + "<br/>";
                }
            }

            return localFormFields;
        }
    }
}
