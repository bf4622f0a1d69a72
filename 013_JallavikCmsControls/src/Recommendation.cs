/*
 * Displays the cross-sell or up-sell recommendations of one catalog product as XSLT-rendered HTML,
 * either on a normal page render or through an ASP.NET client callback. Fill drives the work:
 * ReadAll switches the content language, fetches the items for ProductID with the shared paging
 * info and reads optional markup; BuildOutput has CreateXml assemble an XML document that
 * ProcessXml transforms into Text; SetClean ends the cycle. ProductID comes from DefaultProductID
 * or from the query-string parameter named by DynamicProductParameter. Property setters mark the
 * control dirty so the next Fill rebuilds, and a callback forces a Fill and returns the
 * URL-encoded Text.
 */
using System;
using System.Web.UI;
using System.ComponentModel;
using Jallavik.Cms.Commerce;
using System.Collections.Specialized;
using Jallavik.Cms;
using Jallavik.Cms.Content;
using Jallavik.Cms.Common;
using Jallavik.Cms.API;
using System.Web.UI.WebControls.WebParts;


namespace Jallavik.Cms.Controls
{
    [
    DefaultProperty("DefaultProductID"),
    ToolboxData("<{0}:Recommendation runat=server></{0}:Recommendation>")
    ]
    public class Recommendation : ECommerceControl, ICallbackEventHandler
    {
        protected XsltOverride _OverrideXslt;
        private long _ObjectId;
        private MarkupData _markupdata;
        /// <summary>
        /// Holds the content language saved by SetContentLanguage when LanguageID overrides it; 0
        /// means nothing was saved, and ResetContentLanguage then leaves the language alone.
        /// </summary>
        int m_LangIDBak = 0;
        /// <summary>
        /// Form values handed to Markup.ReadMarkup: the parsed callback arguments during a
        /// callback, otherwise the current request's Params, filled lazily in ReadAll.
        /// </summary>
        System.Collections.Specialized.NameValueCollection PostBackData = null;
        /// <summary>
        /// Set by RaiseCallbackEvent so that Fill runs during a callback even when the control is
        /// clean or CallBackCheck fails.
        /// </summary>
        bool _ExecuteFillOnCallBack = false;

        #region constructor

        public Recommendation()
        {
            // This assignment goes through the DisplayXslt override below, which can expand the
            // bare default name to the commerce XSLT path.
            ControlName = "Recommendation";
            DisplayXslt = "Recommendation.xsl";
            _stylesheet =
                EkWebControl.GetFilenameFromPath(EkWebControl.GetEnumDescription(API.Css.ManagedStyleSheet.Recommendation));
            // Paging starts on page 1 with RecordsPerPage 0, the PageSize default;
            // GetRecommendations receives this object by reference and can update the totals.
            _pagingInfo.CurrentPage = 1;
            _pagingInfo.RecordsPerPage = 0;
            _pagingInfo.TotalPages = 0;
            _pagingInfo.TotalRecords = 0;
        }
        #endregion
       
        #region initialization of properties

        bool WrapMe = true;

        [
        Category("Jallavik"),
        TypeConverter(typeof(int)),
        Description("Specify the number of items to show per page when a site visitor views recommendations. If the number of items exceeds the quantity defined in this property, the list is paged and the site visitor can use the paging navigation system to move through the list."),
        DefaultValue(0)

        ]
        public int PageSize
        {
            get
            {
                return _pagingInfo.RecordsPerPage;
            }
            set
            {
                // Negative and unchanged values are ignored without marking the control dirty;
                // setting -5 leaves PageSize as it was.
                if (value != _pagingInfo.RecordsPerPage)
                {
                    if (value >= 0)
                    {
                        _pagingInfo.RecordsPerPage = value;
                        SetDirty();
                    }
                }
            }
        }

        // Recommendation data
        protected int pageSize;
        protected int pageIndex = 1;
        protected int totalrec;
        protected int totalPages;

        /// <summary>
        /// Backing array shared by Recommendations and EkItem; ReadAll replaces it and CreateXml
        /// renders it.
        /// </summary>
        private RecommendationItemData[] _recommendations;

        [
        Bindable(true),
        Browsable(false),
        Category("Jallavik"),
        Description("An Array of Recommendations.")

        ]
        public RecommendationItemData[] Recommendations
        {
            get
            {
                return _recommendations;
            }
            set
            {
                _recommendations = value;
            }
        }

