using System;
using System.ComponentModel;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Xml;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls.WebParts;
using Jallavik.Cms;
using Jallavik.Cms.API.Content;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Controls.Support;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Defines an abstract implementation of a control.
    /// </summary>
    public abstract class ECommerceControl : EkXsltWebPart
    {
        /// <summary>
        /// Protected constructor.
        /// </summary>
        protected ECommerceControl()
        {
            // All starts pessimistic: the XML is dirty so the first XmlDoc read builds it, and the
            // lock is unchecked.
            this._lockChecked = false;
            this._locked = false;
            this._imgPath = string.Empty;
            this._xslLoaded = false;
            this._xmlIsDirty = true;
            this.DoInitFill = false;
            this._WrapMe = true;
        }

        public delegate void PreProcessXmlEventHandler(object sender, System.EventArgs e);
        public delegate void PostProcessXmlEventHandler(object sender, System.EventArgs e);
        public delegate void FilterAjaxCallbackEventHandler(object sender, FilterAjaxCallbackEventArgs e);

        /// <summary>
        /// Tells a product list which kind of source its SourceId refers to.
        /// </summary>
        public enum SourceObjectType { Catalog, CatalogList, Collection, Taxonomy, TaxonomyList, IdList }

        private bool _xmlIsDirty;
        private string _markupLanguage = string.Empty;
        private bool _locked;
        private bool _lockChecked;
        private string _imgPath;
        private bool _xslLoaded;
        private string _controlName;
        private bool _WrapMe;

		/// <summary>
        /// The cache identifier when checking out use the current wizard page.
		/// </summary>
        protected const string _CACHE__WIZARD_PAGE_IDENTIFIER = "jallavik_ecommerce_checkout__current_wizard_page";

		// <remarks>
		// We need to track which page they have last successfully completed, because they might be jumping pages
		// through the step bar. We want to still know which page is complete.
		// </remarks>
		/// <summary>
        /// The cache identifier when check out use the last completed wizard page.
		/// </summary>
        protected const string _CACHE__LAST_COMPLETED_WIZARD_PAGE = "jallavik_ecommerce_checkout__last_completed_wizard_page";
		// <summary>
		// The cache identifier for using payment gateway type PayPalGateway.
		// </summary>
        protected const string _CACHE__PAYPAL_PAYERID = "jallavik_ecommerce_checkout__paypal_payerid";
		// <summary>
		// The cache identifier for using payment gateway type PayPalGateway.
		// </summary>
        protected const string _CACHE__PAYPAL_TOKEN = "jallavik_ecommerce_checkout__paypal_token";
		// <summary>
		// The cache identifier for using guest checkout.
		// </summary>
        protected const string _CACHE__GUESTCHECKOUT = "jallavik_ecommerce_checkout__guest_checkout";
		// <summary>
		// The cache identifier for the guest checkout ID.
		// </summary>
        protected const string _CACHE__GUESTCHECKOUT_ID = "jallavik_ecommerce_checkout__guest_checkout_id";

        /// <summary>
        /// The cache identifier for the order ID
        /// </summary>
        protected const string _CACHE__GUESTCHECKOUTORDER_ID = "jallavik_ecommerce_checkout__guest_checkout_order_id";

        /// <summary>
        /// Event Handler for PreProcessXml 
        /// </summary>
        public event PreProcessXmlEventHandler PreProcessXml;

        /// <summary>
        /// Event Handler for PostProcessXml
        /// </summary>
        public event PostProcessXmlEventHandler PostProcessXml;

        /// <summary>
        /// Event Handler for FilterAjaxCallback
        /// </summary>
        public event FilterAjaxCallbackEventHandler FilterAjaxCallback;
		
		// ---------- PROPERTIES ----------
        #region Properties

        /// <summary>
        /// This is the generated xml as a string.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("The string property that holds the text that is displayed."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
        Browsable(false)
        ]
        public override String Text
        {
            get
            {
                // CheckLocked only returns false here, so the get has no side effect beyond the
                // base value.
                CheckLocked();
                return base.Text;
            }

            set
            {
                // A null value is stored as an empty string, and writes are ignored at design time
                // or while locked.
                if (DesignTime || Locked)
                {
                    return;
                }
                base.Text = value ?? string.Empty;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the XmlIsDirty
        /// </summary>
        /// <value>
        /// This property takes a bool value.
        /// True indicates the XML is dirty. Setting this value to false sets the value to clean.
        /// </value>
        public bool XmlIsDirty
        {
            get
            {
                return this._xmlIsDirty;
            }

            set
            {
                this._xmlIsDirty = value;
            }
        }

        /// <summary>
        /// Gets or sets the XML document.
        /// </summary>
        /// <value>
        /// This contains the complete XML document of this collection list.
        /// This property takes a &lt;see cref=&quot;XMLDocument&quot;/>
        /// </value>
        public override XmlDocument XmlDoc
        {
            get
            {
                // The document is created on first read so a dirty rebuild has something to fill.
                if (null == this._Doc)
                    this._Doc = new XmlDocument();

                // At design time the document is always discarded and null is returned, so callers
                // must handle null.
                if (DesignTime)
                {
                    this._Doc = null;
                }
                else if (this.XmlIsDirty)
                {
                    // CreateXml is expected to rebuild _Doc and clear the dirty flag, otherwise
                    // every read rebuilds it.
                    this.CreateXml();
                }

                return this._Doc;
            }

            set
            {
                // Assigning a document marks the control dirty for rendering but the XML clean, so
                // CreateXml will not overwrite the assigned document.
                this.SetDirty();
                this.XmlIsDirty = false;
                this._Doc = value;
            }
        }

        /// <summary>
        /// Specifies the XSL that you will apply to the XML that you want to process.
        /// </summary>
        /// <value>
        /// This contains the complete XML document of this collection list.
        /// This property takes a &lt;see cref=&quot;XMLDocument&quot;/>
        /// </value>
        public override XmlDocument XsltDoc
        {
            get
            {
                // Returns null at design time. At run time the stylesheet is loaded only when a
                // DisplayXslt path is set and the current document is empty; this assumes _XsltDoc
                // is not null.
                if (DesignTime)
                {
                    this._XsltDoc = null;
                }
                else if ((DisplayXslt.Length > 0) && (this._XsltDoc.InnerXml.Trim().Length == 0))
                {
                    this.LoadXsl();
                }

                return this._XsltDoc;
            }

            set
            {
                // A new stylesheet forces both the output and the stylesheet state to be rebuilt.
                this.SetDirty();
                this.DisplayXsltDirty = true;
                this._XsltDoc = value;
            }
        }

        /// <summary>
        /// This property gets or sets the value of cached data.
        /// The default is 0 seconds.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(0),
        Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
        Personalizable(),
        WebBrowsable()
        ]
        public virtual double CacheInterval
        {
            get
            { 
                return base._CacheInterval;
            }
            set
            {
                // Only the field changes; the control is not marked dirty, so cached output keeps
                // its old interval until something else dirties it.
                if (this._CacheInterval != value)
                {
                    this._CacheInterval = value;
                }
            }
        }

        /// <summary>
        /// This property provides a mechanism to inject custom XML into the generated XML before being processed by the XSLT. This allows you to add custom fields and do other types of manipulation that is not necessarily provided for otherwise.
        /// </summary>
        [
        Browsable(true),
        Category("Jallavik"),
        TypeConverter(typeof(System.String)),
        Description("This property provides a mechanism to inject custom XML into the generated XML before being processed by the XSLT."),
        DefaultValue(""),
        ]
        public new string CustomXml
        {
            get
            {
                return base.CustomXml;
            }
            set
            {
                base.CustomXml = value;
            }
        }

        /// <summary>
        /// The custom XML that the controls append to their generated XML (empty when none is set).
        /// </summary>
        protected string LoadCustomXml()
        {
            return CustomXml ?? string.Empty;
        }

        /// <summary>
        /// Keeps the error for the control's output and logs it with where it happened.
        /// </summary>
        protected void LogError(Exception ex, string message)
        {
            LogError(new Exception(message + ": " + ex.Message, ex));
        }

        // Backing fields of the DisplayXslt and CacheInterval properties the commerce controls override
        // (OrderList, Product, ProductSearch).
        protected string DisplayXsltBaseValue = string.Empty;
        protected double CacheIntervalBaseValue;
        protected double _Cache_Length;
        protected string m_displayXSLT = string.Empty;
        /// <summary>
        /// This property specifies the markup file to use when displaying this server control.
        /// </summary>
        [
        Browsable(false),
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("Enter the name of a markup file that manages the display of this server control.")
        ]
        public string MarkupLanguage
        {
            get
            { 
                return this._markupLanguage;
            }
            set
            {
                // Changing the markup file dirties the control and refreshes the design-time
                // preview.
                this.SetDirty(); 
                this._markupLanguage = value;
                DesignTimeFill();
            }
        }

        /// <summary>
        /// This is the generated xml as a string.
        /// </summary>
        /// <returns>XML string if successful</returns>
        protected string GetDocXmlString()
        {
            string resStr = string.Empty;
            try
            {
                // Reading XmlDoc may run CreateXml; any failure there yields an empty string
                // instead of an exception.
                if (XmlDoc.InnerXml != null)
                {
                    resStr = XmlDoc.InnerXml;
                }
            }
            catch
            {
                resStr = string.Empty;
            }
			
            return resStr;
        }

        /// <summary>
        /// This is the XSLT as a string.
        /// </summary>
        /// <returns>XSLT string if successful</returns>
        protected string GetDocXslString()
        {
            string resStr = string.Empty;
            try
            {
                // XsltDoc can trigger LoadXsl; a null document or any failure yields an empty
                // string.
                if (XsltDoc != null)
                {
                    return XsltDoc.InnerXml;
                }
            }
            catch
            {
                resStr = string.Empty;
            }
            return resStr;
        }

        /// <summary>
        /// Returns the current lock state
        /// </summary>
        protected bool Locked
        {
            get
            {
                return CheckLocked();
            }
        }

        /// <summary>
        /// Returns if Xsl Is Loaded.
        /// </summary>
        protected bool XslIsLoaded
        {
            get
            {
                return this._xslLoaded;
            }

            set
            {
                this._xslLoaded = value;
            }
        }

        protected string CurrencyCulture
        {
            get
            {
                string currencyCulture = string.Empty;
                // At design time a fixed culture is used so previews can format prices without a
                // connection; at run time a missing connection gives an empty culture.
                if (!DesignTime)
                {
                    if (Connection != null && Connection.api != null)
                    {
                        currencyCulture = Connection.api.RequestInformationRef.CommerceSettings.CurrencyCultureCode;
                    }
                }
                else
                {
                    currencyCulture = "en-us";
                }
                return currencyCulture;
            }
        }

        protected static bool UsingSSL
        {
            get
            {
                bool result = false;

                // Depends on the server variable HTTPS being exactly "on"; outside a request the
                // result is false.
                if (System.Web.HttpContext.Current != null && System.Web.HttpContext.Current.Request != null)
                {
                    result = System.Web.HttpContext.Current.Request.ServerVariables["HTTPS"] == "on";
                }

                return result;
            }
        }

        protected string ControlName
        {
            get
            {
                return this._controlName;
            }
            set
            {
                this._controlName = value;
            }
        }

        /// <summary>
        /// The style and web-part properties below are hidden from designers and return fixed
        /// values; their setters are not overridden.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Drawing.Color BorderColor { get {return System.Drawing.Color.Black;} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string AccessKey { get { return null;} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Drawing.Color BackColor { get {return System.Drawing.Color.Black;} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.BorderStyle BorderStyle { get {return System.Web.UI.WebControls.BorderStyle.Solid;} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.Unit BorderWidth { get {return System.Web.UI.WebControls.Unit.Empty;} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public String CatalogIconImageUrl { get {return "";} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.FontInfo Font { get {return null;} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Drawing.Color ForeColor { get {return System.Drawing.Color.Black;} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.Unit Height { get {return System.Web.UI.WebControls.Unit.Empty;} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.Unit Width { get {return System.Web.UI.WebControls.Unit.Empty;} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public String Title { get {return "";} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public String TitleIconImageUrl { get {return "";} }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public String TitleUrl { get {return "";} }

        [Browsable(false)]
        public override string WrapTag
        {
            get
            {
                return "div";
            }
        }

        #endregion

        // ---------- Protected Methods ----------

        protected string FormatCurrency(decimal value)
        {
            // Uses the site's commerce culture, for example 12.5 formatted for the site's currency
            // culture.
            return FormatCurrency(value, this.CurrencyCulture);
        }

        /// <summary>
        /// Takes care of formatting currency
        /// </summary>
        /// <param name="value"></param>
        /// <param name="cultureCode"></param>
        /// <returns></returns>
        protected static string FormatCurrency(decimal value, string cultureCode)
        {
            return EkFunctions.FormatCurrency(value, cultureCode);
        }

        protected static string GetCurrencyCharacter(string cultureCode)
        {
            return EkFunctions.GetCurrencyCharacter(cultureCode);
        }

        ///<summary>
        /// Loads the given XML string into XML document, XmlDoc
        ///</summary>
        ///<param name="xmlString"></param>
        protected void LoadXmlDoc(string xmlString)
        {
            try
            {
                // Loading a string replaces the document content and marks it clean, so CreateXml
                // will not rebuild over it. Parse errors are rethrown wrapped with the original as
                // inner exception.
                if (null == this._Doc)
                    this._Doc = new XmlDocument();
                this._Doc.LoadXml(xmlString);
                this.XmlIsDirty = false;
            }
            catch (Exception ex)
            {
                throw new Exception("Error Loading XML ", ex);
            }
        }

        /// <summary>
        /// Builds the XML for the images of the given media gallery.
        /// </summary>
        /// <param name="mediaData">Media Gallery</param>
        /// <param name="image">ProductImageRelativeLocation</param>
        /// <returns>XML string if successful</returns>
        internal protected static string GetMediaXML(Jallavik.Cms.MediaGalleryData mediaData, string image)
        {
            XmlHelper xHelp = new XmlHelper();
            XmlHelperNodeList imageParent;
            imageParent = xHelp.AddNode("mediadata");

            foreach (ImageMediaData imgData in mediaData.Images)
            {
                XmlHelperNodeList imgSub = imageParent.AddNode("image");
                imgSub.AddNode("FileName", imgData.FileName);
                imgSub.AddNode("FilePath", imgData.FilePath);
                imgSub.AddNode("Id", imgData.Id.ToString());
                imgSub.AddNode("MimeType", imgData.MimeType);
                imgSub.AddNode("Sequence", imgData.Sequence.ToString());
                imgSub.AddNode("Title", imgData.Title);
                // The product icon is matched by a case-insensitive comparison of file path with
                // the given image path; image must not be null.
                bool isProductIcon = imgData.FilePath.ToLower() == image.ToLower();
                imgSub.AddNode("IsProductIcon", isProductIcon.ToString().ToLower());
                var tnailSubs = imgSub.AddNode("Thumbnails");
                foreach (ThumbnailData thumb in imgData.Thumbnails)
                {
                    // Each thumbnail appears as its own Thumbnail element and its fields are also
                    // written flat under Thumbnails, so stylesheets may read either shape;
                    // removing one breaks whichever a stylesheet uses.
                    XmlHelperNodeList thumbnail = tnailSubs.AddNode("Thumbnail");
                    thumbnail.AddNode("IsProductIcon", isProductIcon.ToString().ToLower());
                    thumbnail.AddNode("FileName", thumb.FileName);
                    thumbnail.AddNode("FilePath", thumb.FilePath);
                    thumbnail.AddNode("Id", thumb.Id.ToString());
                    thumbnail.AddNode("MimeType", thumb.MimeType);
                    thumbnail.AddNode("Sequence", thumb.Sequence.ToString());
                    thumbnail.AddNode("Title", thumb.Title);
                    thumbnail.AddNode("Height", thumb.Height.ToString());
                    thumbnail.AddNode("Width", thumb.Width.ToString());

                    tnailSubs.AddNode("IsProductIcon", isProductIcon.ToString().ToLower());
                    tnailSubs.AddNode("FileName", thumb.FileName);
                    tnailSubs.AddNode("FilePath", thumb.FilePath);
                    tnailSubs.AddNode("Id", thumb.Id.ToString());
                    tnailSubs.AddNode("MimeType", thumb.MimeType);
                    tnailSubs.AddNode("Sequence", thumb.Sequence.ToString());
                    tnailSubs.AddNode("Title", thumb.Title);
                    tnailSubs.AddNode("Height", thumb.Height.ToString());
                    tnailSubs.AddNode("Width", thumb.Width.ToString());

                }
            }
            return xHelp.ToString();
        }

        ///<summary>
        ///Creates and returns serverVariables Xml content
        ///</summary>
        internal protected string CreateServerVariablesXml()
        {
            string returnValue = string.Empty;
            StringWriter sVariablesStr = new StringWriter();
            XmlTextWriter sVariablesXml = new XmlTextWriter(sVariablesStr);

            try
            {
                sVariablesXml.WriteStartElement("serverVariables");

                // Outside run time an empty serverVariables element is returned.
                if (RunTime)
                {
                    for (int i = 0; i < System.Web.HttpContext.Current.Request.ServerVariables.Count; i++)
                    {
                        // Server variable names are camel-cased to form element names; a name that
                        // is not a valid XML name throws and, after logging, the method returns an
                        // empty string.
                        sVariablesXml.WriteElementString(EkFunctions.ToCamelCase(System.Web.HttpContext.Current.Request.ServerVariables.AllKeys[i], false), System.Web.HttpContext.Current.Request.ServerVariables[i]);
                    }
                }

                sVariablesXml.WriteEndElement();
                returnValue = sVariablesStr.ToString();

            }
            catch (Exception ex)
            {
                this.LogError(ex);
            }
            finally
            {
                // The writers are closed in every path, including when writing fails.
                sVariablesXml.Close();
                sVariablesStr.Close();
                sVariablesXml = null;
                sVariablesStr = null;
            }
            return returnValue;
        }

        protected bool CheckLocked()
        {
            return false;
        }

        protected override void OnInit(System.EventArgs e)
        {
            // The lock is checked before base initialisation runs.
            CheckLocked();
            base.OnInit(e);
        }

        protected string GetMsg(string resourcestring, string dfltstring)
        {
            if (!DesignTime)
            {
                // At run time the default text is ignored and the resource lookup result is
                // returned.
                return Connection.api.EkMsgRef.GetMessage(resourcestring);
            }
            else
            {
                return dfltstring;
            }
        }

        /// <summary>
        /// This function retrieves the user authentication status
        /// </summary>
        /// <returns>Returns boolean value, TRUE if the user is logged in</returns>
        protected Boolean IsLoggedIn()
        {
            try
            {
                // At design time the user is treated as logged in so previews show logged-in
                // content; any failure counts as logged out.
                if (DesignTime)
                    return true;
                
                return Connection.contentapi.IsLoggedIn;
            }
            catch (Exception)
            {
            }

            return false;
        }

        /// <summary>
        /// Site root dir.
        /// </summary>
        /// <returns></returns>
        protected string SitePath()
        {
            string returnValue = string.Empty;
            try
            {
                if (!DesignTime)
                {
                    // The site path is read once per control and cached; an empty result is
                    // fetched again on the next call.
                    if (string.IsNullOrEmpty(this._sitePath))
                    {
                        this._sitePath = Connection.api.SitePath;
                    }
                    returnValue = this._sitePath;
                }
            }
            catch (Exception ex)
            {
                LogError(ex);
            }
            return returnValue;
        }

        /// <summary>
        /// AppPath and ensures a trailing /
        /// </summary>
        /// <returns></returns>
        protected string AppPath()
        {
            string returnValue = string.Empty;
            try
            {
                if (!DesignTime)
                {
                    if (string.IsNullOrEmpty(this._appPath))
                    {
                        this._appPath = Connection.api.AppPath;
                    }
                    // A doubled trailing slash is cut to one, then a missing slash is added, so
                    // "/app//" and "/app" both give "/app/".
                    if (this._appPath.EndsWith(@"//"))
                    {
                        this._appPath = this._appPath.Substring(0, this._appPath.Length - 1);
                    }
                    if (!this._appPath.EndsWith(@"/"))
                    {
                        this._appPath = this._appPath + "/";
                    }
                    returnValue = this._appPath;
                }
            }
            catch (Exception )
            {
            }

            return returnValue;
        }

        /// <summary>
        /// AppPath and ensures a trailing /
        /// </summary>
        /// <returns></returns>
        protected string AppXslPath()
        {
            string returnValue = string.Empty;
            try
            {
                if (!DesignTime)
                {
                    // Built on AppPath so the result always has exactly one slash before "xslt/".
                    returnValue = AppPath() + @"xslt/";
                }
            }
            catch (Exception )
            {
            }

            return returnValue;
        }

        /// <summary>
        /// Commerce xslt Path.
        /// </summary>
        /// <returns></returns>
        protected string CommerceXslPath()
        {
            string returnValue = string.Empty;
            try
            {
                if (!DesignTime)
                {
                    returnValue = AppXslPath() + @"Commerce/";
                }
            }
            catch (Exception ) { }
            return returnValue;
        }

        /// <summary>
        /// Commerce css Path.
        /// </summary>
        /// <returns></returns>
        protected string CommerceCSSPath()
        {
            string returnValue = string.Empty;
            try
            {
                if (!DesignTime)
                {
                    returnValue = AppPath() + @"csslib/Commerce/";
                }
            }
            catch (Exception ) { }
            return returnValue;
        }

        /// <summary>
        /// AppImgPath and ensures a trailing /
        /// </summary>
        /// <returns></returns>
        protected string AppImgPath()
        {
            string returnValue = string.Empty;
            try
            {
                if (!DesignTime)
                {
                    // Cached after first read like the site path; errors give an empty string.
                    if (string.IsNullOrEmpty(this._imgPath))
                    {
                        this._imgPath = Connection.api.AppImgPath;
                    }
                    returnValue = this._imgPath;
                }
            }
            catch (Exception ) { }
            return returnValue;
        }

        /// <summary>
        /// Loads the specified XSL.
        /// </summary>
        protected void LoadXsl()
        {
            XmlDocument xslDoc;

            try
            {
                if (DisplayXslt.Length > 0)
                {
                    string xsltPath = ValidateXsltPath(this.DisplayXslt);
                    xslDoc = new XmlDocument();
                    xslDoc.Load(xsltPath);

                    // A clone of the loaded file is stored; on failure the error is logged and the
                    // stylesheet is marked dirty so a later read retries.
                    this._XsltDoc = (XmlDocument)xslDoc.Clone();
                    this.XslIsLoaded = true;
                }
            }
            catch (Exception ex)
            {
                this.LogError(ex);
                this.DisplayXsltDirty = true;
            }
        }

        /// <summary>
        /// Transforms the XML into output.
        /// </summary>
        protected void ProcessXml()
        {
            string s;

            this.ProcessXml(out s);
        }

        /// <summary>
        /// Transforms XML into out string variable (results).
        /// </summary>
        /// <param name="result">An output string where placing processed (xslt transformed) XML.</param>
        protected void ProcessXml(out string result)
        {
            result = string.Empty;

            if (this.RunTime)
            {
                // PreProcessXml handlers run before the document is read, so they can still change
                // it.
                FirePreProcessXml();

                // Without XML or a stylesheet path the raw XML string is used as the output.
                if ((this.XmlDoc.InnerXml.Length > 0) && (this.DisplayXslt.Length > 0))
                {
                    try
                    {
                        string xsltPath = this.ValidateXsltPath(this.DisplayXslt);
                        result = EkXml.XSLTransform(this.GetDocXmlString(), xsltPath, true, false, null, true, null, this.CacheInterval);
                    }
                    catch (Exception ex)
                    {
                        throw new Exception("Error Attempting XSL Transform with " + this.DisplayXslt + ". ", ex);
                    }
                }
                else
                {
                    result = this.GetDocXmlString();
                }

                // Text is set before PostProcessXml fires and read back afterwards, so handlers
                // can rewrite the final output by setting Text.
                this.Text = result;

                FirePostProcessXml();

                result = Text;
            }
        }

        /// <summary>
        /// Writes the html output.
        /// </summary>
        /// <param name="writer">The writer.</param>
        protected override void RenderContents(HtmlTextWriter writer)
        {

            try
            {
                bool needsClearedText = false;

                // Whether Text was empty is recorded before Fill, because Fill may set design-time
                // text that must then be cleared after rendering.
                if (this.Text.Trim() == string.Empty)
                {//this is so quirkmode doesn't DraW A border around the control when it is just DesignTimeParsed.
                    needsClearedText = true;
                }

                // Fill rebuilds only when dirty, so rendering reuses output built earlier in the
                // request.
                this.Fill();
                if (!this.Hide && this.Text.Trim().Length > 0)
                {
                    writer.Write(this.Wrap(this.Text));
                }
                else
                {
                    // Hidden or empty controls render the design-time placeholder instead.
                    writer.Write(this.DesignTimeParse(this.ControlName));
                }

                if (needsClearedText)
                {
                    ClearText();
                }

                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                // Render errors are logged and kept in _Error rather than breaking the page.
                PublishEvent("", false, ex, EventLogEntryType.Error);
                this._Error = ex.Message;
            }
        }

        /// <summary>
        /// BuildOutput().
        /// </summary>
        protected override void BuildOutput()
        {
            try
            {
                if (RunTime)
                {
                    // The XML is built before the transform reads it.
                    this.CreateXml();
                    this.ProcessXml();
                }
                else
                {
                    base.Text = DesignTimeParse(this.ControlName);
                }
            }
            catch (WsDneException)
            {
            }
            catch (NullReferenceException)
            {
            }
            catch (Exception ex)
            {
                this._Error = ex.ToString();
            }
        }

        /// <summary>
        /// Determines if a rebuild is required, and if so rebuilds and sets the control to clean.
        /// </summary>
        public override void Fill()
        {
            if (Dirty)
            {
                // Output is rebuilt before marking clean, so a failing build still leaves the
                // control clean until it is dirtied again.
                this.BuildOutput();
                this.SetClean();
            }
        }

        /// <summary>
        /// This function is required because by default CMSWebEditControls inherit from
        /// EkXsltWebControl, which presents our users with an option to wrap the control,
        /// which in our case is not desired. So we override the default implementation of this method.
        /// </summary>
        /// <param name="Html"></param>
        /// <returns></returns>
        public override string Wrap(string Html)
        {
            // Returns the markup unchanged, so no wrapper tag is added around the output.
            return Html;
        }

        /// <summary>
        /// This method takes the Text that the control will render and allows
        /// you to manipulate it prior to it being render, if necessary.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            if (this._WrapMe)
            {
                return this.Wrap(Text);
            }
            else
            {
                return this.Text;
            }
        }

        /// <summary>
        /// Registers the CSS resource
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="managedStylesheet"></param>
        protected void AddCssLink(string fileName, Jallavik.Cms.API.Css.ManagedStyleSheet managedStylesheet)
        {
            try
            {
                if (string.IsNullOrEmpty(fileName) || Locked)
                {
                    return;
                }

                // A file whose name matches the managed stylesheet is registered through it;
                // otherwise the path, with path and query separators turned into underscores, is
                // the registration key so each file registers once.
                if (EkWebControl.GetFilenameFromPath(EkWebControl.GetEnumDescription(managedStylesheet)).ToLower() == fileName.ToLower().Trim())
                {
                    this.RegisterStylesheet(managedStylesheet);
                }
                else
                {
                    var linkKey = fileName.Replace("/", "_").Replace("\\", "_").Replace(":", "_").Replace("?", "_");
                    this.RegisterStylesheet(fileName, linkKey);
                }
            }
            catch { }
        }

        protected void RegisterInitializationJavascript(Jallavik.Cms.API.JS.ManagedScript managedScript, string initializationJavascript)
        {
            if (Locked)
            {
                return;
            }

            try
            {
                try
                {
                    Jallavik.Cms.API.JS.RegisterJS(this, managedScript);
                    // The structures script is registered with every managed script; failures are
                    // logged and the inline script is still attempted.
                    Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikStructuresJs);
                }
                catch(Exception ex)
                {
                    this.LogError(ex);
                }

                if (this.Page != null)
                {
                    // init
                    if ((initializationJavascript.Length > 0) && (!this.Page.ClientScript.IsClientScriptBlockRegistered("ECommerce_AjaxJavascript_" + this.ClientID)))
                    {
                        this.Page.ClientScript.RegisterClientScriptBlock(GetType(), "ECommerce_AjaxJavascript_" + this.ClientID, initializationJavascript);
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Encodes excessively encoded message
        /// </summary>
        /// <param name="rawMessage"></param>
        /// <returns>A single html encoded message</returns>
        protected string SingleEncode(string rawMessage)
        {
            if (!String.IsNullOrEmpty(rawMessage))
            {
                // Decoding first then encoding means already-encoded text, such as "&amp;amp;",
                // ends up encoded once.
                return HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(rawMessage));
            }
            return rawMessage;
        }

        /// <summary>
        /// FirePreProcessXml
        /// </summary>
        protected void FirePreProcessXml()
        {
            if (PreProcessXml != null)
            {
                PreProcessXml(this, new EventArgs());
            }
        }

        /// <summary>
        /// FirePostProcessXml
        /// </summary>
        protected void FirePostProcessXml()
        {
            if (PostProcessXml != null)
            {
                PostProcessXml(this, new EventArgs());
            }
        }

        /// <summary>
        /// FireFilterAjaxCallback
        /// </summary>
        /// <param name="eventArgs"></param>
        /// <returns></returns>
        protected string FireFilterAjax(string eventArgs)
        {
            if (FilterAjaxCallback != null)
            {
                FilterAjaxCallbackEventArgs args = new FilterAjaxCallbackEventArgs(eventArgs);
                FilterAjaxCallback(this, args);
                // Handlers may replace the callback arguments; the changed value is returned.
                eventArgs = args.EventArgs;
            }

            return eventArgs;
        }

        /// <summary>
        /// Redirect to SSL
        /// </summary>
        public void RedirectToSSLPage()
        {
            if (DesignTime || UsingSSL)
                return;

            // Requests without a host header are not redirected.
            if (String.IsNullOrEmpty(HttpContext.Current.Request.ServerVariables["HTTP_HOST"]))
                return;

            // Port 443 is treated as secure even when the HTTPS variable is not "on", which stops
            // a redirect to the same address.
            if (HttpContext.Current.Request.ServerVariables["SERVER_PORT"] == "443")
                return;

            string RedirectToSSLUrl = HttpContext.Current.Request.Url.ToString();
            // Only the scheme is swapped; a non-standard port in the URL is kept.
            RedirectToSSLUrl = RedirectToSSLUrl.Replace("http://", "https://");

            // Passing false lets the page finish its lifecycle instead of ending the response.
            Page.Response.Redirect(RedirectToSSLUrl, false);
        }

        /// <summary>
        /// Redirect to non-SSL
        /// </summary>
        public void RedirectToNonSSLPage()
        {
            if (DesignTime || !UsingSSL)
                return;

            if (String.IsNullOrEmpty(HttpContext.Current.Request.ServerVariables["HTTP_HOST"]))
                return;

            string RedirectToNonSSLUrl = HttpContext.Current.Request.Url.ToString();

            RedirectToNonSSLUrl = RedirectToNonSSLUrl.Replace("https://", "http://");

            Page.Response.Redirect(RedirectToNonSSLUrl, false);
        }

        /// <summary>
        /// Converts an int status to simple text equalivant
        /// </summary>
        /// <param name="status">EkEnumeration.OrderStatus</param>
        /// <returns></returns>
        protected string GetOrderStatusFromInt(int status)
        {
            try
            {
                // Unknown numbers give null from Enum.GetName rather than an exception.
                return Enum.GetName(typeof(Jallavik.Cms.Common.EkEnumeration.OrderStatus), status);
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Creates the complete front end address block xml
        /// </summary>
        /// <param name="address"></param>
        /// <returns></returns>
        protected string CreateXmlForAddress(AddressData address)
        {
            string xml = string.Empty;

            if (address != null)
            {
                StringBuilder strBuilder = new StringBuilder();

                // Values are escaped with SecurityElement.Escape so markup characters stay text;
                // the id is numeric and phone2 is always empty. The elements have no wrapper, so
                // callers supply the parent element.
                strBuilder.Append("<id>" + address.Id + "</id>");
                strBuilder.Append("<name>" + System.Security.SecurityElement.Escape(address.Name) + "</name>");
                strBuilder.Append("<company>" + System.Security.SecurityElement.Escape(address.Company) + "</company>");
                strBuilder.Append("<address1>" + System.Security.SecurityElement.Escape(address.AddressLine1) + "</address1>");
                strBuilder.Append("<address2>" + System.Security.SecurityElement.Escape(address.AddressLine2) + "</address2>");
                strBuilder.Append("<city>" + System.Security.SecurityElement.Escape(address.City) + "</city>");
                strBuilder.Append("<postalCode>" + System.Security.SecurityElement.Escape(address.PostalCode) + "</postalCode>");
                strBuilder.Append("<phone1>" + System.Security.SecurityElement.Escape(address.Phone) + "</phone1>");
                strBuilder.Append("<phone2></phone2>");
                strBuilder.Append("<iscommercial>" + GetBoolString(address.IsCommercial) + "</iscommercial>");
                xml = strBuilder.ToString();
            }
            return xml;
        }


    }
}
