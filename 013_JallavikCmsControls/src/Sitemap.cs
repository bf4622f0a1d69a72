/*
 * Renders a site map for a folder tree. Fill runs ReadAll and then BuildOutput only while the
 * control is dirty and CallBackCheck passes. ReadAll takes a WebsiteMap from the cache, under the
 * key that IsCached builds, or reads it through Connection and caches it. BuildOutput turns
 * DisplayXslt into a DisplayType, then either lets Connection render one of the built-in formats
 * or applies an XSLT through GetDisplayString. Most setters mark the control dirty so the next
 * Fill rebuilds, and XmlDoc exposes the same map as raw XML.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Drawing.Design;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls.WebParts;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Sitemap
    /// </summary>
    [DefaultProperty("Text")]
    [ToolboxData("<{0}:Sitemap runat=\"server\"></{0}:Sitemap>")]
    public class Sitemap : EkXsltBase
    {
        #region Proprties
        /// <summary>
        /// Gets or sets the display type.
        /// </summary>
        /// <value>The display type.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("Display type controls how sitemap gets rendered on the page.")]
        [Editor(typeof(SitemapDisplayTypeConverter), typeof(UITypeEditor))]
        [DefaultValue("")]
        [Browsable(true)]
        public string DisplayType
        {
            get
            {
                string result = this._displayType;
                return result;
            }
            set
            {
                // Only a changed value marks the control dirty, so assigning the same type does
                // not make the next Fill read and rebuild again.
                if (_displayType != value)
                {
                    _displayType = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the XSLT style sheet for the sitemap to use.
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("The Xslt to use to render the Control (optional)")]
        [TypeConverter(typeof(XsltTypeConverter))]
        [DefaultValue("ecmNavigation")]
        [Browsable(false)]
        public override string DisplayXslt
        {
            get
            {
                return base.DisplayXslt;
            }
            set
            {
                // The comparison reads the _displayXslt field directly, while the new value is
                // stored and read back through the base DisplayXslt property.
                if (_displayXslt != value)
                {
                    this.SetDirty();
                    base.DisplayXslt = value;
                    this.DesignTimeFill();
                }
            }
        }

        #region Stylesheet
        /// <summary>
        /// Gets or sets the stylesheet.
        /// </summary>
        /// <value>The stylesheet.</value>
        [Description("Specify the style sheet relative to site root. Leave blank for default.")]
        [Category("Jallavik")]
        [Bindable(true)]
        [TypeConverter(typeof(StringConverter))]
        public string Stylesheet
        {
            get
            {
                return m_Stylesheet;
            }
            set
            {
                // The setter does not call SetDirty. BuildOutput passes the path to AddCssLink
                // each time it runs, and a blank path registers no stylesheet.
                m_Stylesheet = value;
            }

        }
        #endregion Stylesheet

        #region MaxLevel
        /// <summary>
        /// Gets or sets the maximum level.
        /// </summary>
        /// <value>The maximum level.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("0")]
        [Browsable(true)]
        [Description("Set the maximum level of the sitemap. Set it to 0 (zero) for unlimited.")]
        public int MaxLevel
        {
            get
            {
                return _maxLevel;
            }
            set
            {
                // MaxLevel is not used when the map is read. It is passed to RenderWebSitemap in
                // BuildOutput and CreateXml, so it only trims the output of a map that is already
                // loaded or cached.
                if (_maxLevel != value)
                {
                    _maxLevel = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }
        #endregion

        #region StartingLevel
        /// <summary>
        /// Gets or sets the starting level.
        /// </summary>
        /// <value>The starting level.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(0)]
        [Browsable(true)]
        [Description("Set the starting level of the sitemap. Set it to 0 for start from root.")]
        public int StartingLevel
        {
            get
            {
                return _startLevel;
            }
            set
            {
                if (_startLevel != value)
                {
                    _startLevel = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }
        #endregion

        #region FolderID
        /// <summary>
        /// Gets or sets the folder ID.
        /// </summary>
        /// <value>The folder ID.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [Editor(typeof(DefaultFolderIDUITypeEditor), typeof(UITypeEditor))]
        [DefaultValue("0")]
        [Browsable(true)]
        [Description("The ID of the folder from which to select data. Root is 0.")]
        public long FolderID
        {
            get
            {
                return _folderID;
            }
            set
            {
                // The folder ID is both the first variable part of the cache key and the folder
                // passed to GetWebSitemap, so each folder has its own cached map.
                if (_folderID != value)
                {
                    _folderID = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }
        #endregion

        #region ClassName
        /// <summary>
        /// Gets or sets the CSS class used to format the HTML.
        /// </summary>
        /// <value>The CSS class name.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Browsable(true)]
        [Description("Stylesheet class to format the HTML. It must exists in [site]/workarea/csslib/sitemap.css. Leave blank to accept default.")]
        public string ClassName
        {
            get
            {
                return _className;
            }
            set
            {
                if (_className != value)
                {
                    _className = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }
        #endregion

        #region CacheInterval
        /// <summary>
        /// Gets or sets the cache interval.
        /// </summary>
        /// <value>The cache interval.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred).")]
        [DefaultValue(0)]
        public virtual double CacheInterval
        {
            get
            {
                return this._cacheInterval;
            }
            set
            {
                // Unlike most settings, a change here does not mark the control dirty. ReadAll
                // reads the value only when it stores a freshly read map with PutCache.
                if (_cacheInterval != value)
                {
                    _cacheInterval = value;
                }
            }
        }
        #endregion

        #region FlatTopLevel
        /// <summary>
        /// Gets or sets a value indicating whether [flat top level].
        /// </summary>
        /// <value><c>true</c> if [flat top level]; otherwise, <c>false</c>.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("Includes site nodes from the parent folder but not their items.")]
        [DefaultValue(false)]
        public bool FlatTopLevel
        {
            get
            {
                return bFlatTopLevel;
            }
            set
            {
                // This value is passed to GetWebSitemap and is part of the cache key, so flat and
                // full maps of the same folder are cached apart. The setter does not call
                // SetDirty.
                bFlatTopLevel = value;
            }
        }    
        #endregion

        #endregion

        #region Memebers

        /// <summary>
        /// _webSitemap
        /// </summary>
        WebsiteMap _webSitemap;

        /// <summary>
        /// The type of sitemap to display
        /// </summary>
        private string _displayType = string.Empty;
        
        /// <summary>
        /// _identifier
        /// </summary>
        private string _identifier = "";

        /// <summary>
        /// _folderID
        /// </summary>
        private long _folderID = 0;
        
        /// <summary>
        /// _maxLevel
        /// </summary>
        private int _maxLevel = 0;
        
        /// <summary>
        /// _startLevel
        /// </summary>
        private int _startLevel = 0;
        
        /// <summary>
        /// bFlatTopLevel
        /// </summary>
        private bool bFlatTopLevel;

        /// <summary>
        /// _className
        /// </summary>
        private string _className = "tellaraSitemap";

        /// <summary>
        /// m_Stylesheet
        /// </summary>
        private string m_Stylesheet = "";
        #endregion

        #region Constructor
        public Sitemap()
        {
            // Assigning through the setter leaves DisplayXslt empty. BuildOutput then keeps
            // DisplayType as it is and falls back to "List" when that is also empty.
            this.DisplayXslt = "";
            //Initialize path for style sheet
            this.m_Stylesheet = this._appPath + "csslib/sitemap.css";
        }
        #endregion

        #region RenderContents

        /// <summary>
        /// Overrides the base class method to Render the control
        /// </summary>
        /// <param name="writer">Filled HTML Text Writer</param>
        /// <remarks></remarks>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                bool bReload = false;
                // Empty Text on entry means this render builds the output. That text is passed to
                // ClearText after writing, so the next render builds it again.
                if (this.Text.Trim() == string.Empty)
                {
                    bReload = true;
                }
                this.Fill();
                if (!this.Hide)
                {
                    writer.Write(this.Wrap(this.Text));
                }
                else
                {
                    // When hidden, this placeholder is written at run time as well as in the
                    // designer.
                    writer.Write("[Sitemap]");
                }
                if (bReload)
                {
                    ClearText();
                }

                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                // At run time an exception produces no output. In the designer, ErrorNotice and
                // the exception text are written.
                if (DesignTime)
                {
                    writer.Write(base.ErrorNotice);
                    writer.Write(ex.ToString());
                }
            }
        }

        #endregion

        #region AddCssLink
        /// <summary>
        /// Adds the CSS link.
        /// </summary>
        private void AddCssLink()
        {
            HtmlLink link = new HtmlLink();
            // A blank Stylesheet registers nothing.
            if (Stylesheet.Length > 0)
            {
                string sLink = this.ResolveUrl(Stylesheet);
                // The link ID is the resolved URL with '/', '\', ':' and '?' turned into
                // underscores. For example, "/site/csslib/sitemap.css" becomes
                // "_site_csslib_sitemap.css".
                string linkID = sLink.Replace("/", "_");
                linkID = linkID.Replace("\\", "_");
                linkID = linkID.Replace(":", "_");
                linkID = linkID.Replace("?", "_");
                this.RegisterStylesheet(sLink, linkID);
            }
        }
        #endregion

        #region GetIdentifier
        /// <summary>
        /// Gets the identifier.
        /// </summary>
        /// <returns></returns>
        string GetIdentifier(long folderId, int languageId, bool preview)
        {
            // The key separates the parts with underscores and includes the flat setting. Level
            // settings are not part of the key.
            return ("sitemap_" + folderId + "_" + (languageId) + "_" + GetIntFromBool(preview) + "_" + GetIntFromBool(this.bFlatTopLevel));
        }
        #endregion

        #region IsCached
        /// <summary>
        /// Determines whether this instance is cached.
        /// </summary>
        /// <returns></returns>
        protected override bool IsCached()
        {
            bool bRetVal = false;
            // The key is stored in _identifier as a side effect. ReadAll relies on this for both
            // GetCache and PutCache.
            this._identifier = GetIdentifier(this.FolderID, this.LanguageID, this.Preview);
            if (this.Cache.GetCache(this._identifier) != null)
            {
                bRetVal = true;
            }
            return bRetVal;
        }
        #endregion

        #region Fill

        /// <summary>
        /// Fills this instance
        /// </summary>
        public override void Fill()
        {
            _FillCount += 1;
            // SetClean runs on every call, so further Fill calls in the same request do nothing
            // until a setter marks the control dirty again.
            if (this.Dirty && this.CallBackCheck())
            {
                this.ReadAll();
                this.BuildOutput();
            }
            this.SetClean();
        }
        #endregion

        #region ReadAll
        /// <summary>
        /// Reads the data server and ASP.Net Cache
        /// </summary>
        private void ReadAll()
        {
            if (!DesignTime)
            {
                // IsCached is evaluated first, so _identifier is set before either branch. A
                // cached map is used only while the cache reports itself cacheable.
                if (this.IsCached() && this.Cache.Cacheable())
                {
                    _webSitemap = (WebsiteMap)this.Cache.GetCache(this._identifier);
                }
                else
                {
                    _webSitemap = this.Connection.GetWebSitemap(this.FolderID, this.LanguageID, this.bFlatTopLevel);
                    // A null map is never cached, so the next read tries Connection again.
                    if (_webSitemap != null && this.Cache.Cacheable())
                    {
                        this.Cache.PutCache(this._identifier, _webSitemap, this.CacheInterval);
                    }
                }
            }
        }
        #endregion

        #region BuildOutput
        /// <summary>
        /// Builds the output for this control.
        /// </summary>
        protected override void BuildOutput()
        {
            try
            {
                // The stylesheet is registered before the DesignTime check, so it is also added in
                // the designer.
                this.AddCssLink();
                // A blank or whitespace class name is set back to the default. The setter's
                // SetDirty is undone by the SetClean that Fill calls after BuildOutput.
                if (this.ClassName.Trim() == string.Empty)
                {
                    this.ClassName = "tellaraSitemap";
                }
                if (!DesignTime)
                {
                    // The two known XSLT names are matched without regard to case and mapped to
                    // built-in types, so "ECMTEASER" gives "ListWithDescriptions". Any other
                    // non-empty DisplayXslt is taken as the display type itself.
                    switch (DisplayXslt.ToLower())
                    {
                        case "ecmnavigation":
                            this.DisplayType = "List";
                            break;
                        case "ecmteaser":
                            this.DisplayType = "ListWithDescriptions";
                            break;
                        default:
                            if (DisplayXslt != "")
                            {
                                this.DisplayType = DisplayXslt;
                            }
                            break;
                    }
                    // When neither property supplied a type, the plain list is used.
                    if (this.DisplayType == "")
                    {
                        this.DisplayType = "List";
                    }
                    // These five types, compared without regard to case, are rendered by
                    // Connection from the loaded map. Any other type is treated as a stylesheet
                    // path.
                    if (DisplayType.ToLower() == "list" || DisplayType.ToLower() == "listwithdescriptions" || DisplayType.ToLower() == "rawxml" || DisplayType.ToLower() == "googlexml" || DisplayType.ToLower() == "aspnetsitemap")
                    {
                        Text = this.Connection.RenderWebSitemap(this._webSitemap, this.DisplayType, this.ClassName, this.MaxLevel, this.StartingLevel, "", this.Page);
                    }
                    else
                    {
                        // A custom type set only through DisplayType is copied into DisplayXslt so
                        // GetDisplayString has a stylesheet. For example, DisplayType
                        // "~/xslt/map.xslt" with an empty DisplayXslt makes both hold that path.
                        if (DisplayXslt == ""){
                            DisplayXslt = DisplayType;
                        }
                        Text = GetDisplayString()   ;
                    }
                }
                else
                {
                    // The catch block below writes the same placeholder, so a rendering error at
                    // run time also yields placeholder text.
                    this.Text = this.DesignTimeParse("[Sitemap]");
                }
            }
            catch
            {
                this.Text = this.DesignTimeParse("[Sitemap]");
            }
            // Whitespace-only output becomes empty, so RenderContents treats it as not yet built.
            if (this.Text.Trim() == string.Empty)
            {
                this.Text = string.Empty;
            }
        }
        #endregion
        #region XmlDoc
        /// <summary>
        /// Gets or sets the XML doc.
        /// </summary>
        /// <value>Returns document</value>
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                // The document is rebuilt on every read. It stays unchanged until Fill has loaded
                // a map into _webSitemap.
                this.CreateXml();
                return _Doc;
            }
            set
            {
                this.SetDirty();
                _Doc = value;
            }
        }
        #endregion

        #region CreateXml
        /// <summary>
        /// Creates the XLM.
        /// </summary>
        protected override void CreateXml()
        {
            try
            {
                if (_webSitemap != null)
                {
                    // The raw XML format is always used here, whatever DisplayType is, with the
                    // same class and level settings as the page output.
                    string sitemap = this.Connection.RenderWebSitemap(_webSitemap, "rawxml", this.ClassName, this.MaxLevel, this.StartingLevel, "", this.Page);
                    if (sitemap == "")
                    {
                        // An empty render still yields a document with a single empty root
                        // element.
                        _Doc.LoadXml("<node></node>");
                    }
                    else
                    {
                        _Doc.InnerXml = sitemap;
                    }
                }
            }
            catch
            {
            }
        }
        #endregion
    }

    /// <summary>
    /// SitemapDisplayTypeConverter
    /// </summary>
    internal class SitemapDisplayTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// Gets the standard values.
        /// </summary>
        /// <param name="context">Type Descriptor Context</param>
        /// <returns>Standard values</returns>
        public override TypeConverter.StandardValuesCollection GetStandardValues(System.ComponentModel.ITypeDescriptorContext context)
        {
            // The first two choices match built-in types in BuildOutput. Any other value,
            // including a path typed in its place, is handled as an XSLT.
            return new System.ComponentModel.TypeConverter.StandardValuesCollection(new string[] { "List", "ListWithDescriptions", "(Path To Custom Xslt)" });
        }
    }
}