        protected EkEnumeration.RecommendationType _rectype;
        /// <summary>
        /// Set at the end of every ReadAll, even at design time or after an error, so CreateXml
        /// does not read again in the same cycle.
        /// </summary>
        private bool _isRead = false;

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(EkEnumeration.RecommendationType.CrossSell),
        Description("The type of recommendation to show. Choices are CrossSell and Upsell.")

        ]
        public EkEnumeration.RecommendationType RecommendationType
        {
            get
            {
                return _rectype;
            }
            set
            {
                // Unlike DefaultProductID, this setter marks the control dirty even when the value
                // does not change.
                SetDirty();
                _rectype = value;
                DesignTimeFill();
            }
        }

        #endregion

        #region other display properties

        // Display properties
        private string _dynamicProductParameter = "id";

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue("id"),
        TypeConverter(typeof(DynamicContentIDTypeConverter)),
        Description("The QueryString parameter name which is used to pass the product ID to the product details page. For example, if your QueryString parameter for products is PID, enter that in this property. Then, when site visitors click a product’s title, this parameter is passed with the product’s ID to the product details page."),
        Personalizable(true)
        ]
        public string DynamicProductParameter
        {
            get
            {
                return _dynamicProductParameter;
            }
            set
            {
                // Parameters are not allowed to have spaces or numbers.
                CheckForSpecialChars("DynamicProductParameter", value);
                _dynamicProductParameter = value;
            }
        }

        [
        Bindable(true),
        Category("Jallavik"),
        Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
        DefaultValue(0),
        Personalizable(true)

        ]
        public new virtual double CacheInterval
        {
            get
            {
                return base.CacheInterval;
            }
            set
            {
                // Only a real change marks the control dirty and refreshes the design-time view.
                if (base.CacheInterval != value)
                {
                    base.CacheInterval = value;
                    SetDirty(); DesignTimeFill();
                }
            }
        }

        [
        Bindable(true),
        Category("Jallavik"),
        Description("Specify an external XSLT file to render the control. By default, the control uses Recommendation.xsl. This file is located in [SiteRoot]\\Workarea\\Xslt\\Commerce"),
        TypeConverter(typeof(XsltRecTypeConverter)),
        DefaultValue("Recommendation.xsl"),
        Personalizable(true)

        ]
        public override string DisplayXslt
        {
            get
            {
                return base.DisplayXslt;
            }
            set
            {
                if (base.DisplayXslt != value)
                {
                    base.DisplayXslt = value;

                   
                    // The comparison ignores case and surrounding spaces, but the stored string is
                    // prefixed unchanged: " Recommendation.XSL " becomes CommerceXslPath() + "
                    // Recommendation.XSL ". Any other name is used as given.
                    if ("recommendation.xsl" == base.DisplayXslt.ToLower().Trim())
                    {
                        base.DisplayXslt = CommerceXslPath() + base.DisplayXslt;
                    }
                    SetDirty();
                }
            }
        }

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(0),
        Description("Enter a default product ID that contains either cross sell or up sell items. To make the server control dynamic, enter zero (0) in this property and set the DynamicProductParameter to QueryString parameter used to pass the product’s ID.")

        ]
        public long DefaultProductID
        {
            get
            {
                return _ObjectId;
            }
            set
            {
                if (_ObjectId != value)
                {
                    SetDirty();
                    _ObjectId = value;
                    DesignTimeFill();
                }
            }
        }

        // Recommendation display properties
        private string _templateCart = string.Empty;
        private string _dynamicCartParameter = "product";
        private string _stylesheet = string.Empty;

        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("The URL to navigate to when the site visitor clicks the \"Add to Cart\" button. This path can be relative or absolute. When a path is entered, the \"Add to Cart\" button appears next to the item and allows a site visitor to add the item directly to their cart."),
        DefaultValue("")

        ]
        public string TemplateCart
        {
            get
            {
                return _templateCart;
            }
            set
            {
                // Null is stored as an empty string, which CreateXml treats as no cart link; every
                // assignment marks the control dirty, changed or not.
                if (value != null)
                    _templateCart = value;
                else
                    _templateCart = string.Empty;
                SetDirty();
            }
        }

        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("The QueryString parameter name which is used to pass the product ID to the Cart server control. For example, if your QueryString parameter for products is Product, enter that in this property. Then, when site visitors click the \"Add to Cart\" button, this parameter is passed with the product’s ID Web form containing the Cart server control."),
        DefaultValue("product")

        ]
        public string DynamicCartParameter
        {
            get
            {
                return _dynamicCartParameter;
            }
            set
            {
                if (value != null)
                    _dynamicCartParameter = value;
                else
                    _dynamicCartParameter = string.Empty;
                SetDirty();
            }
        }

        [
        Category("Jallavik"),
        Description("Specify the location of a style sheet to use for the recomendation. Set the location relative to the site root folder."),
        TypeConverter(typeof(RecommendationCssTypeConverter)),
        DefaultValue("Workarea/csslib/Commerce/Recommendation.css")

        ]
        public string Stylesheet
        {
            get
            {
                return _stylesheet;
            }
            set
            {
                // No SetDirty here: the stylesheet is only read in OnInit to register the CSS
                // link, so a value set after OnInit has no effect on that link.
                _stylesheet = value;
            }
        }

        /// <summary>
        /// EkItem and Recommendations share the same backing array, so setting either one replaces
        /// what CreateXml renders.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("Returns Array of Recommendation data."),
        Browsable(false),
        Personalizable(true)

        ]
        public RecommendationItemData[] EkItem
        {
            get
            {
                return _recommendations;
            }
            set
            {
                _recommendations = value;
            }
        }

        // Product display
        private PagingInfo _pagingInfo = new PagingInfo();
        private string _templateProduct = string.Empty;

        [
        Category("Jallavik"),
        TypeConverter(typeof(string)),
        Description("Specify the URL that contains the Product server control. This allows a site visitor to see the details of the product when the product link is clicked. This path can be relative or absolute."),
        DefaultValue("")

        ]
        public string TemplateProduct
        {
            get
            {
                return _templateProduct;
            }
            set
            {
                // Null is handled as in TemplateCart; an empty value makes GetProductLink fall
                // back to each item's quick link.
                if (value != null)
                    _templateProduct = value;
                else
                    _templateProduct = string.Empty;
                SetDirty();
            }
        }
        #endregion

        #region control functions

        /// <summary>
        /// With LanguageID 0 the API language is kept and copied to apiSupport; otherwise the
        /// current API language is saved in m_LangIDBak and replaced by LanguageID. ReadAll pairs
        /// this call with ResetContentLanguage.
        /// </summary>
        protected void SetContentLanguage()
        {
            if (this.LanguageID == 0)
            {
                // LanguageID not set in control
                base.Connection.api.ContentLanguage = base.Connection.api.ContentLanguage;
                base.Connection.apiSupport.ContentLanguage = base.Connection.api.ContentLanguage;
            }
            else
            {
                // Use LanguageID for ContentLanguage.
                m_LangIDBak = base.Connection.api.ContentLanguage;
                base.Connection.api.ContentLanguage = LanguageID;
            }
        }

        protected void ResetContentLanguage()
        {
            if (m_LangIDBak != 0)
            {
                base.Connection.api.ContentLanguage = m_LangIDBak;
            }
        }

        /// <summary>
        /// With DynamicProductParameter "id", a request ?id=42 yields 42, while ?id=abc or no id
        /// yields DefaultProductID; design time and a static parameter always use DefaultProductID.
        /// </summary>
        protected long ProductID
        {
            get
            {
                long iReturnValue = 0;
                if (DesignTime == true)
                {
                    iReturnValue = DefaultProductID;
                }
                else
                {
                    if (Static == true)
                    {
                        iReturnValue = DefaultProductID;
                        return iReturnValue;
                    }
                    iReturnValue = GetProductIDParameter();
                    if (iReturnValue == 0)
                    {
                        iReturnValue = DefaultProductID;
                    }
                }
                return iReturnValue;

            }
        }

        protected void ReadAll()
        {
            if (DesignTime == false)
            {
                // Normal read
                try
                {
                    SetContentLanguage();

                    // A ProductID of 0 or less skips the lookup and renders an empty list.
                    if (ProductID > 0)
                    {
                        _recommendations = Connection.GetRecommendations(ProductID, base.Connection.api.ContentLanguage, _rectype, ref _pagingInfo);
                    }
                    else
                    {
                        _recommendations = new RecommendationItemData[] { };
                    }

                    if (MarkupLanguage.Length > 0)
                    {
                        // PostBackData already filled by a callback is kept, so the markup sees
                        // the callback arguments rather than the request.
                        if ((PostBackData == null && RunTime == true))
                        {
                            PostBackData = System.Web.HttpContext.Current.Request.Params;
                        }
                        _markupdata = Markup.ReadMarkup(MarkupLanguage, "Recommendation", Page, PostBackData);
                    }

                    ResetContentLanguage();
                }
                catch (Exception exc)
                {
                    // Errors are logged and kept in _Error instead of being thrown; if the lookup
                    // fails, the list keeps whatever value it had before.
                    LogError(exc);
                    _Error = exc.Message;
                }
            }
            _isRead = true;
        }

        private long GetProductIDParameter()
        {
            try
            {
                // Convert.ToInt64 throws on text that is not a whole number or does not fit in a
                // long; the empty catch turns that into 0, which ProductID treats as missing.
                if ((this.Page.Request.QueryString[DynamicProductParameter] != null))
                    return Convert.ToInt64(this.Page.Request.QueryString[DynamicProductParameter]);
            }
            catch
            { }
            return 0;
        }

        protected bool Static
        {
            get
            {
                DynamicContentIDTypeConverter d = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection coll = new TypeConverter.StandardValuesCollection(d.GetStandardValues());
                // The parameter counts as static when it matches the second standard value of
                // DynamicContentIDTypeConverter or is blank; ProductID then ignores the query
                // string.
                if (coll[1].ToString() == this.DynamicProductParameter.Trim() || this.DynamicProductParameter.Trim() == string.Empty)
                    return true;
                return false;
            }
        }

        protected override void OnInit(EventArgs e)
        {
            DoInitFill = false;
            // The CSS link is registered only on a real page request, not in the designer, when
            // locked or during a callback.
            if (!Locked && RunTime && !this.Page.IsCallback)
            {
                AddCssLink(this.Stylesheet, Jallavik.Cms.API.Css.ManagedStyleSheet.Recommendation);
            }
            base.OnInit(e);
        }

        public override void Fill()
        {
            // Normally Fill runs only when a property change has marked the control dirty and
            // CallBackCheck allows it; a callback overrides both through _ExecuteFillOnCallBack.
            // ReadAll must come before BuildOutput, which renders the data it loads, and SetClean
            // then stops repeat fills until the next change.
            if ((Dirty && CallBackCheck()) || this._ExecuteFillOnCallBack)
            {
                _FillCount = _FillCount + 1;
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }

        public override string Wrap(string Html)
        {
            return Html;
        }

        protected override void Render(HtmlTextWriter writer)
        {
            if (!Locked && RunTime && !this.Page.IsCallback)
            {
                string BuildScript = "";
                if (this.MarkupLanguage != "")
                {
                    BuildScript = Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
                }
            }
            base.Render(writer);
        }

        #endregion

        #region function

        protected override void BuildOutput()
        {
            if (RunTime == true)
            {
                // Output is built only while Text is empty, so Text that is already set is
                // rendered as is and not rebuilt.
                if (Text.Trim() == string.Empty)
                {
                    try
                    {
                        CreateXml();
                        ProcessXml();
                        // Replacement runs on the transformed text, so the stylesheet may place
                        // these tokens anywhere in its output.
                        Text = Text.Replace("[[ekproductID]]", ProductID.ToString());
                        Text = Text.Replace("[[ekclientid]]", this.ClientID);
                        Text = Text.Replace("[[ekapppath]]", AppPath());
                        Text = Text.Replace("[[ekimgpath]]", AppImgPath());
                    }
                    catch (WsDneException)
                    {
                        // A WsDneException falls back to DesignTimeParse text naming the control
                        // and product ID, without logging.
                        Text = DesignTimeParse(ControlName + "[ProductID=" + ProductID + "]");
                    }
                    catch (NullReferenceException) // xml maybe blank
                    {
                        Text = DesignTimeParse(ControlName + "[ProductID=" + ProductID + "]");

                    }
                    catch (Exception exc)
                    {
                        // Any other failure gets the same fallback with an error suffix and is
                        // also logged and stored in _Error.
                        Text = DesignTimeParse(ControlName + "[ProductID=" + ProductID + "] - error occured");
                        LogError(exc);
                        _Error = exc.Message;
                    }
                }
            }
            else
            {
                base.BuildOutput();
            }
        }

        public override string ToString()
        {
            string html;
            if (WrapMe)
            {
                html = Text;
            }
            else
            {
                html = Text;
            }
            return html;
        }

        /// <summary>
        /// With TemplateProduct "products.aspx?cat=2", DynamicProductParameter "id" and id "15",
        /// the link is "products.aspx?cat=2&amp;id=15"; without a "?" in the template the separator
        /// is "?". An empty TemplateProduct keeps the item's own quick link.
        /// </summary>
        protected string GetProductLink(string quickLink, string id)
        {
            if (String.IsNullOrEmpty(this.TemplateProduct))
                return quickLink;

            return this.TemplateProduct + (this.TemplateProduct.Contains("?") ? "&" : "?") + this.DynamicProductParameter + "=" + id;
        }

        protected override void CreateXml()
        {
            try
            {
                // Used to set the _isRead flag
                if (!_isRead) { ReadAll(); }
                if (this.XmlIsDirty)
                {
                    System.Text.StringBuilder outputXml = new System.Text.StringBuilder();
                    outputXml.Append("<root>");
                    outputXml.Append("<controlId>" + this.ClientID + "</controlId>");
                    outputXml.Append("<sitePath>" + this.SitePath() + "</sitePath>");
                    outputXml.Append("<appPath>" + this.AppPath() + "</appPath>");
                    outputXml.Append("<appImagePath>" + this.AppImgPath() + "</appImagePath>");
                    outputXml.Append("<isLoggedIn>" + this.GetBoolString(this.IsLoggedIn()) + "</isLoggedIn>");
                    outputXml.Append("<currencyCharacter>" + CurrencyCulture + "</currencyCharacter>");
                    outputXml.Append("<recommendationType>" + _rectype.GetHashCode().ToString() + "</recommendationType>");
                    outputXml.Append(CreateXmlForResourceStrings());
                    outputXml.Append(LoadCustomXml());
                    outputXml.Append("<recommendations>");
                    // A null list still produces an empty recommendations element, so the XSLT
                    // always finds that node.
                    if (_recommendations != null)
                    {
                        for (int ctr = 0; ctr < _recommendations.Length; ctr++)
                        {
                            outputXml.Append("<recommendation>");
                            outputXml.Append("<displayOrder>").Append(_recommendations[ctr].DisplayOrder.ToString()).Append("</displayOrder>");
                            outputXml.Append("<entryId>").Append(_recommendations[ctr].EntryId.ToString()).Append("</entryId>");
                            outputXml.Append("<entryLanguage>").Append(_recommendations[ctr].EntryLanguage.ToString()).Append("</entryLanguage>");
                            outputXml.Append("<entryType>").Append(_recommendations[ctr].EntryType.GetHashCode().ToString()).Append("</entryType>");
                            outputXml.Append("<entryTypeName>").Append(Enum.GetName(typeof(Jallavik.Cms.Common.EkEnumeration.CatalogEntryType), _recommendations[ctr].EntryType)).Append("</entryTypeName>");
                            // Html, summary and title are inserted as raw text, so they must be
                            // well-formed XML fragments for the built string to stay valid XML.
                            outputXml.Append("<html>").Append(_recommendations[ctr].Html).Append("</html>");
                            outputXml.Append("<id>").Append(_recommendations[ctr].Id.ToString()).Append("</id>");
                            outputXml.Append("<image>").Append(_recommendations[ctr].Image).Append("</image>");
                            // The corrected thumbnail is written back into the item, so the array
                            // keeps the corrected name after rendering.
                            _recommendations[ctr].ImageThumbnail = EkFunctions.CorrectThumbnailExtension(_recommendations[ctr].ImageThumbnail);
                            outputXml.Append("<imageThumbnail>").Append(_recommendations[ctr].ImageThumbnail).Append("</imageThumbnail>");
                            outputXml.Append("<media>");
                            outputXml.Append(GetMediaXML(_recommendations[ctr].Media,_recommendations[ctr].Image));
                            outputXml.Append("</media>");
                            // Both prices use the site's commerce currency and pass through
                            // FormatCurrency; listPrice holds the sale-price lookup and msrp the
                            // list price.
                            outputXml.Append("<listPrice>").Append(FormatCurrency(_recommendations[ctr].Pricing.GetSalePriceByCurrencyId(1,this.Connection.api.RequestInformationRef.CommerceSettings.CurrencyId))).Append("</listPrice>");
                            outputXml.Append("<msrp>").Append(this.FormatCurrency(_recommendations[ctr].Pricing.GetListPriceByCurrencyId(this.Connection.api.RequestInformationRef.CommerceSettings.CurrencyId))).Append("</msrp>");
                            outputXml.Append("<summary>").Append(_recommendations[ctr].Summary).Append("</summary>");
                            outputXml.Append("<title>").Append(_recommendations[ctr].Title).Append("</title>");
                            outputXml.Append("<type>").Append(_recommendations[ctr].Type).Append("</type>");
                            outputXml.Append("<typeName>").Append(Enum.GetName(typeof(Jallavik.Cms.Common.EkEnumeration.RecommendationType), _recommendations[ctr].Type)).Append("</typeName>");
                            // Links are HTML-encoded so that a "&" in the query string is escaped
                            // inside the XML.
                            outputXml.Append("<productLink>").Append(EkFunctions.HtmlEncode(GetProductLink(_recommendations[ctr].Quicklink, _recommendations[ctr].EntryId.ToString()))).Append("</productLink>");
                            // Bundles never get an add-to-cart link. For other entries,
                            // TemplateCart "cart.aspx", DynamicCartParameter "product" and entry
                            // 42 give "cart.aspx?product=42"; an empty TemplateCart gives an empty
                            // element.
                            if (_recommendations[ctr].EntryType != Cms.Common.EkEnumeration.CatalogEntryType.Bundle)
                            {
                                outputXml.Append("<addToCartLink>").Append(EkFunctions.HtmlEncode((this.TemplateCart.Length > 0 ? this.TemplateCart + (this.TemplateCart.Contains("?") ? "&" : "?") + this.DynamicCartParameter + "=" + _recommendations[ctr].EntryId.ToString() : ""))).Append("</addToCartLink>");
                            }
                            else
                            {
                                outputXml.Append("<addToCartLink></addToCartLink>");
                            }
                            outputXml.Append("</recommendation>");
                        }
                    }
                    outputXml.Append("</recommendations>");
                    outputXml.Append("</root>");
                    LoadXmlDoc(outputXml.ToString());
                }
            }
            catch (Exception exc)
            {
                // Any exception while building or loading the XML is logged and kept in _Error
                // rather than thrown.
                LogError(exc);
                _Error = exc.Message;
            }
        }

        /// <summary>
        /// Localized labels from GetMessage go to the XSLT under resourceStrings, so the stylesheet
        /// does not hard-code these texts.
        /// </summary>
        protected string CreateXmlForResourceStrings()
        {
            System.Text.StringBuilder resourceStr= new System.Text.StringBuilder();

            resourceStr.Append("<resourceStrings>");
            resourceStr.Append("<youMightAlsoLike>" + GetMessage("lbl you might also like") + "</youMightAlsoLike>");
            resourceStr.Append("<wantToUpgrade>" + GetMessage("lbl want to upgrade") + "</wantToUpgrade>");
            resourceStr.Append("<addToCart>" + GetMessage("lbl add to cart") + "</addToCart>");
            resourceStr.Append("<internalErrorOccurred>" + GetMessage("lbl an internal error occurred") + "</internalErrorOccurred>");
            resourceStr.Append("</resourceStrings>");

            return resourceStr.ToString();
        }
        #endregion

        #region callback
        /// <summary>
        /// Holds the reply between the two ICallbackEventHandler calls: ASP.NET calls
        /// RaiseCallbackEvent first and then GetCallbackResult.
        /// </summary>
        string _callbackresult = "";

        public string GetCallbackResult()
        {
            return _callbackresult;
        }

        public void RaiseCallbackEvent(string eventArgs)
        {
            long actionId;

            // The arguments pass through FireFilterAjax before parsing, and its return value
            // replaces them.
            eventArgs = FireFilterAjax(eventArgs);
            _callbackresult = "";
            PostBackData = new NameValueCollection();
            // Parsed as a query string, the arguments replace PostBackData, which ReadAll then
            // hands to the markup instead of the request's Params.
            this.PostBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);
            actionId = Convert.ToInt64(PostBackData["__ecmid"]);
            _ExecuteFillOnCallBack = true;
            
            Fill();
            // Fill has just rebuilt Text; it is URL-encoded before GetCallbackResult returns it.
            _callbackresult = Markup.UrlEncode(this.Text);
            callbackwrap = false;
        }
        #endregion
    }
}
