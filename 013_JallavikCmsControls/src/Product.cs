/*
 * Displays one catalog entry (a product with variants, a bundle, a kit or a subscription) as a web
 * server control. It loads the entry, builds an XML document and renders it through an XSLT. Fill
 * drives the pipeline: ReadAll loads the entry, inventory, kit configuration and markup into
 * fields. BuildOutput then calls CreateXml, whose helper methods each append one section to the
 * same XmlTextWriter, and then ProcessXml. The variant and kit helpers also fill _priceDelta,
 * which GeneratePricingTable turns into a nested price array for the client script. Client
 * callbacks arrive in RaiseCallbackEvent, which changes the basket, forces a new Fill and stores
 * the URL-encoded output for GetCallbackResult.
 */
using Jallavik.Cms.API;
using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;

using System;
using System.Collections.Specialized;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml;
using System.IO;
using System.Text.RegularExpressions;
using Jallavik.Cms.Personalization;

using Jallavik.Cms.Common.Cache;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Implements ICallbackEventHandler so the page routes client callbacks to RaiseCallbackEvent
    /// and then GetCallbackResult. ToolboxData gives the tag that is written when the control is
    /// dropped onto a page.
    /// </summary>
    [
    DefaultProperty("DefaultProductID"),
    ToolboxData("<{0}:Product runat=server></{0}:Product>")
    ]
    public class Product : ECommerceControl, System.Web.UI.ICallbackEventHandler
    {
        /// <summary>
        /// Filled from Connection.api.SitePath in ReadAll. CreateImageGalleryXml prefixes relative
        /// thumbnail paths with it, so it stays empty if ReadAll has not run.
        /// </summary>
        private string _sitepath = "";

        /// <summary>
        /// Content language saved by SetContentLanguage before it switches to LanguageID. Zero
        /// means nothing was saved, and ResetContentLanguage then leaves the API language alone.
        /// </summary>
        private int _LangIDBak = 0;
        private long _ObjectId = 0;
        /// <summary>
        /// Query string key that GetProductIDParameter reads the product id from, exposed as
        /// DynamicParameter.
        /// </summary>
        private string _ObjectParameter = "id";
        /// <summary>
        /// Set by RaiseCallbackEvent to the URL-encoded output of the callback Fill.
        /// GetCallbackResult returns it after the packet prefix.
        /// </summary>
        private string _callbackresult = "";
        private string _templateCart = "";
        private bool _showAddToCart = true;
        private MarkupData _markupdata;
        /// <summary>
        /// Request values passed to Markup.ReadMarkup. RaiseCallbackEvent fills it from the parsed
        /// callback arguments before Fill runs, so ReadAll keeps that collection instead of falling
        /// back to Request.Params.
        /// </summary>
        private NameValueCollection _PostBackData;
        /// <summary>
        /// Set only by RaiseCallbackEvent. It makes Fill rebuild even when the control is not
        /// dirty.
        /// </summary>
        private bool _ExecuteFillOnCallBack = false;
        private ImageGalleryType _imageGallery = ImageGalleryType.List;
        /// <summary>
        /// Loaded catalog entry. Null means not yet read; the EkItems getter and CreateXml call
        /// ReadAll when they find it null.
        /// </summary>
        private EntryData _Entry;
        /// <summary>
        /// Set in CreateXml to the entry's sale price, then overwritten by GeneratePricingTable
        /// with its own argument. The basePrice element is written only after those helpers have
        /// run, so it carries whichever value was stored last.
        /// </summary>
        private decimal _basePrice = 0.0M;

        private InventoryData _inventory;
        /// <summary>
        /// Kit configuration loaded in ReadAll when a configuration id is known, otherwise null.
        /// CreateKitOptionsXml uses it to preselect options and to add its PriceModifier to the
        /// subtotal.
        /// </summary>
        private KitConfigData _Config = null;
        /// <summary>
        /// Configuration id, parsed from the "config" query value or kept from an earlier request
        /// during a callback. It is written out as the iConfig element.
        /// </summary>
        private long _iConfig = 0;
        private string _stylesheet = string.Empty;
        /// <summary>
        /// Image file name handed to the client object through SetAjaxImage in the initialization
        /// script.
        /// </summary>
        private string _loadingImage = "ajax-loader_circle_lg.gif";
        /// <summary>
        /// Cache key built once by GetIdentifier and reused for both the cache lookup and the cache
        /// insert.
        /// </summary>
        private string _identifier = string.Empty;

        private CommerceSettings _commerceSettings = null;

        /// <summary>
        /// Zero selects the product type's own DefaultXslt; values 1 to 5 select Xslt1 to Xslt5 in
        /// the switch inside CreateXml.
        /// </summary>
        private int _OverrideXslt = 0;
        /// <summary>
        /// Jagged array of price changes. Kits get one row per option group with one cell per
        /// option; products get a single row of variant sale prices. BuildPricingTable walks it
        /// recursively.
        /// </summary>
        private decimal[][] _priceDelta;
        /// <summary>
        /// Text of the nested JavaScript array, rebuilt from scratch by GeneratePricingTable on
        /// each call.
        /// </summary>
        private string _pricingTable;

        /// <summary>
        /// Sets the default XSLT to product.xsl under the commerce XSLT path. The stylesheet file
        /// name comes from the description of the managed product CSS entry. At design time there
        /// is no request information, so an empty CommerceSettings object is used instead.
        /// </summary>
        public Product()
        {
            ControlName = "Product";
            _displayXsltValue = this.CommerceXslPath() + "product.xsl";
            _stylesheet = EkWebControl.GetFilenameFromPath(EkWebControl.GetEnumDescription(Css.ManagedStyleSheet.JallavikProductCss));
            if (DesignTime == false)
            {
                _commerceSettings = Connection.api.RequestInformationRef.CommerceSettings;
            }
            else
            {
                _commerceSettings = new CommerceSettings();
            }
        }

        /// <summary>
        /// None suppresses the imageGalleryItems section in CreateImageGalleryXml; List emits it.
        /// </summary>
        public enum ImageGalleryType
        {
            None = 0,
            List = 1,
        }

        #region property

        /// <summary>
        /// The getter reads lazily through ReadAll on first access. An entry assigned through the
        /// setter is kept by ReadAll when it skips the cache lookup, because loading only happens
        /// while _Entry is null.
        /// </summary>
        [
        Bindable(true),
        Browsable(false),
        Category("Jallavik"),
        Description("Provides access to EntryData object.")
        ]
        public EntryData EkItems
        {
            get
            {
                if (_Entry == null)
                {
                    ReadAll();
                }
                return (EntryData)_Entry;
            }
            set
            {
                _Entry = value;
            }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(true)]
        [Description("Set to true if you want to the Add to Cart button to appear. The default is True. Setting this property to false allows you to show details of an item, but not offer it for sale.")]
        public bool ShowAddToCart
        {
            get
            {
                return _showAddToCart;
            }
            set
            {
                // Only a real change marks the control dirty, so the next Fill rebuilds.
                // DesignTimeFill refreshes the designer view. Add to Cart is offered only when
                // this is true and CreateXml's other checks also hold.
                if (_showAddToCart != value)
                {
                    SetDirty();
                    _showAddToCart = value;
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(ImageGalleryType.List)]
        [Description("elect the type of image gallery that’s displayed with a product’s information. Images that appear in the gallery are set in the Workarea’s Media tab when creating or editing a product.")]
        public ImageGalleryType ImageGallery
        {
            get
            {
                return _imageGallery;
            }
            set
            {
                if (_imageGallery != value)
                {
                    SetDirty();
                    _imageGallery = value;
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Description("Enter the URL path of the template that contains the Cart server control. This path can be relative or absolute. ")]
        public string TemplateCart
        {
            get
            {
                return _templateCart;
            }
            set
            {
                _templateCart = value;
            }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("id")]
        [TypeConverter(typeof(DynamicContentIDTypeConverter))]
        [Description("The QueryString parameter name which is used to read the product ID. For example, if your QueryString parameter for products is PID, enter that in this property. Then, when site visitors views an item’s details, the product’s ID is passed to this control.")]
        [Personalizable(true)]
        public string DynamicParameter
        {
            get
            {
                return _ObjectParameter;
            }
            set
            {
                CheckForSpecialChars("DynamicParameter", value);
                _ObjectParameter = value;
            }
        }


        [Bindable(true)]
        [Category("Jallavik")]
        [Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred).")]
        [DefaultValue(0)]
        [Personalizable(true)]
        public virtual double CacheInterval
        {
            get
            {
                return _Cache_Length;
            }
            set
            {
                // Value in seconds, used as the duration when ReadAll inserts the loaded entry
                // into ApplicationCache. For example, 300 keeps it for five minutes.
                if (_Cache_Length != value)
                {
                    _Cache_Length = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }


        [Bindable(true)]
        [Category("Jallavik")]
        [Description("Specify an external XSLT file to render the control. By default, the control uses product.xsl. This file is located in [SiteRoot]\\Workarea\\Xslt\\Commerce")]
        [TypeConverter(typeof(XsltProductTypeConverter))]
        [DefaultValue("Product.xsl")]
        [Personalizable(true)]
        public override string DisplayXslt
        {
            get
            {
                return _displayXsltValue;
            }
            set
            {
                if (_displayXsltValue != value)
                {
                    _displayXsltValue = value;
                    // A bare "product.xsl", in any case and with surrounding spaces, gets the
                    // commerce XSLT folder prefixed. For example, "Product.xsl" becomes
                    // CommerceXslPath() + "Product.xsl". Any other value is used exactly as given.
                    if ("product.xsl" == _displayXsltValue.ToLower().Trim())
                    {
                        _displayXsltValue = this.CommerceXslPath() + _displayXsltValue;
                    }
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(0)]
        [Description("Enter a default product’s ID. This is the default item that’s displayed when the template containing this control is viewed by a site visitor and a product ID is not dynamically passed. To make this server control dynamic, enter zero (0) for this property and set the DynamicProductParameter to the QueryString parameter used to pass the product ID. ")]
        public long DefaultProductID
        {
            get
            {
                return _ObjectId;
            }
            set
            {
                // ProductID falls back to this value whenever the query parameter is missing, zero
                // or unparsable. At design time it is always used.
                if (_ObjectId != value)
                {
                    SetDirty();
                    _ObjectId = value;
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(0)]
        [Description("Specifies an XSLT identified in the Edit Product Type Configuration screen. Used to override the products smart-form XSLT; 0 (default) uses the XSLT defined in the product type (e.g. PackageDisplayXslt), 1 for Xslt1, 2 for Xslt2, etc. Note that this XSLT is run on only the smart-forms markup, and the results are then available for the DisplayXslt to transform, as children of node <markupTransformed>.")]
        public int OverrideXslt
        {
            get
            {
                return _OverrideXslt;
            }
            set
            {
                // Changing the override marks the control dirty so CreateXml re-runs the product
                // markup through the newly chosen XSLT.
                if (_OverrideXslt != value)
                {
                    SetDirty();
                    _OverrideXslt = value;
                    DesignTimeFill();
                }
            }
        }

        [Category("Jallavik")]
        [Description("Allows selecting a different CSS file for the Product server control.")]
        [TypeConverter(typeof(ProductCssTypeConverter))]
        [DefaultValue(@"Workarea/csslib/Commerce/Product.css")]
        public String Stylesheet
        {
            get
            {
                return _stylesheet;
            }
            set
            {
                _stylesheet = value;
            }
        }

        #endregion

        #region protected
        protected void SetContentLanguage()
        {
            // With a LanguageID set, the current API language is saved and replaced until
            // ResetContentLanguage restores it. Otherwise the support API is set to the main API's
            // language.
            if (LanguageID != 0)
            {
                _LangIDBak = Connection.api.ContentLanguage;
                Connection.api.ContentLanguage = LanguageID;
            }
            else
            {
                Connection.api.ContentLanguage = Connection.api.ContentLanguage;
                Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
            }
        }

        /// <summary>
        /// Restores the language saved by SetContentLanguage. ReadAll calls it after its try and
        /// catch, so the restore happens even when loading failed.
        /// </summary>
        protected void ResetContentLanguage()
        {
            if (_LangIDBak != 0)
            {
                Connection.api.ContentLanguage = _LangIDBak;
            }
        }

        /// <summary>
        /// The key combines product, language, preview flag and user, so each user and preview
        /// state gets a separate cache entry. For example, product 42, language 1033, preview off
        /// and user 7 give "Product_42_1033_False_7". The key is computed only once per control
        /// instance.
        /// </summary>
        protected string GetIdentifier()
        {
            if (string.IsNullOrEmpty(_identifier))
            {
                _identifier = "Product_" + ProductID + "_" + LanguageID + "_" + Connection.api.CmsPreview + "_" + loggedInUserID;
            }
            return _identifier;
        }

        /// <summary>
        /// Evaluated on every access, so the query string is read again each time. For example,
        /// ?id=42 gives 42, while ?id=abc makes the conversion throw, which yields 0 and then
        /// DefaultProductID.
        /// </summary>
        protected long ProductID
        {
            get
            {
                if (DesignTime)
                {
                    return DefaultProductID;
                }
                long iProdId = GetProductIDParameter();
                if (iProdId == 0)
                {
                    iProdId = DefaultProductID;
                }
                return iProdId;
            }
        }

        /// <summary>
        /// Loads everything CreateXml needs: the entry (from cache or the connection), its
        /// inventory, an optional kit configuration and the markup data. Exceptions are logged and
        /// their message is kept in _Error. The language is then reset.
        /// </summary>
        protected void ReadAll()
        {
            if (DesignTime == false)
            {
                try
                {
                    _sitepath = Connection.api.SitePath;
                    SetContentLanguage();
                    // A product id of zero or less skips loading and installs an empty
                    // ProductData, so later XML code still has an entry object.
                    if (this.ProductID > 0)
                    {
                        // The cache is read only at run time with cache level 1. A failing read is
                        // treated as a miss, so the entry is loaded from the connection instead.
                        if (this.RunTime && Cache.Cacheable(false) && Cache.CacheLevel() == 1)
                        {
                            try
                            {
                                _Entry = ApplicationCache.Get<EntryData>(GetIdentifier());
                            }
                            catch
                            {
                                _Entry = null;
                            }
                        }
                        if (_Entry == null)
                        {
                            _Entry = Connection.LoadCatalogEntry(this.ProductID, this.LanguageID, Connection.api.CmsPreview);
                            if (_Entry != null)
                            {
                                // The insert depends only on Cacheable(false), not on the cache
                                // level that gates the read above.
                                if (Cache.Cacheable(false))
                                {
                                    ApplicationCache.Insert(GetIdentifier(), _Entry, this.CacheInterval);
                                }
                            }
                        }

                        // get inventory:
                        InventoryApi inv = new InventoryApi();
                        // Inventory is read on every call and is not cached. CreateXml takes
                        // reorder level, units in stock and units on order from it.
                        _inventory = inv.GetInventory(this.ProductID);

                        // get config if one was selected BEFORE running transform:
                        if ((_iConfig > 0 && this.Page.IsCallback) || (HttpContext.Current.Request.QueryString["config"] != null && long.TryParse(HttpContext.Current.Request.QueryString["config"].ToString(), out _iConfig) == true))
                        {
                            // Reached during a callback when a configuration id is already held,
                            // or when the "config" query value parses as a long. TryParse writes
                            // into _iConfig, so a failed parse leaves it at zero.
                            Basket objBasket;
                            objBasket = new CmsBasket(Connection.api.RequestInformationRef);
                            _Config = objBasket.GetKitConfigurationAsAdmin(_iConfig);
                        }
                    }
                    else
                    {
                        _Entry = new ProductData();
                    }
                    if (MarkupLanguage.Length > 0)
                    {
                        // Callback data set by RaiseCallbackEvent takes precedence; otherwise, at
                        // run time, the full request parameters are used.
                        if (_PostBackData == null && this.RunTime == true)
                        {
                            _PostBackData = HttpContext.Current.Request.Params;
                        }
                        _markupdata = Markup.ReadMarkup(MarkupLanguage, "Favorites", this.Page, _PostBackData);
                    }
                }
                catch (Exception ex)
                {
                    this.LogError(ex);
                    _Error = ex.Message;
                }
                // Runs after the catch as well, so the language is restored on both success and
                // failure.
                ResetContentLanguage();
            }
        }

        /// <summary>
        /// Any conversion failure, including a non-numeric or overflowing value, is caught and
        /// reported as 0, which ProductID treats as "use the default".
        /// </summary>
        private long GetProductIDParameter()
        {
            try
            {
                if (this.Page.Request.QueryString[DynamicParameter] != null)
                {
                    return Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
                }
                else
                {
                    return 0;
                }
            }
            catch
            {
                return 0;
            }
        }

        /// <summary>
        /// A locked control registers no scripts or CSS. The ajax.js include is skipped on
        /// callbacks, while the jQuery and ThickBox registrations run on every request. A failure
        /// while adding the stylesheet or the script blocks is logged and turns Preview off.
        /// base.OnInit always runs last.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            DoInitFill = false;
            if (!Locked)
            {
                if (RunTime && !this.Page.IsCallback)
                {
                    JS.RegisterJSInclude(this, CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
                }
                RegisterJQueryScript();
                RegisterThickBoxScript();
                RegisterThickBoxCSS();

                try
                {
                    if (RunTime && !this.Locked)
                    {
                        AddCssLink(this.Stylesheet, Css.ManagedStyleSheet.JallavikProductCss);
                        EmitJavascript();
                    }
                }
                catch (Exception ex)
                {
                    LogError(ex);
                    Preview = false;
                }
            }
            base.OnInit(e);
        }

        #endregion

        #region fill

        /// <summary>
        /// Rebuilds only when the control is dirty and CallBackCheck allows it, or when a callback
        /// forced it. Each rebuild counts in _FillCount, reads the data, builds the output and
        /// marks the control clean.
        /// </summary>
        public override void Fill()
        {
            // The _FillCount is used to stop multiple fills of the control
            if ((this.Dirty && CallBackCheck()) || _ExecuteFillOnCallBack)
            {
                this._FillCount++;
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }

        /// <summary>
        /// Wraps html with ecm edit menu.
        /// </summary>
        /// <param name="Html"></param>
        /// <returns></returns>
        public override string Wrap(string Html)
        {
            // Only at run time, for a logged-in user outside preview, is the HTML embedded in the
            // edit toolbar. Every other case returns it untouched.
            if ((RunTime))
            {
                try
                {
                    if ((Connection.UserID() > 0) && (!Connection.api.CmsPreview))
                    {
                        // The rendered HTML goes into the toolbar's menu content, and the entry's
                        // title, folder, id, status and language describe the edited object. If
                        // any step throws, the catch below returns the bare HTML.
                        ToolBar.EkWebMenu objToolBar = (ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
                        /// placing toolbar class in front of the text
                        objToolBar.MenuContent.Append(Html);
                        /// configuring toolbar properties
                        objToolBar.ObjectInformation.ObjectTitle = _Entry.Title;
                        try
                        {
                            objToolBar.ObjectInformation.FolderId = _Entry.FolderId;
                        }
                        catch
                        {
                            objToolBar.ObjectInformation.FolderId = 0;
                        }
                        objToolBar.ObjectInformation.XMLContent = true;
                        objToolBar.ObjectInformation.ObjectType = Convert.ToInt32(EkEnumeration.CMSContentType.Catalog).ToString();
                        objToolBar.ObjectInformation.ObjectId = _Entry.Id;
                        objToolBar.ObjectInformation.ObjectStatus = _Entry.Status;
                        objToolBar.ObjectInformation.ObjectLanguage = Connection.api.ContentLanguage;
                        // The object language starts as the API content language and is then
                        // replaced by the entry's language under the checks that follow.
                        if (_Entry.LanguageId == (Convert.ToInt32(Connection.api.GetCookieValue("SiteLanguage"))))
                        {
                            objToolBar.ObjectInformation.ObjectLanguage = _Entry.LanguageId;
                        }
                        else if (Convert.ToString(_Entry.LanguageId) != String.Empty)
                        {
                            objToolBar.ObjectInformation.ObjectLanguage = _Entry.LanguageId;
                        }
                        else if (Connection.api.EnableMultilingual == 0)
                        {
                            objToolBar.ObjectInformation.ObjectLanguage = Connection.api.DefaultContentLanguage;
                        }
                        objToolBar.DisplayType.DisplayType = objToolBar.DisplayType.Product;
                        return (objToolBar.Render().ToString());
                    }
                    return Html;
                }
                catch
                {
                    return Html;
                }
            }
            else
            {
                return Html;
            }
        }


        /// <summary>
        /// Only delegates to the base class.
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            base.Render(writer);
        }

        #endregion

        #region javascript

        /// <summary>
        /// Registers the cookie and product scripts (a failure there is logged and registration
        /// continues), then the per-control initialization block. That block is keyed by ClientID,
        /// so several Product controls on one page each get their own.
        /// </summary>
        protected void EmitJavascript()
        {
            try
            {
                if (!Locked)
                {
                    try
                    {
                        JS.RegisterJS(this, JS.ManagedScript.JallavikJqueryCookieJS);
                        JS.RegisterJS(this, JS.ManagedScript.JallavikECommerceProductJS);
                    }
                    catch (Exception ex)
                    {
                        this.LogError(ex);
                    }
                    if (this.Page != null)
                    {
                        if (!(this.Page.ClientScript.IsClientScriptBlockRegistered("ECommerce_AjaxJavascript_" + this.ClientID)))
                        {
                            this.Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "ECommerce_AjaxJavascript_" + this.ClientID, GetInitializationJavascript());
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                this.LogError(ex);
            }
        }

        /// <summary>
        /// Returns a script element containing only comment markers.
        /// </summary>
        protected string TemporaryGetScripts()
        {
            StringBuilder strBuild = new StringBuilder();
            strBuild.Append("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n ").Append(Environment.NewLine);
            strBuild.Append("// --> \n  </script>").Append(Environment.NewLine);
            return strBuild.ToString();
        }

        /// <summary>
        /// Returns an empty string at design time and during callbacks. Otherwise the emitted
        /// function checks for Jallavik_Ecommerce_ProductClass and retries every 50 ms until it
        /// exists. It then hooks a load event that fetches the client object by ClientID and passes
        /// it the UniqueID used as callback target, the loading image and the image path.
        /// </summary>
        protected string GetInitializationJavascript()
        {
            string strOutput = string.Empty;
            if (this.RunTime && (!(this.Page.IsCallback)))
            {
                StringBuilder strBuild = new StringBuilder();
                strBuild.Append("<script type=\"text/javascript\" language=\"javascript\">");
                strBuild.Append("<!-- " + Environment.NewLine);
                this.Page.ClientScript.GetCallbackEventReference(this, "args", "Jallavik_Ecommerce_ProductClass.GetObject('" + this.ClientID + "').AjaxCallback_DisplayResult", "context", "Jallavik_Ecommerce_ProductClass.GetObject('" + this.ClientID + "').AjaxCallback_DisplayError", false);

                strBuild.Append("// Initialize Jallavik_Ecommerce_ProductClass Object:" + Environment.NewLine);
                strBuild.Append("function Initialize_Jallavik_Ecommerce_ProductClass_" + this.ClientID + "(){" + Environment.NewLine);
                strBuild.Append("  if ('undefined' != typeof Jallavik_Ecommerce_ProductClass){" + Environment.NewLine);
                strBuild.Append("    Jallavik_Ecommerce_ProductClass.addLoadEvent(function() {" + Environment.NewLine);
                strBuild.Append("      var productObj = Jallavik_Ecommerce_ProductClass.GetObject('" + this.ClientID + "');" + Environment.NewLine);
                strBuild.Append("      productObj.SetAjaxCallbackId('" + this.UniqueID + "');" + Environment.NewLine);
                strBuild.Append("      productObj.SetAjaxImage('" + _loadingImage + "');" + Environment.NewLine);
                strBuild.Append("      productObj.SetImagePath('" + this.AppImgPath() + "');" + Environment.NewLine);
                strBuild.Append("    });" + Environment.NewLine);
                strBuild.Append("  }" + Environment.NewLine);
                strBuild.Append("  else{" + Environment.NewLine);
                strBuild.Append("    setTimeout('Initialize_Jallavik_Ecommerce_ProductClass_" + this.ClientID + "()', 50);" + Environment.NewLine);
                strBuild.Append("  }" + Environment.NewLine);
                strBuild.Append("}" + Environment.NewLine);
                strBuild.Append(Environment.NewLine);
                strBuild.Append("         Initialize_Jallavik_Ecommerce_ProductClass_" + this.ClientID + "();" + Environment.NewLine);
                strBuild.Append("//-->");
                strBuild.Append("</script>");
                strOutput = strBuild.ToString();
            }
            return strOutput;
        }

        #endregion

        #region BuildOutput

        /// <summary>
        /// Work is done only when Text is still empty, so output already set is kept. A missing web
        /// service object or a null reference yields a "Product[ProductID=n]" placeholder. Any
        /// other error adds " - error occured" and stores the full exception text in _Error.
        /// </summary>
        protected override void BuildOutput()
        {
            if (RunTime)
            {
                if (Text.Trim() == string.Empty)
                {
                    Exception exc;
                    try
                    {
                        CreateXml();
                        ProcessXml();
                    }
                    catch (WsDneException)
                    {
                        Text = DesignTimeParse(ControlName + "[ProductID=" + ProductID + "]");
                    }
                    catch (NullReferenceException)
                    {
                        Text = DesignTimeParse(ControlName + "[ProductID=" + ProductID + "]");
                    }
                    catch (Exception ex)
                    {
                        exc = ex;
                        Text = DesignTimeParse(ControlName + "[ProductID=" + ProductID + "] - error occured");
                        _Error = exc.ToString();
                    }
                }
            }
            else
            {
                base.BuildOutput();
            }
        }

        /// <summary>
        /// Creates the output for the control
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // The rendered text passes through Wrap, so logged-in editors get the toolbar around
            // it.
            return Wrap(Text);
        }

        /// <summary>
        /// Reads the html from the templates and product cataglog and builds the xml needed for the xslt to display the product
        /// </summary>
        protected override void CreateXml()
        {
            // An entry not yet read is loaded first, so CreateXml also works when Fill was not the
            // caller.
            if (!DesignTime)
            {
                if (_Entry == null)
                {
                    ReadAll();
                }

                StringWriter strWriter = new StringWriter();
                XmlTextWriter xtw = new XmlTextWriter(strWriter);

                try
                {
                    // The document is rebuilt only while XmlIsDirty. Otherwise the method writes
                    // nothing and the previously loaded XML stays in place.
                    if (XmlIsDirty)
                    {
                        xtw.WriteStartElement("root");
                        xtw.WriteElementString("clientId", this.ClientID);
                        xtw.WriteElementString("sitePath", this.Connection.api.SitePath);
                        xtw.WriteElementString("appPath", Connection.api.AppPath);
                        xtw.WriteElementString("appImgPath", Connection.api.AppImgPath);
                        xtw.WriteElementString("language", Connection.api.ContentLanguage.ToString());
                        xtw.WriteElementString("templateCart", TemplateCart);
                        // All conditions must hold: an entry with an id, not archived, buyable,
                        // ShowAddToCart on and a non-empty TemplateCart. For example, a buyable
                        // entry 42 with TemplateCart "cart.aspx" gives "true", and the same entry
                        // with an empty TemplateCart gives "false".
                        xtw.WriteElementString("enableAddToCart", Convert.ToString((_Entry != null && _Entry.Id > 0 && _Entry.IsArchived == false && _Entry.IsBuyable == true && ShowAddToCart == true && TemplateCart != null && TemplateCart.Length > 0)).ToLower());
                        xtw.WriteElementString("currencySymbol", _commerceSettings.CurrencySymbol);
                        xtw.WriteElementString("isoCurrencySymbol", _commerceSettings.ISOCurrencySymbol);
                        xtw.WriteElementString("itemIsNull", Convert.ToString((_Entry == null)).ToLower());
                        CreateXmlForResourceStrings(xtw);

                        if (_Entry != null)
                        {
                            // The price is asked for with 1 and the site currency id. The same
                            // call feeds salePrice and subtotal below.
                            _basePrice = _Entry.Pricing.GetSalePriceByCurrencyId(1, _commerceSettings.CurrencyId);

                            xtw.WriteElementString("archived", Convert.ToString(_Entry.IsArchived).ToLower());
                            xtw.WriteElementString("buyable", Convert.ToString(_Entry.IsBuyable).ToLower());
                            xtw.WriteElementString("comment", _Entry.Comment);
                            xtw.WriteElementString("currencyId", _Entry.CurrencyId.ToString());
                            // Stored dates are converted from UTC into the requesting user's time
                            // zone before being written.
                            xtw.WriteElementString("dateModified", EkFunctions.ConvertDateTimeUtcToClient(_Entry.DateModified, CommonApi.Current.RequestInformationRef.UserTimeZone).ToString());
                            xtw.WriteElementString("endDate", EkFunctions.ConvertDateTimeUtcToClient(_Entry.EndDate, CommonApi.Current.RequestInformationRef.UserTimeZone).ToString());
                            xtw.WriteElementString("endDateAction", _Entry.EndDateAction.ToString());
                            xtw.WriteElementString("entryType", _Entry.EntryType.ToString());
                            xtw.WriteElementString("entryTypeHash", _Entry.EntryType.GetHashCode().ToString());
                            xtw.WriteElementString("folderId", _Entry.FolderId.ToString());
                            xtw.WriteElementString("goLive", EkFunctions.ConvertDateTimeUtcToClient(_Entry.GoLive, CommonApi.Current.RequestInformationRef.UserTimeZone).ToString());
                            xtw.WriteElementString("height", _Entry.Dimensions.Height.ToString());
                            xtw.WriteElementString("id", _Entry.Id.ToString());
                            // Image paths are stored relative to the site, so the site path is
                            // prefixed to make them usable in the page.
                            xtw.WriteElementString("image", Connection.api.SitePath + _Entry.Image);
                            xtw.WriteElementString("imageThumbnail", Connection.api.SitePath + _Entry.ImageThumbnail);
                            xtw.WriteElementString("isPublished", Convert.ToString(_Entry.IsPublished).ToLower());
                            xtw.WriteElementString("languageId", _Entry.LanguageId.ToString());
                            xtw.WriteElementString("lastEditorFname", _Entry.LastEditorFirstName);
                            xtw.WriteElementString("lastEditorLname", _Entry.LastEditorLastName);
                            xtw.WriteElementString("length", _Entry.Dimensions.Length.ToString());
                            xtw.WriteElementString("listPrice", FormatCurrency(_Entry.Pricing.GetListPriceByCurrencyId(_commerceSettings.CurrencyId), CurrencyCulture));
                            xtw.WriteElementString("salePrice", FormatCurrency(_Entry.Pricing.GetSalePriceByCurrencyId(1, _commerceSettings.CurrencyId), CurrencyCulture));
                            // Written as a plain number with the "#.00" format rather than as
                            // currency. For example, 19.5 gives "19.50" and 0 gives ".00".
                            xtw.WriteElementString("subtotal", _Entry.Pricing.GetSalePriceByCurrencyId(1, _commerceSettings.CurrencyId).ToString("#.00"));
                            xtw.WriteElementString("markedForDeletion", Convert.ToString(_Entry.IsMarkedForDeletion).ToLower());
                            xtw.WriteElementString("metaData", _Entry.Metadata.ToString());
                            xtw.WriteElementString("msrp", _Entry.ListPrice.ToString());
                            xtw.WriteElementString("productType", _Entry.EntryType.ToString());
                            xtw.WriteElementString("quantityMultiple", _Entry.QuantityMultiple.ToString());
                            xtw.WriteElementString("reorderLevel", _inventory.ReorderLevel.ToString());
                            xtw.WriteElementString("sizeMeasureId", _Entry.Dimensions.Units.ToString());
                            xtw.WriteElementString("sku", _Entry.Sku);
                            xtw.WriteElementString("status", _Entry.Status);
                            xtw.WriteElementString("summary", _Entry.Summary);
                            xtw.WriteElementString("taxClassId", _Entry.TaxClassId.ToString());
                            xtw.WriteElementString("templateId", _Entry.TemplateId.ToString());
                            xtw.WriteElementString("title", _Entry.Title);
                            xtw.WriteElementString("unitsInStock", _inventory.UnitsInStock.ToString());
                            xtw.WriteElementString("unitsOnOrder", _inventory.UnitsOnOrder.ToString());
                            xtw.WriteElementString("url", _Entry.Url);
                            xtw.WriteElementString("weight", _Entry.Weight.Amount.ToString());
                            xtw.WriteElementString("weightMeasureId", _Entry.Weight.Units.ToString());
                            xtw.WriteElementString("width", _Entry.Dimensions.Width.ToString());
                            // Each helper appends its own section. The variant, bundle and kit
                            // helpers write only for their entry type. The recurrence helper
                            // writes a recurrence element every time, possibly empty.
                            CreateImageGalleryXml(xtw);
                            CreateAttributeXml(xtw);
                            CreateVariantXml(xtw);
                            CreateBundleItemXml(xtw);
                            CreateKitOptionsXml(xtw);
                            CreateRecurrenceXml(xtw);

                            // Written after the helpers, so for kits it is the kit subtotal and
                            // for products it is zero, both set by GeneratePricingTable. Other
                            // entry types keep the sale price stored above.
                            xtw.WriteElementString("basePrice", _basePrice.ToString("#.00"));

                            // The entry's HTML is written raw without escaping, so it must be
                            // well-formed XML for LoadXmlDoc to succeed.
                            xtw.WriteStartElement("markup");           // start markup
                            xtw.WriteRaw(_Entry.Html);
                            xtw.WriteEndElement();                   // end markup
                            xtw.WriteStartElement("markupTransformed");// start markupTransformed
                            string localAppPath = Connection.api.AppPath;
                            // A positive OverrideXslt wins over the type's DefaultXslt; both are
                            // compared as strings. For example, OverrideXslt 2 transforms with
                            // PhysicalPath\Xslt2. Any value other than "1" to "5" falls to
                            // PackageDisplayXslt, which is passed as given instead of being joined
                            // to PhysicalPath.
                            switch (OverrideXslt > 0 ? OverrideXslt.ToString() : _Entry.ProductType.DefaultXslt)
                            {
                                case "1":
                                    xtw.WriteRaw(EkXml.XSLTransform(_Entry.Html, _Entry.ProductType.PhysicalPath + "\\" + _Entry.ProductType.Xslt1,
                                         true, false, null, false, null, localAppPath, true));
                                    break;
                                case "2":
                                    xtw.WriteRaw(EkXml.XSLTransform(_Entry.Html, _Entry.ProductType.PhysicalPath + "\\" + _Entry.ProductType.Xslt2,
                                         true, false, null, false, null, localAppPath, true));
                                    break;
                                case "3":
                                    xtw.WriteRaw(EkXml.XSLTransform(_Entry.Html, _Entry.ProductType.PhysicalPath + "\\" + _Entry.ProductType.Xslt3,
                                         true, false, null, false, null, localAppPath, true));
                                    break;
                                case "4":
                                    xtw.WriteRaw(EkXml.XSLTransform(_Entry.Html, _Entry.ProductType.PhysicalPath + "\\" + _Entry.ProductType.Xslt4,
                                         true, false, null, false, null, localAppPath, true));
                                    break;
                                case "5":
                                    xtw.WriteRaw(EkXml.XSLTransform(_Entry.Html, _Entry.ProductType.PhysicalPath + "\\" + _Entry.ProductType.Xslt5,
                                         true, false, null, false, null, localAppPath, true));
                                    break;
                                default:
                                    xtw.WriteRaw(EkXml.XSLTransform(_Entry.Html, _Entry.ProductType.PackageDisplayXslt,
                                         false, false, null, false, null, localAppPath, true));
                                    break;
                            }
                            xtw.WriteEndElement();                  // end markupTrandsformed
                            xtw.WriteStartElement("media");
                            // Media XML comes from GetMediaXML with the entry's media and main
                            // image and is written raw.
                            xtw.WriteRaw(GetMediaXML(_Entry.Media, _Entry.Image));
                            xtw.WriteEndElement();  // end media
                            xtw.WriteStartElement("productfieldlist");  // start productfieldlist
                            xtw.WriteRaw(_Entry.ProductType.FieldList);
                            xtw.WriteEndElement();                  // end productfieldlist
                        }

                        // Custom XML is appended straight into the underlying string builder.
                        // Every child element is closed at this point, so it lands just before the
                        // root end tag written next.
                        strWriter.GetStringBuilder().Append(LoadCustomXml());
                        xtw.WriteEndElement();
                        // Loads the finished string as the control's XML document, which
                        // ProcessXml then transforms.
                        LoadXmlDoc(strWriter.ToString());
                    }
                    return;
                }
                catch (Exception ex)
                {
                    // Any failure while writing keeps only the message in _Error and skips
                    // LoadXmlDoc, so no new document is loaded.
                    _Error = ex.Message;
                    return;
                }
                finally
                {
                    // The writers are closed whichever path is taken out of the try.
                    xtw.Close();
                    strWriter.Close();
                    xtw = null;
                    strWriter = null;
                }
            }
        }

        /// <summary>
        /// Writes localized labels for the XSLT to use, looked up by resource key through
        /// GetMessage, plus an empty javascriptResourceStrings element. Errors are published as an
        /// error event rather than thrown.
        /// </summary>
        protected void CreateXmlForResourceStrings(XmlTextWriter xtw)
        {
            try
            {
                xtw.WriteStartElement("resourceStrings");
                xtw.WriteElementString("selectHyphen", this.GetMessage("lbl select hyphen"));
                xtw.WriteElementString("subtotal", this.GetMessage("lbl subtotal label"));
                xtw.WriteElementString("addToCart", this.GetMessage("lbl add to cart"));
                xtw.WriteElementString("variants", this.GetMessage("lbl variants"));
                xtw.WriteElementString("options", this.GetMessage("generic options"));
                xtw.WriteElementString("basePrice", this.GetMessage("lbl base price"));
                xtw.WriteElementString("thisBundleIncludes", this.GetMessage("lbl this bundle includes"));
                xtw.WriteElementString("clickForMoreInformation", this.GetMessage("lbl click here for more information"));
                xtw.WriteStartElement("javascriptResourceStrings");
                xtw.WriteEndElement();
                xtw.WriteEndElement();
            }
            catch (Exception eee)
            {
                this.PublishEvent("", false, eee, System.Diagnostics.EventLogEntryType.Error);
            }
        }


        /// <summary>
        /// Nothing is written when the gallery is off or the entry has no media. Images without
        /// thumbnails are skipped. Each gallery item uses the last thumbnail in the image's list
        /// for its source, width and height.
        /// </summary>
        protected void CreateImageGalleryXml(XmlTextWriter xtw)
        {
            if (ImageGalleryType.None != this._imageGallery)
            {
                if ((null != _Entry.Media))
                {
                    xtw.WriteStartElement("imageGalleryItems");
                    foreach (ImageMediaData imgMedia in _Entry.Media.Images)
                    {
                        if (imgMedia.Thumbnails.Count > 0)
                        {
                            xtw.WriteStartElement("imageGalleryItem");

                            xtw.WriteElementString("link", imgMedia.FilePath);
                            // The ThickBox show call is built with the image title inside a quoted
                            // JavaScript string.
                            xtw.WriteElementString("clickAction", "ektb_show('" + imgMedia.Title + "', this.href, this.rel);return false;");

                            xtw.WriteElementString("title", imgMedia.Title);
                            xtw.WriteElementString("includedInGallery", Convert.ToString(imgMedia.IncludedInGallery).ToLower());
                            if ((imgMedia.Thumbnails[imgMedia.Thumbnails.Count - 1]).FilePath.IndexOf("\\") == 0
                                || (imgMedia.Thumbnails[imgMedia.Thumbnails.Count - 1]).FilePath.IndexOf("/") == 0
                                || (imgMedia.Thumbnails[imgMedia.Thumbnails.Count - 1]).FilePath.ToLower().IndexOf("http") == 0)
                            {
                                xtw.WriteElementString("source", (imgMedia.Thumbnails[imgMedia.Thumbnails.Count - 1]).FilePath.Replace("/\\", "/").Replace("\\", "/"));
                            }
                            else
                            {
                                xtw.WriteElementString("source", this._sitepath + (imgMedia.Thumbnails[imgMedia.Thumbnails.Count - 1]).FilePath.Replace("\\", "/"));
                            }
                            // Width and height are emitted only when positive, so the XSLT can
                            // fall back to the image's natural size.
                            if (imgMedia.Thumbnails[imgMedia.Thumbnails.Count - 1].Width > 0)
                            {
                                xtw.WriteElementString("width", imgMedia.Thumbnails[imgMedia.Thumbnails.Count - 1].Width.ToString());
                            }
                            if (imgMedia.Thumbnails[imgMedia.Thumbnails.Count - 1].Height > 0)
                            {
                                xtw.WriteElementString("height", imgMedia.Thumbnails[imgMedia.Thumbnails.Count - 1].Height.ToString());
                            }

                            xtw.WriteEndElement();
                        }
                    }
                    xtw.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// The section is omitted entirely when there are no attributes. Boolean values become
        /// localized yes or no, checked by comparing the lowercased text with "true". DateTime
        /// values become short date strings. Everything else uses ToString.
        /// </summary>
        protected void CreateAttributeXml(XmlTextWriter xtw)
        {
            if (_Entry.Attributes.Count > 0)
            {
                xtw.WriteStartElement("attributeItems");
                for (int i = 0; i < _Entry.Attributes.Count; i++)
                {
                    xtw.WriteStartElement("attributeItem");
                    xtw.WriteElementString("name", ((ProductTypeAttributeData)_Entry.Attributes[i]).Name);
                    switch (((ProductTypeAttributeData)_Entry.Attributes[i]).DataType)
                    {
                        case EkEnumeration.ProductTypeAttributeDataType.Boolean:
                            if (_Entry.Attributes[i].CurrentValue.ToString().ToLower() == "true")
                            {
                                xtw.WriteElementString("value", GetMessage("generic yes"));
                            }
                            else
                            {
                                xtw.WriteElementString("value", GetMessage("generic no"));
                            }
                            break;
                        case EkEnumeration.ProductTypeAttributeDataType.DateTime:
                            xtw.WriteElementString("value", ((DateTime)(_Entry.Attributes[i].CurrentValue)).ToShortDateString());
                            break;
                        default:
                            xtw.WriteElementString("value", _Entry.Attributes[i].CurrentValue.ToString());
                            break;
                    }
                    xtw.WriteEndElement();
                }
                xtw.WriteEndElement();
            }
        }

        /// <summary>
        /// The recurrence element is always written, but it has children only for subscriptions
        /// with a recurring price. For example, a weekly recurrence with 4 intervals gives "per
        /// week, for 4 week(s)". Both monthly types produce the same text, and a failure building
        /// the text leaves it empty.
        /// </summary>
        protected void CreateRecurrenceXml(XmlTextWriter xtw)
        {
            // recurrence settings, if any
            xtw.WriteStartElement("recurrence");
            if ((_Entry.EntryType == EkEnumeration.CatalogEntryType.Subscription) && (_Entry.Pricing.IsRecurringPrice == true))
            {
                string recurrenceInfo = string.Empty;
                try
                {
                    if ((null != _Entry.Pricing.Recurrence) && (_Entry.Pricing.Recurrence.RecurrenceType != RecurrenceType.None))
                    {
                        switch (_Entry.Pricing.Recurrence.RecurrenceType)
                        {
                            case RecurrenceType.Daily:
                                recurrenceInfo = "per day, for " + _Entry.Pricing.Recurrence.Intervals + " day(s)";
                                break;
                            case RecurrenceType.Weekly:
                                recurrenceInfo = "per week, for " + _Entry.Pricing.Recurrence.Intervals + " week(s)";
                                break;
                            case RecurrenceType.MonthlyByDate:
                                recurrenceInfo = "per month, for " + _Entry.Pricing.Recurrence.Intervals + " month(s)";
                                break;
                            case RecurrenceType.MonthlyByDay:
                                recurrenceInfo = "per month, for " + _Entry.Pricing.Recurrence.Intervals + " month(s)";
                                break;
                            case RecurrenceType.Yearly:
                                recurrenceInfo = "per year, for " + _Entry.Pricing.Recurrence.Intervals + " year(s)";
                                break;
                            default:
                                recurrenceInfo = string.Empty;
                                break;
                        }
                    }
                    else
                    {
                        recurrenceInfo = string.Empty;
                    }
                }
                catch (Exception ex)
                {
                    this.LogError(ex);
                    recurrenceInfo = string.Empty;
                }
                xtw.WriteElementString("recurrenceInfo", recurrenceInfo);
                xtw.WriteElementString("intervals", _Entry.Pricing.Recurrence.Intervals.ToString());
                // The numeric recurrence type is written as its integer value, since an int's hash
                // code is the value itself. The enum member name follows.
                xtw.WriteElementString("recurrenceType", ((int)(_Entry.Pricing.Recurrence.RecurrenceType)).GetHashCode().ToString());
                xtw.WriteElementString("recurrenceTypeName", System.Enum.GetName(typeof(RecurrenceType), _Entry.Pricing.Recurrence.RecurrenceType));
            }
            xtw.WriteEndElement();
        }

        /// <summary>
        /// Only plain products get variants. Their sale prices fill the single row of _priceDelta,
        /// in the same order as the variantItem elements, so the client can index the pricing table
        /// by item index.
        /// </summary>
        protected void CreateVariantXml(XmlTextWriter xtw)
        {
            if (_Entry.EntryType == EkEnumeration.CatalogEntryType.Product)
            {
                ProductData productData = (ProductData)_Entry;

                _priceDelta = new decimal[1][];
                _priceDelta[0] = new decimal[productData.Variants.Count];

                xtw.WriteStartElement("variantItems");
                for (int i = 0; i < productData.Variants.Count; i++)
                {
                    _priceDelta[0][i] = productData.Variants[i].SalePrice;

                    xtw.WriteStartElement("variantItem");
                    xtw.WriteElementString("elementIndex", i.ToString());
                    xtw.WriteElementString("itemIndex", i.ToString());
                    xtw.WriteElementString("id", productData.Variants[i].Id.ToString());
                    // The first variant is marked selected, so with no variants nothing is
                    // selected and the pricing table becomes "[]".
                    xtw.WriteElementString("selected", Convert.ToString((i == 0)).ToLower());
                    xtw.WriteElementString("link", productData.Variants[i].Quicklink);
                    // Variants without a thumbnail fall back to content.gif from the application
                    // image path.
                    xtw.WriteElementString("imageSource", productData.Variants[i].ImageThumbnail != "" ? Connection.api.SitePath + productData.Variants[i].ImageThumbnail : Connection.api.AppImgPath + "content.gif");
                    xtw.WriteElementString("title", productData.Variants[i].Title);
                    // Summaries are HTML-decoded and then stripped of tags, so only plain text
                    // reaches the XML.
                    xtw.WriteElementString("summary", RemoveHtmlTags(EkFunctions.HtmlDecode(productData.Variants[i].Summary)));
                    xtw.WriteElementString("salePrice", ECommerceControl.FormatCurrency(productData.Variants[i].SalePrice, CurrencyCulture));
                    xtw.WriteElementString("listPrice", ECommerceControl.FormatCurrency(productData.Variants[i].ListPrice, CurrencyCulture));
                    xtw.WriteElementString("onClick", "Jallavik_Ecommerce_ProductClass.GetObject('" + this.ClientID + "').UpdatePrice();");
                    xtw.WriteEndElement();
                }
                xtw.WriteEndElement();
                // A zero base makes each pricing table cell just the variant's formatted sale
                // price; for example, variants at 10 and 12.50 give a two-element array of those
                // formatted amounts.
                GeneratePricingTable( // Subtotal = Base price + sales price (of first variant)
                decimal.Zero,
                xtw);
            }
        }

        /// <summary>
        /// Lists the bundled items with link, thumbnail (or the content.gif fallback), title and
        /// plain-text summary. No prices are written for them.
        /// </summary>
        protected void CreateBundleItemXml(XmlTextWriter xtw)
        {
            if (_Entry.EntryType == EkEnumeration.CatalogEntryType.Bundle)
            {
                BundleData productData = (BundleData)_Entry;

                xtw.WriteStartElement("bundleItems");
                for (int i = 0; i < productData.BundledItems.Count; i++)
                {
                    xtw.WriteStartElement("bundleItem");
                    xtw.WriteElementString("id", productData.BundledItems[i].Id.ToString());
                    xtw.WriteElementString("link", productData.BundledItems[i].Quicklink);
                    xtw.WriteElementString("imageSource", productData.BundledItems[i].ImageThumbnail != "" ? Connection.api.SitePath + productData.BundledItems[i].ImageThumbnail : Connection.api.AppImgPath + "content.gif");
                    xtw.WriteElementString("title", productData.BundledItems[i].Title);
                    xtw.WriteElementString("summary", RemoveHtmlTags(EkFunctions.HtmlDecode(productData.BundledItems[i].Summary)));
                    xtw.WriteEndElement();
                }
                xtw.WriteEndElement();
            }
        }

        /// <summary>
        /// Builds one kitOptionGroup per option group with one radio button per option. The
        /// subtotal starts at the kit's sale price and adds the loaded configuration's
        /// PriceModifier when one exists. That subtotal is both written out and used as the base of
        /// the pricing table.
        /// </summary>
        protected void CreateKitOptionsXml(XmlTextWriter xtw)
        {
            if (_Entry.EntryType == EkEnumeration.CatalogEntryType.Kit)
            {
                KitData productData = (KitData)_Entry;

                xtw.WriteStartElement("kitOptionGroups");
                xtw.WriteElementString("iConfig", _iConfig.ToString());
                bool bConfigExists = false;
                decimal decSubtotal = _Entry.Pricing.GetSalePriceByCurrencyId(1, _commerceSettings.CurrencyId);
                // config:
                if (_Config != null)
                {
                    bConfigExists = true;
                    decSubtotal += _Config.PriceModifier;
                }


                _priceDelta = new decimal[productData.OptionGroups.Count][];
                for (int i = 0; i < productData.OptionGroups.Count; i++)
                {
                    _priceDelta[i] = new decimal[productData.OptionGroups[i].Options.Count];

                    xtw.WriteStartElement("kitOptionGroup");

                    // -1 means no configuration entry for this group, so the first option is
                    // preselected instead.
                    int iConfIndex = -1;
                    // config:
                    if (bConfigExists == true)
                    {
                        iConfIndex = this.GetConfigOptionIndex(productData.OptionGroups[i].Id);
                    }

                    xtw.WriteElementString("name", RemoveHtmlTags(EkFunctions.HtmlDecode(productData.OptionGroups[i].Name)));
                    xtw.WriteElementString("hiddenId", "opt_grp_" + ClientID + "_" + i.ToString() + "_id");
                    xtw.WriteElementString("hiddenName", "opt_grp_" + ClientID + "_" + i.ToString() + "_id");
                    xtw.WriteElementString("hiddenValue", productData.OptionGroups[i].Id.ToString());
                    xtw.WriteStartElement("groupItems");
                    for (int j = 0; j < productData.OptionGroups[i].Options.Count; j++)
                    {
                        xtw.WriteStartElement("groupItem");
                        // The first option of each group carries the group image and, when the
                        // group has more than one option, a rowspan equal to its option count.
                        if (j == 0)
                        {
                            if (productData.OptionGroups[i].Options.Count > 1)
                            {
                                xtw.WriteElementString("rowspan", productData.OptionGroups[i].Options.Count.ToString());
                            }
                            if (productData.OptionGroups[i].Image != "")
                            {
                                xtw.WriteElementString("imageSource", Connection.api.AppPath + productData.OptionGroups[i].Image);
                            }
                        }
                        // Element ids and names follow the "opt_grp_{ClientID}_{group}_{option}"
                        // pattern. The radio buttons of one group share the name
                        // "opt_grp_{ClientID}_{group}", which makes them exclusive.
                        xtw.WriteElementString("buttonId", "opt_grp_" + ClientID + "_" + i.ToString() + "_" + j.ToString());
                        // config:
                        if (iConfIndex > -1)
                        {
                            // With a configuration, the option whose id equals the first option id
                            // stored for this group in the configuration is marked selected.
                            xtw.WriteElementString("selected", Convert.ToString((_Config.Groups[iConfIndex].Options[0].Id == productData.OptionGroups[i].Options[j].Id)).ToLower());
                        }
                        else
                        {
                            xtw.WriteElementString("selected", Convert.ToString((j == 0)).ToLower());
                        }
                        xtw.WriteElementString("groupIndex", i.ToString());
                        xtw.WriteElementString("itemIndex", j.ToString());
                        xtw.WriteElementString("buttonName", "opt_grp_" + ClientID + "_" + i.ToString());
                        xtw.WriteElementString("buttonOnClick", "Jallavik_Ecommerce_ProductClass.GetObject('" + this.ClientID + "').UpdatePrice();");
                        xtw.WriteElementString("buttonKitTableGroupIndex", i.ToString());
                        xtw.WriteElementString("buttonKitTableItemIndex", j.ToString());
                        xtw.WriteElementString("name", RemoveHtmlTags(EkFunctions.HtmlDecode(productData.OptionGroups[i].Options[j].Name)));
                        // Absolute changes use the amount as is and show "(Add x)" or "(Subtract
                        // x)" when it is non-zero. Relative changes are a factor of the subtotal:
                        // for example, 0.1 on a 50.00 subtotal gives 5.00, with no info text. Any
                        // other type leaves the cell at zero.
                        switch (productData.OptionGroups[i].Options[j].PriceModificationType)
                        {
                            case EkEnumeration.PriceModificationType.Absolute:
                                _priceDelta[i][j] = productData.OptionGroups[i].Options[j].PriceModification;
                                if (productData.OptionGroups[i].Options[j].PriceModification != decimal.Zero)
                                {
                                    xtw.WriteElementString("priceModificationInfo", "(" + (productData.OptionGroups[i].Options[j].PriceModification > decimal.Zero ? "Add " : "Subtract ") + ECommerceControl.FormatCurrency(productData.OptionGroups[i].Options[j].PriceModification, CurrencyCulture) + ")");
                                }
                                break;
                            case EkEnumeration.PriceModificationType.Relative:
                                _priceDelta[i][j] = productData.OptionGroups[i].Options[j].PriceModification * decSubtotal;
                                break;
                        }
                        xtw.WriteElementString("optionsHiddenId", "opt_grp_" + ClientID + "_" + i.ToString() + "_" + j.ToString() + "_id");
                        xtw.WriteElementString("optionsHiddenName", "opt_grp_" + ClientID + "_" + i.ToString() + "_" + j.ToString() + "_id");
                        xtw.WriteElementString("optionsHiddenValue", productData.OptionGroups[i].Options[j].Id.ToString());
                        xtw.WriteEndElement();
                    }
                    xtw.WriteEndElement();
                    xtw.WriteEndElement();
                }
                xtw.WriteEndElement();

                xtw.WriteElementString("kitSubtotal", decSubtotal.ToString("#.00"));

                xtw.WriteElementString("optionsBasePriceHiddenId", "ekproductbaseprice" + ClientID);
                xtw.WriteElementString("optionsBasePriceHiddenName", "ekproductbaseprice" + ClientID);
                // Holds the raw sale price without the configuration modifier, unlike kitSubtotal.
                xtw.WriteElementString("optionsBasePriceHiddenValue", productData.Pricing.GetSalePriceByCurrencyId(1, _commerceSettings.CurrencyId).ToString());

                GeneratePricingTable(decSubtotal, xtw);
            }
        }
        /// <summary>
        /// Stores the base used for every cell and resets the table. It then starts the recursion
        /// at the last row of _priceDelta, so that row becomes the outermost array level.
        /// </summary>
        private void GeneratePricingTable(decimal basePrice, XmlTextWriter xtw)
        {
            _basePrice = basePrice;
            _pricingTable = string.Empty;
            this.BuildPricingTable(_priceDelta.GetLength(0) - 1, decimal.Zero);
            xtw.WriteElementString("pricingTable", _pricingTable);
        }

        /// <summary>
        /// Writes one nested array per row, with the outer level for the last group and the
        /// innermost for group 0. Each leaf is the formatted sum of the chosen deltas plus
        /// _basePrice. For example, group 0 = [0,5] and group 1 = [0,10] with base 50 give
        /// [['50','55'],['60','65']] in formatted currency. The leaf count is the product of all
        /// option counts, and no rows gives "[]".
        /// </summary>
        private void BuildPricingTable(int groupIndex, decimal offset)
        {
            _pricingTable += "[";

            if (groupIndex >= 0)
            {
                for (int j = 0; j < _priceDelta[groupIndex].GetLength(0); j++)
                {
                    decimal price = _priceDelta[groupIndex][j];

                    if (groupIndex > 0)
                    {
                        this.BuildPricingTable(groupIndex - 1, price + offset);
                    }
                    else
                    {
                        _pricingTable += "'" + ECommerceControl.FormatCurrency(price + offset + _basePrice, CurrencyCulture) + "'";
                    }

                    if (j < _priceDelta[groupIndex].GetLength(0) - 1)
                    {
                        _pricingTable += ",";
                    }
                }
            }
            _pricingTable += "]";
        }

        /// <summary>
        /// Linear search through the loaded configuration's groups for the id passed in, which is
        /// an option group id. It returns the first match, or -1 if none. It needs _Config to be
        /// non-null, which its only caller guarantees.
        /// </summary>
        private int GetConfigOptionIndex(long optionId)
        {
            int iConfIndex = -1;
            for (int i = 0; i < _Config.Groups.Count; i++)
            {
                if (_Config.Groups[i].Id == optionId)
                {
                    iConfIndex = i;
                    break;
                }
            }
            return iConfIndex;
        }

        // Strip out HTML tags
        private string RemoveHtmlTags(string inText)
        {
            // The lazy match stops at the first ">" and also spans newlines. For example, "a
            // <b>bold</b> word" becomes "a bold word".
            return Regex.Replace(inText, @"<(.|\n)*?>", string.Empty);
        }

        #endregion

        #region public methods

        /// <summary>
        /// Returns true if content needs to be invalidated (i.e. if we are redirecting
        /// to a basket).
        /// </summary>
        public bool RedirectToBasketPage()
        {
            // Only anonymous visitors outside design time with a cart template set are redirected.
            // Response.Redirect is told not to end the response, so the rest of the page lifecycle
            // still runs.
            bool success = false;
            if ((DesignTime == false) && (loggedInUserID <= 0) && (TemplateCart != null && TemplateCart.Length > 0))
            {
                string path = AddReturnCode(TemplateCart);

                success = true;
                this.Page.Response.Redirect(path, false);
            }
            return success;
        }

        /// <summary>
        /// Gets the path to the basket page, adding the return URL code.
        /// </summary>
        /// <returns></returns>
        public string GetBasketPage()
        {
            // Returns an empty string at design time or when no cart template is set.
            string path = "";
            if (DesignTime == false && TemplateCart != null && TemplateCart.Length > 0)
                path = AddReturnCode(TemplateCart);
            return path;
        }

        /// <summary>
        /// Called by ASP.NET after RaiseCallbackEvent. The prefix marks the packet for the client
        /// script, which receives the output that Fill produced during the callback.
        /// </summary>
        public string GetCallbackResult()
        {
            return RES_JALLAVIK_CALLBACK_PACKET_START + _callbackresult;
        }

        /// <summary>
        /// Parses the callback arguments (after FireFilterAjax) as a query string. It performs the
        /// requested basket action and then forces a full Fill, so the response shows the updated
        /// state. The action key includes ClientID, so only actions meant for this control instance
        /// are handled.
        /// </summary>
        public void RaiseCallbackEvent(string eventArgs)
        {
            this._ExecuteFillOnCallBack = true;
            this._callbackresult = "";
            eventArgs = FireFilterAjax(eventArgs);
            this._PostBackData = new System.Collections.Specialized.NameValueCollection();
            this._PostBackData = HttpUtility.ParseQueryString(eventArgs);

            // An unreadable or missing product id reads as 0.
            long pid = EkFunctions.ReadDbLong(_PostBackData["__ecmid"], 0);
            string action = _PostBackData["__ecmmsgaction" + this.ClientID];
            switch (action)
            {
                case "addvarianttobasket":
                    long varid = EkFunctions.ReadDbLong(_PostBackData["variantid"], 0);
                    Connection.AddVariantToBasket(pid, varid);
                    break;

                // An existing configuration id is updated with the selected item list; otherwise a
                // new configuration is created. The returned id stays local.
                case "addkittobasket":
                    string itemlist=_PostBackData["itemlist"];
                    long configid = EkFunctions.ReadDbLong(_PostBackData["config"], 0);
                    if (configid > 0)
                    {
                        configid = Connection.UpdateConfig(pid, configid, itemlist);
                    }
                    else
                    {
                        configid = Connection.AddConfig(pid, itemlist);
                    }
        
                    break;
            }
            // _ExecuteFillOnCallBack makes this Fill run regardless of dirty state, and ReadAll
            // uses the callback data stored above.
            this.Fill();
            // The fresh output is URL-encoded for transport, and callback wrapping is switched off
            // for this response.
            this._callbackresult = Markup.UrlEncode(this.Text);
            this.callbackwrap = false;
        }
        #endregion
    } // end Product class


}
