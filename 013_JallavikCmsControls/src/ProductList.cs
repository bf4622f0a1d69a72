/*
 * Renders a paged, sortable list of commerce catalog entries as an ASP.NET server control.
 * Properties set the source (catalog, collection, catalog list, taxonomy, taxonomy list or ID
 * list), the sort, the paging and the presentation, and setting them marks the control dirty. Fill
 * then calls BuildOutput, which either restores an application-cache entry or calls
 * BuildProductListUI. That path fetches entries through CatalogEntry and assembles one XML
 * document of common settings, resource strings, products with variants, paging and filters. In
 * the browser, script registered during OnInit drives paging and sorting through
 * RaiseCallbackEvent, which rebuilds the output and packs it for GetCallbackResult.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml;
using System.Text.RegularExpressions;

using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Cache;
using Jallavik.Cms.Controls;

using System.IO;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// ProductList control; implementing ICallbackEventHandler lets client script request another
    /// page or sort order through an ASP.NET callback instead of a full postback.
    /// </summary>
    [ToolboxData("<{0}:ProductList runat=server></{0}:ProductList>")]
    [DefaultProperty("DefaultProductListID")]
    public class ProductList : ECommerceControl, ICallbackEventHandler
    {
        #region ' Members
        /// <summary>
        /// Starts as Xslt and is set back to Xslt whenever DisplayXslt changes; PrepBuildUI throws
        /// for Ekml.
        /// </summary>
        private OutputMethod _outputMethod = OutputMethod.Xslt;

        /// <summary>
        /// Any non-empty text here puts the control into error state: it is written into the XML
        /// error elements and makes RaiseCallbackEvent take its error branch on the next pass.
        /// </summary>
        private string _errorMessage = string.Empty;
        /// <summary>
        /// Chooses whether ToString passes Text through Wrap.
        /// </summary>
        private bool _WrapMe = true;
        private string _stylesheet = string.Empty;
        private string _templateProduct = string.Empty;
        /// <summary>
        /// Holds the variant XML of the product currently being written by CreateXmlForProducts and
        /// is overwritten for each product.
        /// </summary>
        private string _variantxml = string.Empty;
        /// <summary>
        /// Current page, page size and totals; the constructor starts it at page 1 with 10 records
        /// per page, and each product fetch recomputes the totals.
        /// </summary>
        private PagingInfo _pagingInfo = new PagingInfo();

        /// <summary>
        /// Stored source ID; the SourceId getter can return a query-string value in its place.
        /// </summary>
        private long _sourceId;
        private ECommerceControl.SourceObjectType _sourceType;
        private string _displayXslt;
        /// <summary>
        /// Entries from the last fetch or restored from the cache; exposed as EkItems and handed to
        /// the View event.
        /// </summary>
        private List<EntryData> _entryList;
        private SortModes _sortMode = SortModes.Title;
        private int _pageSpan;

        /// <summary>
        /// Packet built by RaiseCallbackEvent and returned, prefixed, by GetCallbackResult; ASP.NET
        /// calls the first before the second in a callback, so this field carries the result
        /// between them.
        /// </summary>
        private string _callbackresult = String.Empty;
        /// <summary>
        /// Parsed arguments of the current callback request.
        /// </summary>
        private NameValueCollection _callBackData;
        private string _ajaxImage = String.Empty;
        private EntryProperty _orderByField = EntryProperty.Title;
        private EkEnumeration.OrderByDirection _orderByDirection = EkEnumeration.OrderByDirection.Ascending;
        private bool _useMsAjax = false;

        /// <summary>
        /// Comma-separated IDs read by the list source types; the IdList setter turns semicolons
        /// into commas before storing.
        /// </summary>
        private string _ObjectIdList = "0";
        private int _taxonomyDepth = 0;
        private string _dynamicParameter = string.Empty;
        /// <summary>
        /// Cache key built by GetIdentifier on its first call and returned by every later call on
        /// this instance.
        /// </summary>
        private string _identifier = string.Empty;
        private bool _recursive;
        /// <summary>
        /// Query criteria; when null at fetch time CreateXmlForProducts builds default criteria
        /// from the control's properties, otherwise the assigned criteria are used unchanged.
        /// </summary>
        private Criteria<EntryProperty> criteria;
        /// <summary>
        /// CatalogEntry API created at each product fetch; CreateVariantXml and
        /// GetRecursiveIdCriteria use it, so they only work after CreateXmlForProducts has set it.
        /// </summary>
        private CatalogEntry cat;
        /// <summary>
        /// One-row jagged array holding the sale price of each variant of the last product written
        /// by CreateVariantXml.
        /// </summary>
        private decimal[][] _priceDelta;
        private bool _getAnalyticsData = false;

        #endregion

        #region ' Events
        /// <summary>
        /// Raised after each product fetch with the source, the sort actually used and the fetched
        /// entries, before any product XML is written.
        /// </summary>
        public event ViewControlEventHandler View;
        #endregion

        #region Constructor
        /// <summary>
        /// Picks the default managed style sheet by the requesting browser's name at run time: the
        /// ProductList sheet when it is "ie", otherwise the ProductListFF sheet, and the
        /// ProductList sheet at design time. DisplayXslt and LoadingImage are assigned through
        /// their properties so the default names get their path prefixes. Paging starts at page 1
        /// with 10 rows per page and zero totals.
        /// </summary>
        public ProductList() : base()
        {
            if (RunTime)
            {
                // The browser name is lower-cased so the comparison does not depend on case.
                if (HttpContext.Current.Request.Browser.Browser.ToLowerInvariant() == "ie")
                {
                    _stylesheet = _stylesheet.Length > 0 ? _stylesheet : EkWebControl.GetFilenameFromPath((EkWebControl.GetEnumDescription(Jallavik.Cms.API.Css.ManagedStyleSheet.ECommerce_ProductList)));
                }
                else
                {
                    _stylesheet = _stylesheet.Length > 0 ? _stylesheet : EkWebControl.GetFilenameFromPath((EkWebControl.GetEnumDescription(Jallavik.Cms.API.Css.ManagedStyleSheet.ECommerce_ProductListFF)));
                }
            }
            else
            {
                _stylesheet = _stylesheet.Length > 0 ? _stylesheet : EkWebControl.GetFilenameFromPath((EkWebControl.GetEnumDescription(Jallavik.Cms.API.Css.ManagedStyleSheet.ECommerce_ProductList)));
            }
            ControlName = "ProductList";

            DisplayXslt = "ProductList.xsl";
            WrapTag = "div";
            LoadingImage = "ajax-loader_circle_lg.gif";

            _pagingInfo.CurrentPage = 1;
            _pagingInfo.RecordsPerPage = 10;
            _pagingInfo.TotalPages = 0;
            _pagingInfo.TotalRecords = 0;
        }
        #endregion

        #region "  IProperty"
        /// <summary>
        /// The setter ignores empty input and unchanged values; a changed list marks the control
        /// dirty and refills at design time. Example: "12;15" is stored as "12,15", from which
        /// GetIdList later yields 12 and 15.
        /// </summary>
        [Category("Jallavik"),
        Bindable(true),
        Personalizable(true),
        WebBrowsable(true),
        DefaultValue("0"),
        Description("Enter a comma separated list of IDs when the SourceType property is set to IdList, TaxonomyList or CatalogList.")
        ]
        public string IdList
        {
            get { return (_ObjectIdList); }
            set
            {
                if (_ObjectIdList != value)
                {
                    if (value.Length > 0)
                    {
                        if (value.IndexOf(";") != -1)
                            value = value.Replace(";", ",");
                        _ObjectIdList = value;
                        SetDirty();
                        DesignTimeFill();
                    }
                }

            }
        }

        /// <summary>
        /// Assigning criteria here bypasses the default criteria: CreateXmlForProducts then passes
        /// them straight to GetList, so SourceType, SourceId, SortMode, the control's paging and
        /// IncludeAnalyticsData are not applied.
        /// </summary>
        [Category("Jallavik"), Browsable(false),
        ]
        public Criteria<EntryProperty> ProductCriteria
        {
            get { return (criteria); }
            set
            {
                if (criteria != value)
                {
                    criteria = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// At run time the setter maps the bare name productlist.css, matched after lower-casing
        /// and trimming, to the application path plus the ProductList or ProductListFF managed
        /// sheet chosen by browser name; any other value is stored unchanged.
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(ProductListCssTypeConverter)),
        DefaultValue("Workarea/csslib/Commerce/ProductListIE.css"),
        Description("Specify the path to a style sheet for use with this server control. The location can be relative or absolute.")]
        public string Stylesheet
        {
            get { return _stylesheet; }
            set
            {
                _stylesheet = value;

                if ("productlist.css" == _stylesheet.ToLower().Trim() && RunTime && HttpContext.Current.Request.Browser.Browser.ToLowerInvariant() == "ie")
                {
                    _stylesheet = AppPath() + (EkWebControl.GetEnumDescription(Jallavik.Cms.API.Css.ManagedStyleSheet.ECommerce_ProductList));
                }
                if ("productlist.css" == _stylesheet.ToLower().Trim() && RunTime && HttpContext.Current.Request.Browser.Browser.ToLowerInvariant() != "ie")
                {
                    _stylesheet = AppPath() + (EkWebControl.GetEnumDescription(Jallavik.Cms.API.Css.ManagedStyleSheet.ECommerce_ProductListFF));
                }
            }
        }

        /// <summary>
        /// A new value marks the control dirty and switches the output method back to XSLT. The
        /// bare default name, matched after lower-casing and trimming, is prefixed with
        /// CommerceXslPath so the stored value becomes a full path; any other value is kept as
        /// given.
        /// </summary>
        [Category("Jallavik"),
        Bindable(true),
        DefaultValue("ProductList.xsl"),
        TypeConverter(typeof(XsltProductListTypeConverter)),
        Description("Specify an external XSLT file to render the control. By default, the control uses ProductList.xsl. This file is located in [SiteRoot]\\Workarea\\Xslt\\Commerce")]
        public override string DisplayXslt
        {
            get { return _displayXslt; }
            set
            {
                if (_displayXslt != value)
                {
                    _displayXslt = value;
                    if ("productlist.xsl" == _displayXslt.ToLower().Trim())
                    {
                        _displayXslt = CommerceXslPath() + _displayXslt;
                    }
                    SetDirty();
                    _outputMethod = OutputMethod.Xslt;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Only the exact default file name, compared case-sensitively, is prefixed with the
        /// application image path; other values are stored as given. Every assignment marks the
        /// control dirty, even when the value is unchanged.
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(string)),
        DefaultValue("ajax-loader_circle_lg.gif"),
        Description("Image to show while Ajax is fetching data (defaults to \"ajax-loader_circle_lg.gif\").")]
        public string LoadingImage
        {
            get { return (_ajaxImage); }
            set
            {
                _ajaxImage = value;
                if ("ajax-loader_circle_lg.gif" == _ajaxImage)
                {
                    _ajaxImage = AppImgPath() + _ajaxImage;
                }
                SetDirty();
            }
        }

        /// <summary>
        /// Written into the urlProduct element of the XML; this setter does not mark the control
        /// dirty.
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(string)),
        DefaultValue(""),
        Description("Specify the URL that contains the Product server control. This allows a site visitor to see the details of the product when the product link is clicked.")
        ]
        public string TemplateProduct
        {
            get { return _templateProduct; }
            set { _templateProduct = value; }
        }

        /// <summary>
        /// Selects which branch of CreateXmlForProducts fetches the entries; it has no effect when
        /// ProductCriteria were supplied.
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(ECommerceControl.SourceObjectType)),
        DefaultValue("SourceObjectType.Catalog"),
        Description("The type of source being used to create the list. Choices are: Catalog, CatalogList, Taxonomy, TaxonomyList and IdList."),
        Personalizable(true)]
        public ECommerceControl.SourceObjectType SourceType
        {
            get { return (_sourceType); }
            set
            {
                if (_sourceType != value)
                {
                    _sourceType = value;
                    SetDirty();
                }
            }
        }

        /// <summary>
        /// Passed to GetTaxonomyEntryList for the Taxonomy source; when Recursive is true, that
        /// fetch overwrites this value with 1.
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(int)),
        DefaultValue(0),
        Description("Enter the number of taxonomy levels to retrieve below each taxonomy/category. Only the top level is displayed in the control. The rest of the levels are available through XML in code behind.")
        ]
        public int TaxonomyDepth
        {
            get { return _taxonomyDepth; }
            set
            {
                if (value != _taxonomyDepth)
                {
                    _taxonomyDepth = value;
                    SetDirty();
                }
            }
        }

        /// <summary>
        /// At run time the getter returns the query-string value named by DynamicParameter when
        /// that value parses as a long, and the stored ID otherwise. Example: with DynamicParameter
        /// "SID" and a request carrying SID=42, SourceId reads 42 whatever was assigned. The setter
        /// keeps the old value unless IsValid accepts the new one.
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(long)),
        DefaultValue(0),
        Description("The ID of the catalog or taxonomy that is being used as a product list. This property is used when the SourceType property is set to Catalog or Taxonomy.")
        ]
        public long SourceId
        {
            get
            {
                long getValue;
                if (RunTime && HttpContext.Current.Request.QueryString[DynamicParameter] != null && long.TryParse(HttpContext.Current.Request.QueryString[DynamicParameter], out getValue))
                {
                    return getValue;
                }
                else
                {
                    return (_sourceId);
                }
            }
            set
            {
                if (value != _sourceId)
                {
                    if (IsValid(value))
                    {
                        _sourceId = value;
                        SetDirty();
                    }
                }
            }
        }

        /// <summary>
        /// The value goes through CheckForSpecialChars before it is stored; setting it does not
        /// mark the control dirty.
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(string)),
        DefaultValue(""),
        Description("Sets the QueryString parameter to read a source’s ID dynamically. For example, if your QueryString parameter for a source ID is SID, enter that.")
        ]
        public string DynamicParameter
        {
            get { return _dynamicParameter; }
            set
            {
                CheckForSpecialChars("DynamicParameter", value);
                _dynamicParameter = value;
            }
        }

        /// <summary>
        /// Exposes the fetched entry list; the setter replaces it without marking dirty, and the
        /// next fetch overwrites it.
        /// </summary>
        [Category("Jallavik"),
        Bindable(true),
        Browsable(false),
        Personalizable(true),
        Description("Returns a List of Product Entry Data.")
        ]
        public List<EntryData> EkItems
        {
            get
            {
                return (_entryList);
            }
            set
            {
                _entryList = value;
            }
        }

        /// <summary>
        /// Negative values are ignored. Zero is stored and makes CreateXmlForProducts compute zero
        /// pages, so paging is disabled and no page elements are written.
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(int)),
        DefaultValue(0),
        Description("Specify the number of items to show per page when a site visitor views the product list. If the number of items exceeds the quantity defined in this property, the list is paged and the site visitor can use the paging navigation system to move through the list.")
        ]
        public int PageSize
        {
            get { return (_pagingInfo.RecordsPerPage); }
            set
            {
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

        /// <summary>
        /// Negative values are ignored; zero makes CreateXmlForPaging list every page, and any
        /// other value lists only the pages within that distance of the current page.
        /// </summary>
        [Category("Jallavik"), 
        TypeConverter(typeof(int)),
        DefaultValue(0),
        Description("The number of pages to show before and after the current page. Enter zero to show all pages.")
        ]
        public int PageSpan
        {
            get { return (_pageSpan); }
            set
            {
                if (value != _pageSpan)
                {
                    if (value >= 0)
                    {
                        _pageSpan = value;
                        SetDirty();
                    }
                }
            }
        }

        /// <summary>
        /// Read only by GetInitializationJavascript: true wires the client object to the ASP.NET
        /// callback reference, false hands it the control's UniqueID instead.
        /// </summary>
        [Category("Jallavik"), Browsable(false),
        TypeConverter(typeof(bool)),
        DefaultValue("false"),
        EditorBrowsable(EditorBrowsableState.Never),
        Description("If true, uses Microsoft Ajax to perform callback. Otherwise uses Jallavik Library callback (default).")
        ]
        public bool UseMsAjax
        {
            get { return (_useMsAjax); }
            set { _useMsAjax = value; }
        }

        /// <summary>
        /// Sort field applied only when SortMode is None; every other sort mode sets its own field.
        /// </summary>
        [
        Category("Jallavik"),
        Bindable(true),
        DefaultValue(EntryProperty.Title),
        Personalizable(true),
        WebBrowsable(true),
        WebDisplayName("Order"),
        WebDescription("Order"),
        Description("The key by which to sort your results.")
        ]
        public EntryProperty OrderBy
        {
            get
            {
                return _orderByField;
            }
            set
            {
                if (_orderByField != value)
                {
                    _orderByField = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// When true, IncludeAnalyticsData may add a ratings filter before each default-criteria
        /// fetch, and the flag is echoed into the getAnalyticsData XML element.
        /// </summary>
        [
        Category("Jallavik"),
        Bindable(true),
        DefaultValue(false),
        Personalizable(true),
        WebBrowsable(true),
        WebDisplayName("GetAnalyticsData"),
        WebDescription("GetAnalyticsData"),
        Description("Returns the analytics data for the product when set to true")
        ]
        public bool GetAnalyticsData
        {
            get
            {
                return _getAnalyticsData;
            }
            set
            {
                if (_getAnalyticsData != value)
                {
                    _getAnalyticsData = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Paired with OrderBy and, like it, applied only under SortModes.None.
        /// </summary>
        [
        Category("Jallavik"),
        Bindable(true),
        DefaultValue(EkEnumeration.OrderByDirection.Ascending),
        Description("Direction for sorting results, 'ascending' or 'descending'.")
        ]
        public EkEnumeration.OrderByDirection OrderByDirection
        {
            get
            {
                return _orderByDirection;
            }
            set
            {
                if (_orderByDirection != value)
                {
                    _orderByDirection = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Chooses the order in CreateXmlForProducts and which filter the filtering XML marks
        /// selected; callbacks set it from the client's filter id, whose numbers equal the enum
        /// values.
        /// </summary>
        [
        Category("Jallavik"),
        DefaultValue("SortModes.None"),
        TypeConverter(typeof(SortModes)),
        Description("Select the default way the product list is sorted when a site visitor first views the page. Once the page is loaded, a site visitor can sort the list from a drop down list. Choices are: Title, SKU, Price Ascending and Price Descending")
        ]
        public SortModes SortMode
        {
            get { return (_sortMode); }
            set
            {
                if (value != _sortMode)
                {
                    _sortMode = value;
                    SetDirty();
                }
            }
        }

        /// <summary>
        /// For Catalog sources, replaces the plain FolderId filter with the criteria that
        /// GetRecursiveCriteria builds for SourceId; for Taxonomy sources it forces a taxonomy
        /// depth of 1.
        /// </summary>
        [
        Category("Jallavik"),
        TypeConverter(typeof(Boolean)),
        DefaultValue("false"),
        Description("When SourceType is set to SourceObjectType.Catalog, setting Recursive to true will cause the control to include products from all child catalogs contained within the catalog specified by the supplied catalog ID."),
        ]
        public bool Recursive
        {
            get { return _recursive; }
            set
            {
                if (_recursive != value)
                {
                    _recursive = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        #endregion

        #region ' Fill

        /// <summary>
        /// Rebuilds only when a property change has marked the control dirty, then clears the flag
        /// so repeated calls do no work until the next change.
        /// </summary>
        public override void Fill()
        {
            if (Dirty)
            {
                BuildOutput();
                SetClean();
            }
        }
        #endregion

        #region ' Wrap

        public override string Wrap(string Html)
        {
            if (RunTime)
            {
                try
                {

                    return Html;

                }
                catch (Exception ex)
                {
                    LogError(ex);
                    return Html;
                }
            }
            else
            {
                return Html;
            }
        }
        #endregion

        #region  ToString

        /// <summary>
        /// Returns Text, passed through Wrap when _WrapMe is set.
        /// </summary>
        public override string ToString()
        {
            if (_WrapMe)
            {
                return Wrap(Text);
            }
            else
            {
                return Text;
            }
        }
        #endregion

        #region Identifier Generation
        /// <summary>
        /// Builds the application-cache key from the values that shape the output: a hash of the
        /// XSLT path, source ID and type, sort mode, current page, recursion flag, page size,
        /// language, total records, a "1" or "0" for whether UserID is above zero, and a hash of
        /// the ID list. It is computed on the first call and stored in _identifier for later calls.
        /// </summary>
        protected string GetIdentifier()
        {
            if (string.IsNullOrEmpty(_identifier))
            {
                _identifier = "Productlist_" + EkFunctions.GetComputeHash(DisplayXslt) + "_" +
                    this.SourceId + "_" + this.SourceType + "_" + SortMode + "_" + _pagingInfo.CurrentPage + "_" +
                    GetIntFromBool(this.Recursive) + "_" + PageSize + "_" + LanguageID + "_" + _pagingInfo.TotalRecords + "_" + (this.Connection.UserID() > 0 ? "1" : "0") + "_" +
                    EkFunctions.GetComputeHash(this.IdList);
            }

            return _identifier;
        }
        #endregion

        #region ' On Init and Pre Render
        /// <summary>
        /// At run time on an unlocked control, registers the client scripts and the
        /// browser-specific style sheet. A failure is logged and turns Preview off instead of
        /// stopping the page, and base.OnInit runs after either path.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            try
            {
                if (RunTime && !Locked)
                {
                    EmitJavascript();
                    if (HttpContext.Current.Request.Browser.Browser.ToLowerInvariant() == "ie")
                    {
                        this.AddCssLink(Stylesheet, Jallavik.Cms.API.Css.ManagedStyleSheet.ECommerce_ProductList);
                    }
                    else
                    {
                        this.AddCssLink(Stylesheet, Jallavik.Cms.API.Css.ManagedStyleSheet.ECommerce_ProductListFF);
                    }
                }

            }
            catch (Exception ex)
            {
                LogError(ex);
                this.Preview = false;
            }
            base.OnInit(e);
        }
        #endregion

        #region GetOutput
        /// <summary>
        /// Looks up the cache entry under GetIdentifier. A hit is used only at run time, with
        /// non-null data, and when Cache.Cacheable(false) allows it: the entry list, XML document
        /// and total record count are restored, then cache level 1 reuses the stored Text while
        /// other levels render again through BuildProductListUI. On a miss the output is built
        /// fresh and an entry holding the list, text, total, display text and document is inserted
        /// for CacheInterval.
        /// </summary>
        protected override void BuildOutput()
        {
            CacheData cachedData = ApplicationCache.Get<CacheData>(GetIdentifier());

            // At design time this test fails, so output comes from base.BuildOutput and is then
            // stored like a run-time miss.
            if (RunTime && cachedData != null && cachedData.Data != null && Cache.Cacheable(false))
            {
                _entryList = cachedData.Data as List<EntryData>;
                _Doc = cachedData.Document;
                _pagingInfo.TotalRecords = cachedData.RecordsAffected;
                // Level 1 keeps the finished markup, so no rendering is needed.
                if (Cache.CacheLevel() == 1)
                {
                    Text = cachedData.Text;
                }
                else
                {
                    if (RunTime)
                    {
                        BuildProductListUI();
                    }
                    else
                    {
                        base.BuildOutput();
                    }
                }
            }
            else
            {
                if (RunTime)
                {
                    BuildProductListUI();
                }
                else
                {
                    base.BuildOutput();
                }

                // A null _DisplayText is stored as an empty string.
                cachedData = new CacheData
                {
                    Data = _entryList,
                    Text = this.Text,
                    RecordsAffected = _pagingInfo.TotalRecords,
                    DisplayText = (_DisplayText == null) ? "" : _DisplayText.ToString(),
                    Document = _Doc
                };

                // Stored under the same memoized key used for the lookup above.
                ApplicationCache.Insert(GetIdentifier(), cachedData, CacheInterval);
            }
        }
        #endregion

        #region ' Handle Postbacks
        protected bool HandlePostback()
        {
            bool returnResult = false;
            try
            {
                string cookieName = "JallavikProductList_LoginBlock_Hidden_" + this.ClientID;
                string queryString = HttpContext.Current.Request.Form[cookieName];
                NameValueCollection parsedQueryString = new NameValueCollection();
                parsedQueryString = HttpUtility.ParseQueryString(queryString);
                string opcode = parsedQueryString["__opcode"];
                if ((opcode != null) && (opcode.Length > 0))
                {
                    opcode = opcode.ToLower();
                }
            }
            catch (Exception ex)
            {
                LogError(ex);
                returnResult = false;
            }
            return (returnResult);
        }
        #endregion

        #region ' Output Building Methods
        /// <summary>
        /// Runs the build steps in order: check the output method, build the XML, then process it.
        /// Any exception is logged and its message and details go into _errorMessage, which puts
        /// the control into error state for later renders and callbacks.
        /// </summary>
        protected void BuildProductListUI()
        {
            try
            {
                this.PrepBuildUI();

                // build the Xml:
                this.CreateXml();

                // Send to caller:
                ProcessXml();

            }
            catch (System.Exception svrExp)
            {
                string MethodError = "Unhandled Exception in ProductList.BuildProductListUI: ";
                this.LogError(svrExp, MethodError);
                // The full exception text ends up in the errorMessage element the next time
                // CreateCommonXml runs.
                this._errorMessage = MethodError + svrExp.Message + ", Exception Details: " + svrExp.ToString();
            }
        }

        /// <summary>
        /// Throws for the Ekml output method, which BuildProductListUI catches and records as an
        /// error; Xslt and any other value pass through.
        /// </summary>
        protected void PrepBuildUI()
        {
            switch (_outputMethod)
            {
                case OutputMethod.Ekml:
                    throw new System.Exception("EkML support has not been implemented!");
                case OutputMethod.Xslt:
                default:
                    break;
            }
        }

        /// <summary>
        /// True once any error message has been recorded.
        /// </summary>
        protected bool IsErrorState()
        {
            return (_errorMessage.Length > 0);
        }

        /// <summary>
        /// Assembles the document only when XmlIsDirty. Sections go under one root in a fixed
        /// order: common settings, resource strings, products, paging, filtering, then custom XML.
        /// Products must come before paging, because CreateXmlForProducts computes the page totals
        /// that CreateXmlForPaging writes.
        /// </summary>
        protected override void CreateXml()
        {
            if (this.XmlIsDirty)
            {
                StringBuilder returnData = new StringBuilder();
                returnData.Append("<root>");
                // Callbacks are tagged "fragment" and full page loads "full" in the dataMode
                // element.
                returnData.Append(this.CreateCommonXml(Page.IsCallback ? "fragment" : "full"));
                returnData.Append(this.CreateXmlForResourceStrings());
                returnData.Append(this.CreateXmlForProducts());
                returnData.Append(this.CreateXmlForPaging());
                returnData.Append(this.CreateXmlForFiltering());

                returnData.Append(this.LoadCustomXml());

                returnData.Append("</root>");
                this.LoadXmlDoc(returnData.ToString());
                returnData = null;
            }
        }

        /// <summary>
        /// Writes the per-request settings for the XSLT: data mode, client ID, site, application
        /// and image paths, loading image, login and callback flags, currency culture, product page
        /// URL, and the error state with its message.
        /// </summary>
        protected string CreateCommonXml(string mode)
        {
            string result = String.Empty;
            StringBuilder sb = new StringBuilder();
            sb.Append("<dataMode>" + mode + "</dataMode>");
            sb.Append("<controlId>" + this.ClientID + "</controlId>");
            sb.Append("<sitePath>" + this.SitePath() + "</sitePath>");
            sb.Append("<appPath>" + this.AppPath() + "</appPath>");
            sb.Append("<appImagePath>" + this.AppImgPath() + "</appImagePath>");
            sb.Append("<loadingImage>" + this.LoadingImage + "</loadingImage>");
            sb.Append("<isLoggedIn>" + this.GetBoolString(IsLoggedIn()) + "</isLoggedIn>");
            sb.Append("<isCallback>" + this.GetBoolString(Page.IsCallback) + "</isCallback>");
            sb.Append("<currencyCharacter>" + this.CurrencyCulture + "</currencyCharacter>");
            sb.Append("<urlProduct>" + this.TemplateProduct + "</urlProduct>");
            sb.Append("<error>" + this.GetBoolString(IsErrorState()) + "</error>");
            sb.Append("<errorMessage>" + this._errorMessage + "</errorMessage>");
            sb.Append("<getAnalyticsData>" + this.GetBoolString(_getAnalyticsData) + "</getAnalyticsData>");

            return sb.ToString();
        }

        /// <summary>
        /// Supplies localized labels from GetMessage for sort-by, internal error, first and last
        /// through the resourceStrings element.
        /// </summary>
        protected string CreateXmlForResourceStrings()
        {
            string result = String.Empty;
            StringBuilder sb = new StringBuilder();
            sb.Append("<resourceStrings>");
            sb.Append("<sortBy>" + this.GetMessage("lbl sort by") + "</sortBy>");
            sb.Append("<internalErrorOccurred>" + this.GetMessage("lbl an internal error occurred") + "</internalErrorOccurred>");
            sb.Append("<last>" + this.GetMessage("generic last msg") + "</last>");
            sb.Append("<first>" + this.GetMessage("generic first msg") + "</first>");
            sb.Append("</resourceStrings>");
            return sb.ToString();
        }

        #region Selectible List Population
        /// <summary>
        /// Fetches the entries and writes one product element per entry. Without supplied criteria
        /// it builds defaults: fixed columns, a non-archived filter, a published-only filter
        /// outside CMS preview, the order from SortMode, the control's page and page size, and a
        /// source filter or fetch call chosen by SourceType. Supplied ProductCriteria go to GetList
        /// unchanged. Afterwards it raises View, derives the page totals from the criteria's total
        /// record count and writes the XML.
        /// </summary>
        protected string CreateXmlForProducts()
        {
            string result = String.Empty;
            StringBuilder sb = null;
            sb = new StringBuilder();
            sb.Append("<products>");

            cat = new CatalogEntry(this.Connection.api.RequestInformationRef);
            if (this.criteria == null)
            {
                this.criteria = new Criteria<EntryProperty>();
                this.criteria.Columns.Add(EntryProperty.Id);
                this.criteria.Columns.Add(EntryProperty.Title);
                this.criteria.Columns.Add(EntryProperty.Comment);
                this.criteria.Columns.Add(EntryProperty.Summary);
                this.criteria.Columns.Add(EntryProperty.Html);
                this.criteria.Columns.Add(EntryProperty.ListPrice);
                this.criteria.Columns.Add(EntryProperty.SalePrice);
                this.criteria.Columns.Add(EntryProperty.ContentViewCount);
                this.criteria.Columns.Add(EntryProperty.AverageRating);
                this.criteria.Columns.Add(EntryProperty.RatingsCount);
                this.criteria.AddFilter(EntryProperty.Archived, CriteriaFilterOperator.EqualTo, false);
                // Only published entries are listed unless the API is in CMS preview mode.
                if (this.Connection.api.CmsPreview == false)
                {
                    this.criteria.AddFilter(EntryProperty.IsPublished, CriteriaFilterOperator.EqualTo, true);
                }
                // Each sort mode fixes its own field and direction; only None uses OrderBy and
                // OrderByDirection. A value outside the enum, such as a callback filter id of 9
                // cast to SortModes, falls to the default branch and sorts by FolderId ascending.
                switch (this.SortMode)
                {
                    case SortModes.None:
                        this.criteria.OrderByDirection = this._orderByDirection;
                        this.criteria.OrderByField = this._orderByField;
                        break;
                    case SortModes.Title:
                        this.criteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
                        this.criteria.OrderByField = EntryProperty.Title;
                        break;
                    case SortModes.SKU:
                        this.criteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
                        this.criteria.OrderByField = EntryProperty.Sku;
                        break;
                    case SortModes.PriceDescending:
                        this.criteria.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
                        this.criteria.OrderByField = EntryProperty.SalePrice;
                        break;
                    case SortModes.PriceAscending:
                        this.criteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
                        this.criteria.OrderByField = EntryProperty.SalePrice;
                        break;
                    case SortModes.HighestRated:
                        this.criteria.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
                        this.criteria.OrderByField = EntryProperty.AverageRating;
                        break;
                    case SortModes.LowestRated:
                        this.criteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
                        this.criteria.OrderByField = EntryProperty.AverageRating;
                        break;
                    case SortModes.MostRated:
                        this.criteria.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
                        this.criteria.OrderByField = EntryProperty.RatingsCount;
                        break;
                    default:
                        this.criteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
                        this.criteria.OrderByField = EntryProperty.FolderId;
                        break;
                }

                // The control's page and page size go into the criteria; the totals are zeroed
                // here and read back from the criteria after the fetch.
                this.criteria.PagingInfo.RecordsPerPage = this._pagingInfo.RecordsPerPage;
                this.criteria.PagingInfo.CurrentPage = this._pagingInfo.CurrentPage;
                this.criteria.PagingInfo.TotalPages = 0;
                this.criteria.PagingInfo.TotalRecords = 0;
                switch (this.SourceType)
                {
                    // Catalog: either the criteria returned by GetRecursiveCriteria for SourceId,
                    // or a filter on FolderId equal to SourceId.
                    case SourceObjectType.Catalog:
                        if (this.Recursive == true)
                        {
                            criteria = GetRecursiveIdCriteria(this.criteria, EntryProperty.FolderId);
                            // IncludeAnalyticsData runs after the sort is set, because it checks
                            // OrderByField.
                            IncludeAnalyticsData();
                            this._entryList = this.cat.GetList(this.criteria);
                        }
                        else
                        {
                            this.criteria.AddFilter(EntryProperty.FolderId, CriteriaFilterOperator.EqualTo, this.SourceId);
                            IncludeAnalyticsData();
                            this._entryList = this.cat.GetList(this.criteria);
                        }
                        break;
                    // Collection: entries come from GetCollectionEntryList for SourceId with the
                    // same criteria.
                    case SourceObjectType.Collection:
                        IncludeAnalyticsData();
                        _entryList = cat.GetCollectionEntryList(SourceId, criteria);
                        break;
                    // CatalogList: FolderId is filtered by the parsed IdList.
                    case SourceObjectType.CatalogList:
                        criteria = GetIdCriteria(this.criteria, EntryProperty.FolderId);
                        IncludeAnalyticsData();
                        this._entryList = this.cat.GetList(this.criteria);
                        break;
                    // Taxonomy: Recursive overwrites the TaxonomyDepth field itself with 1, so the
                    // property reads 1 afterwards.
                    case SourceObjectType.Taxonomy:
                        IncludeAnalyticsData();
                        if (Recursive) { _taxonomyDepth = 1; }
                        this._entryList = cat.GetTaxonomyEntryList(this.SourceId, this._taxonomyDepth, this.criteria);
                        break;
                    // TaxonomyList: GetTaxonomyEntryList receives the parsed ID list;
                    // TaxonomyDepth is not passed.
                    case SourceObjectType.TaxonomyList:
                        IncludeAnalyticsData();
                        this._entryList = cat.GetTaxonomyEntryList(this.GetIdList(), this.criteria);
                        break;
                    // IdList: the entry Id is filtered by the parsed IdList.
                    case SourceObjectType.IdList:
                        criteria = GetIdCriteria(this.criteria, EntryProperty.Id);
                        IncludeAnalyticsData();
                        this._entryList = this.cat.GetList(this.criteria);
                        break;
                }
            }
            else
            {
                // Supplied criteria carry their own filters, order and paging;
                // IncludeAnalyticsData is not applied on this path.
                this._entryList = this.cat.GetList(this.criteria); // For product criteria
            }
            // Handlers receive the list before any XML is written, and the sort reported is the
            // one on the criteria actually used.
            if (View != null)
            {
                ViewProductListEventArgs e = new ViewProductListEventArgs(this.SourceId, this.SourceType, criteria.OrderByField, criteria.OrderByDirection, _entryList);
                View(this, e);
            }

            // Calculate pagingInfo:
            this._pagingInfo.TotalPages = (this._pagingInfo.RecordsPerPage > 0) ? ((criteria.PagingInfo.TotalRecords + this._pagingInfo.RecordsPerPage - 1) / this._pagingInfo.RecordsPerPage) : 0;
            // The page count computed on the line above is a ceiling division: 23 records at 10
            // per page give (23 + 10 - 1) / 10 = 3 in integer arithmetic, 20 records give 2, and a
            // page size of 0 gives 0 pages.
            this._pagingInfo.TotalRecords = criteria.PagingInfo.TotalRecords;

            // A null list produces an empty products element.
            if (this._entryList != null)
            {
                for (int i = 0; i < this._entryList.Count; i++)
                {
                    sb.Append("<product>");
                    sb.Append("<id>" + this._entryList[i].Id.ToString() + "</id>");
                    sb.Append("<name>" + this._entryList[i].Title + "</name>");
                    sb.Append("<comment>" + this._entryList[i].Comment + "</comment>");
                    sb.Append("<summary>" + this._entryList[i].Summary + "</summary>");
                    sb.Append("<html>" + this._entryList[i].Html + "</html>");
                    sb.Append("<url>" + this._entryList[i].Url + "</url>");
                    sb.Append("<quicklink>" + EkFunctions.XmlSafe(this._entryList[i].Quicklink) + "</quicklink>");
                    sb.Append("<productType>" + this._entryList[i].ProductType.ToString() + "</productType>");
                    sb.Append("<entryType>" + this._entryList[i].EntryType.ToString() + "</entryType>");
                    sb.Append("<catalogId>" + this._entryList[i].FolderId.ToString() + "</catalogId>");
                    sb.Append("<image>" + this._entryList[i].Image + "</image>");

                    // The thumbnail extension is corrected on the entry object itself, so EkItems
                    // and the cached list carry the corrected value too.
                    _entryList[i].ImageThumbnail = EkFunctions.CorrectThumbnailExtension(_entryList[i].ImageThumbnail);

                    sb.Append("<imageThumbnail>" + this._entryList[i].ImageThumbnail + "</imageThumbnail>");

                    // Media XML is built from the entry's media together with its main image.
                    sb.Append(GetMediaXML(_entryList[i].Media, _entryList[i].Image));

                    sb.Append("<sku>" + EkFunctions.XmlSafe(this._entryList[i].Sku) + "</sku>");
                    sb.Append("<quantityMultiple>" + this._entryList[i].QuantityMultiple + "</quantityMultiple>");
                    sb.Append("<currencyId>" + this._entryList[i].CurrencyId.ToString() + "</currencyId>");
                    // The listPrice elements hold SalePrice, once formatted with the currency
                    // culture and once as a two-decimal number (19.5 becomes "19.50"); the msrp
                    // elements further down hold ListPrice.
                    sb.Append("<listPrice>" + FormatCurrency(this._entryList[i].SalePrice, this.CurrencyCulture) + "</listPrice>");
                    sb.Append("<listPricevalue>" + this._entryList[i].SalePrice.ToString("0.00") + "</listPricevalue>");
                    // Recurrence text is written only for subscriptions priced as recurring.
                    if (this._entryList[i].EntryType == EkEnumeration.CatalogEntryType.Subscription &&
                        this._entryList[i].Pricing.IsRecurringPrice == true)
                    {

                        sb.Append("<recurrenceInfo>" + this.GetRecurrenceInfo(this._entryList[i].Pricing.Recurrence) + "</recurrenceInfo>");
                    }
                    sb.Append("<msrp>" + FormatCurrency(this._entryList[i].ListPrice, this.CurrencyCulture) + "</msrp>");
                    sb.Append("<msrpvalue>" + this._entryList[i].ListPrice.ToString("0.00") + "</msrpvalue>");
                    sb.Append("<taxClassId>" + this._entryList[i].TaxClassId.ToString() + "</taxClassId>");
                    sb.Append("<sizeMeasureId>" + this._entryList[i].Dimensions.Units.ToString() + "</sizeMeasureId>");
                    sb.Append("<height>" + this._entryList[i].Dimensions.Height.ToString() + "</height>");
                    sb.Append("<length>" + this._entryList[i].Dimensions.Length.ToString() + "</length>");
                    sb.Append("<width>" + this._entryList[i].Dimensions.Width.ToString() + "</width>");
                    sb.Append("<weightMeasureId>" + this._entryList[i].Weight.Units.ToString() + "</weightMeasureId>");
                    sb.Append("<weight>" + this._entryList[i].Weight.Amount.ToString() + "</weight>");
                    sb.Append("<archived>" + this.GetBoolString(this._entryList[i].IsArchived) + "</archived>");
                    sb.Append("<buyable>" + this.GetBoolString(this._entryList[i].IsBuyable) + "</buyable>");
                    sb.Append("<markedForDeletion>" + this.GetBoolString(this._entryList[i].IsMarkedForDeletion) + "</markedForDeletion>");
                    sb.Append("<isPublished>" + this.GetBoolString(this._entryList[i].IsPublished) + "</isPublished>");
                    sb.Append("<status>" + this._entryList[i].Status + "</status>");
                    sb.Append("<languageId>" + this._entryList[i].LanguageId.ToString() + "</languageId>");
                    sb.Append("<lastEditorFname>" + this._entryList[i].LastEditorFirstName + "</lastEditorFname>");
                    sb.Append("<lastEditorLname>" + this._entryList[i].LastEditorLastName + "</lastEditorLname>");
                    // Dates are converted from UTC to the requesting user's time zone before being
                    // written.
                    sb.Append(EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(this._entryList[i].DateModified, ((CommonApi)CommonApi.Current).RequestInformationRef.UserTimeZone), "dateModified"));
                    sb.Append(EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(this._entryList[i].GoLive, ((CommonApi)CommonApi.Current).RequestInformationRef.UserTimeZone), "goLive"));
                    sb.Append(EkFunctions.GetDateXML(EkFunctions.ConvertDateTimeUtcToClient(this._entryList[i].EndDate, ((CommonApi)CommonApi.Current).RequestInformationRef.UserTimeZone), "endDate"));
                    sb.Append("<endDateAction>" + this._entryList[i].EndDateAction.ToString() + "</endDateAction>");
                    sb.Append("<templateId>" + this._entryList[i].TemplateId.ToString() + "</templateId>");
                    // variantIteminfo is written for every entry; only Product entries fill it,
                    // and other entry types leave it empty.
                    sb.Append("<variantIteminfo>");

                    // Start of addition for product variant
                    if (this._entryList[i].EntryType == EkEnumeration.CatalogEntryType.Product)
                    {
                        this._variantxml = CreateVariantXml(this._entryList[i]);
                        if (!string.IsNullOrEmpty(this._variantxml))
                        {
                            sb.Append(this._variantxml);
                        }
                    }
                    sb.Append("</variantIteminfo>");

                    // analytics info
                    sb.Append("<analyticsInfo>");
                    // analyticsInfo is written empty when the entry has no analytics data.
                    if (this._entryList[i].AnalyticsInfo != null)
                    {
                        sb.Append("<contentRatingAverage>" + this._entryList[i].AnalyticsInfo.ContentRatingAverage.ToString() + "</contentRatingAverage>");
                        sb.Append("<contentRatingCount>" + this._entryList[i].AnalyticsInfo.ContentRatingCount.ToString() + "</contentRatingCount>");
                        sb.Append("<contentViewCount>" + this._entryList[i].AnalyticsInfo.ContentViewCount.ToString() + "</contentViewCount>");
                    }
                    sb.Append("</analyticsInfo>");

                    sb.Append("</product>");
                }
            }

            sb.Append("</products>");
            result = sb.ToString();
            sb = null;
            return (result);
        }

        /// <summary>
        /// Writes a variantItems element with one variantItem per variant of a product, loading the
        /// variants through CatalogEntry when the entry arrived with none. The first variant is
        /// marked selected, an empty thumbnail falls back to content.gif under the application
        /// image path, summaries are HTML-decoded and stripped of tags, and prices are formatted in
        /// the currency culture. Non-product entries yield an empty string. _priceDelta is rebuilt
        /// as one row of the variants' sale prices.
        /// </summary>
        protected string CreateVariantXml(EntryData _Entry)
        {
            StringWriter stringWriter = new StringWriter();
            XmlTextWriter tex_writer = new XmlTextWriter(stringWriter);
            if (_Entry.EntryType == EkEnumeration.CatalogEntryType.Product)
            {
                ProductData prod = (Jallavik.Cms.Commerce.ProductData)_Entry;
                // Variants are fetched only when the entry has none, and the result is stored back
                // on the product, so the cached entry keeps them.
                if (prod.Variants.Count == 0)
                {
                    prod.Variants = cat.GetEntryVariantList(_Entry.Id, _Entry.LanguageId);
                }
                _priceDelta = new decimal[1][];
                _priceDelta[0] = new decimal[prod.Variants.Count];
                tex_writer.WriteStartElement("variantItems");
                for (int i = 0; i < prod.Variants.Count; i++)
                {
                    _priceDelta[0][i] = prod.Variants[i].SalePrice;

                    tex_writer.WriteStartElement("variantItem");
                    tex_writer.WriteElementString("elementIndex", i.ToString());
                    tex_writer.WriteElementString("itemIndex", i.ToString());
                    tex_writer.WriteElementString("id", prod.Variants[i].Id.ToString());
                    // Convert.ToString of a bool gives "True" or "False"; lower-casing yields
                    // "true" for index 0 and "false" for every other index.
                    tex_writer.WriteElementString("selected", Convert.ToString(i == 0).ToLower());
                    tex_writer.WriteElementString("link", prod.Variants[i].Quicklink);
                    tex_writer.WriteElementString("imageSource", prod.Variants[i].ImageThumbnail != ""
                        ? this.Connection.api.SitePath + prod.Variants[i].ImageThumbnail
                        : this.Connection.api.AppImgPath + "content.gif");
                    tex_writer.WriteElementString("title", prod.Variants[i].Title);
                    tex_writer.WriteElementString("summary", RemoveHtmlTags(EkFunctions.HtmlDecode(prod.Variants[i].Summary)));
                    tex_writer.WriteElementString("salePrice", FormatCurrency(prod.Variants[i].SalePrice, this.CurrencyCulture));
                    tex_writer.WriteElementString("listPrice", FormatCurrency(prod.Variants[i].ListPrice, this.CurrencyCulture));
                    tex_writer.WriteEndElement();
                }
                tex_writer.WriteEndElement();
            }
            return stringWriter.ToString();
        }

        /// <summary>
        /// Writes paging state from _pagingInfo, so it must run after CreateXmlForProducts. With
        /// PageSpan 0 every page gets a page element; otherwise only the pages within PageSpan of
        /// the current page do, and two flags record whether any page fell before or after that
        /// window. Example: 10 pages, current page 5 and PageSpan 2 list pages 3 to 7 with both
        /// flags true. An exception is logged and yields an empty string.
        /// </summary>
        protected string CreateXmlForPaging()
        {
            string result = String.Empty;
            StringBuilder sb = new StringBuilder();
            bool bSkippedPreviousPages = false;
            bool bSkippedLaterPages = false;
            try
            {
                sb.Append("<paging>");
                // Paging is enabled only when there is more than one page.
                sb.Append("<enablePaging>" + GetBoolString(this._pagingInfo.TotalPages > 1) + "</enablePaging>");
                sb.Append("<currentPage>" + this._pagingInfo.CurrentPage.ToString() + "</currentPage>");
                sb.Append("<firstPage>1</firstPage>");
                // lastPage is at least 1, so an empty list still reports page 1 of 1.
                sb.Append("<lastPage>" + ((this._pagingInfo.TotalPages > 0) ? this._pagingInfo.TotalPages.ToString() : "1") + "</lastPage>");
                sb.Append("<pages>");
                for (int i = 1; i <= this._pagingInfo.TotalPages; i++)
                {
                    if ((this.PageSpan == 0) ||
                        ((i >= (this._pagingInfo.CurrentPage - this.PageSpan)) && (i <= (this._pagingInfo.CurrentPage + this.PageSpan))))
                    {
                        sb.Append("<page>");
                        sb.Append("<id>" + i.ToString() + "</id>");
                        sb.Append("<selected>" + this.GetBoolString(this._pagingInfo.CurrentPage == i) + "</selected>");
                        sb.Append("</page>");
                    }
                    // Each flag becomes true once any page falls outside the window on its side
                    // and then stays true; with PageSpan 0 both stay false.
                    bSkippedPreviousPages |= ((this.PageSpan > 0) && (i < (this._pagingInfo.CurrentPage - this.PageSpan)));
                    bSkippedLaterPages |= ((this.PageSpan > 0) && (i > (this._pagingInfo.CurrentPage + this.PageSpan)));
                }
                sb.Append("</pages>");

                sb.Append("<skippedPreviousPages>" + this.GetBoolString(bSkippedPreviousPages) + "</skippedPreviousPages>");
                sb.Append("<skippedLaterPages>" + this.GetBoolString(bSkippedLaterPages) + "</skippedLaterPages>");
                sb.Append("<totalrecords>" + this._pagingInfo.TotalRecords.ToString() + "</totalrecords>");
                sb.Append("<startrow>" + this._pagingInfo.StartRow.ToString() + "</startrow>");
                sb.Append("<endrow>" + this._pagingInfo.EndRow.ToString() + "</endrow>");
                sb.Append("</paging>");
                result = sb.ToString();
            }
            catch (Exception svrExp)
            {
                LogError(svrExp);
            }
            finally
            {
                sb = null;
            }
            return (result);
        }

        /// <summary>
        /// Writes the seven sort choices offered to the visitor. Each filter id equals the numeric
        /// value of the matching SortModes member (1 Title through 7 MostRated), and
        /// RaiseCallbackEvent casts the id the client sends back straight to SortModes, so the two
        /// must stay in step. The current SortMode is marked selected; under None no filter is
        /// selected.
        /// </summary>
        protected string CreateXmlForFiltering()
        {
            string result = String.Empty;
            StringBuilder sb = new StringBuilder();
            try
            {
                sb.Append("<filtering>");
                sb.Append("<enableFiltering>" + GetBoolString(true) + "</enableFiltering>");
                sb.Append("<filters>");
                sb.Append("<filter><id>1</id><name>" + this.GetMessage("generic title") + "</name><selected>" + this.GetBoolString(this.SortMode == SortModes.Title) + "</selected></filter>");//Title
                sb.Append("<filter><id>2</id><name>" + this.GetMessage("lbl calatog entry sku") + "</name><selected>" + this.GetBoolString(this.SortMode == SortModes.SKU) + "</selected></filter>");//Product Sku
                sb.Append("<filter><id>3</id><name>" + this.GetMessage("lbl price high to low") + "</name><selected>" + this.GetBoolString(this.SortMode == SortModes.PriceDescending) + "</selected></filter>");//Sale Price High to Low
                sb.Append("<filter><id>4</id><name>" + this.GetMessage("lbl price low to high") + "</name><selected>" + this.GetBoolString(this.SortMode == SortModes.PriceAscending) + "</selected></filter>");//Sale Price Low to High
                sb.Append("<filter><id>5</id><name>" + this.GetMessage("lbl highest rated") + "</name><selected>" + this.GetBoolString(this.SortMode == SortModes.HighestRated) + "</selected></filter>");//HighestRated
                sb.Append("<filter><id>6</id><name>" + this.GetMessage("lbl lowest rated") + "</name><selected>" + this.GetBoolString(this.SortMode == SortModes.LowestRated) + "</selected></filter>");//LowestRated
                sb.Append("<filter><id>7</id><name>" + this.GetMessage("lbl most ratings") + "</name><selected>" + this.GetBoolString(this.SortMode == SortModes.MostRated) + "</selected></filter>");//MostRated
                sb.Append("</filters>");
                sb.Append("</filtering>");
                result = sb.ToString();
            }
            catch (Exception svrExp)
            {
                LogError(svrExp);
            }
            finally
            {
                sb = null;
            }
            return (result);
        }
        #endregion
        #endregion

        #region JavaScript
        /// <summary>
        /// Registers the shared client scripts and, once per control ClientID, the initialization
        /// block. A failure while registering the managed scripts is logged by the inner catch, and
        /// the initialization block is still registered afterwards.
        /// </summary>
        protected void EmitJavascript()
        {
            try
            {
                if (!Locked)
                {
                    try
                    {
                        Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.p_jquery_FluidHeightClass);
                        Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJS);
                    }
                    catch (Exception jouleError)
                    {
                        this.LogError(jouleError);
                    }
                    // The key includes ClientID, so each ProductList on a page gets its own block
                    // and a repeat call for the same control adds nothing.
                    if ((this.Page != null) && (!this.Page.ClientScript.IsClientScriptBlockRegistered("ECommerce_AjaxJavascript_" + this.ClientID)))
                    {
                        this.Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "ECommerce_AjaxJavascript_" + this.ClientID, GetInitializationJavascript());
                    }
                }
            }
            catch (Exception ex)
            {
                LogError(ex);
            }
        }

        /// <summary>
        /// Returns an empty string during callbacks and at design time. The script defines a
        /// per-control function that waits for the client class to exist, checking again every 50
        /// ms through setTimeout. On load it then configures the control's client object with the
        /// callback method, loading image and image path, and the function is invoked once right
        /// after its definition.
        /// </summary>
        protected string GetInitializationJavascript()
        {
            string result = string.Empty;
            System.Text.StringBuilder sb = null;
            if (RunTime && !Page.IsCallback)
            {
                sb = new StringBuilder();

                #region Script Block:
                sb.Append("<script type=\"text/javascript\" language=\"javascript\">");
                sb.Append("<!-- " + System.Environment.NewLine);
                // Only used when UseMsAjax is on. Otherwise the client is given the UniqueID and
                // calls the Jallavik callback itself.
                string ajaxCallRender = this.Page.ClientScript.GetCallbackEventReference(this, "args", "Jallavik_Ecommerce_ProductListClass.GetObject('" + this.ClientID + "').AjaxCallback_DisplayResult", "context", "Jallavik_Ecommerce_ProductListClass.GetObject('" + this.ClientID + "').AjaxCallback_DisplayError", false);
                sb.Append("// Initialize Jallavik_Ecommerce_ProductListClass Object:" + System.Environment.NewLine);
                sb.Append("function Initialize_Jallavik_Ecommerce_ProductListClass_" + this.ClientID + "(){" + System.Environment.NewLine);
                sb.Append("  if ('undefined' != typeof Jallavik_Ecommerce_ProductListClass){" + System.Environment.NewLine);
                sb.Append("    Jallavik_Ecommerce_ProductListClass.addLoadEvent(function() {" + System.Environment.NewLine);
                sb.Append("      var productlistObj = Jallavik_Ecommerce_ProductListClass.GetObject('" + this.ClientID + "');" + System.Environment.NewLine);

                if (UseMsAjax == true)
                {
                    sb.Append("      productlistObj.SetAjaxCall(function (id, args, context) {" + ajaxCallRender + " });" + System.Environment.NewLine);
                }
                else
                {
                    sb.Append("      productlistObj.SetAjaxCallbackId('" + this.UniqueID + "');" + System.Environment.NewLine);
                }
                sb.Append("      productlistObj.SetAjaxImage('" + this.LoadingImage + "');" + System.Environment.NewLine);
                sb.Append("      productlistObj.SetImagePath('" + this.AppImgPath() + "');" + System.Environment.NewLine);
                sb.Append("    });" + System.Environment.NewLine);
                sb.Append("  }" + System.Environment.NewLine);
                sb.Append("  else{" + System.Environment.NewLine);
                sb.Append("    setTimeout('Initialize_Jallavik_Ecommerce_ProductListClass_" + this.ClientID + "()', 50);" + System.Environment.NewLine);
                sb.Append("  }" + System.Environment.NewLine);
                sb.Append("}" + System.Environment.NewLine + System.Environment.NewLine);
                sb.Append("         Initialize_Jallavik_Ecommerce_ProductListClass_" + this.ClientID + "();" + System.Environment.NewLine);
                sb.Append("//-->");
                sb.Append("</script>");
                #endregion

                result = sb.ToString();
                sb = null;
            }
            return (result);
        }
        #endregion

        #region Private Data Validation
        private int GetIntVal(string rawVal)
        {
            int ret;
            if (int.TryParse(rawVal, out ret))
            {
                return (ret);
            }

            return (0);
        }

        /// <summary>
        /// Splits IdList on commas and keeps only the pieces that parse as long, dropping the rest.
        /// Example: "5, x,7" gives 5 and 7, because default integer parsing accepts surrounding
        /// spaces.
        /// </summary>
        protected List<long> GetIdList()
        {
            List<long> ret = new List<long>();
            string[] idList = this._ObjectIdList.Split(',');
            if (idList.Length > 0)
            {
                for (int j = 0; j < idList.Length; j++)
                {
                    long getValue;
                    if (long.TryParse(idList[j], out getValue))
                    {
                        ret.Add(getValue);
                    }
                }
            }
            return (ret);
        }

        /// <summary>
        /// Returns the criteria CatalogEntry builds from SourceId and the passed criteria; cat must
        /// already be set.
        /// </summary>
        protected Criteria<EntryProperty> GetRecursiveIdCriteria(Criteria<EntryProperty> criteria, EntryProperty entryProperty)
        {
            return cat.GetRecursiveCriteria(this.SourceId, criteria);
        }

        /// <summary>
        /// Adds an ID filter on the given property from the parsed IdList and returns the same
        /// criteria object.
        /// </summary>
        protected Criteria<EntryProperty> GetIdCriteria(Criteria<EntryProperty> criteria, EntryProperty entryProperty)
        {
            List<long> IdList = new List<long>();
            IdList = this.GetIdList();
            AddIdListToCriterea(criteria, IdList, entryProperty);

            return criteria;
        }

        /// <summary>
        /// When analytics data is requested, adds a RatingsCount &gt;= 0 filter, but only if no
        /// filter on average rating, ratings count or view count exists and none of those fields is
        /// the sort field. A second call on the same criteria adds nothing, since the filter from
        /// the first call then exists.
        /// </summary>
        protected void IncludeAnalyticsData()
        {
            if ((criteria != null) && (_getAnalyticsData) && 
                (criteria.FindFieldFilter(EntryProperty.AverageRating) == null) &&
                (criteria.FindFieldFilter(EntryProperty.RatingsCount) == null) &&
                (criteria.FindFieldFilter(EntryProperty.ContentViewCount) == null) &&
                (criteria.OrderByField != EntryProperty.AverageRating) &&
                (criteria.OrderByField != EntryProperty.RatingsCount) &&
                (criteria.OrderByField != EntryProperty.ContentViewCount))
            {
                criteria.AddFilter(EntryProperty.RatingsCount, CriteriaFilterOperator.GreaterThanOrEqualTo, 0);
            }
        }

        /// <summary>
        /// Chooses the filter form by list size: several IDs give an In filter, one ID an equality
        /// filter, and an empty list an equality filter on 0. Example: [12, 15] filters In (12, 15)
        /// and [12] filters = 12. Null criteria are returned untouched.
        /// </summary>
        protected Criteria<EntryProperty> AddIdListToCriterea(Criteria<EntryProperty> criteria, List<long> IdList, EntryProperty entryProperty)
        {
            if (criteria != null)
            {
                if (IdList.Count > 1)
                {
                    criteria.AddFilter(entryProperty, CriteriaFilterOperator.In, IdList.ToArray());
                }
                else if (IdList.Count == 0)
                {
                    criteria.AddFilter(entryProperty, CriteriaFilterOperator.EqualTo, 0);
                }
                else
                {
                    criteria.AddFilter(entryProperty, CriteriaFilterOperator.EqualTo, IdList[0]);
                }
            }
            return criteria;
        }

        /// <summary>
        /// Turns a recurrence into English text, for example "per week, for 4 week(s)" for Weekly
        /// with 4 intervals. Both monthly kinds produce the same wording. Null, None or any type
        /// not listed gives an empty string, as does an exception, which is logged.
        /// </summary>
        protected string GetRecurrenceInfo(Jallavik.Cms.Common.RecurrenceData recurrence)
        {
            string retVal = string.Empty;

            try
            {
                if ((null != recurrence) && (recurrence.RecurrenceType != Jallavik.Cms.Common.RecurrenceType.None))
                {
                    switch (recurrence.RecurrenceType)
                    {
                        case Jallavik.Cms.Common.RecurrenceType.Daily:
                            retVal = "per day, for " + recurrence.Intervals.ToString() + " day(s)";
                            break;
                        case Jallavik.Cms.Common.RecurrenceType.Weekly:
                            retVal = "per week, for " + recurrence.Intervals.ToString() + " week(s)";
                            break;
                        case Jallavik.Cms.Common.RecurrenceType.MonthlyByDate:
                            retVal = "per month, for " + recurrence.Intervals.ToString() + " month(s)";
                            break;
                        case Jallavik.Cms.Common.RecurrenceType.MonthlyByDay:
                            retVal = "per month, for " + recurrence.Intervals.ToString() + " month(s)";
                            break;
                        case Jallavik.Cms.Common.RecurrenceType.Yearly:
                            retVal = "per year, for " + recurrence.Intervals.ToString() + " year(s)";
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                LogError(ex);
                retVal = string.Empty;
            }

            return retVal;
        }

        private Framework.Analytics.BusinessAnalytics.IAnalyticsEventData CreateViewProductListEvent(long sourceId, SourceObjectType sourceType, EntryProperty sortField, EkEnumeration.OrderByDirection sortDirection)
        {
            Framework.Analytics.BusinessAnalytics.IAnalyticsEventData eventData = Framework.Analytics.BusinessAnalytics.EventLogger.CreateAnalyticsEventData();

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.Append("<root>");
            sb.Append("<sourceid>").Append(sourceId.ToString()).Append("</sourceid>");
            sb.Append("<sourcetype>").Append(sourceType.ToString()).Append("</sourcetype>");
            sb.Append("<sortfield>").Append(sortField.ToString()).Append("</sortfield>");
            sb.Append("<sortdirection>").Append(sortDirection.ToString()).Append("</sortdirection>");
            sb.Append("</root>");

            eventData.EventName = "view.ProductList";
            eventData.Xml = sb.ToString();

            return eventData;
        }

        #region RemoveHtmlTags

        /// <summary>
        /// Removes every run from &lt; to the nearest following &gt;, including runs that span
        /// newlines; "&lt;b&gt;Sale&lt;/b&gt; now" becomes "Sale now".
        /// </summary>
        private string RemoveHtmlTags(string inText)
        {
            return Regex.Replace(inText, @"<(.|\n)*?>", String.Empty);
        }
        #endregion
        #endregion

        #region ' Properties

        /// <summary>
        /// Returns the packet that RaiseCallbackEvent left in _callbackresult, prefixed with the
        /// packet-start marker.
        /// </summary>
        public string GetCallbackResult()
        {
            return (RES_JALLAVIK_CALLBACK_PACKET_START + _callbackresult);
        }

        #endregion

        #region Raise Callback
        /// <summary>
        /// Handles one client callback. The arguments pass through FireFilterAjax and are then
        /// parsed as a query string for __opcode: getpage sets the current page, plus the sort from
        /// param__filterid, and rebuilds; filterby sets the sort and rebuilds. A failed pass
        /// records _errorMessage, so the next pass takes the error branch and renders the error
        /// output into the same target.
        /// </summary>
        public void RaiseCallbackEvent(string eventArgs)
        {
            eventArgs = this.FireFilterAjax(eventArgs);
            bool error;
            // The test i++ < 3 lets passes run at i = 0, 1, 2 and 3, so there are at most four
            // passes before the loop gives up.
            int i = 0;
            do
            {
                error = false;
                try
                {
                    // Handle Opcode:
                    string getLength = "1";
                    string getLengthv1 = "1";
                    string getLengthToSend2 = "0";
                    string getLengthToSend1 = "0";
                    string getTargetResult = string.Empty;
                    // Command script included in every packet ahead of the markup.
                    string getCmdResult = "JallavikProductList_initialize(); JallavikProductList_alignImages();";
                    string getMarkup = string.Empty;

                    // New Data for changing the current page
                    int getPage = 1;

                    // sorting option
                    int getFilter = 1;
                    string sFilter = string.Empty;

                    this.Text = string.Empty;
                    // Error branch: rebuilds with the stored message and targets the list's
                    // InnerUI element.
                    if (this.IsErrorState())
                    {
                        getTargetResult = "#JallavikProductList_" + this.ClientID + " .InnerUI";
                        if (this._errorMessage.Length == 0)
                        {
                            this._errorMessage = "Unknown Error";
                        }
                        this.BuildOutput();
                        getMarkup = this.Text;
                    }
                    else
                    {
                        // Handle the AJAX request:
                        NameValueCollection parsedQueryString = new NameValueCollection();
                        parsedQueryString = HttpUtility.ParseQueryString(eventArgs);
                        this._callBackData = parsedQueryString;
                        _callbackresult = string.Empty;
                        string opcode = parsedQueryString["__opcode"];

                        // takes care of paging
                        if (opcode != null)
                        {
                            // A missing or unknown opcode leaves the markup and target empty, so
                            // the packet carries only the command script.
                            switch (opcode)
                            {
                                case "getpage":
                                    {
                                        //Get current page id from querystring
                                        getPage = 1;
                                        string pageId = parsedQueryString["param__pageid"];
                                        getTargetResult = "#JallavikProductList_" + this.ClientID + " .InnerUI";

                                        // A missing, non-numeric or non-positive page id leaves
                                        // the markup empty. Example:
                                        // "__opcode=getpage&param__pageid=3&param__filterid=4"
                                        // moves to page 3 sorted by price low to high.
                                        if (pageId != null && pageId.Length > 0 && int.TryParse(pageId, out getPage) && getPage > 0)
                                        {
                                            this._pagingInfo.CurrentPage = getPage;
                                            // Get the last SortMode
                                            sFilter = parsedQueryString["param__filterid"];
                                            getFilter = 1;
                                            if (sFilter != null && sFilter.Length > 0 && int.TryParse(sFilter, out getFilter) && getFilter > 0)
                                            {
                                                // Page requests carry the current filter so the sort
                                                // is kept across pages; an invalid filter id keeps
                                                // the current SortMode.
                                                this.SortMode = (SortModes)getFilter;
                                            }
                                            this.BuildOutput();
                                            getMarkup = this.Text;
                                        }
                                        break;
                                    }
                                case "filterby":
                                    {
                                        // Get filter sort mode from queryString
                                        getFilter = 1;
                                        sFilter = parsedQueryString["param__filterid"];
                                        getTargetResult = "#JallavikProductList_" + this.ClientID + " .InnerUI";
                                        // Unlike getpage, a missing or invalid filter id here
                                        // resets SortMode to None, which sorts by OrderBy and
                                        // OrderByDirection.
                                        if (sFilter != null && sFilter.Length > 0 && int.TryParse(sFilter, out getFilter) && getFilter > 0)
                                        {
                                            this.SortMode = (SortModes)getFilter;
                                        }
                                        else
                                        {
                                            this.SortMode = SortModes.None;
                                        }
                                        this.BuildOutput();
                                        getMarkup = this.Text;
                                        break;
                                    }
                            }
                        }
                    }

                    getLengthToSend1 = getMarkup.Length.ToString();
                    getLengthToSend2 = getCmdResult.Length.ToString();
                    // The callback packet is "1|cmdLength|markupLength|target|1|" followed by the
                    // command script and the markup run together with no separator. The client can
                    // only split them apart by the two lengths, so both must be measured on
                    // exactly the strings that are appended. For example, a 40-character command
                    // and 900 characters of markup give "1|40|900|#JallavikProductList_x
                    // .InnerUI|1|" followed by 940 characters.
                    _callbackresult = (getLength + "|" + getLengthToSend2 + "|" + getLengthToSend1 + "|" + getTargetResult + "|" + getLengthv1 + "|" + getCmdResult + getMarkup);
                }
                catch (System.Exception svrExp)
                {
                    // Recording the message makes IsErrorState true, which sends the next pass
                    // down the error branch.
                    string MethodError = "Unhandled Exception in ProductList.RaiseCallbackEvent: ";
                    this.LogError(svrExp, MethodError);
                    error = true;
                    this._errorMessage = MethodError + svrExp.Message + ", Exception Details: " + svrExp.ToString();
                }
                if (!error)
                {
                    break;
                }
            }
            while (i++ < 3);
        }
        #endregion

        /// <summary>
        /// Enumeration of available sorting modes.
        /// </summary>
        public enum SortModes
        {
            /// <summary>
            /// None applies OrderBy and OrderByDirection; values 1 to 7 double as the filter ids in
            /// the filtering XML.
            /// </summary>
            None = 0,
            Title = 1,
            SKU = 2,
            PriceDescending = 3,
            PriceAscending = 4,
            HighestRated = 5,
            LowestRated = 6,
            MostRated = 7
        };

        /// <summary>
        /// Enumeration of available output methods.
        /// </summary>
        private enum OutputMethod
        {
            Xslt = 1,
            Ekml = 2
        };

        /// <summary>
        /// Signature for the View event; handlers receive the control and the fetched list together
        /// with its source and sort.
        /// </summary>
        public delegate void ViewControlEventHandler(object sender, ViewProductListEventArgs e);
    }
}
