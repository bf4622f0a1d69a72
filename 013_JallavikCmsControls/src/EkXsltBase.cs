namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Text;
    using System.Web.UI.WebControls.WebParts;
    using System.Xml;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.UI.CommonUI;

    /// <summary>
    /// Base of the controls that build their data as XML (CreateXml) and render it through an
    /// XSLT (DisplayXslt: a file, or one of a control's built-in styles), or through markup they
    /// write themselves (_DisplayText). Holds the XML and XSLT documents, the cache interval, the
    /// paging links and the small helpers that the controls' XML writers share.
    /// </summary>
    public abstract class EkXsltBase : EkWebControl
    {
        protected XmlDocument _Doc = new XmlDocument();
        protected XmlDocument _XsltDoc = new XmlDocument();
        protected StringBuilder _DisplayText = new StringBuilder();
        protected string _displayXsltValue = string.Empty;
        protected string _displayXslt = string.Empty;
        protected bool DisplayXsltDirty = true;
        protected bool HasCalledCreateXml;
        protected bool callbackwrap = true;
        protected string _appPath;
        protected string _sitePath;
        protected double _cacheinterval;
        protected double cacheinterval;
        protected string _DisplayXslt = string.Empty;
        protected double m_nCacheInterval;
        protected double m_CacheInterval;
        protected double _IntervalSeconds;
        protected bool _IncludeIcons;
        protected EkDataSourceView _dsv;

        /// <summary>The connection's ApplicationAPI (Connection.api).</summary>
        protected ApplicationAPI api
        {
            get { return Connection.api; }
        }

        /// <summary>The connection's ApiSupport (Connection.apiSupport).</summary>
        protected ApiSupport apiSupport
        {
            get { return Connection.apiSupport; }
        }

        /// <summary>XML that the controls add to the XML they build, before the XSLT transforms it.</summary>
        public string CustomXml { get; set; }

        /// <summary>The data the XSLT transforms.</summary>
        [Browsable(false)]
        public virtual XmlDocument XmlDoc
        {
            get { return _Doc; }
            set { _Doc = value; }
        }

        /// <summary>An XSLT given as a document; used before DisplayXslt when it holds one.</summary>
        [Browsable(false)]
        public virtual XmlDocument XsltDoc
        {
            get
            {
                if (_XsltDoc.DocumentElement == null && IsXsltFile(DisplayXslt))
                {
                    string path = ValidateXsltPath(DisplayXslt);
                    if (System.IO.File.Exists(path))
                    {
                        _XsltDoc.XmlResolver = null;
                        _XsltDoc.Load(path);
                    }
                }
                return _XsltDoc;
            }
            set { _XsltDoc = value; SetDirty(); }
        }

        /// <summary>True when a DisplayXslt value names an XSLT file (rather than a built-in style).</summary>
        protected static bool IsXsltFile(string displayXslt)
        {
            string name = (displayXslt ?? string.Empty).Trim().ToLowerInvariant();
            return name.EndsWith(".xsl") || name.EndsWith(".xslt");
        }

        /// <summary>The scheme and host of the request, which the controls' markup templates put before their links.</summary>
        protected string ServerName
        {
            get { return DesignTime || Page == null ? string.Empty : Page.Request.Url.Scheme + "://" + Page.Request.Url.Authority; }
        }

        /// <summary>The connection's ContentAPI (Connection.contentapi).</summary>
        protected ContentAPI contentapi
        {
            get { return Connection.contentapi; }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Description("The Xslt to use to render the control (optional)")]
        public virtual string DisplayXslt
        {
            get { return _displayXsltValue; }
            set
            {
                if (_displayXsltValue != value)
                {
                    _displayXsltValue = value;
                    DisplayXsltDirty = true;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>Builds the control's data in XmlDoc; a control that renders through XSLT overrides it.</summary>
        protected virtual void CreateXml()
        {
            HasCalledCreateXml = true;
        }

        /// <summary>The markup template a control renders its items with, where it has one (none here).</summary>
        protected virtual string LoadTemplate()
        {
            return string.Empty;
        }

        /// <summary>True when an XSLT (XsltDoc, or a DisplayXslt that is not "None") renders the control.</summary>
        protected bool RenderXslt()
        {
            string xslt = (DisplayXslt ?? string.Empty).Trim();
            return _XsltDoc.DocumentElement != null || (xslt.Length > 0 && !xslt.StartsWith("None", StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The control's output: XmlDoc transformed by its XSLT (XsltDoc, or the file DisplayXslt names); empty without one.</summary>
        protected virtual string GetDisplayString()
        {
            XmlDocument xslt = XsltDoc;
            return xslt.DocumentElement == null ? string.Empty : Connection.TransformXslt(XmlDoc.OuterXml, xslt.OuterXml);
        }

        /// <summary>What a control shows when it has no XSLT: its data as XML at design time, nothing at run time.</summary>
        protected virtual string GetDefaultDisplayString()
        {
            return DesignTime ? System.Web.HttpUtility.HtmlEncode(XmlDoc.OuterXml) : string.Empty;
        }

        /// <summary>
        /// A content item by id in a language, from the cache when the control's cache interval
        /// allows, else from the CMS (put in the cache for that interval).
        /// </summary>
        protected ContentBase GetContentToShow(long id, int languageId, double cacheInterval)
        {
            string key = "EkXsltBase_content_" + id + "_" + languageId + "_" + Connection.UserID();
            ContentBase content = cacheInterval > 0 && Cache.Cacheable() ? Cache.GetCache(key) as ContentBase : null;
            if (content == null)
            {
                int language = Connection.contentapi.ContentLanguage;
                Connection.contentapi.ContentLanguage = languageId;
                try
                {
                    content = Connection.contentapi.EkContentRef.LoadContent(id, Preview);
                }
                finally
                {
                    Connection.contentapi.ContentLanguage = language;
                }
                if (content != null && cacheInterval > 0 && Cache.Cacheable())
                {
                    Cache.PutCache(key, content, cacheInterval);
                }
            }
            return content;
        }

        /// <summary>The icon of a content item's type as an image tag, when the control includes icons (_IncludeIcons).</summary>
        protected string GetContentImage(ContentBase content)
        {
            return GetContentImage(GetContentImageUrl(content));
        }

        protected string GetContentImage(string imageUrl)
        {
            return _IncludeIcons && !string.IsNullOrEmpty(imageUrl) ? "<img alt=\"Icon\" class=\"" + ImageIconCss + "\" src=\"" + imageUrl + "\" /> " : string.Empty;
        }

        /// <summary>Wraps an item's markup in the CMS toolbar (edit menu) for a logged-in author, through ContentAPI.</summary>
        protected string WrapAjaxToolBar(string html, ContentBase content, string clientParam)
        {
            return Connection.contentapi.WrapAjaxToolBar(html, content, clientParam);
        }

        /// <summary>The path of the bubble (pop-up) images, for the controls' bubble script.</summary>
        protected void RegisterBubbleImgPath()
        {
            Jallavik.Cms.API.JS.RegisterJSBlock(this, "var ekBubbleImgPath = '" + Jallavik.Cms.API.JS.Escape(Connection.GetApplicationPath() + "images/ui/bubble/") + "';", "JallavikBubbleImgPath");
        }

        protected void RegisterBubbleStyleTag()
        {
            RegisterStylesheet(Connection.GetApplicationPath() + "csslib/bubble.css", "JallavikBubbleCss");
        }

        protected void RegisterUserDataStyleTag()
        {
            RegisterStylesheet(Connection.GetApplicationPath() + "csslib/userdata.css", "JallavikUserDataCss");
        }

        /// <summary>The work area's menu script, which the menus' markup calls.</summary>
        protected void RegisterMenuJs()
        {
            Jallavik.Cms.API.JS.RegisterJSInclude(this, Connection.GetApplicationPath() + "java/cmsmenuapi.js", "JallavikMenuJs");
        }

        protected string GetBoolString(bool value)
        {
            return value ? "true" : "false";
        }

        /// <summary>
        /// Appends page links (1..totalPages, the current one not a link) to text; each link calls
        /// the control's client callback function with the page asked for (__ecmcurrentpage).
        /// </summary>
        protected string AddPageLink(string text, long totalPages, long currentPage, string clientId, string callbackFunction, string extraArguments)
        {
            if (totalPages <= 1)
            {
                return text;
            }
            StringBuilder links = new StringBuilder(text);
            links.Append("<table><tr><td></td></tr><tr><td>");
            for (long page = 1; page <= totalPages; page++)
            {
                if (page == currentPage)
                {
                    links.Append("<span class=\"ekCurrentPage\">").Append(page).Append("</span> ");
                }
                else
                {
                    links.Append("<a href=\"#\" onclick=\"").Append(callbackFunction).Append("(IAjax.getArguements(),'__ecmcurrentpage=").Append(page)
                        .Append("&control=").Append(clientId).Append(extraArguments).Append("');return false;\">").Append(page).Append("</a> ");
                }
            }
            links.Append("</td></tr></table>");
            return links.ToString();
        }

        /// <summary>Keeps an error for the control's output and the event log.</summary>
        protected void LogError(Exception ex)
        {
            _Error = ex.Message;
            LogException(ex, EventLogEntryType.Error);
        }
    }
}
