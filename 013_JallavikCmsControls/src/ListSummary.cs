/*
 * Lists content items from one CMS folder and renders them as HTML, as markup-driven output or as
 * an XML document for XSLT. Fill drives the work: it first tries a cached CacheData entry, and
 * otherwise calls ReadAll, which uses PopulateData to fetch items through
 * Connection.GetTeaserItems and turns them into table rows and display text, then calls
 * BuildOutput to produce Text. Property setters mark the control dirty and call DesignTimeFill, so
 * the next Fill fetches again. In paging or markup mode, Render emits client script that calls
 * back into RaiseCallbackEvent, which switches pages, shows one content block or builds a bubble,
 * and GetCallbackResult returns the text. The fetched rows are also exposed through enumerator,
 * list-source and data-source members, several of which call ValidateItem to trigger one Fill when
 * nothing is loaded.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;    // Bindable attribute
    using System.Drawing.Design;    // UiTypeEditor
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls.WebParts;
    using System.Collections;
    using Jallavik.Cms.PageBuilder;
    using System.Collections.Specialized;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Controls;

    /// <summary>
    /// Designer attributes for the class: FolderID is the default property in the property grid,
    /// and the toolbox inserts a bare ListSummary tag.
    /// </summary>
    [DefaultProperty("FolderID"), ToolboxData("<{0}:ListSummary runat=server></{0}:ListSummary>")]
    public class ListSummary : EkXsltWebPart, IEnumerator, IEnumerable, IListSource, IDataSource, ICallbackEventHandler
    {
        #region Fields
        /// <summary>
        /// Folder path kept for the obsolete FolderPath property. When it is not empty and
        /// _FolderID is still -1, the FolderID getter resolves the numeric ID from it.
        /// </summary>
        private string _FolderPath = string.Empty;
        private CmsWebService.TeasersOrderBy _Order = CmsWebService.TeasersOrderBy.Title;
        private EkEnumeration.OrderByDirection _OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
        private CmsWebService.OrderByDirection _Direction = CmsWebService.OrderByDirection.Ascending;
        private bool _Recursive = false;
        private bool _Random = false;
        /// <summary>
        /// Starts at -1, meaning not looked up yet. PopulateData stores Connection.UserID() here at
        /// most once.
        /// </summary>
        private long UserId = -1;
        private bool _GetHtml = false;
        /// <summary>
        /// Backs MaxResults. Zero means no limit, and PopulateData also sends the value as the page
        /// size.
        /// </summary>
        private int _MaxNumber = 0;
        private CmsWebService.CMSContentType _ContentType = CmsWebService.CMSContentType.Content;
        /// <summary>
        /// Raw items returned by the teaser request. Null means nothing has been fetched yet, which
        /// is what ValidateItem, CreateXml and EkItems test before calling Fill.
        /// </summary>
        private Jallavik.Cms.Common.ContentBase[] _Item2;
        private EkWebControl.ItemLinkTargets _itemLinkTarget = EkWebControl.ItemLinkTargets._self;
        /// <summary>
        /// Typed row table that ReadAll rebuilds from _Item2. The list, enumerator and data-source
        /// members all read its first table.
        /// </summary>
        private ContentItem _Item = new ContentItem();		// for interface
        private bool _EnablePaging = false;
        private string _ContentParameter = String.Empty;
        private int _totalRecords = 0;
        /// <summary>
        /// Set by RaiseCallbackEvent so that Fill runs during a callback even when the control is
        /// not dirty, for example when the client asks for another page.
        /// </summary>
        private bool _ExecuteFillOnCallBack = false;
        /// <summary>
        /// Backs HideAccessMenu. While true, RenderContents and ToString pass Text through Wrap to
        /// add the editing toolbar. BuildOutput sets it to false when a content ID arrives in the
        /// query string.
        /// </summary>
        private bool _WrapMe = true;
        /// <summary>
        /// Cursor for the IEnumerator members. Reset puts it at 0, and ReadAll advances it once per
        /// row added.
        /// </summary>
        private int _index = -1;
        /// <summary>
        /// Template text from LoadTemplate. If it contains "div", ReadAll emits ul/li markup;
        /// otherwise it emits a table. An empty template means the XSLT path in BuildOutput is
        /// used.
        /// </summary>
        private string _listsummaryTemplate = "";
        /// <summary>
        /// Cache key, built once by GetIdentifier and then reused unchanged, including by ReadAll
        /// for the folder-data cache entry.
        /// </summary>
        private string _identifier = "";
        /// <summary>
        /// -1 means the folder is not yet resolved. The FolderID getter replaces it with a real ID,
        /// or with 0 (root).
        /// </summary>
        private long _FolderID = -1;
        /// <summary>
        /// Text sent back to the browser for a callback. It is filled by BuildOutput in paging
        /// mode, by a cache hit at cache level 2, or by the bubble branch of RaiseCallbackEvent.
        /// </summary>
        private string _callbackresult = "";
        /// <summary>
        /// One-based page number. RaiseCallbackEvent sets it from __ecmcurrentpage. Only page 1 is
        /// read from or written to the cache.
        /// </summary>
        private int _currentPage = 1;
        private int _totalPages = 1;
        /// <summary>
        /// One-based running position passed as placeholder {4} to the markup repeater. It rises
        /// once for each row that is added without an exception.
        /// </summary>
        private int CurrentItemIndex = 1;
        private string _AddButtonTextOverride = "";
        private string _markupLanguage = "";

        /// <summary>
        /// Ensures ValidateItem triggers Fill at most once, even if that Fill leaves _Item2 null.
        /// </summary>
        private bool HasCalledValidate = false;
        private MarkupData _markupdata;

        /// <summary>
        /// Set in the finally block of CreateXml, so the XmlDoc getter and Fill build the document
        /// only once, whether or not the build succeeded.
        /// </summary>
        private bool HasCalledCreateXml = false;
        /// <summary>
        /// Parameters handed to Markup.ReadMarkup: the request Params at run time, or the parsed
        /// callback arguments in RaiseCallbackEvent.
        /// </summary>
        private NameValueCollection PostBackData;

        private string _foldername = "";
        private string _folderdescription = "";

        /// <summary>
        /// When non-zero, Wrap copies it to the toolbar's SelTaxonomyId.
        /// </summary>
        private long _SelTaxonomyID;

        /// <summary>
        /// Set from the teaser request's PrivateExists. Fill stores nothing in the cache while it
        /// is true, and GetCache serves private entries only to requests without a user.
        /// </summary>
        private bool _privateExists = false;
        private bool _GetAnalyticsData;

        /// <summary>
        /// Static key object under which DataSourceChanged handlers are stored in the control's
        /// Events list.
        /// </summary>
        private static object _OnDataSourceChanged = new object();

        /// <summary>
        /// Despite its name, true means the access menu is added. The getter and setter read and
        /// write _WrapMe directly.
        /// </summary>
        public bool HideAccessMenu
        {
            get { return _WrapMe; }
            set { _WrapMe = value; }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue(false)
        , Description("Set this property to true to hide the drop down menu next to a content item when a membership user is logged-in. Note: This only affects membership users; CMS400.NET users will always see the drop down menu when they are logged-in.")
        ]
        private bool _MemberMenuActive = false;

        public bool MemberMenuActive
        {
            get { return _MemberMenuActive; }
            set { _MemberMenuActive = value; }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue("")
        , Browsable(false)
        , Description("The path of the folder from which to select data. Root starts at \"\\\".")
        , Editor(typeof(DefaultFolderIDUITypeEditor), typeof(UITypeEditor))
        , Obsolete()
        ]
        public string FolderPath
        {
            get { return _FolderPath; }
            set
            {
                // Only a real change has any effect. A non-blank path sets FolderID to -1, so the
                // next FolderID read looks the ID up from this path.
                if (_FolderPath != value)
                {
                    _FolderPath = value;

                   if(value.Trim().Length > 0)
                    {
                        FolderID = -1;
                    }
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue("0")
        , Browsable(true)
        , Description("The ID of the folder from which to select data. Root is 0.")
        , Editor(typeof(DefaultFolderIDUITypeEditor), typeof(UITypeEditor))
        , Personalizable()
        , WebBrowsable()
        ]
        public long FolderID
        {
            get
            {
                // Resolves the ID lazily. With _FolderID at -1 and a path such as "\News", the ID
                // comes from Connection.GetFolderID. With no path, the ID becomes 0 (root) and the
                // path is cleared, so later reads return 0 without another lookup.
                if (_FolderID == -1)
                {
                    if (_FolderID == -1 && string.IsNullOrEmpty(_FolderPath) == false)
                    {
                        _FolderID = Connection.GetFolderID(_FolderPath);
                    }
                    else
                    {
                        _FolderID = 0;
                        _FolderPath = string.Empty;
                    }
                }

                return _FolderID;
            }
            set
            {
                // Assigning the current value does nothing. Any other value marks the control
                // dirty so the next Fill queries the new folder.
                if (_FolderID != value)
                {
                    _FolderID = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue("")
        , TypeConverter(typeof(DynamicContentIDTypeConverter))
        , Description("Checks the QueryString for this value and replaces the list summary with that content block when specified. Leave blank to always display the list summary.")
        , Personalizable()
        , WebBrowsable()
        ]
        public string ContentParameter
        {
            get { return _ContentParameter; }
            set
            {
                // Marks the control dirty even when the value is unchanged. The value names a
                // query-string key that GetContentParameter reads.
                _ContentParameter = value; SetDirty();
            }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue(CmsWebService.TeasersOrderBy.Title)
        , Browsable(false)
        , Description("The key by which to sort your results.")
        , Personalizable()
        , WebBrowsable(true)
        , WebDisplayName("Order")
        , WebDescription("Order")
        , Obsolete("Use OrderBy to sort the results")]
        #pragma warning disable 618
        public CmsWebService.TeasersOrderBy OrderKey
        {
            get { return _Order; }
            set
            {
                if (_Order != value)
                {
                    // OrderKey and OrderBy share _Order. This setter forwards to OrderBy, which
                    // performs its own dirty marking and design-time refresh.
                    OrderBy = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }

        }
        #pragma warning restore 618

        [Bindable(true)
        , DefaultValue(CmsWebService.TeasersOrderBy.Title)
        , Description("The key by which to sort your results.")
        , Category("Jallavik")
        , Personalizable()
        , WebBrowsable(true)
        , WebDisplayName("Order")
        , WebDescription("Order")]
        public CmsWebService.TeasersOrderBy OrderBy
        {
            get { return _Order; }
            set
            {
                if (_Order != value)
                {
                    _Order = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true),
        Category("Jallavik"),
        Browsable(false),
        Description("The direction (ascending or descending) that you wish your sorted results to be displayed."),
        Personalizable(),
        WebBrowsable(true),
        WebDisplayName("Direction"),
        WebDescription("Direction"), Obsolete("Use OrderByDirection Property")
        ]

        #pragma warning disable 618
        public CmsWebService.OrderByDirection Direction
        {
            get { return _Direction; }
            // PopulateData combines this obsolete direction with OrderByDirection, so setting it
            // to descending still reverses the sort.
            set { if (_Direction != value) { _Direction = value; SetDirty(); DesignTimeFill(); } }
        }
        #pragma warning restore 618

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue(EkEnumeration.OrderByDirection.Ascending)
        , Description("Direction for sorting results, 'ascending' or 'descending'.")
        ]
        public EkEnumeration.OrderByDirection OrderByDirection
        {
            get { return _OrderByDirection; }
            set { if (_OrderByDirection != value) { _OrderByDirection = value; SetDirty(); DesignTimeFill(); } }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue(0)
        , Description("The maximum number of results to fetch. If set to zero, there is no limit.")
        , Personalizable()
        , WebBrowsable()
        ]
        public int MaxResults
        {
            get { return _MaxNumber; }
            set
            {
                if (_MaxNumber != value)
                {
                    // Negative values are dropped without an error and the old value stays. Zero
                    // means no limit. The same number becomes the page size when paging is on.
                    if (value >= 0)
                    {
                        _MaxNumber = value;
                        SetDirty();
                        DesignTimeFill();
                    }
                }
            }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue(0)
        , Description("Enables paging if total records exceeds MaxResult value. Use this property with non zero value of Maxresults.")
        , Personalizable()
        , WebBrowsable()
        ]
        public bool EnablePaging
        {
            get { return _EnablePaging; }
            set
            {
                if (_EnablePaging != value)
                {
                    // When true, PopulateData asks for page _currentPage of size MaxResults, and
                    // BuildOutput appends page links that call the generated __LoadListSummary
                    // script.
                    _EnablePaging = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue(false)
        , Description("Set recursive to True if you wish to display results in subfolders of your FolderPath.")
        , Personalizable()
        , WebBrowsable(true)
        , WebDisplayName("Recursive")
        , WebDescription("Recursive: ")
        ]
        public bool Recursive
        {
            get { return _Recursive; }
            set
            {
                if (_Recursive != value)
                {
                    _Recursive = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue(0)
        , Description("Set this property to True to grab a single, random piece of content from this list summary.")
        , Personalizable()
        , WebBrowsable()
        ]
        public bool Random
        {
            get { return _Random; }
            set
            {
                if (_Random != value)
                {
                    _Random = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue(false)
        , Description("If set to True, retrieves the content (Html body) of every content block in the list summary for display.")
        , Personalizable()
        , WebBrowsable()
        ]
        public bool GetHtml
        {
            get { return _GetHtml; }
            set
            {
                if (_GetHtml != value)
                {
                    _GetHtml = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue(false)
        , Description("If set to true, retrives the analytics data of every content block in the list summary for diaplay")
        , Personalizable()
        , WebBrowsable()]
        public bool GetAnalyticsData
        {
            get { return _GetAnalyticsData; }
            set
            {
                if (_GetAnalyticsData != value)
                {
                    _GetAnalyticsData = value;
                    SetDirty();

                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)
        , Category("Jallavik")
        , Description("Detemines the type for content to return. For example, forms.")
        , Personalizable()
        , WebBrowsable()
        ]
        public CmsWebService.CMSContentType ContentType
        {
            get { return _ContentType; }
            set { if (_ContentType != value) { _ContentType = value; SetDirty(); DesignTimeFill(); } }
        }

        [Bindable(true)
        , Category("Jallavik")
        , Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred).")
        , DefaultValue(0)
        , Personalizable()
        , WebBrowsable()
        ]
        public virtual double CacheInterval
        {
            get { return _CacheInterval; }
            set
            {
                // Seconds for which Fill and ReadAll keep their cache entries. The value is passed
                // to PutCache and Cache.PutCache.
                if (_CacheInterval != value)
                {
                    _CacheInterval = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue(EkWebControl.ItemLinkTargets._self)
        , Description("The target attribute of the link.")
        ]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get { return _itemLinkTarget; }
            // Marks the control dirty on every assignment. Any target other than _self adds a
            // TARGET attribute to item links, and _blank also suppresses the hidden input that
            // Render writes.
            set { SetDirty(); _itemLinkTarget = value; DesignTimeFill(); }
        }

        [Browsable(true)
        , Bindable(true)
        , Description("Determines whether or not to display an icon next to your navigation lists. NOTE: ONLY WORKS WITH ecmSummary AND ecmTeaser.")
        , DefaultValue(false)
        , Category("Jallavik")
        , Personalizable()
        , WebBrowsable()
        ]
        public bool IncludeIcons
        {
            get { return _IncludeIcons; }
            set { if (_IncludeIcons != value) { _IncludeIcons = value; SetDirty(); DesignTimeFill(); } }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue("")
        , Description("Enter the name of a markup file that manages the display of this server control.")
        , Personalizable()
        , WebBrowsable()
        ]
        public string MarkupLanguage
        {
            get { return _markupLanguage; }
            // A non-empty value switches ReadAll to the markup repeater, makes BuildOutput skip
            // the template branch, and makes Render emit the callback script.
            set { SetDirty(); _markupLanguage = value; DesignTimeFill(); }
        }

        public string FolderName
        {
            // Filled by ReadAll at run time from the folder data. It stays empty at design time or
            // when the folder cannot be read.
            get { return this._foldername; }
        }

        public string FolderDescription
        {
            get { return this._folderdescription; }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue("")
        , Description("Allows overriding the derived controls default Add-menu button text (i.e. 'Add HTML Content' could be changed to 'Add Report')")
        , DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)
        , Browsable(true)
        ]
        public virtual string AddText
        {
            get { return _AddButtonTextOverride; }
            set
            {
                // Null becomes an empty string, so Wrap never hands null to the toolbar's AddText.
                if (value == null)
                {
                    value = string.Empty;
                }
                _AddButtonTextOverride = value;
            }
        }

        [Bindable(true)
        , Category("Jallavik")
        , DefaultValue(0)
        , Description("Gets or Sets the TaxonomyID for this ListSummary Control.")
        , Personalizable()
        , WebBrowsable()
        ]
        public long SelTaxonomyID
        {
            get { return _SelTaxonomyID; }
            // Changing it marks the control dirty. Wrap uses it only when it is non-zero.
            set { if (_SelTaxonomyID != value) { SetDirty(); _SelTaxonomyID = value; DesignTimeFill(); } }
        }

        #endregion

        #region Public

        /// <summary>
        /// Gets the RSS feed.
        /// </summary>
        public string GetRssFeed()
        {
            // Builds the feed from the current settings. Reading FolderID may first resolve it
            // from FolderPath.
            return Connection.RssSummary(FolderID.ToString(), Recursive, OrderBy.ToString(), MaxResults, Language, ContentType.ToString());
        }
        #endregion

        #region Protected
        /// <summary>
        /// One-shot lazy load for the list members: if no items are loaded and no earlier attempt
        /// was made, Fill runs once. Later calls never retry, even if that Fill did nothing because
        /// the control was not dirty.
        /// </summary>
        private void ValidateItem()
        {
            if (_Item2 == null)
            {
                if(false== HasCalledValidate)
                {
                    HasCalledValidate = true;
                    Fill();
                }

            }
        }

        private long GetContentParameter()
        {
            try
            {
                // With ContentParameter "id", the ID comes from the ekfrm key, for example
                // ekfrm=42 gives 42. Otherwise the key named by ContentParameter is read. A
                // missing key gives 0, and a non-numeric value throws inside the try, which also
                // gives 0.
                if ("id" == ContentParameter.ToLowerInvariant() && Page.Request.QueryString["ekfrm"] != null)
                {
                    return Convert.ToInt64(Page.Request.QueryString["ekfrm"]);
                }
                else if (Page.Request.QueryString[ContentParameter] != null)
                {
                    return Convert.ToInt64(Page.Request.QueryString[ContentParameter]);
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

        private string GetIdentifier()
        {
            if (string.IsNullOrEmpty(this._identifier))
            {
                // The key combines the DisplayXslt hash, FolderID, page, Recursive, GetHtml,
                // MaxResults, Random, LanguageID and whether a user is logged in. After the page
                // number the values run together without separators, so their order must stay
                // fixed. The key is computed only on the first call and reused afterwards.
                this._identifier = "listsummary_" + Jallavik.Cms.Common.EkFunctions.GetComputeHash(DisplayXslt) + "_" + FolderID + "_" + _currentPage + GetIntFromBool(Recursive)
                        + GetIntFromBool(GetHtml) + MaxResults + GetIntFromBool(Random) + LanguageID + "_"
                        + (Connection.UserID() > 0 ? "1" : "0");
            }
            return this._identifier;
        }

        private void PopulateData()
        {
            // Builds the teaser request entirely from the control's properties. TotalPages,
            // RecordsAffected and PrivateExists are read back from the same object after the call.
            Jallavik.Cms.Common.TeasersRequest TeasersRequestRef = new Jallavik.Cms.Common.TeasersRequest();
            TeasersRequestRef.Folder = FolderID.ToString();
            TeasersRequestRef.Recursive = Recursive;
            TeasersRequestRef.MaxNumber = MaxResults;
            if (false == this.DesignTime)
            {
                TeasersRequestRef.PreviewMode = Connection.api.CmsPreview;
                // When the tracking check returns false, the user ID is recorded once, and only
                // for requests that Utilities.IsExternalREQ accepts.
                if (Connection.FireTrackingEvent(this.Page.Request, "ekAnalytics") == false)
                {
                    if (this.UserId == -1 && Utilities.IsExternalREQ(this.Page.Request, true))
                    {
                        this.UserId = Connection.UserID();
                    }
                }
            }
            TeasersRequestRef.RetrieveSummary = true;
            TeasersRequestRef.ObjectType = Common.EkEnumeration.TeasersObjects.Folder;
            TeasersRequestRef.OrderBy = (EkEnumeration.TeasersOrderBy)OrderBy;

            TeasersRequestRef.OrderByDirection = OrderByDirection;

            // The request is ascending only if both the current OrderByDirection and the obsolete
            // Direction say ascending. Descending therefore needs either set to descending, and the
            // assignment two lines above is always overwritten.
            if (this.OrderByDirection == EkEnumeration.OrderByDirection.Ascending && Direction == CmsWebService.OrderByDirection.Ascending)
            {
                TeasersRequestRef.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
            }
            else
            {
                TeasersRequestRef.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
            }

            TeasersRequestRef.GetHtml = GetHtml;
            TeasersRequestRef.GetAnalyticsData = GetAnalyticsData;
            // Converts between the two content-type enums by member name, ignoring case.
            // Enum.Parse throws if the name has no match in the target enum.
            TeasersRequestRef.ContentType = (EkEnumeration.CMSContentType)Enum.Parse(typeof(EkEnumeration.CMSContentType), ContentType.ToString(), true);
            TeasersRequestRef.EnablePaging = EnablePaging;
            TeasersRequestRef.CurrentPage = _currentPage;
            // Page size equals MaxResults, so with MaxResults 10 and page 3 the request asks for
            // the third block of ten.
            TeasersRequestRef.PageSize = MaxResults;
            // The request is passed by ref, so the service can fill in paging totals and the
            // private flag, which are copied into fields on the next lines.
            _Item2 = Connection.GetTeaserItems(ref TeasersRequestRef, Random, LanguageID, this.Page);
            _totalPages = TeasersRequestRef.TotalPages;
            _totalRecords = TeasersRequestRef.RecordsAffected;
            _privateExists = TeasersRequestRef.PrivateExists;
            NormalizeBaseArray(ref _Item2);
        }

        /// <summary>
        /// At run time, items are fetched only if missing, and the folder's name and description
        /// come from the cache key _identifier + "_fd" or from ReadFolder. This relies on Fill
        /// having called GetIdentifier first, which sets _identifier. At design time, the method
        /// stops when no web service exists.
        /// </summary>
        private void ReadAll()
        {
            if (RunTime)
            {
                Jallavik.Cms.FolderData fd = null;
                if (_Item2 == null)
                {
                    PopulateData();
                }
                if (Cache.Cacheable() == true)
                {
                    fd = Cache.GetCache(_identifier + "_fd") as Jallavik.Cms.FolderData;
                }
                if (fd == null)
                {
                    fd = Connection.contentapi.EkContentRef.ReadFolder(FolderID);
                    if (fd != null)
                    {
                        // Folder data is cached only outside preview, for CacheInterval seconds.
                        if (Cache.Cacheable() == true && false == Preview)
                        {
                            if (Connection.UserID() == 0 || Connection.UserID() > 0)
                            {
                                Cache.PutCache(_identifier + "_fd", fd, CacheInterval);
                            }
                        }
                    }
                }
                if (fd != null)
                {
                    _foldername = fd.Name;
                    _folderdescription = fd.Description;
                }
            }
            else
            {
                if (!CmsConnection.WSExists) return;
                PopulateData();
            }

            if (_Item2 != null && _Item2.Length > 0)
            {
                // Display text is rebuilt only when items exist. With no items, _DisplayText and
                // the rows keep whatever they held before.
                _DisplayText = new System.Text.StringBuilder();
                // Markup mode forces icons on and reads the markup definition, taking request
                // Params when no callback data was parsed.
                if (MarkupLanguage.Length > 0 && !DesignTime)
                {
                    _IncludeIcons = true;
                    if (PostBackData == null && RunTime)
                    {
                        PostBackData = System.Web.HttpContext.Current.Request.Params;
                    }
                    _markupdata = Markup.ReadMarkup(MarkupLanguage, "ListSummary", Page, PostBackData);
                }
                else
                {
                    _listsummaryTemplate = LoadTemplate();
                    if (_listsummaryTemplate.Length > 0)
                    {
                        if (_listsummaryTemplate.IndexOf("div") != -1)
                        {
                            this._DisplayText.Append("<ul id=\"" + ID + "_ul \">");
                        }
                        else
                        {
                            this._DisplayText.Append("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width=\"100%\">");
                        }
                    }
                }

                int i, cnt;
                cnt = _Item2.Length;
                // Clearing the rows and resetting the cursor keeps a repeated ReadAll from
                // duplicating rows.
                _Item.Tables[0].Rows.Clear();
                Reset();

                string contentHtml = "";
                string targetString = "";
                for (i = 0; i < cnt; ++i)
                {
                    try
                    {
                        ContentItem.ContentRow r = (ContentItem.ContentRow)_Item.Tables[0].NewRow();
                        targetString = "";
                        // For example, LinkTarget _blank gives ' TARGET="_blank"', but a quick
                        // link containing "javascript:" clears it again, so script links never get
                        // a target.
                        if (LinkTarget != EkWebControl.ItemLinkTargets._self)
                        {
                            targetString = " TARGET=\"" + LinkTarget.ToString() + "\"";
                        }
                        // Any exception for one item, including a null quick link here, is caught
                        // at the end of the loop body. The message goes to _Error, that item's row
                        // is not added, and the loop moves on.
                        if (_Item2[i].QuickLink.ToLower().IndexOf("javascript:") > -1)
                        {
                            targetString = "";
                        }
                        r.DateModified = _Item2[i].DateModified;
                        r.ID = _Item2[i].Id;
                        r.Title = HttpUtility.HtmlDecode(_Item2[i].Title);
                        r.QuickLink = HttpUtility.HtmlDecode(_Item2[i].QuickLink);
                        contentHtml = "";

                        // Forms and surveys get an empty teaser. Every other type passes its
                        // teaser through to the row, the template and the repeater.
                        if (EkEnumeration.CMSContentType.Forms != _Item2[i].ContentType && EkEnumeration.CMSContentType.Survey != _Item2[i].ContentType)
                        {
                            contentHtml = _Item2[i].Teaser;
                        }

                        r.Teaser = contentHtml;
                        r.Html = _Item2[i].Html;
                        r.StartDate = _Item2[i].StartDate;
                        r.EndDate = _Item2[i].EndDate;
                        r.LastEditorFname = _Item2[i].LastEditorFname;
                        r.LastEditorLname = _Item2[i].LastEditorLname;
                        r.Hyperlink = _Item2[i].HyperLink;
                        r.DisplayStartDate = _Item2[i].DisplayStartDate;
                        r.FolderID = _Item2[i].FolderId;
                        r.ContentStatus = _Item2[i].ContentStatus;
                        r.Language = _Item2[i].Language;
                        r.DisplayDateModified = _Item2[i].DisplayDateModified;
                        r.DisplayEndDate = _Item2[i].DisplayEndDate;
                        r.EndDateAction = Convert.ToInt32(_Item2[i].EndDateAction);
                        r.Comment = _Item2[i].Comment;
                        string filenameParam = r.QuickLink;
                        // For asset content types, placeholder {24} carries the asset's file name
                        // instead of the quick link.
                        if (EkConstants.IsAssetContentType(Convert.ToInt64(_Item2[i].ContentType), true))
                        {
                            filenameParam = _Item2[i].AssetInfo.FileName;
                        }
                        string linkHtml = WrapDmsMenu(_Item2[i], targetString, IncludeIcons, MemberMenuActive);
                        if (MarkupLanguage.Length > 0 && !DesignTime)
                        {
                            // The repeater is the markup's per-item format with placeholders {0}
                            // to {24}. The item data is passed as arguments, so braces inside
                            // titles or HTML do not break this Format call.
                            _DisplayText.Append(string.Format(_markupdata.View[0].Repeater, new object[]{
                                    ServerName, // {0}
                                    _foldername, // {1}
                                    FolderDescription, // {2}
                                    _totalRecords.ToString(), // {3}
                                    CurrentItemIndex.ToString(), // {4}
                                    _Item2[i].Id.ToString(), // {5}
                                    _Item2[i].Language.ToString(), // {6}
                                    _Item2[i].Title, // {7}
                                    _Item2[i].ContentType.ToString(), // {8}
                                    contentHtml, // {9}
                                    _Item2[i].Html, // {10}
                                    _Item2[i].QuickLink, // {11}
                                    linkHtml, // {12}
                                    GetContentImage(EkItems[i]), // {13}
                                    LinkTarget.ToString(), // {14}
                                    EkFunctions.GetItemStatusEnum(_Item2[i].ContentStatus), // {15}
                                    _Item2[i].FolderId.ToString(), // {16}
                                    _Item2[i].LastEditorLname, // {17}
                                    _Item2[i].LastEditorFname, // {18}
                                    _Item2[i].DisplayDateCreated, // {19}
                                    _Item2[i].DisplayDateModified, // {20}
                                    _Item2[i].Comment, // {21}
                                    _Item2[i].Image, // {22}
                                    _Item2[i].ImageThumbnail, //{23}
                                    filenameParam //{24} for file name param for other methods
                                }));
                        }
                        else if (_listsummaryTemplate.Length > 0)
                        {
                            // In list mode the template is applied once per field, with {0} as the
                            // field name and {1} as its value, and the field outputs are wrapped
                            // in one li element.
                            if (_listsummaryTemplate.IndexOf("div") != -1)
                            {
                                _DisplayText.Append("<li>");
                                _DisplayText.Append(string.Format(_listsummaryTemplate, "Title", _Item2[i].Title));
                                _DisplayText.Append(string.Format(_listsummaryTemplate, "Teaser", contentHtml));
                                _DisplayText.Append(string.Format(_listsummaryTemplate, "QuickLink", _Item2[i].QuickLink));
                                _DisplayText.Append(string.Format(_listsummaryTemplate, "HyperLink", linkHtml));
                                _DisplayText.Append(string.Format(_listsummaryTemplate, "DateModified", _Item2[i].DisplayDateModified));
                                _DisplayText.Append(string.Format(_listsummaryTemplate, "LastEditorFname", _Item2[i].LastEditorFname));
                                _DisplayText.Append(string.Format(_listsummaryTemplate, "LastEditorLname", _Item2[i].LastEditorLname));
                                _DisplayText.Append("</li>");
                            }
                            else
                            {
                                // In table mode the template gets the link HTML as {0}, the teaser
                                // as {1} and an empty {2}.
                                _DisplayText.Append(string.Format(_listsummaryTemplate, linkHtml, contentHtml, ""));
                            }
                        }
                        // The row, the running index and the cursor advance only after the item's
                        // output was appended, so a failing item leaves no row behind.
                        _Item.Tables[0].Rows.Add(r);
                        CurrentItemIndex++;
                        MoveNext();
                    }
                    catch (Exception exc)
                    {
                        _Error = exc.ToString();
                    }
                }
                if (MarkupLanguage.Length > 0 && !DesignTime)
                {
                    string content = _DisplayText.ToString();
                    _DisplayText.Length = 0;
                    // The joined repeater output is inserted at [$ekrepeat] and the whole template
                    // is formatted again. Braces in item output are doubled first, so "a{b}"
                    // becomes "a{{b}}" and comes back out as "a{b}". Only {0} to {3}, {14} and
                    // {16} carry values here; the rest are empty.
                    _DisplayText.Append(string.Format(_markupdata.View[0].OuterHtml.Replace("[$ekrepeat]", content.Replace("{", "{{").Replace("}", "}}")), new object[]{
                        ServerName,
                        FolderName,
                        FolderDescription,
                        _totalRecords.ToString(),
                        "",
                        "",
                        "",
                        "",
                        "",
                        "",
                        "",
                        "",
                        "",
                        "",
                        LinkTarget.ToString(),
                        "",
                        FolderID.ToString(),
                        "",
                        "",
                        "",
                        "",
                        "",
                        "",
                        ""}));
                }
                else if (_listsummaryTemplate.Length > 0)
                {
                    if (_listsummaryTemplate.IndexOf("div") != -1)
                    {
                        // Closes the ul or table element that was opened before the loop, chosen
                        // by the same "div" test.
                        _DisplayText.Append("</ul>");
                    }
                    else
                    {
                        _DisplayText.Append("</table>");
                    }
                }
            }
        }

        private string NormalizeXml(string data)
        {
            return data;
        }

        #endregion

        #region Abstract Function Members

        /// <summary>
        /// Builds the XML document from the retrieved items.
        /// </summary>
        protected override void CreateXml()
        {
            // Fills first if no items are loaded and no document has been built yet. A document
            // that already has content is kept as it is.
            if (_Item2 == null && false == HasCalledCreateXml)
            {
                Fill();
            }
            try
            {
                if (_Item2 != null && _Item2.Length > 0 && _Doc.InnerXml == "")
                {
                    System.Text.StringBuilder xmlBuilder = new System.Text.StringBuilder();
                    xmlBuilder.Append("<Collection>");
                    foreach (Jallavik.Cms.Common.ContentBase item in _Item2)
                    {
                        // Forms and surveys get an empty Teaser element, matching the rows that
                        // ReadAll builds.
                        bool isForm = EkEnumeration.CMSContentType.Forms == item.ContentType || EkEnumeration.CMSContentType.Survey == item.ContentType;
                        xmlBuilder.Append("<Content>");
                        xmlBuilder.Append("<ID>" + item.Id + "</ID>");
                        xmlBuilder.Append("<Type>" + item.ContentType + "</Type>");
                        xmlBuilder.Append("<Title>" + item.Title + "</Title>");
                        xmlBuilder.Append("<QuickLink>" + item.QuickLink + "</QuickLink>");
                        xmlBuilder.Append("<Teaser>" + (isForm ? "" : item.Teaser) + "</Teaser>");
                        xmlBuilder.Append("<Html>" + item.Html + "</Html>");
                        // The four raw dates are converted from UTC to the requesting user's time
                        // zone. The Display* values are written as the items supply them.
                        xmlBuilder.Append("<StartDate>" + EkFunctions.ConvertDateTimeUtcToClient(item.StartDate, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</StartDate>");
                        xmlBuilder.Append("<DateModified>" + EkFunctions.ConvertDateTimeUtcToClient(item.DateModified, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateModified>");
                        xmlBuilder.Append("<DateCreated>" + EkFunctions.ConvertDateTimeUtcToClient(item.DateCreated, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateCreated>");
                        xmlBuilder.Append("<EndDate>" + EkFunctions.ConvertDateTimeUtcToClient(item.EndDate, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</EndDate>");
                        xmlBuilder.Append("<LastEditorFname>" + item.LastEditorFname + "</LastEditorFname>");
                        xmlBuilder.Append("<LastEditorLname>" + item.LastEditorLname + "</LastEditorLname>");
                        xmlBuilder.Append("<Hyperlink>" + item.HyperLink + "</Hyperlink>");
                        xmlBuilder.Append("<DisplayStartDate>" + item.DisplayStartDate + "</DisplayStartDate>");
                        xmlBuilder.Append("<FolderID>" + item.FolderId + "</FolderID>");
                        xmlBuilder.Append("<ContentStatus>" + item.ContentStatus + "</ContentStatus>");
                        xmlBuilder.Append("<Language>" + item.Language + "</Language>");

                        // The AssetInfo and AnalyticsInfo elements are always written so every
                        // Content node has the same shape. Their children appear only when the
                        // item has that data.
                        xmlBuilder.Append("<AssetInfo>");
                        if (item.AssetInfo != null)
                        {
                            xmlBuilder.Append("<Id>" + item.AssetInfo.Id + "</Id>");
                            xmlBuilder.Append("<Icon>" + item.AssetInfo.Icon + "</Icon>");
                            xmlBuilder.Append("<FileName>" + NormalizeXml(item.AssetInfo.FileName) + "</FileName>");
                            xmlBuilder.Append("<FileExtension>" + item.AssetInfo.FileExtension + "</FileExtension>");
                            xmlBuilder.Append("<ImageUrl>" + item.AssetInfo.ImageUrl + "</ImageUrl>");
                            xmlBuilder.Append("<Language>" + item.AssetInfo.Language + "</Language>");
                            xmlBuilder.Append("<MimeName>" + item.AssetInfo.MimeName + "</MimeName>");
                            xmlBuilder.Append("<MimeType>" + item.AssetInfo.MimeType + "</MimeType>");
                            xmlBuilder.Append("<PluginType>" + item.AssetInfo.PluginType + "</PluginType>");
                            xmlBuilder.Append("<PublishPdfActive>" + item.AssetInfo.PublishPdfActive + "</PublishPdfActive>");
                            xmlBuilder.Append("<Status>" + item.AssetInfo.Status + "</Status>");
                            xmlBuilder.Append("<Type>" + item.AssetInfo.Type + "</Type>");
                            xmlBuilder.Append("<Version>" + item.AssetInfo.Version + "</Version>");
                        }
                        xmlBuilder.Append("</AssetInfo>");

                        xmlBuilder.Append("<AnalyticsInfo>");
                        if (item.AnalyticsInfo != null)
                        {
                            xmlBuilder.Append("<ContentRatingAverage>" + item.AnalyticsInfo.ContentRatingAverage + "</ContentRatingAverage>");
                            xmlBuilder.Append("<ContentRatingCount>" + item.AnalyticsInfo.ContentRatingCount + "</ContentRatingCount>");
                            xmlBuilder.Append("<ContentViewCount>" + item.AnalyticsInfo.ContentViewCount + "</ContentViewCount>");
                        }
                        xmlBuilder.Append("</AnalyticsInfo>");

                        xmlBuilder.Append("<DisplayDateModified>" + item.DisplayDateModified + "</DisplayDateModified>");
                        xmlBuilder.Append("<DisplayDateCreated>" + item.DisplayDateCreated + "</DisplayDateCreated>");
                        xmlBuilder.Append("<DisplayEndDate>" + item.DisplayEndDate + "</DisplayEndDate>");
                        xmlBuilder.Append("<EndDateAction>" + item.EndDateAction + "</EndDateAction>");
                        xmlBuilder.Append("<Comment>" + item.Comment + "</Comment>");
                        xmlBuilder.Append("<Image>" + item.Image + "</Image>");
                        xmlBuilder.Append("<ImageThumbnail>" + item.ImageThumbnail + "</ImageThumbnail>");

                        // Asset content types use the asset's file name as FilePath; every other
                        // type uses the quick link.
                        string filePath = EkConstants.IsAssetContentType(Convert.ToInt64(item.ContentType), true) ? item.AssetInfo.FileName : item.QuickLink;
                        xmlBuilder.Append("<FilePath>" + NormalizeXml(filePath) + "</FilePath>");
                        xmlBuilder.Append("</Content>");
                    }
                    xmlBuilder.Append("</Collection>");
                    _Doc.LoadXml(xmlBuilder.ToString());
                }
                else if (_Item2 == null || _Item2.Length == 0)
                {
                    // A null or empty item list gives an empty Collection root, so XSLT always has
                    // a document to read.
                    _Doc.LoadXml("<Collection></Collection>");
                }
            }
            catch (Exception ex)
            {
                _Error = ex.ToString();
            }
            finally
            {
                // Set even after a failed build, so the XmlDoc getter does not call CreateXml
                // again.
                HasCalledCreateXml = true;
            }
        }

        /// <summary>
        /// Getter for cached XmlDocument
        /// </summary>
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {

                // At design time an empty document is loaded from empty.xml under the application
                // path. At run time the document is built once through CreateXml.
                if (this.DesignTime)
                {
                    if (_Doc.InnerXml.Trim().Length == 0)
                    {
                        _Doc.Load(Connection.GetApplicationPath() + "/empty.xml");
                    }
                }
                else if (HasCalledCreateXml==false)
                {
                    CreateXml();
                }

                return _Doc;
            }
            set
            {
                // Assigning a document marks the control dirty so the next Fill runs.
                SetDirty();
                _Doc = value;
            }
        }

        protected override object GetCache(string identifier)
        {
            // Only page 1 outside preview is looked up, and the key comes from GetIdentifier
            // rather than the argument. A private entry is returned only when the ecm cookie has
            // no user ID. For example, user_id 5 with Private true gives null.
            if (false == Preview && _currentPage == 1)
            {
                CacheData cObj = Cache.GetCache(GetIdentifier()) as CacheData;
                long userId = 0;
                if (cObj != null)
                {
                    HttpCookie ecmCookie = Jallavik.Cms.CommonApi.GetEcmCookie();

                    if (ecmCookie != null)
                    {
                        userId = Convert.ToInt64(ecmCookie["user_id"]);
                    }

                    if (userId == 0 || (userId > 0 && !cObj.Private))
                    {
                        return cObj;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Fill() Overrides EkXsltWebpart.fill() method
        /// </summary>
        public override void Fill()
        {
            // Runs when the control is dirty and CallBackCheck allows it, or always after a
            // callback has set _ExecuteFillOnCallBack, which lets paging requests fetch again.
            if ((Dirty && CallBackCheck()) || _ExecuteFillOnCallBack)//For pagination, if Fill has happened once already
            {
                this._FillCount++;
                Title = " ";
                CacheData cacheObj = GetCache(GetIdentifier()) as CacheData;
                // Cache hit: items, rows, document and totals are restored. Below cache level 2,
                // the output is rebuilt from the stored display text; at level 2, the finished
                // Text is reused directly.
                if (RunTime && cacheObj != null && cacheObj.Data != null && Cache.Cacheable() == true)
                {
                    _Item2 = cacheObj.Data as Jallavik.Cms.Common.ContentBase[];
                    _Item = cacheObj.ViewData as ContentItem;
                    _privateExists = cacheObj.Private;
                    _Doc = cacheObj.Document;
                    _totalRecords = cacheObj.RecordsAffected;
                    _totalPages = cacheObj.TotalPages(MaxResults);
                    if (Cache.CacheLevel() != 2)
                    {
                        _DisplayText = new System.Text.StringBuilder(cacheObj.DisplayText);
                        BuildOutput();
                    }
                    else
                    {
                        Text = cacheObj.Text;
                        _callbackresult = cacheObj.Text;
                    }
                }
                else
                {
                    ReadAll();
                    BuildOutput();
                    // Only first-page, non-preview, non-private results with items and no content
                    // parameter are stored. CreateXml runs first so the cached document is
                    // populated.
                    if (RunTime && false == Preview && _currentPage == 1 && _privateExists == false
                        && _Item2 != null && Cache.Cacheable() == true && GetContentParameter() == 0)
                    {
                        CreateXml();
                        cacheObj = new CacheData();
                        cacheObj.Data = _Item2;
                        cacheObj.Private = _privateExists;
                        cacheObj.ViewData = _Item;
                        cacheObj.Text = Text;
                        cacheObj.RecordsAffected = _totalRecords;
                        cacheObj.DisplayText = _DisplayText != null ? _DisplayText.ToString() : "";
                        cacheObj.Document = _Doc;
                        PutCache(GetIdentifier(), cacheObj, CacheInterval);
                    }
                }
                // Clearing the dirty flag keeps later calls, for example from RenderContents or
                // EkItems, from fetching again.
                SetClean();
            }
        }

        /// <summary>
        /// Wrap an access menu around the thing
        /// </summary>
        public override string Wrap(string Html)
        {
            // Only at run time outside preview is the HTML wrapped in an editing toolbar. Any
            // toolbar failure falls back to the unwrapped HTML.
            string strWrap;
            if (RunTime)
            {
                if (Connection.api.CmsPreview == false)
                {
                    try
                    {
                        ToolBar.EkWebMenu toolbar = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
                        // The menu ID uses the ClientID without underscores, so "ctl00_ls1" gives
                        // "ListSummaryCustomGuidctl00ls1".
                        toolbar.SetMenuGuid = ("ListSummaryCustomGuid" + this.ClientID.Replace("_", ""));
                        toolbar.AddText = AddText;
                        toolbar.SelectedContentType = Connection.ConvertcontentTypeTo(ContentType);
                        toolbar.CacheIdentifier = GetIdentifier();
                        toolbar.MenuContent.Append(Html);
                        if (SelTaxonomyID != 0)
                        {
                            toolbar.ObjectInformation.SelTaxonomyId = SelTaxonomyID;
                        }
                        toolbar.ObjectInformation.ObjectPath = Connection.api.EkContentRef.GetFolderPath(FolderID);
                        toolbar.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                        // Recursive lists get their own display type, so the toolbar can treat
                        // subfolder listings differently.
                        if (Recursive)
                        {
                            toolbar.DisplayType.DisplayType = toolbar.DisplayType.ListSummaryRecursive;
                        }
                        else
                        {
                            toolbar.DisplayType.DisplayType = toolbar.DisplayType.ListSummary;
                        }
                        strWrap = toolbar.Render().ToString();
                    }
                    catch
                    {
                        strWrap =Html;
                    }
                }
                else
                {
                    return Html;
                }
            }
            else
            {
                return Html;
            }
            return strWrap;
        }

        protected override void Render(HtmlTextWriter writer)
        {
            if (this.RunTime)
            {
                // Script is emitted only when paging or markup is in use. __LoadListSummary
                // prefixes the context to the arguments before the ASP.NET callback, and the show
                // and bubble helpers build the pagerequest values that RaiseCallbackEvent expects.
                if (EnablePaging || MarkupLanguage != "")
                {
                    System.Text.StringBuilder scriptBuilder = new System.Text.StringBuilder();
                    string callbackFunction = Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
                    scriptBuilder.Append("<script type=\"text/javascript\" language=\"javascript\" defer=\"defer\">  <!-- \n ");
                    scriptBuilder.Append("function __LoadListSummary" + ClientID + "(args,context){args=context+\"&\"+args;" + callbackFunction + "}");
                    scriptBuilder.Append("function OnListSummaryItemShow(id,tag){__LoadListSummary" + ClientID + "(IAjax.getArguements(),'pagerequest=showcontent&__ecmid='+id+'&control=" + ClientID + "&__ecmdiv='+tag);}");
                    scriptBuilder.Append("function OnListSummaryBubble(id,width,event){__LoadListSummary" + ClientID + "(IAjax.getArguements(),'pagerequest=bubble&__ecmid='+id+'&control=" + ClientID + "&bubblewidth='+width+'&X='+EBubble.EventX(event)+'&Y='+EBubble.EventY(event));}  \n // --> \n  </script>");
                    ScriptManager scriptManager = ScriptManager.GetCurrent(Page);
                    // During an async postback, inline script would not run, so it is registered
                    // as a startup script instead of being written.
                    if (scriptManager != null && scriptManager.IsInAsyncPostBack)
                    {
                        ScriptManager.RegisterStartupScript(this, this.GetType(), "script_" + ClientID, scriptBuilder.ToString(), false);
                    }
                    else
                    {
                        writer.Write(scriptBuilder.ToString());
                    }
                    // A hidden field named after the ClientID is written unless links open in a
                    // new window.
                    if (LinkTarget != EkWebControl.ItemLinkTargets._blank)
                    {
                        writer.Write("<input type=\"hidden\" class=\"storeuserData\" id=\"__EkAjaxHidden" + ClientID + "\" name=\"__EkAjaxHidden" + ClientID + "\" value=\"\"/>");
                    }
                }
            }
            base.Render(writer);
        }

        protected override void OnInit(EventArgs e)
        {
            // DoInitFill is set to false so that loading waits for Fill during rendering or
            // callbacks.
            this.DoInitFill = false;
            // Script and CSS are registered only for normal run-time requests. Logged-in users
            // also get the editing, dialog and page-builder wizard resources.
            if (RunTime && !this.Page.IsCallback)
            {
                RegisterJQueryScript();
                if (IsLoggedIn)
                {
                    RegisterThickBoxScript();
                    RegisterThickBoxCSS();
                    RegisterAllDmsMenuCssAndScripts();
                    API.JS.RegisterJSInclude(this, API.JS.ManagedScript.JallavikInlineEditJs);
                    API.JS.RegisterJSInclude(this, API.JS.ManagedScript.JallavikDynamicLoaderJs);
                    API.JS.RegisterJSInclude(this, API.JS.ManagedScript.JallavikJqueryUiJs);
                    API.JS.RegisterJSInclude(this, Connection.api.ApplicationPath + "PageBuilder/Wizards/js/wizardResources.aspx", "JallavikPageBuilderWizardResourcesJS");
                    API.JS.RegisterJSInclude(this, Connection.api.ApplicationPath + "PageBuilder/Wizards/js/jallavik.pagebuilder.wizards.js", "JallavikPageBuilderWizardsJS");
                    API.Css.RegisterCss(this, API.Css.ManagedStyleSheet.jQueryUiCss);
                    API.Css.RegisterCss(this, Connection.api.ApplicationPath + "PageBuilder/Wizards/css/jallavik.pagebuilder.wizards.css", "JallavikPageBuilderWizardsCSS");
                }
            }
            if (RunTime && !this.Page.IsCallback)
            {
                RegisterBubbleImgPath();
                API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
            }

            if (RunTime)
            {
                long defaultid = GetContentParameter();
                // Creates the content block used to show a single item. Its dynamic parameter is
                // set when the query string carries a content ID or the request is a callback.
                AddContentBlock();

                if (defaultid != 0 || Page.IsCallback)
                {
                    if (block != null)
                    {
                        block.DynamicParameter = ContentParameter;
                    }
                }
            }
            base.OnInit(e);
        }

        /// <summary>
        /// Overrides EkXsltWebpart.RenderContents method.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                bool isEmpty = false;
                // Notes whether Text was blank before Fill, so that text built during this render
                // is cleared again afterwards through ClearText.
                if (Text.Trim() == String.Empty)
                {
                    isEmpty = true;
                }
                Fill();
                if (!Hide)
                {
                    if (HideAccessMenu)
                    {
                        writer.Write(Wrap(Text));
                    }
                    else
                    {
                        writer.Write(Text);
                    }
                }
                else
                {
                    // Hidden controls write only a design-time summary with the folder ID and row
                    // count.
                    writer.Write(DesignTimeParse("ListSummary[FolderID = " + FolderID + "] - Count: " + Count.ToString()));
                }
                if (isEmpty)
                {
                    ClearText();
                }
                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                // Any failure writes the error notice in place of the list and keeps the details
                // in _Error.
                writer.Write(ErrorNotice);
                _Error = ex.ToString();
            }
        }

        /// <summary>
        /// Implementation to build output
        /// </summary>
        protected override void BuildOutput()
        {
            string displayString = String.Empty;
            // Output is built only while Text is blank. A cache hit at level 2 or an earlier build
            // leaves Text untouched.
            if (Text.Trim() == String.Empty)
            {
                try
                {
                    // Template output is used when display text exists and a template was loaded.
                    // Otherwise the XML document is built and rendered through GetDisplayString.
                    if (_DisplayText != null && _DisplayText.ToString().Length > 0 && _listsummaryTemplate.Length > 0)
                    {
                        Text = _DisplayText.ToString();
                        displayString = Text;
                    }
                    else
                    {
                        if (DisplayXslt.ToLower() == "None - Databind Only".ToLower() || DisplayXslt != "")
                        {
                            if (DesignTime)
                            {
                                Text = DesignTimeParse("ListSummary[FolderID = " + FolderID + "]");
                                return;
                            }
                        }
                        if (_Item2 != null && _Item2.Length > 0 && XmlDoc.InnerXml == "") CreateXml();
                        else if (_Item2 == null || _Item2.Length == 0)
                        {
                            _Doc.LoadXml("<Collection></Collection>");
                            this.HasCalledCreateXml = true;
                        }
                        displayString = this.GetDisplayString();
                        Text = displayString;
                    }
                    // Text is passed through Markup.UrlEncode before page links are added.
                    Text = Markup.UrlEncode(Text);
                    if (Text.Length > 0)
                    {
                        if (EnablePaging == true)
                        {
                            // In paging mode the page links are appended and the result is kept as
                            // the callback reply too.
                            Text = AddPageLink(Text, _totalPages, _currentPage, this.ClientID, "__LoadListSummary" + ClientID, "");
                            _callbackresult = Text;
                        }
                    }
                    // A content ID in the query string replaces the list. A form is rendered
                    // through FormBlock, and any other content empties Text and shows the content
                    // block.
                    long contentId = GetContentParameter();
                    if (contentId != 0)
                    {
                        HideAccessMenu = false;
                        block.DefaultContentID = contentId;
                        block.Page = Page;
                        block.Fill();
                        if (block.EkItem.ContentType == Jallavik.Cms.Common.EkEnumeration.CMSContentType.Forms)
                        {
                            FormBlock formBlock = new FormBlock();
                            formBlock.DefaultFormID = contentId;
                            formBlock.Page = Page;
                            formBlock.Fill();
                            Text = formBlock.ToString();
                        }
                        else
                        {
                            Text = "";
                            block.Visible = true;
                        }
                    }
                    if (RunTime)
                    {
                        // Logged-in users get "No Items" only when the list is empty, no content
                        // ID was given and the app setting ek_UserMenuType is "0".
                        if (contentId == 0 && Count == 0 && System.Configuration.ConfigurationManager.AppSettings["ek_UserMenuType"] == "0")
                        {
                            UI.CommonUI.ApplicationAPI app = new UI.CommonUI.ApplicationAPI();
                            if (Connection.LoggedInRT())
                            {
                                Text = "No Items";
                            }
                        }
                    }
                    else
                    {
                        // At design time, empty output is replaced by a placeholder with the
                        // folder ID and row count.
                        if (displayString.Trim() != String.Empty)
                        {
                            Text = displayString;
                        }
                        else
                        {
                            Text = DesignTimeParse("ListSummary[FolderID = " + FolderID + "] - Count: " + Count.ToString());
                        }
                    }
                }
                catch (WsDneException)
                {
                    // Missing web service and null-reference failures show the plain placeholder.
                    // Any other exception adds "Error" and stores the details in _Error.
                    Text = DesignTimeParse("ListSummary[FolderID = " + FolderID + "]");
                }
                catch (NullReferenceException)
                {
                    Text = DesignTimeParse("ListSummary[FolderID = " + FolderID + "]");
                }
                catch (Exception ex)
                {
                    Text = DesignTimeParse("ListSummary[FolderID = " + FolderID + "] - Error");
                    _Error = ex.ToString();
                }
            }
        }

        #endregion

        #region Public Function Members

        public override string ToString()
        {
            // Returns the same text RenderContents writes, wrapped in the toolbar when
            // HideAccessMenu is true.
            if (HideAccessMenu)
            {
                return Wrap(Text);
            }
            else
            {
                return Text;
            }
        }

        #endregion

        #region Public Property Members

        public override bool SuppressWrapperTags
        {
            get
            {
                // The getter always reports false, so wrapper tags stay on. The setter only
                // forwards the value to the base class.
                return false;
            }
            set
            {
                base.SuppressWrapperTags = value;
            }
        }

        #endregion

        #region IList Implementation

        /* from ICollection */

        [Browsable(false)]
        public bool IsSynchronized
        {
            get
            {
                ValidateItem();
                return _Item.Tables[0].Rows.IsSynchronized;
            }
        }

        [Browsable(false)]
        public int Count
        {
            get
            {
                // Reading Count may trigger the one-time Fill. Any exception yields 0 instead of
                // propagating.
                try
                {
                    ValidateItem();
                    return _Item.Tables[0].Rows.Count;
                }
                catch
                {
                    return 0;
                }
            }
        }

        public void CopyTo(Array array, int index)
        {
            ValidateItem();
            _Item.Tables[0].Rows.CopyTo(array, index);
        }

        [Browsable(false)]
        public object SyncRoot
        {
            get
            {
                ValidateItem();
                return _Item.Tables[0].Rows.SyncRoot;
            }
        }

        [Browsable(false)]
        public IEnumerator GetEnumerator()
        {
            // Unlike Count, this enumerates without loading, so it yields nothing until something
            // else has filled the rows.
            return _Item.Tables[0].Rows.GetEnumerator();
        }

        /* IEnumerator */
        public void Reset()
        {
            // Sets the cursor to 0, not -1, so Current points at the first row right after Reset.
            _index = 0;
        }

        [Browsable(false)]
        public object Current
        {
            get
            {
                // With no rows, an empty string is returned instead of a row. Reading Count here
                // can also trigger the lazy Fill.
                return Count > 0 ? _Item.Tables[0].Rows[_index] : String.Empty;
            }
        }

        public bool MoveNext()
        {
            // Returns false once the cursor passes the last row. For example, with 3 rows,
            // MoveNext from index 2 moves to 3 and returns false.
            _index++;
            return (_index < _Item.Tables[0].Rows.Count);
        }

        public DataSourceView GetView(string viewName)
        {
            ValidateItem();
            // The view is created once over the row table and reused. The viewName argument is not
            // consulted.
            if (_dsv == null)
            {
                _dsv = new EkDataSourceView(this, this.ID, _Item);
            }
            return _dsv;
        }

        public ICollection GetViewNames()
        {
            ArrayList arr = new ArrayList(1);
            // The only view name reported is "ListSummaryResult".
            arr.Add("ListSummaryResult");
            return arr;
        }

        event EventHandler IDataSource.DataSourceChanged
        {
            add
            {
                // Handlers are kept in the control's Events list under the static key, so they
                // live as long as the control instance.
                this.Events.AddHandler(_OnDataSourceChanged, value);
            }
            remove
            {
                this.Events.RemoveHandler(_OnDataSourceChanged, value);
            }
        }

        /* IListSource */

        public bool ContainsListCollection
        {
            get
            {
                return ((IListSource)_Item.Tables[0]).ContainsListCollection;
            }
        }

        public IList GetList()
        {
            // Binding goes straight to the first row table, without triggering Fill.
            return ((IListSource)_Item.Tables[0]).GetList();
        }

        /* Indexers */

        [Browsable(false)]
        public ContentItem.ContentRow this[Int32 i]
        {
            get
            {
                // Returns the typed row at position i without loading; Rows[i] throws for an index
                // out of range.
                return (ContentItem.ContentRow)_Item.Tables[0].Rows[i];
            }
        }

        [Browsable(false)]
        public Jallavik.Cms.Common.ContentBase[] EkItems
        {
            get
            {
                // Calls Fill when no items are loaded. It can still return null if Fill found the
                // control clean and did nothing.
                if (_Item2 == null)
                {
                    Fill();
                }
                return _Item2;
            }
        }

        #endregion

        #region ICallbackEventHandler Members
        public string GetCallbackResult()
        {
            // A visible content block means showcontent was requested, so its rendered output
            // becomes the reply. Otherwise, page results are wrapped in the toolbar when
            // callbackwrap is set.
            if (block.Visible == true)
            {
                _callbackresult = Jallavik.Cms.Framework.UI.Html.GetCallbackResult(this);
            }
            else if (callbackwrap == true)
            {
                _callbackresult = Wrap(_callbackresult);
            }
            return _callbackresult;
        }

        public void RaiseCallbackEvent(string eventArgs)
        {
            // Arguments arrive as a query string built by the client script. A missing
            // __ecmcurrentpage or __ecmid gives 0, because Convert returns 0 for a null string.
            _callbackresult = "";
            PostBackData = new NameValueCollection();
            PostBackData = HttpUtility.ParseQueryString(eventArgs);
            _currentPage = Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
            long contentid = Convert.ToInt64(PostBackData["__ecmid"]);
            string pagerequest = PostBackData["pagerequest"];
            this._ExecuteFillOnCallBack = true;
            switch (pagerequest)
            {
                // Shows one content block: the block takes the requested ID and language, saves
                // its callback state and is added for rendering, and toolbar wrapping is switched
                // off.
                case "showcontent":
                    this._IncludeIcons = true;
                    block.DefaultContentID = contentid;
                    block.LanguageID = LanguageID;
                    block.Visible = true;
                    block.SaveCallbackState();
                    Jallavik.Cms.Framework.UI.Html.Add(this, block);
                    this.callbackwrap = false;
                    break;
                // The bubble reply is built only when the content is found with a positive ID.
                // Otherwise _callbackresult stays empty.
                case "bubble":
                    ContentBase contentdata = GetContentToShow(contentid, LanguageID, CacheInterval);
                    if (contentdata != null && contentdata.Id > 0)
                    {
                        this._IncludeIcons = true;
                        MarkupData mdata = Markup.ReadMarkup(_markupLanguage, "ListSummary", Page, PostBackData);
                        _callbackresult = string.Format(mdata.BubbleFormat, new object[]{
                                ServerName, // {0}
                                "", // {1} no report
                                "", // {2} no report
                                "",  // {3} 
                                "", // {4} no report
                                contentdata.Id.ToString(), // {5}
                                contentdata.Language.ToString(), // {6}
                                contentdata.Title, // {7}
                                contentdata.ContentType.ToString(), // {8}
                                contentdata.Teaser, // {9}
                                contentdata.Html, // {10}
                                contentdata.QuickLink, // {11}
                                contentdata.HyperLink, // {12}
                                GetContentImage(contentdata), // {13}
                                LinkTarget.ToString(), // {14}
                                EkFunctions.GetItemStatusEnum(contentdata.ContentStatus), // {15}
                                contentdata.FolderId.ToString(), // {16}
                                contentdata.LastEditorLname, // {17}
                                contentdata.LastEditorFname, // {18}
                                contentdata.DisplayDateCreated, // {19}
                                contentdata.DisplayDateModified, // {20}
                                contentdata.Comment, // {21}
                                contentdata.Image, // {22}
                                contentdata.ImageThumbnail //{23}
                            });
                        // The formatted bubble is HTML-decoded and then URL-encoded for transport
                        // to the client's display handler.
                        this._callbackresult = Markup.UrlEncode(HttpUtility.HtmlDecode(_callbackresult));
                        this.callbackwrap = false;
                    }
                    break;
                // Page changes and other requests refill the list for the new _currentPage. The
                // flag set above forces Fill to run even when the control is not dirty.
                default:
                    Fill();
                    break;
            }
        }
       
        #endregion
    }
}
