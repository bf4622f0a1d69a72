namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Text;
    using System.Web.UI.WebControls.WebParts;
    using System.Xml;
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
        protected string af = string.Empty;
        protected string _displayXslt = string.Empty;
        protected bool DisplayXsltDirty = true;
        protected bool HasCalledCreateXml;
        protected bool callbackwrap = true;
        protected string _appPath;
        protected string _sitePath;
        protected double _CacheInterval;
        protected double _cacheinterval;
        protected double cacheinterval;
        protected double ah;
        protected double m_CacheInterval;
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

        /// <summary>The data the XSLT transforms.</summary>
        [Browsable(false)]
        public XmlDocument XmlDoc
        {
            get { return _Doc; }
            set { _Doc = value; }
        }

        /// <summary>An XSLT given as a document; used before DisplayXslt when it holds one.</summary>
        [Browsable(false)]
        public XmlDocument XsltDoc
        {
            get { return _XsltDoc; }
            set { _XsltDoc = value; SetDirty(); }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Description("The Xslt to use to render the control (optional)")]
        public virtual string DisplayXslt
        {
            get { return af; }
            set
            {
                if (af != value)
                {
                    af = value;
                    DisplayXsltDirty = true;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [Personalizable]
        [DefaultValue(0)]
        [Description("The time, in seconds, that the control's data is cached (0: not cached).")]
        public virtual double CacheInterval
        {
            get { return _CacheInterval; }
            set
            {
                if (_CacheInterval != value)
                {
                    _CacheInterval = value;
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

        /// <summary>True when an XSLT (XsltDoc, or a DisplayXslt that is not "None") renders the control.</summary>
        protected bool RenderXslt()
        {
            string xslt = (DisplayXslt ?? string.Empty).Trim();
            return _XsltDoc.DocumentElement != null || (xslt.Length > 0 && !xslt.StartsWith("None", StringComparison.OrdinalIgnoreCase));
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
