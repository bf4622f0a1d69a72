namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Text;
    using System.Runtime.CompilerServices;
    using System.Web;
    using Jallavik.Cms;
    using static Jallavik.Cms.API.Css;
    using static Jallavik.Cms.API.JS;
    using Jallavik.Cms.Controls.Commerce.CartControl;
    using Jallavik.Cms.Framework.Content;
    using Jallavik.Cms.Framework.UI;
    using Jallavik.Cms.Localization;
    using Jallavik.Cms.PageBuilder;
    using Jallavik.Cms.User;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Site;
    
    /// <summary>
    /// The Cart server control provides a way to add a shopping cart to your site. It includes several xsl templates that you can adjust or replace. 
    /// You can adjust the items that appear in the cart (using the Cart template). You can adjust what templates are used for the checkout and 
    /// continue shopping actions. 
    /// </summary>
    #region ToolBox
    [
    System.Web.UI.ToolboxData("<{0}:Cart runat=server></{0}:Cart>")
    ]
    #endregion ToolBox
    public class Cart
        : ECommerceControl, System.Web.UI.ICallbackEventHandler, ICartControl, IPublishEvent
    {
        /// <summary>
        /// The constants below are the control's state defaults. The two markers are HTML comments,
        /// so they never show in the page.
        /// </summary>
        private const string JALLAVIK_RENDER_BLOCK_STARTS = @"<!-- JALLAVIK_RENDER_BLOCK_STARTS -->";
        private const string JALLAVIK_RENDER_BLOCK_ENDS = @"<!-- JALLAVIK_RENDER_BLOCK_ENDS -->";
        private string _callbackresult = string.Empty;
        string _displayXslt = string.Empty;
        string _stylesheet = string.Empty;
        AjaxCallbackEventHandler _ajaxcallbackEventHandler = null;
        /// <summary>
        /// This is the bare file name; the LoadingImage setter adds AppImgPath only when this exact
        /// name is assigned again.
        /// </summary>
        string _ajaxImage = "ajax-loader_circle_lg.gif";
        ICartModel _icartModel = null;
        private string _templateCheckout = "";
        private string _templateShopping = "";
        private string _templateProduct = "";
        private SettingsData _settings = null;
        /// <summary>
        /// Callbacks change this mode through BuildOutput(OutputMode), and ICartControl.Mode
        /// reports it.
        /// </summary>
        private OutputMode _mode = OutputMode.buildUI;
        private bool _enableCoupons = true;
        private bool _enableImages = true;
        private string _dynamicProductParameter = "id";
        private string _userControlUrl = "";

        /// <summary>
        /// Custom cart control
        /// </summary>
        public Cart()
        {
            // A failure here is logged, not thrown, so the page still loads; Text is cleared and
            // the message is kept in _Error.
            try
            {
                // Get the xslt:
                this._displayXslt = CommerceXslPath() + "Cart.xsl";
                this.ControlName = "Cart";
                _stylesheet = GetFilenameFromPath(GetEnumDescription(global::Jallavik.Cms.API.Css.ManagedStyleSheet.JallavikCommerceCartCss));
                // The model receives this control and is shared by whichever presenter OnInit
                // creates.
                _icartModel = new CartModel(this);
            }
            catch (Exception ex)
            {
                PublishEvent("lbl an internal error occurred", true, ex, EventLogEntryType.Error);
                Text = string.Empty;
                _Error = ex.Message;
            }
        }

        /// <summary>
        /// Gets or sets an AjaxCallbackEventHandler that gets data from the server using AJAX technology.
        /// </summary>
        public delegate void AjaxCallbackEventHandler(string eventArgs);

        /// <summary>
        /// Site variables.
        /// </summary>
        [Category("Jallavik")]
        [Description("The application settings.")]
        [System.ComponentModel.Browsable(false)]
        public SettingsData Settings
        {
            get
            {
                // Site variables are loaded once, on first read, and cached; assigning null makes
                // the next read load them again.
                if (_settings == null)
                {
                    SiteAPI siteApi = new SiteAPI();
                    _settings = siteApi.GetSiteVariables(-1);

                }
                return _settings;
            }
            set { _settings = value; }
        }

        /// <summary>
        /// Specify the path to a style sheet for use with this sever control. The location can be relative or absolute. Leave blank to use the default style sheet.
        /// </summary>
        [Category("Jallavik")]
        [Description("Specify the path to a style sheet for use with this sever control. The location can be relative or absolute. Leave blank to use the default style sheet.")]
        [TypeConverter(typeof(CartCssTypeConverter))]
        [System.ComponentModel.DefaultValue("Workarea/csslib/Commerce/Cart.css")]
        public string Stylesheet
        {
            get { return _stylesheet; }
            set { _stylesheet = value; }
        }

        /// <summary>
        /// Specify an external XSLT file to render the control. By default, the control 
        /// uses "Cart.xsl."
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("Specify an external XSLT file to render the control. By default, the control uses \"Cart.xsl.\"")]
        [TypeConverter(typeof(XsltCartTypeConverter))]
        [System.ComponentModel.DefaultValue("Cart.xsl")]
        public override string DisplayXslt
        {
            get { return _displayXslt; }
            set
            {
                // Assigning the same value does nothing, so the control is not marked dirty and
                // the design-time view is not refilled.
                if (this._displayXslt != value)
                {
                    this._displayXslt = value;
                    // Only the built-in name "cart.xsl", in any case and with any spacing, gets
                    // the commerce path added; custom paths are kept as given.
                    if ("cart.xsl" == this._displayXslt.ToLower().Trim())
                    {
                        this._displayXslt = CommerceXslPath() + this._displayXslt;
                    }
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Image to show while Ajax is fetching data (defaults to "ajax-loader_circle_lg.gif").
        /// </summary>
        [Category("Jallavik")]
        [Description(" Image to show while Ajax is fetching data (defaults to \"ajax-loader_circle_lg.gif\").")]
        [TypeConverterAttribute(typeof(String))]
        [System.ComponentModel.DefaultValue("ajax-loader_circle_lg.gif")]
        public string LoadingImage
        {
            get { return _ajaxImage; }
            // Only the exact default name gets AppImgPath added; any other value is used as given.
            // Null is accepted as is.
            set { _ajaxImage = value; if ("ajax-loader_circle_lg.gif" == _ajaxImage) { _ajaxImage = AppImgPath() + _ajaxImage; } this.SetDirty(); }
        }

        /// <summary>
        /// The template location that contains the Checkout server control. This is 
        /// the page a site visitor is sent to when the he clicks the Checkout button. 
        /// If the template file is located in the same folder as the Web form containing 
        /// this server control, just enter its name. Otherwise, the path to the file can 
        /// be relative or absolute.
        /// </summary>
        [Category("Jallavik")]
        [Description("The template location that contains the Checkout server control. This is the page a site visitor is sent to when the he clicks the Checkout button. If the template file is located in the same folder as the Web form containing this server control, just enter its name. Otherwise, the path to the file can be relative or absolute.")]
        [TypeConverter(typeof(string))]
        [System.ComponentModel.DefaultValue("")]
        public string TemplateCheckout
        {
            get
            {
                return _templateCheckout;
            }
            // Null becomes empty, so OnInit's check against "" still works.
            set { _templateCheckout = value == null ? string.Empty : value; SetDirty(); }
        }

        /// <summary>
        /// The URL to navigate to, when the user 
        /// clicks the 'Continue Shopping' button.
        /// </summary>
        [Category("Jallavik")]
        [Description("The URL to navigate to, when the user clicks the 'Continue Shopping' button.")]
        [TypeConverter(typeof(string))]
        [System.ComponentModel.DefaultValue("")]
        public string TemplateShopping
        {
            get
            {
                return _templateShopping;
            }
            set { _templateShopping = value == null ? string.Empty : value; SetDirty(); }
        }

        /// <summary>
        /// The QueryString parameter name which is used to pass the product ID 
        /// to the product details page. For example, if your QueryString parameter 
        /// for products is PID, enter that in this property. Then, when site visitors 
        /// clicks a product’s title, this parameter is passed with the product’s ID to 
        /// the product details page.
        /// </summary>
        [Category("Jallavik")]
        [Description("The QueryString parameter name which is used to pass the product ID to the product details page. For example, if your QueryString parameter for products is PID, enter that in this property. Then, when site visitors clicks a product’s title, this parameter is passed with the product’s ID to the product details page.")]
        [TypeConverter(typeof(string))]
        [System.ComponentModel.DefaultValue("id")]
        public string DynamicProductParameter
        {
            get { return _dynamicProductParameter; }
            // Null becomes empty. Unlike the template setters, this one does not call SetDirty.
            set { _dynamicProductParameter = value == null ? string.Empty : value; }
        }

        /// <summary>
        /// The template location that contains the Product server control. This is the 
        /// page a site visitor is sent to when he clicks the name of a product in his cart. 
        /// This page provides details about the product. 
        /// </summary>
        [Category("Jallavik")]
        [Description("The template location that contains the Product server control. This is the page a site visitor is sent to when he clicks the name of a product in his cart. This page provides details about the product.")]
        [TypeConverter(typeof(string))]
        [System.ComponentModel.DefaultValue("")]
        public string TemplateProduct
        {
            get { return _templateProduct; }
            set { _templateProduct = value == null ? string.Empty : value; }
        }

        /// <summary>
        /// Set to True to allow a site visitor to enter coupon codes for discounts.
        /// </summary>
        [Category("Jallavik")]
        [Description("Set to True to allow a site visitor to enter coupon codes for discounts.")]        
        [TypeConverter(typeof(bool))]
        [System.ComponentModel.DefaultValue("true")]
        public bool EnableCoupons
        {
            get { return _enableCoupons; }
            set { _enableCoupons = value; }
        }

        /// <summary>
        /// Set to true to allow a site visitor to see images for the cart items.
        /// </summary>
        [Category("Jallavik")]
        [Description("Set to true to allow a site visitor to see images for the cart items.")]
        
        [TypeConverter(typeof(bool))]
        [System.ComponentModel.DefaultValue("true")]
        public bool EnableImages
        {
            get { return _enableImages; }
            set { _enableImages = value; }
        }

        /// <summary>
        /// The URL of the User Control that manages the display of the 
        /// Cart. This path can be relative or absolute. A sample user control
        /// is located in <siteroot>\Workarea\ControlTemplates\Commerce\Cart\CartUserControl.ascx.
        /// </summary>
        [Category("Jallavik")]
        [Description("The URL of the User Control that manages the display of the Cart. This path can be relative or absolute. A sample user control is located in <siteroot>\\Workarea\\ControlTemplates\\Commerce\\Cart\\CartUserControl.ascx.")]
        
        [TypeConverter(typeof(string))]
        [System.ComponentModel.DefaultValue("")]
        [System.ComponentModel.Browsable(false)]
        public string UserControlUrl
        {
            get { return _userControlUrl; }
            set { _userControlUrl = value; }
        }

        /// <summary>
        /// At design time nothing here runs. At run time, errors are logged and base.OnInit still
        /// runs.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            try
            {
                if (RunTime)
                {
                    // Paypal payment is made 
                    if ((_templateCheckout != "") && RunTime &&
                        ((System.Web.HttpContext.Current.Request.QueryString["TOKEN"] != null) &&
                        (System.Web.HttpContext.Current.Request.QueryString["TOKEN"] != ""))
                        && ((System.Web.HttpContext.Current.Request.QueryString["PayerID"] != null) &&
                        (System.Web.HttpContext.Current.Request.QueryString["PayerID"] != "")))
                    {
                        // Both wizard keys are cleared so that checkout starts over, and the token
                        // and payer id are saved under keys that include the visitor id, which
                        // keeps each visitor's values apart.
                        System.Web.HttpContext.Current.Session[_CACHE__WIZARD_PAGE_IDENTIFIER] = null;
                        System.Web.HttpContext.Current.Session[_CACHE__LAST_COMPLETED_WIZARD_PAGE] = null;
                        System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_TOKEN + CommonApi.GetVisitorID(this.Page)] = System.Web.HttpContext.Current.Request.QueryString["TOKEN"];
                        System.Web.HttpContext.Current.Session[_CACHE__PAYPAL_PAYERID + CommonApi.GetVisitorID(this.Page)] = System.Web.HttpContext.Current.Request.QueryString["PayerID"];
                        // The false argument stops the request from being ended, so the rest of
                        // the page lifecycle still runs.
                        System.Web.HttpContext.Current.Response.Redirect(this._templateCheckout, false);
                    }
                    else
                    {
                        // The CSS and the init script are registered before either early exit
                        // below, so custom markup still gets them.
                        AddCssLink(this.Stylesheet, global::Jallavik.Cms.API.Css.ManagedStyleSheet.JallavikCommerceCartCss);
                        this.RegisterInitializationJavascript(ManagedScript.JallavikCommerceCartJS, GetInitializationJavascript());
                        // Custom mark up rendering
                        if (this.MarkupLanguage.Length > 0)
                        {
                            return;
                        }
                        if (false == string.IsNullOrEmpty(this.UserControlUrl))
                        {
                            // The presenter is built for its effect and the reference is not kept;
                            // it can hook the Ajax callback through
                            // ICartControl.HookAjaxCallbackEvent.
                            UserControlManager userControlMgr = new UserControlManager(this.UserControlUrl, this.Page.IsCallback,
                            this.ClientID, this.UniqueID, this.Controls, this.TemplateControl, this);
                            CartPresenter presenter = new CartPresenter(this, userControlMgr, _icartModel);
                        }
                        else
                        {
                            // With no user control URL, the XML/XSLT presenter is used.
                            CartPresenterXml presenterXml = new CartPresenterXml(this, _icartModel);
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                PublishEvent("lbl an internal error occurred", true, ex, EventLogEntryType.Error);
            }
            base.OnInit(e);
        }
        /// <summary>
        /// Render the Cart with the selected mode.
        /// </summary>
        protected void BuildOutput(OutputMode mode)
        {
            // The mode is set and the XML marked dirty before the build, so CreateXml regenerates
            // the cart XML for this mode.
            _mode = mode;
            this.Text = string.Empty;
            this.XmlIsDirty = true;
            this.BuildOutput();
        }

        /// <summary>
        /// Build Cart using xslt rendering or xml rendering based on the presence of usercontrol url.
        /// Control will use usercontrol in case the user control url is present.
        /// </summary>
        protected override void BuildOutput()
        {
            // When a user control is set, the user control renders the cart and no XSLT output is
            // built.
            if (string.IsNullOrEmpty(this.UserControlUrl))
            {
                base.BuildOutput();
            }
        }

        protected override void CreateXml()
        {
            // The XML is rebuilt only when dirty, so repeat calls within one request do no extra
            // work.
            if (this.XmlIsDirty)
            {
                CartControlXml _cartXml = new CartControlXml(this, _icartModel);
                this.LoadXmlDoc(_cartXml.GetXml());
            }
        }
        /// <summary>
        /// Gets the various javascript initialization.
        /// </summary>
        /// <returns></returns>
        protected string GetInitializationJavascript()
        {
            string getJavascriptInitializationString = string.Empty;
            try
            {
                // At design time and during callbacks the result is empty, so the script is not
                // added again.
                if (RunTime && !this.Page.IsCallback)
                {
                    StringBuilder _objStringBuilder = new StringBuilder();

                    _objStringBuilder.Append(@"<script type=""text/javascript"" language=""javascript"">" + Environment.NewLine);
                    _objStringBuilder.Append("<!-- " + Environment.NewLine);

                    // Add code to generate javascript function call for triggering callback method    
                    this.Page.ClientScript.GetCallbackEventReference(
                            this,
                            "args",
                            "CartClass.GetObject('" + this.ClientID + "').AjaxCallback_DisplayResult",
                            "context",
                            "CartClass.GetObject('" + this.ClientID + "').AjaxCallback_DisplayError",
                            false
                        );
                    _objStringBuilder.Append("// Initialize Community Search Object:" + Environment.NewLine);
                    _objStringBuilder.Append("function Initialize_CartClass_" + this.ClientID + "(){" + Environment.NewLine);
                    // If CartClass is not loaded yet, the function tries again every 50 ms until
                    // it is.
                    _objStringBuilder.Append("  if ('undefined' != typeof CartClass){" + Environment.NewLine);
                    _objStringBuilder.Append("    CartClass.addLoadEvent(function() {" + Environment.NewLine);
                    _objStringBuilder.Append("      var cartObj = CartClass.GetObject('" + this.ClientID + "');" + Environment.NewLine);
                    _objStringBuilder.Append("      cartObj.SetAjaxCallbackId('" + this.UniqueID + "');" + Environment.NewLine);
                    _objStringBuilder.Append("      cartObj.SetAjaxImage('" + LoadingImage + "');" + Environment.NewLine);
                    _objStringBuilder.Append("      cartObj.SetImagePath('" + AppImgPath() + "');" + Environment.NewLine);
                    // The cart name is put inside a JavaScript string; it is empty when the model
                    // has no cart (Id 0 or less).
                    _objStringBuilder.Append("      cartObj.SetCurrentCartName('" + HttpUtility.JavaScriptStringEncode((_icartModel.Id > 0) ? _icartModel.Name : "") + "');" + Environment.NewLine);
                    _objStringBuilder.Append("    });" + Environment.NewLine);
                    _objStringBuilder.Append("  }" + Environment.NewLine);
                    _objStringBuilder.Append("  else{" + Environment.NewLine);
                    _objStringBuilder.Append("    setTimeout('Initialize_CartClass_" + this.ClientID + "()', 50);" + Environment.NewLine);
                    _objStringBuilder.Append("  }" + Environment.NewLine);
                    _objStringBuilder.Append("}" + Environment.NewLine);
                    _objStringBuilder.Append(Environment.NewLine);
                    _objStringBuilder.Append("         Initialize_CartClass_" + this.ClientID + "();" + Environment.NewLine);
                    _objStringBuilder.Append("//-->" + Environment.NewLine);
                    _objStringBuilder.Append("</script>" + Environment.NewLine);

                    getJavascriptInitializationString = _objStringBuilder.ToString();
                    _objStringBuilder = null;
                }

            }
            catch (Exception ex)
            {
                PublishEvent("lbl an internal error occurred", true, ex, EventLogEntryType.Error);
            }
            finally
            {
            }
            return getJavascriptInitializationString;
        }

        protected string GetTemplateUrl(string template)
        {
            string url = template;
            // Any template beginning with "http", which includes "https", is used as given.
            if (template.IndexOf("http") == 0)
            {
                url = template;
            }
            else
            {
                string domain = "http" + (HttpContext.Current.Request.ServerVariables["HTTPS"].ToString().ToLower() == "on" ? "s" : "") + "://" + HttpContext.Current.Request.ServerVariables["HTTP_HOST"] + (HttpContext.Current.Request.ServerVariables["SERVER_PORT"] != "80" ? ":" + HttpContext.Current.Request.ServerVariables["SERVER_PORT"] : "");
                if (template.IndexOf("/") == 0)
                {
                    url = domain + template;
                }
                else
                {
                    string[] urlParts = HttpContext.Current.Request.ServerVariables["URL"].Split('/');
                    // The last URL segment, the current page, is replaced by the template to give
                    // a path relative to the current folder.
                    urlParts[urlParts.Length - 1] = template;
                    url = domain + String.Join("/", urlParts);
                }
            }
            return url;
        }

        /// <summary>
        /// This is the folder of the current request, with a trailing slash; "/a/b.aspx" gives
        /// "/a/". For a file at the root, such as "/b.aspx", the result is empty because the last
        /// slash is at index 0.
        /// </summary>
        protected string BasePath
        {
            get
            {
                string basePath = string.Empty;
                string pathFilePath = HttpContext.Current.Request.FilePath;
                int lastBackslash = pathFilePath.LastIndexOf("/");
                if (lastBackslash > 0)
                {
                    basePath = pathFilePath.Substring(0, lastBackslash + 1);
                }
                return basePath;
            }
        }

        /// <summary>
        /// Gets the result of the Callback
        /// </summary>
        /// <returns></returns>
        public string GetCallbackResult()
        {
            // The packet start marker always comes first, even when the result is empty.
            return RES_JALLAVIK_CALLBACK_PACKET_START + _callbackresult;
        }
        /// <summary>
        /// Raises the Callback Event.
        /// </summary>
        /// <param name="eventArgs"></param>
        public void RaiseCallbackEvent(String eventArgs)
        {
            try
            {
                // Arguments pass through the Ajax filter before the handler sees them. With no
                // handler hooked, the callback does nothing and returns only the marker.
                eventArgs = this.FireFilterAjax(eventArgs);

                if (this._ajaxcallbackEventHandler != null)
                {
                    this._ajaxcallbackEventHandler.Invoke(eventArgs);
                }
            }
            catch (Exception ex)
            {
                PublishEvent("lbl an internal error occurred", true, ex, EventLogEntryType.Error);
            }

        }

        #region ICartControl

        /// <summary>
        /// The explicit ICartControl members below pass calls through to this control's own
        /// members.
        /// </summary>
        string ICartControl.ClientID
        {
            get
            {
                return this.ClientID;
            }
        }
        string ICartControl.Text
        {
            get { return Text; }
            set { Text = value; }
        }

        bool ICartControl.EnableCoupons
        {
            get
            {
                return this.EnableCoupons;
            }
        }
        string ICartControl.Callbackresult
        {
            get { return _callbackresult; }
            set { _callbackresult = value; }
        }
        string ICartControl.CustomXml
        {
            get { return this.LoadCustomXml(); }
        }

        void ICartControl.BuildOutput(Jallavik.Cms.Controls.Commerce.CartControl.OutputMode mode)
        {
            this.BuildOutput(mode);
        }

        Jallavik.Cms.Controls.Commerce.CartControl.IPublishEvent ICartControl.GetIPublishEvent
        {
            get { return this; }
        }

        void ICartControl.HookAjaxCallbackEvent(AjaxCallbackEventHandler handler)
        {
            _ajaxcallbackEventHandler = handler;
        }

        string ICartControl.Mode
        {
            get { return _mode.ToString(); }
        }

        string ICartControl.IsLoggedIn
        {
            get { return GetBoolString(IsLoggedIn()); }
        }

        string ICartControl.AppImgPath
        {
            get
            {
                return this.AppImgPath();
            }
        }

        string ICartControl.AppPath
        {
            get
            {
                return this.AppPath();
            }
        }

        string ICartControl.BasePath
        {
            get
            {
                return this.BasePath;
            }
        }

        long ICartControl.LanguageID
        {
            get
            {
                return LanguageID;
            }
        }

        string ICartControl.Browser
        {
            get
            {
                // The browser name is lower-cased so comparisons elsewhere do not depend on case.
                return this.Page.Request.Browser.Browser.ToLower();
            }
        }
        string ICartControl.BrowserMajorVersion
        {
            get
            {
                return this.Page.Request.Browser.MajorVersion.ToString();
            }
        }
        string ICartControl.BrowserMinorVersion
        {
            get
            {
                return this.Page.Request.Browser.MinorVersion.ToString();
            }
        }

        string ICartControl.DynamicProductParameter
        {
            get
            {
                return this.DynamicProductParameter;
            }
        }

        string ICartControl.TemplateProduct
        {
            get
            {
                return this.TemplateProduct;
            }
        }

        string ICartControl.TemplateShopping
        {
            get
            {
                return this.TemplateShopping;
            }
        }

        /// <summary>
        /// This is TemplateShopping turned into an absolute URL by GetTemplateUrl.
        /// </summary>
        string ICartControl.TemplateShoppingFullUrl
        {
            get
            {
                return this.GetTemplateUrl(TemplateShopping);
            }
        }

        string ICartControl.GetMessage(string msg)
        {
            return GetMessage(msg);
        }

        ///<summary>
        /// Site variables.
        /// </summary>
        SettingsData ICartControl.Settings
        {
            get { return this.Settings; }
            set { this.Settings = value; }
        }

        bool ICartControl.CartHasSubscriptionProducts
        {
            get { return this._icartModel.CartHasSubscriptionProducts(); }
        }
       
        #endregion ICartControl

        #region IPublishEvent

        void IPublishEvent.PublishEvent(string entry, bool translateFlag, string eventDetails, EventLogEntryType eventType)
        {
            PublishEvent(entry, translateFlag, eventDetails, eventType);
        }

        void IPublishEvent.PublishEvent(string entry, bool translateFlag, Exception ex, EventLogEntryType eventType)
        {
            PublishEvent(entry, translateFlag, ex, eventType);
        }

        /// <summary>
        /// Gets the publish event flag.
        /// </summary>
        /// <return>true|false</return>
        bool IPublishEvent.PublishEventFlag
        {
            get
            {
                return this.PublishEventFlag;
            }
        }
        /// <summary>
        /// Gets/Sets the error info of custom user control.
        /// </summary>
        string IPublishEvent.LastPublishedError
        {
            get { return this.LastPublishedError; }
            set { this.LastPublishedError = value; }
        }
        /// <summary>
        /// Gets/Sets the warning info of custom user control.
        /// </summary>
        string IPublishEvent.LastPublishedWarning
        {
            get { return this.LastPublishedWarning; }
            set { this.LastPublishedWarning = value; }
        }
        #endregion IPublishEvent
    } // End of Cart
}
