/*
 * Shows a CMS collection's content items as a web part and also serves them for enumeration, list
 * binding and data-source binding. Fill is the central step. It first tries a per-user cache
 * entry, and on a miss it runs ReadAll, which fetches the items through PopulateData, copies them
 * into the ContentItem row table and builds markup or template output. BuildOutput then turns that
 * into Text, using XSLT over CreateXml's document when no template output exists. RenderContents
 * calls Fill and wraps Text in a toolbar menu. Client callbacks enter through RaiseCallbackEvent,
 * which sets the page or asks for a single item, and leave through GetCallbackResult. Accessors
 * such as Count call ValidateItem so that data is loaded before it is read.
 */
using System;
using System.Text;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using Jallavik.Cms.Common;
using System.Web.UI.WebControls.WebParts;
using Jallavik.Cms;
using System.Xml;
using System.Collections.Specialized;
using Jallavik.Cms.ToolBar;
namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// The default property is the collection ID. PersistChildren keeps nested markup as child
    /// controls.
    /// </summary>
    [DefaultProperty("DefaultCollectionID"), ToolboxData("<{0}:Collection runat=server></{0}:Collection>")]
    [System.Web.UI.PersistChildren(true)]
    public class Collection : EkXsltWebPart, System.Collections.IEnumerator, System.Collections.IEnumerable, System.ComponentModel.IListSource, System.Web.UI.IDataSource, System.Web.UI.ICallbackEventHandler
    {
        #region Members
        /// <summary>
        /// The configured collection. The ID actually used comes from GetCollectionID, which may
        /// replace it with a query-string value.
        /// </summary>
        private long _CollectionID;
        private bool _Random;
        private bool _GetHtml;
        /// <summary>
        /// Raw items returned by the connection. Null means nothing has been fetched yet, and
        /// several accessors call Fill in that case.
        /// </summary>
        private ContentBase[] _Item2;
        private EkWebControl.ItemLinkTargets _itemLinkTarget;
        private int _MaxNumber;
        private bool _EnablePaging;
        private int _totalRecords;
        private bool _ExecuteFillOnCallBack;
        /// <summary>
        /// Ensures ValidateItem triggers at most one Fill, even when that Fill leaves no items.
        /// </summary>
        private bool HasCalledValidate;
        private MarkupData _markupdata;
        /// <summary>
        /// Holds the request parameters for a normal request, or the parsed callback arguments
        /// during a callback. Markup.ReadMarkup receives it.
        /// </summary>
        private NameValueCollection PostBackData;
        /// <summary>
        /// Set once CreateXml has run, or once BuildOutput finds there are no items. The XmlDoc
        /// getter then stops calling CreateXml again.
        /// </summary>
        private bool HasCalledCreateXml;
        private long _SelTaxonomyID;
        private bool _privateExists;
        private bool _GetAnalyticsData;
        /// <summary>
        /// Name of the query-string key that may supply a different collection ID. An empty value,
        /// or the converter's second standard value, means the collection is static.
        /// </summary>
        private string _DynamicParameter = "";
        /// <summary>
        /// Query-string key that, when it holds a nonzero ID, replaces the collection with a single
        /// content block.
        /// </summary>
        private string _ContentParameter = string.Empty;
        /// <summary>
        /// Cleared when a content parameter is present, so the whole output is wrapped once by the
        /// base rather than per content block.
        /// </summary>
        private bool WrapMe = true;
        /// <summary>
        /// Cursor for the IEnumerator implementation. It starts at -1, while Reset sets it to 0.
        /// </summary>
        private int index = -1;
        /// <summary>
        /// Typed row table built from _Item2 by ReadAll. It backs Count, the indexer, GetList and
        /// the data-source view.
        /// </summary>
        private ContentItem _Item = new ContentItem();
        /// <summary>
        /// Per-item format string returned by LoadTemplate. Whether it contains "div" decides
        /// between list markup and table markup.
        /// </summary>
        private string _collectionTemplate = "";
        /// <summary>
        /// Cached cache key. It is built on first use in GetIdentifier and reused for both the
        /// output entry and the "_cbd" title entry.
        /// </summary>
        private string _identifier = "";

        /// <summary>
        /// Text returned to the browser after a callback. RaiseCallbackEvent sets it for
        /// single-item requests, and BuildOutput sets it when paging.
        /// </summary>
        private string _callbackresult = "";
        /// <summary>
        /// One-based page number sent to the data request. Only page 1 is read from or written to
        /// the cache, because the cache key does not include the page.
        /// </summary>
        private int _currentPage = 1;
        private int _totalPages = 1;
        /// <summary>
        /// One-based running position of the item being formatted, passed as placeholder {4} of the
        /// markup repeater.
        /// </summary>
        private int CurrentItemIndex = 1;
        private string _markupLanguage = "";
        private string _collectiontitle = "";
        private string _collectiondescription = "";
        private string _AddButtonTextOverride = "";
        #endregion

        #region Public Property

        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("Set this property to true to hide the drop down menu next to a content item when a membership user is logged-in. Note: This only affects membership users; CMS400.NET users will always see the drop down menu when they are logged-in.")]
        private bool _MemberMenuActive = false;

        public bool MemberMenuActive
        {
            get { return _MemberMenuActive; }
            set { _MemberMenuActive = value; }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("The maximum number of results to fetch. If set to zero, there is no limit."),
       Personalizable(), WebBrowsable()]
        public int MaxResults
        {
            get
            {
                return _MaxNumber;
            }
            // Negative values are ignored, so setting -5 keeps the previous value. Zero is
            // accepted. A real change marks the control dirty and refreshes the designer preview.
            set
            {
                if (_MaxNumber != value)
                {
                    if (value >= 0)
                    {
                        this._MaxNumber = value;
                        this.SetDirty();
                        this.DesignTimeFill();
                    }
                }
            }
        }

        /// <summary>
        /// The value is passed as the request's EnablePaging, with MaxResults as the page size.
        /// When it is on, Render emits the callback script and BuildOutput adds page links.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("Enables paging if the total number of records exceeds the MaxResult value. Use this property with non zero value of MaxNumbers."),
         Personalizable(), WebBrowsable()]
        public bool EnablePaging
        {
            get
            {
                return _EnablePaging;
            }
            set
            {
                if (_EnablePaging != value)
                {
                    _EnablePaging = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(0), Editor(typeof(CollectionUITypeEditor), typeof(System.Drawing.Design.UITypeEditor)), Description("Gets or Sets the Default CollectionID for this Control."),
        Personalizable(), WebBrowsable()]
        public long DefaultCollectionID
        {
            get
            {
                return _CollectionID;
            }
            // Changing the ID marks the control dirty so the next Fill reloads instead of keeping
            // previous output.
            set
            {
                if (_CollectionID != value)
                {
                    this.SetDirty();
                    _CollectionID = value;
                    this.DesignTimeFill();
                }
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(""), TypeConverterAttribute(typeof(DynamicContentIDTypeConverter)), Description("Checks the QueryString for this value and replaces the collection with that content block when specified. Leave blank to always display the collection."),
        Personalizable(), WebBrowsable()]
        public string ContentParameter
        {
            get
            {
                return _ContentParameter;
            }
            set
            {
                _ContentParameter = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue("None - Use Default"), Description("The parameter to query for a Dynamic Collection."), TypeConverterAttribute(typeof(DynamicCollectionTypeConverter)),
        Personalizable(), WebBrowsable()]
        public string DynamicParameter
        {
            get
            {
                return _DynamicParameter;
            }
            // The value is checked by CheckForSpecialChars before it is stored, because it is
            // later used as a query-string key.
            set
            {
                this.CheckForSpecialChars("DynamicParameter", value);
                _DynamicParameter = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("If set to true, grabs a single content block randomly from the collection. Set to false for all data in the collection."),
        Personalizable(), WebBrowsable()]
        public bool Random
        {
            get
            {
                return _Random;
            }
            // Sent as CollectionRequest.Random. It is also part of the cache identifier, so random
            // and full results are cached under different keys.
            set
            {
                if (_Random != value)
                {
                    this.SetDirty();
                    _Random = value;
                    this.DesignTimeFill();
                }
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("If set to true, retrieves the content (Html body) of every content block in the collection for display."),
        Personalizable(), WebBrowsable()]
        public bool GetHtml
        {
            get
            {
                return _GetHtml;
            }
            // Sent as RetrieveHtml, and also part of the cache identifier, so output with and
            // without bodies is cached separately.
            set
            {
                if (_GetHtml != value)
                {
                    this.SetDirty();
                    _GetHtml = value;
                    this.DesignTimeFill();
                }
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("If set to true, retrives the analytics data of every content block in the collection for diaplay"),
        Personalizable(), WebBrowsable()]
        public bool GetAnalyticsData
        {
            get
            {
                return this._GetAnalyticsData;
            }
            set
            {
                if (this._GetAnalyticsData != value)
                {
                    this._GetAnalyticsData = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("Interval to cache this control in second(s)."),
        Personalizable(), WebBrowsable()]
        public virtual double CacheInterval
        {
            get
            {
                return _CacheInterval;
            }
            // Used as the lifetime both for the cached output and for the cached collection title
            // data. Setting the same value again does nothing.
            set
            {
                if (this._CacheInterval != value)
                {
                    _CacheInterval = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(EkWebControl.ItemLinkTargets._self), Description("The target attribute of the link.")]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get
            {
                return _itemLinkTarget;
            }
            // Unlike most setters, this one marks the control dirty even when the value has not
            // changed. The target is added to each item link unless it is _self.
            set
            {
                this.SetDirty();
                _itemLinkTarget = value;
                this.DesignTimeFill();
            }
        }

        [Browsable(true), Bindable(true), Description("Determines whether or not to display an icon next to your navigation lists. NOTE: ONLY WORKS WITH ecmSummary AND ecmTeaser."), DefaultValue(false), Category("Jallavik"),
        Personalizable(), WebBrowsable()]
        public bool IncludeIcons
        {
            get
            {
                return _IncludeIcons;
            }
            set
            {
                if (_IncludeIcons != value)
                {
                    _IncludeIcons = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(""), Description("Enter name of a markup file that manages the display of this server control."),
        Personalizable(), WebBrowsable()]
        public string MarkupLanguage
        {
            get
            {
                return _markupLanguage;
            }
            // A non-empty value switches ReadAll to markup-file rendering, forces icons on, and
            // makes Render emit the callback script.
            set
            {
                this.SetDirty();
                _markupLanguage = value;
                this.DesignTimeFill();
            }
        }

        /// <summary>
        /// Set only by ReadAll at runtime, from the collection record. Used as placeholder {1} in
        /// markup output.
        /// </summary>
        public string CollectionTitle
        {
            get
            {
                return _collectiontitle;
            }
        }

        public string CollectionDescription
        {
            get
            {
                return _collectiondescription;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("Gets or Sets the TaxonomyID for this Collection Control."),
        Personalizable(), WebBrowsable()]
        public long SelTaxonomyID
        {
            get
            {
                return _SelTaxonomyID;
            }
            // A nonzero value is copied into the toolbar menu's object information by Wrap.
            set
            {
                if (_SelTaxonomyID != value)
                {
                    this.SetDirty();
                    _SelTaxonomyID = value;
                    this.DesignTimeFill();
                }
            }
        }

        #endregion

        #region Private Properties

        /// <summary>
        /// The ID actually used for fetching, caching and menus. It can differ from
        /// DefaultCollectionID when a dynamic parameter is in effect.
        /// </summary>
        protected long CollectionID
        {
            get
            {
                return GetCollectionID();
            }
        }

        /// <summary>
        /// True when no dynamic parameter is set, or when the parameter equals the converter's
        /// second standard value. The converter is created again on each read.
        /// </summary>
        protected bool Static
        {
            get
            {
                DynamicCollectionTypeConverter dt = new DynamicCollectionTypeConverter();
                TypeConverter.StandardValuesCollection s = new TypeConverter.StandardValuesCollection(dt.GetStandardValues());
                if (s[1].ToString() == this.DynamicParameter.Trim() || this.DynamicParameter.Trim() == string.Empty)
                    return true;
                return false;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(""), Description("Allows overriding the derived controls default Add-menu button text (i.e. 'Add HTML Content' could be changed to 'Add Report')"),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
        Browsable(true)]
        public virtual string AddText
        {
            get
            {
                return _AddButtonTextOverride;
            }
            // Null is stored as an empty string, so the menu always receives a non-null override
            // text.
            set
            {
                if (value == null)
                {
                    value = String.Empty;
                }
                this._AddButtonTextOverride = value;
            }
        }

        #endregion

        #region public methods
        /// <summary>
        /// Uses the resolved CollectionID, so a dynamic query-string ID also changes which feed is
        /// returned.
        /// </summary>
        public string GetRssFeed()
        {
            return Connection.RssCollection(this.CollectionID, this.Language);
        }
        #endregion

        #region Private Methods

        #region utility
        /// <summary>
        /// Loads data lazily for the collection-style accessors. A second call after an empty
        /// result does not refetch, because HasCalledValidate stays true.
        /// </summary>
        private void ValidateItem()
        {
            if ((_Item2 == null) && (!HasCalledValidate))
            {
                HasCalledValidate = true;
                Fill();
            }
        }

        /// <summary>
        /// Any failure, such as a non-numeric query value like "abc", falls back to
        /// DefaultCollectionID instead of throwing. A missing key falls back the same way.
        /// </summary>
        private long GetDynamicCollectionID()
        {
            try
            {
                if (Page.Request.QueryString[DynamicParameter] != null)
                {
                    return Convert.ToInt64(Page.Request.QueryString[DynamicParameter]);
                }
                else
                {
                    return this.DefaultCollectionID;
                }
            }
            catch
            {
                return this.DefaultCollectionID;
            }
        }

        /// <summary>
        /// Returns 0 when there is no override, and callers treat 0 as "show the collection". Any
        /// exception, including a non-numeric value or a null ContentParameter, also yields 0.
        /// </summary>
        private long GetContentParameter()
        {
            try
            {
                // When the parameter is named "id" in any letter case, the "ekfrm" query value is
                // checked first and wins if present. Otherwise the key itself is read.
                if ("id" == ContentParameter.ToLowerInvariant() && (null != Page.Request.QueryString["ekfrm"]))
                {
                    return Convert.ToInt64(Page.Request.QueryString["ekfrm"]);
                }
                if (Page.Request.QueryString[ContentParameter] != null)
                {
                    return Convert.ToInt64(Page.Request.QueryString[ContentParameter]);
                }
                return 0;
            }
            catch
            {
                return 0;
            }
        }

        /// <summary>
        /// At design time the query string is never consulted, so the designer always shows the
        /// default collection.
        /// </summary>
        private long GetCollectionID()
        {
            if (this.DesignTime)
                return this.DefaultCollectionID;
            if (this.Static)
                return this.DefaultCollectionID;
            else
                return GetDynamicCollectionID();
        }

        /// <summary>
        /// The key combines the resolved collection ID, a hash of DisplayXslt, the Random, GetHtml
        /// and Preview flags, the language and the current user ID. Output is therefore never
        /// shared across users, languages or stylesheets. It is computed once per instance and not
        /// rebuilt if those values change later.
        /// </summary>
        private string GetIdentifier()
        {
            if (string.IsNullOrEmpty(this._identifier))
            {
                this._identifier = "collection_" + this.CollectionID.ToString() +
                    EkFunctions.GetComputeHash( this.DisplayXslt ) +
                    "_" + this.GetIntFromBool(Random) +
                    this.GetIntFromBool(GetHtml) +
                    this.LanguageID.ToString() +
                    this.GetIntFromBool(Preview) + "_" +
                    this.Connection.UserID();
            }

            return this._identifier;
        }
        #endregion

        #region Fill/Read
        /// <summary>
        /// Fills _Item2 and the paging totals from one request. MaxResults serves as the page size
        /// and _currentPage selects the page. NormalizeBaseArray runs on the result before anything
        /// reads it.
        /// </summary>
        private void PopulateData()
        {
            CollectionRequest r = new CollectionRequest();
            r.CollectionId = this.CollectionID;
            r.Random = this.Random;
            r.RetrieveHtml = this.GetHtml;
            r.GetAnalyticsData = this.GetAnalyticsData;
            r.Language = this.LanguageID;
            r.Preview = this.Preview;
            r.Page = this.Page;
            r.EnablePaging = EnablePaging;
            r.CurrentPage = _currentPage;
            r.PageSize = MaxResults;
            this._Item2 = Connection.GetCollectionItems(ref r);
            // Total pages, record count and the private flag are outputs of the request that
            // GetCollectionItems fills in. Fill uses the private flag to decide whether the result
            // may be cached.
            _totalPages = r.TotalPages;
            _totalRecords = r.RecordsAffected;
            _privateExists = r.PrivateExists;
            NormalizeBaseArray(ref _Item2);
        }

        /// <summary>
        /// Loads the data when needed, then builds the per-item rows and any markup or template
        /// text in a single pass over _Item2. Only Fill calls it, after GetIdentifier has already
        /// filled _identifier for the "_cbd" key.
        /// </summary>
        private void ReadAll()
        {
            CollectionBaseData f = null;
            if (RunTime)
            {
                // Data already present, for example from an earlier Fill on the same instance, is
                // not fetched again.
                if (this._Item2 == null)
                {
                    this.PopulateData();
                }
                // Title and description are cached separately from the item output, under the
                // identifier plus "_cbd".
                if (Cache.Cacheable(false))
                {
                    f = Cache.GetCache(_identifier + "_cbd") as CollectionBaseData;
                }
                if (f == null)
                {
                    f = Connection.contentapi.EkContentRef.ReadCollection(this.CollectionID);
                    if ((RunTime) && (!Preview) && (f != null) && (Cache.Cacheable(false)))
                    {
                        if ((Connection.UserID() == 0) || (Connection.UserID() > 0))
                        {
                            Cache.PutCache(_identifier + "_cbd", f, CacheInterval);
                        }
                    }
                }
                if (f != null)
                {
                    _collectiontitle = f.Title;
                    _collectiondescription = f.Description;
                }
            }
            else
            {
                // At design time nothing is fetched unless the web service is reachable. The title
                // and description are not read at all here.
                if (!CmsConnection.WSExists)
                    return;
                PopulateData();
            }

            if (_Item2 != null)
            {
                if (_Item2.Length != 0)
                {
                    _DisplayText = new StringBuilder();

                    // Markup-file mode turns icons on and reads the "Collection" view of the
                    // markup file. The view's Repeater and OuterHtml formats are used below.
                    if (MarkupLanguage.Length > 0)
                    {
                        _IncludeIcons = true;
                        // On a normal request, the request parameters are used. During a callback,
                        // RaiseCallbackEvent has already set PostBackData to the parsed arguments.
                        if ((PostBackData == null) && (RunTime))
                            PostBackData = HttpContext.Current.Request.Params;
                        _markupdata = Markup.ReadMarkup(MarkupLanguage, "Collection", this.Page, PostBackData);

                    }
                    else
                    {
                        //custom/standard for DisplayXslt & CollectionTemplate
                        _collectionTemplate = LoadTemplate();
                        if (_collectionTemplate.Length > 0)
                        {
                            // Any template whose text contains "div" is treated as a list template
                            // and opened with a ul element. Any other non-empty template is opened
                            // with a borderless full-width table.
                            if (_collectionTemplate.IndexOf("div") != -1) //div list template
                            {
                                _DisplayText.Append("<ul id=\"" + this.ClientID + "_ul \">");
                            }
                            else
                            {
                                _DisplayText.Append("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width=\"100%\">");
                            }
                        }
                    }
                    // Rows from a previous read are removed, so the table always mirrors the
                    // current _Item2.
                    _Item.Tables[0].Rows.Clear();
                    Reset();
                    int Count = _Item2.Length;
                    string Teaser = "";
                    string targetAttr = "";
                    // Each item is handled inside its own try block. If an item throws, its row is
                    // not added, the position counters are not advanced, the exception text goes
                    // to _Error and the loop continues.
                    for (int i = 0; i < Count; i++)
                    {
						try
						{
                            ContentItem.ContentRow r = (ContentItem.ContentRow)_Item.Tables[0].NewRow();
                            targetAttr = "";
                            // For example, LinkTarget _blank gives ' TARGET="_blank"'. Links that
                            // contain "javascript:" get no target attribute at all.
                            if (LinkTarget != EkWebControl.ItemLinkTargets._self)
                            {
                                targetAttr = " TARGET=\"" + LinkTarget.ToString() + "\"";
                            }
                            if ((_Item2[i].QuickLink).ToLower().IndexOf("javascript:") > -1)
                            {
                                targetAttr = "";
                            }
                            r.DateModified = _Item2[i].DateModified;
                            r.ID = _Item2[i].Id;
                            // Title, quick link and hyperlink are HTML-decoded in the row. The
                            // markup and template output below uses the raw item values.
                            r.Title = HttpUtility.HtmlDecode(_Item2[i].Title);
                            r.QuickLink = HttpUtility.HtmlDecode(_Item2[i].QuickLink);
                            Teaser = "";
                            // Forms and archived forms never expose a teaser, both in the rows and
                            // in the template output.
                            if ((_Item2[i].ContentType != EkEnumeration.CMSContentType.Forms) && (_Item2[i].ContentType != EkEnumeration.CMSContentType.Archive_Forms))
                            {
                                Teaser = (string)(_Item2[i].Teaser);
                            }
                            r.Teaser = Teaser;
                            r.Html = _Item2[i].Html;
                            r.StartDate = _Item2[i].StartDate;
                            r.EndDate = _Item2[i].EndDate;
                            r.LastEditorFname = _Item2[i].LastEditorFname;
                            r.LastEditorLname = _Item2[i].LastEditorLname;
                            r.Hyperlink = HttpUtility.HtmlDecode(_Item2[i].HyperLink);
                            r.DisplayStartDate = _Item2[i].DisplayStartDate;
                            r.FolderID = _Item2[i].FolderId;
                            r.ContentStatus = _Item2[i].ContentStatus;
                            r.Language = _Item2[i].Language;
                            r.DisplayDateModified = _Item2[i].DisplayDateModified;
                            r.DisplayEndDate = _Item2[i].DisplayEndDate;
                            r.EndDateAction = Convert.ToInt32((_Item2[i].EndDateAction));
                            r.Comment = _Item2[i].Comment;

                            string targetFilePath;
                            // Asset content points to its stored file name, and everything else
                            // points to the decoded quick link. The result fills placeholder {24}
                            // of the repeater.
                            if (EkConstants.IsAssetContentType(Convert.ToInt64(_Item2[i].ContentType), true))
                            {
                                targetFilePath = _Item2[i].AssetInfo.FileName;
                            }
                            else
                            {
                                targetFilePath = r.QuickLink;
                            }

                            string dmsmenu = this.WrapDmsMenu(_Item2[i], targetAttr, IncludeIcons, MemberMenuActive);
                            if (MarkupLanguage.Length > 0)
                            {
                                // Placeholders 0 to 24 map, in order, to server name, title,
                                // description, total records, item position, id, language, item
                                // title, type, teaser, html, quick link, menu, image, target,
                                // status, folder, editor last and first name, created, modified,
                                // comment, image, thumbnail and file path.
                                _DisplayText.Append(string.Format(_markupdata.View[0].Repeater,
                                    new object[]{
                                ServerName,
                                CollectionTitle,
                                CollectionDescription,
                                _totalRecords,
                                CurrentItemIndex,
                                _Item2[i].Id,
                                _Item2[i].Language,
                                _Item2[i].Title,
                                _Item2[i].ContentType.ToString(),
                                _Item2[i].Teaser,
                                _Item2[i].Html,
                                _Item2[i].QuickLink,
                                dmsmenu,
                                GetContentImage(EkItems[i]),
                                LinkTarget.ToString(),
                                EkFunctions.GetItemStatusEnum(_Item2[i].ContentStatus),
                                _Item2[i].FolderId,
                                _Item2[i].LastEditorLname,
                                _Item2[i].LastEditorFname,
                                _Item2[i].DisplayDateCreated,
                                _Item2[i].DisplayDateModified,
                                _Item2[i].Comment,
                                _Item2[i].Image,
                                _Item2[i].ImageThumbnail,
                                targetFilePath
                            }));
                            }
                            else
                            {
                                // A list template is formatted once per field with {0} as the
                                // field name and {1} as its value, and the pieces are joined
                                // inside one li element. A table template is formatted once with
                                // {0} as the menu HTML, {1} as the teaser and {2} as empty.
                                if (_collectionTemplate.Length > 0)
                                {
                                    if (_collectionTemplate.IndexOf("div") != -1) //div list template
                                    {
                                        _DisplayText.Append("<li>");
                                        _DisplayText.Append(string.Format(
                                            _collectionTemplate, "Title", _Item2[i].Title
                                        ));
                                        _DisplayText.Append(string.Format(
                                            _collectionTemplate, "Teaser", Teaser
                                        ));
                                        _DisplayText.Append(string.Format(
                                            _collectionTemplate, "QuickLink", _Item2[i].QuickLink
                                        ));
                                        _DisplayText.Append(string.Format(
                                            _collectionTemplate, "HyperLink", dmsmenu
                                        ));
                                        _DisplayText.Append(string.Format(
                                            _collectionTemplate, "DateModified", _Item2[i].DisplayDateModified
                                        ));
                                        _DisplayText.Append(string.Format(
                                            _collectionTemplate, "LastEditorFname", _Item2[i].LastEditorFname
                                        ));
                                        _DisplayText.Append(string.Format(
                                            _collectionTemplate, "LastEditorLname", _Item2[i].LastEditorLname
                                        ));
                                        _DisplayText.Append("</li>");
                                    }
                                    else
                                    {
                                        _DisplayText.Append(string.Format(_collectionTemplate, dmsmenu, Teaser, ""));
                                    }
                                }
                            }

                            _Item.Tables[0].Rows.Add(r);
                            CurrentItemIndex += 1;
                            MoveNext();
                        }
						catch(Exception exc)
						{
                            _Error = exc.ToString();
						}
                    }

                    // The joined repeater output replaces "[$ekrepeat]" in the outer HTML before
                    // that HTML is formatted. Its braces are doubled so item text such as "{x}"
                    // stays literal. Only placeholders 0 to 3 and 14 receive values here, and the
                    // rest get empty strings.
                    if (MarkupLanguage.Length > 0)
                    {
                        string tmp = (_DisplayText).ToString();
                        _DisplayText.Length = 0;
                        //Protect Brackets in the format string by doubling them.
                        _DisplayText.Append(string.Format(
                            _markupdata.View[0].OuterHtml.Replace("[$ekrepeat]", tmp.Replace("{", "{{").Replace("}", "}}")), 
                            new object[]{
                            ServerName,
                            CollectionTitle,
                            CollectionDescription,
                            _totalRecords, "", "", "", "", "", "", "", "", "",
                            "", LinkTarget.ToString(), "", "", "", "", "", "", "", "", ""
                        }));
                    }
                    else
                    {
                        // Closes whichever wrapper element was opened for the template before the
                        // loop.
                        if (_collectionTemplate.Length > 0)
                        {
                            if (_collectionTemplate.IndexOf("div") != -1) //div list template
                            {
                                _DisplayText.Append("</ul>");
                            }
                            else
                            {
                                _DisplayText.Append("</table>");
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds the XML document that XSLT rendering works from. It does nothing when the
        /// document already has content, so one instance produces it at most once.
        /// </summary>
        protected override void CreateXml()
        {
            // The Fill here may do nothing when the control is not dirty. In that case the
            // empty-collection branch below still gives the document a root element.
            if ((_Item2 == null) && (!HasCalledCreateXml))
            {
                this.Fill();
            }
            try
            {
                // Element values are added by plain string concatenation. FilePath is the only
                // value passed through NormalizeXml.
                if ((_Item2 != null) && (_Item2.Length != 0) && (_Doc.InnerXml == ""))
                {
                    StringBuilder Xml = new StringBuilder();
                    int Count = _Item2.Length;
                    Xml.Append("<Collection>");
                    for (int i = 0; i < Count; i++)
                    {
                        Xml.Append("<Content>");
                        Xml.Append("<ID>" + _Item2[i].Id + "</ID>");
                        Xml.Append("<Type>" + _Item2[i].ContentType + "</Type>");
                        Xml.Append("<Title>" + _Item2[i].Title + "</Title>");
                        Xml.Append("<QuickLink>" + _Item2[i].QuickLink + "</QuickLink>");
                        if ((_Item2[i].ContentType == EkEnumeration.CMSContentType.Forms) || (_Item2[i].ContentType == EkEnumeration.CMSContentType.Archive_Forms))
                        {
                            Xml.Append("<Teaser></Teaser>");
                        }
                        else
                        {
                            Xml.Append("<Teaser>" + _Item2[i].Teaser + "</Teaser>");
                        }
                        Xml.Append("<Html>" + _Item2[i].Html + "</Html>");
                        // The start, modified, end and created dates are converted from UTC into
                        // the requesting user's time zone before they are written.
                        Xml.Append("<StartDate>" + EkFunctions.ConvertDateTimeUtcToClient(_Item2[i].StartDate,CommonApi.Current.RequestInformationRef.UserTimeZone) + "</StartDate>");
                        Xml.Append("<DateModified>" + EkFunctions.ConvertDateTimeUtcToClient(_Item2[i].DateModified,CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateModified>");
                        Xml.Append("<EndDate>" + EkFunctions.ConvertDateTimeUtcToClient(_Item2[i].EndDate,CommonApi.Current.RequestInformationRef.UserTimeZone) + "</EndDate>");
                        Xml.Append("<LastEditorFname>" + _Item2[i].LastEditorFname + "</LastEditorFname>");
                        Xml.Append("<LastEditorLname>" + _Item2[i].LastEditorLname + "</LastEditorLname>");
                        Xml.Append("<Hyperlink>" + _Item2[i].HyperLink + "</Hyperlink>");
                        Xml.Append("<DisplayStartDate>" + _Item2[i].DisplayStartDate + "</DisplayStartDate>");
                        Xml.Append("<FolderID>" + _Item2[i].FolderId.ToString() + "</FolderID>");
                        Xml.Append("<ContentStatus>" + _Item2[i].ContentStatus.ToString() + "</ContentStatus>");
                        Xml.Append("<Language>" + _Item2[i].Language.ToString() + "</Language>");
                        Xml.Append("<DisplayDateModified>" + _Item2[i].DisplayDateModified + "</DisplayDateModified>");
                        Xml.Append("<DisplayEndDate>" + _Item2[i].DisplayEndDate + "</DisplayEndDate>");
                        Xml.Append("<EndDateAction>" + _Item2[i].EndDateAction.ToString() + "</EndDateAction>");
                        Xml.Append("<Comment>" + _Item2[i].Comment + "</Comment>");
                        Xml.Append("<Image>" + _Item2[i].Image + "</Image>");
                        Xml.Append("<ImageThumbnail>" + _Item2[i].ImageThumbnail + "</ImageThumbnail>");
                        if (EkConstants.IsAssetContentType(Convert.ToInt64(_Item2[i].ContentType), true))
                        {
                            Xml.Append("<FilePath>" + NormalizeXml(_Item2[i].AssetInfo.FileName) + "</FilePath>");
                        }
                        else
                        {
                            Xml.Append("<FilePath>" + NormalizeXml(_Item2[i].QuickLink) + "</FilePath>");
                        }
                        Xml.Append("<DateCreated>" + EkFunctions.ConvertDateTimeUtcToClient(_Item2[i].DateCreated,CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateCreated>");
                        Xml.Append("</Content>");
                    }
                    Xml.Append("</Collection>");
                    _Doc.LoadXml(Xml.ToString());
                }
                else if ((_Item2 == null) || (_Item2.Length == 0))
                {
                    _Doc.LoadXml("<Collection></Collection>");
                }
            }
            catch (Exception ex)
            {
                // A failure, for example LoadXml rejecting the built string, is recorded in _Error
                // and the document is left as it was.
                _Error = ex.ToString();
            }
            finally
            {
                // Set in finally, so even a failed build is not retried by the XmlDoc getter.
                HasCalledCreateXml = true;
            }

        }
        #endregion
        #endregion

        #region Public Methods

        #region Init/Render
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                // The designer gets a placeholder document loaded from empty.xml whenever the
                // current one is blank.
                if (this.DesignTime)
                {
                    if (_Doc.InnerXml.Trim().Length == 0)
                    {
                        _Doc.Load(Connection.GetApplicationPath() + "/empty.xml");
                    }
                }
                else if (!this.HasCalledCreateXml)
                {
                    this.CreateXml();
                }
                return _Doc;
            }
            // Assigning a document marks the control dirty, so the next Fill reloads.
            set
            {
                this.SetDirty();
                _Doc = value;
            }
        }

        /// <summary>
        /// The identifier argument is ignored and GetIdentifier is used instead. Preview and pages
        /// after the first are never served from cache.
        /// </summary>
        protected override object GetCache(string identifier)
        {
            if (!Preview && _currentPage == 1)
            {
                CacheData cd = Cache.GetCache(this.GetIdentifier()) as CacheData;
                if (cd == null)
                    return null;
                long userID = 0;
                HttpCookie c = CommonApiBase.GetEcmCookie();
                if (c != null)
                {
                    // The user ID comes from the CMS cookie, and a missing entry becomes 0.
                    // Anonymous visitors get any cached data. Logged-in users get it only when it
                    // holds no private items.
                    userID = Convert.ToInt64(c["user_id"]);
                }
                if ((userID == 0) || ((userID > 0) && (!cd.Private)))
                {
                    return cd;
                }
                return null;
            }
            return null;
        }

        /// <summary>
        /// Runs only when the control is dirty and CallBackCheck allows it, or when a callback has
        /// forced it. SetClean at the end then blocks repeat fills until a property change calls
        /// SetDirty again.
        /// </summary>
        public override void Fill()
        {
            if ((this.Dirty && this.CallBackCheck()) || this._ExecuteFillOnCallBack )
            {
                this._FillCount += 1;
                // Title holds a single space while the fill runs, and is replaced by the
                // collection ID at the end when not at design time.
                Title = " ";

                CacheData cd = this.GetCache(this.GetIdentifier()) as CacheData;
                // A usable cache hit restores items, rows, document, totals and output together,
                // so ReadAll and CreateXml are skipped.
                if ((RunTime) && (cd != null) && (cd.Data != null) && (Cache.Cacheable(false)))
                {
                    _Item2 = cd.Data as Jallavik.Cms.Common.ContentBase[];
                    _Item = cd.ViewData as ContentItem;
                    _privateExists = cd.Private;
                    _Doc = cd.Document;
                    _totalRecords = cd.RecordsAffected;
                    _totalPages = cd.TotalPages(MaxResults);
                    // At cache level 2 the finished Text is reused as is. At other levels the
                    // output is rebuilt from the cached display text, although BuildOutput acts
                    // only when Text is still blank.
                    if (Cache.CacheLevel() != 2)
                    {
                        _DisplayText = new StringBuilder(cd.DisplayText);
                        BuildOutput();
                    }
                    else
                    {
                        this.Text = cd.Text;
                        _callbackresult = cd.Text;
                    }
                }
                else
                {
                    this.ReadAll();
                    this.BuildOutput();
                    // Results are stored only for runtime, non-preview, first-page requests with
                    // no private items. This matches what GetCache is willing to return.
                    if ((RunTime) && (!this.Preview) && (this._currentPage == 1) && (_privateExists != true) && (Cache.Cacheable(false)))
                    {
                        if (_Item2 != null)
                        {
                            // The XML document is built before caching so that later hits can
                            // restore it without reading the items again.
                            this.CreateXml();
                            cd = new CacheData()
                            {
                                Data = _Item2,
                                Private = _privateExists,
                                ViewData = _Item,
                                Text = Text,
                                RecordsAffected = _totalRecords,
                                DisplayText = (_DisplayText == null) ? "" : _DisplayText.ToString(),
                                Document = _Doc
                            };

                            PutCache(this.GetIdentifier(), cd, this.CacheInterval);
                        }
                    }
                }

                this.SetClean();
                if (this.DesignTime == false)
                {
                    Title = DefaultCollectionID.ToString();
                    CatalogIconImageUrl = Connection.api.ApplicationPath + "images/application/icon_document.gif";
                    TitleIconImageUrl = "";
                }
            }

        }

        /// <summary>
        /// At runtime, and outside CMS preview, the HTML is placed inside a toolbar menu tied to
        /// this collection. Any failure while building the menu falls back to the unwrapped HTML.
        /// </summary>
        public override string Wrap(string Html)
        {
            if ((RunTime))
            {
                if (!Connection.api.CmsPreview)
                {
                    EkWebMenu menu;
                    string strScript;
                    try
                    {
                        menu = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
                        // The menu GUID is derived from the client ID with underscores removed,
                        // for example "CollectionCustomGuidctl00Main1".
                        menu.SetMenuGuid = "CollectionCustomGuid" + (this.ClientID).Replace("_","");
                        menu.AddText = this.AddText;
                        menu.CacheIdentifier = this.GetIdentifier();

                        menu.MenuContent.Append(Html);
                        if (SelTaxonomyID != 0)
                        {
                            menu.ObjectInformation.SelTaxonomyId = SelTaxonomyID;
                        }
                        menu.ObjectInformation.ObjectId = this.CollectionID;
                        menu.ObjectInformation.ObjectType = "2";
                        menu.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                        menu.DisplayType.DisplayType = menu.DisplayType.Collection;
                        strScript = menu.Render().ToString();

                    }
                    catch
                    {
                        strScript = Html;
                    }
                    return strScript;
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
        }

        /// <summary>
        /// Emits the client functions that paging and markup mode need to call back into
        /// RaiseCallbackEvent, then renders the base output.
        /// </summary>
        protected override void Render(System.Web.UI.HtmlTextWriter writer)
        {
            if (RunTime)
            {
                if ((EnablePaging) || (MarkupLanguage != ""))
                {

                    StringBuilder sb = new System.Text.StringBuilder();
                    string script = this.Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
                    // __LoadCollection<ClientID> puts the context string before the page arguments
                    // and issues the callback. IAjax.DisplayResult and IAjax.DisplayError receive
                    // the reply.
                    sb.Append("<script type=\"text/javascript\" defer=\"defer\" language=\"javascript\"> <!-- \n"
                    + " function __LoadCollection" + this.ClientID + "(args,context){"
                    + "args=context+\"&\"+args;" + script + ";}");

                    // The "pagerequest" values showcontent and bubble sent here are the ones
                    // RaiseCallbackEvent handles as single-item requests.
                    sb.Append("function OnCollectionItemShow(id,tag){__LoadCollection" + this.ClientID + "(IAjax.getArguements(),'pagerequest=showcontent&__ecmid='+id+'&control=" + this.ClientID + "&__ecmdiv='+tag);}");
                    sb.Append("function OnCollectionBubble(id,width,event){__LoadCollection" + this.ClientID + "(IAjax.getArguements(),'pagerequest=bubble&__ecmid='+id+'&control=" + this.ClientID + "&bubblewidth='+width+'&X='+EBubble.EventX(event)+'&Y='+EBubble.EventY(event));} ");
                    sb.Append(" \n // --> \n  </script>");

                    ScriptManager sm = ScriptManager.GetCurrent(this.Page);
                    // During an async postback, the script is registered as a startup script with
                    // the ScriptManager instead of being written inline.
                    if (sm != null && sm.IsInAsyncPostBack)
                    {
                        ScriptManager.RegisterStartupScript(this, this.GetType(), "script_" + this.ClientID, sb.ToString(), false);
                    }
                    else
                    {
                        writer.Write(sb.ToString());
                    }

                }
            }

            // The hidden field is written only on full renders, not during callbacks, and is left
            // out when links open in a new window.
            if (RunTime && !this.Page.IsCallback)
            {
                if ((EnablePaging) || (MarkupLanguage != ""))
                {
                    if (LinkTarget != EkWebControl.ItemLinkTargets._blank)
                    {
                        writer.Write("<input type=\"hidden\" class=\"storeuserData\" id=\"__EkAjaxHidden" + this.ClientID + "\" name=\"__EkAjaxHidden" + this.ClientID + "\" value=\"\"/>");
                    }
                }
            }

            base.Render(writer);
        }

        /// <summary>
        /// Turns off the base class's initial fill so that data is loaded later by Fill, after
        /// properties are set. Scripts are registered only for full page requests.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            DoInitFill = false;

            if (RunTime && !this.Page.IsCallback)
            {
                RegisterJQueryScript();

                // The ThickBox and DMS menu assets are registered only for logged-in users.
                if (IsLoggedIn)
                {
                    RegisterThickBoxScript();
                    RegisterThickBoxCSS();
                    RegisterAllDmsMenuCssAndScripts();

                }
            }

            if (RunTime && !this.Page.IsCallback)
            {
                RegisterBubbleImgPath();
                Jallavik.Cms.API.JS.RegisterJSInclude(this, CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");

            }

            // A content override in the query string adds a content block child control, which
            // BuildOutput later fills in place of the collection.
            if ((RunTime) && GetContentParameter() != 0)
            {
                this.AddContentBlock();
                if (this.block != null)
                    this.block.DynamicParameter = this.ContentParameter;
            }

            base.OnInit(e);
        }

        /// <summary>
        /// Fill runs here, so output reflects the final property values. Any exception renders
        /// ErrorNotice and records the details in _Error.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // Text that was blank before this render is cleared again afterward, so generated
                // output does not carry into a later render. Text set beforehand is kept.
                bool cleartext = false;
                if (this.Text.Trim() == string.Empty)
                    cleartext = true;
                Fill();

                if (!Hide)
                {
                    if (WrapMe)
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
                    // When the control is hidden, a short summary with the collection ID and item
                    // count is shown instead of the content.
                    writer.Write(DesignTimeParse("Collection[ID=" + CollectionID.ToString() + "] - Count: " + Count.ToString()));
                }

                if (cleartext)
                    this.ClearText();
                base.RenderContents(writer);

            }
            catch (Exception e)
            {
                writer.Write(ErrorNotice);
                _Error = e.ToString();
            }
        }

        /// <summary>
        /// Builds Text only while it is blank. It prefers template output, otherwise uses the
        /// display string produced from the XML, then applies paging, the content override and the
        /// empty-result notice.
        /// </summary>
        protected override void BuildOutput()
        {
            string CollectionXml = string.Empty;
            if (this.Text.Trim() == string.Empty)
            {
                try
                {
                    // if markup language was applied then _displayText will already be built
                    if (_DisplayText != null && _DisplayText.ToString().Length > 0 && _collectionTemplate.Length > 0)
                    {
                        this.Text = _DisplayText.ToString();
                        CollectionXml = Text;

                    }
                    else
                    {
                        // At design time, when any stylesheet setting is present, only a
                        // placeholder is shown and nothing further is built.
                        if ((DisplayXslt.ToLower() == "None - Databind Only".ToLower()) || (DisplayXslt != ""))
                        {
                            if ((this.DesignTime))
                            {
                                this.Text = this.DesignTimeParse("Collection[ID=" + CollectionID.ToString() + "]");
                                return;
                            }
                        }

                        // The XML is built only when there are items and the document is still
                        // empty. An empty result just marks CreateXml as done.
                        if ((this._Item2 != null) && (_Item2.Length != 0) && (XmlDoc.InnerXml == ""))
                        {
                            CreateXml();
                        }
                        else if ((_Item2 == null) || (this._Item2.Length == 0))
                        {
                            this.HasCalledCreateXml = true;
                        }

                        CollectionXml = GetDisplayString();
                        this.Text = CollectionXml;
                    }

                    if (Text.Length > 0)
                    {
                        if (EnablePaging)
                        {
                            // Wraps Text in page links for _totalPages pages that call
                            // __LoadCollection<ClientID>. The result is copied to _callbackresult
                            // so a paging callback returns it.
                            string Pagingmarkup = EnablePaging ? AddPageLink(Text, _totalPages, _currentPage, this.ClientID, "__LoadCollection" + this.ClientID, "") : "";
                            this.Text = Pagingmarkup;
                            this._callbackresult = this.Text;
                        }
                    }

                    // With a content override, the block becomes the visible output. A form is
                    // rendered through a FormBlock into Text, while any other content clears Text
                    // and shows the block control.
                    long ContentID = GetContentParameter();
                    if (ContentID != 0)
                    {
                        // do not wrap the content separatly. wrap them as a collection, that means let the base class do the wrapping.
                        WrapMe = false;
                        this.block.DefaultContentID = ContentID;
                        this.block.Page = this.Page;
                        this.block.Fill();
                        if (this.block.EkItem.ContentType == EkEnumeration.CMSContentType.Forms)
                        {
                            FormBlock q = new FormBlock();
                            q.DefaultFormID = ContentID;
                            q.Page = this.Page;
                            q.Fill();
                            this.Text = q.ToString();
                        }
                        else
                        {
                            this.Text = "";
                            this.block.Visible = true;
                        }
                    }


                    if ((RunTime))
                    {
                        //if data not found in collection and security enabled then show a notice
                        if (ContentID == 0)
                        {
                            // When there are no items, the ek_UserMenuType setting is "0" and the
                            // user is logged in outside preview, the notice "No Items" replaces
                            // the empty output.
                            if ((Count == 0) && System.Configuration.ConfigurationManager.AppSettings["ek_UserMenuType"] == "0")
                            {
                                UI.CommonUI.ApplicationAPI commonuiApi = new UI.CommonUI.ApplicationAPI();
                                if (Connection.LoggedInRT() && !commonuiApi.CmsPreview)
                                    this.Text = "No Items"; 
                            }
                        }
                    }
                    else if (CollectionXml.Trim() != string.Empty)
                        Text = CollectionXml;
                    else
                        Text = DesignTimeParse("Collection[ID=" + CollectionID.ToString() + "] - Count: " + Count.ToString());
                }

                catch (WsDneException)
                {
                    this.Text = DesignTimeParse("Collection[ID=" + CollectionID.ToString() + "]");
                }
                catch (System.NullReferenceException)
                {
                    this.Text = DesignTimeParse("Collection[ID=" + CollectionID.ToString() + "]");
                }
                catch (Exception ex)
                {
                    Text = DesignTimeParse("Collection[ID=" + CollectionID.ToString() + "] - Error occured");
                    _Error = ex.ToString();
                }
            }

        }

        /// <summary>
        /// Follows the same wrapping rule as RenderContents, so embedding the control as a string
        /// also gets the toolbar menu.
        /// </summary>
        public override string ToString()
        {
            if (WrapMe)
            {
                return Wrap(Text);
            }
            else
            {
                return Text;
            }
        }

        /// <summary>
        /// Reads always return false. A value that is set still reaches the base, but this getter
        /// never reports it.
        /// </summary>
        public override bool SuppressWrapperTags
        {
            get
            {
                return false;
            }
            set
            {
                base.SuppressWrapperTags = value;
            }
        }

        /// <summary>
        /// Sets the cursor to the first row rather than before it. ReadAll calls this before its
        /// loop and then MoveNext once per item.
        /// </summary>
        public void Reset()
        {
            index = 0;
        }

        [Browsable(false)]
        public object Current
        {
            get
            {
                // Returns an empty string, not null, when there are no rows. Otherwise it returns
                // the row at the cursor without checking its range.
                if (this.Count > 0)
                {
                    return _Item.Tables[0].Rows[index];
                }
                else
                {
                    return string.Empty;
                }
            }
        }

        /// <summary>
        /// Count may load data through ValidateItem, so the first call can trigger a Fill.
        /// </summary>
        public bool MoveNext()
        {
            index += 1;
            return (index < Count);
        }
        [Browsable(false)]
        public bool IsSynchronized
        {
            get
            {
                this.ValidateItem();
                return _Item.Tables[0].Rows.IsSynchronized;
            }
        }


        [Category("Data"), Description("Indicates the number of elements in your Collection.")]
        public int Count
        {
            get
            {
                // Loads data on first use. Any failure, for example the rows table being
                // unavailable, is reported as 0 items.
                try
                {
                    this.ValidateItem();
                    return _Item.Tables[0].Rows.Count;
                }
                catch
                {
                    return 0;
                }
            }
        }

        public void CopyTo(Array array, int i)
        {
            this.ValidateItem();
            _Item.Tables[0].Rows.CopyTo(array, i);
        }
        [Browsable(false)]
        public object SyncRoot
        {
            get
            {
                this.ValidateItem();
                return _Item.Tables[0].Rows.SyncRoot;
            }
        }

        /// <summary>
        /// Unlike Count, this does not call ValidateItem, so it enumerates only rows that have
        /// already been loaded.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            return _Item.Tables[0].Rows.GetEnumerator();
        }

        /// <summary>
        /// The view name is ignored. A single view over the row table is created on first request
        /// and reused after that.
        /// </summary>
        public System.Web.UI.DataSourceView GetView(string viewName)
        {
            this.ValidateItem();
            if (_dsv == null)
            {
                _dsv = new EkDataSourceView(this, this.ClientID, this._Item);
            }
            return _dsv;
        }

        /// <summary>
        /// Reports the single view name, "CollectionResult".
        /// </summary>
        public System.Collections.ICollection GetViewNames()
        {
            System.Collections.ArrayList list = new System.Collections.ArrayList();
            list.Insert(0, "CollectionResult");
            return list;
        }

        /// <summary>
        /// Shared key under which DataSourceChanged handlers are stored in the control's Events
        /// list.
        /// </summary>
        private static object _OnDataSourceChanged = new object();
        event System.EventHandler IDataSource.DataSourceChanged
        {
            add
            {
                this.Events.AddHandler(_OnDataSourceChanged, value);
            }
            remove
            {
                this.Events.RemoveHandler(_OnDataSourceChanged, value);
            }
        }

        /// <summary>
        /// Reads rows directly without loading data first.
        /// </summary>
        public ContentItem.ContentRow this[int i]
        {
            get
            {
                return (ContentItem.ContentRow)_Item.Tables[0].Rows[i];
            }
        }

        [Browsable(false)]
        public Jallavik.Cms.Common.ContentBase[] EkItems
        {
            // Requests a Fill when nothing has been fetched. Fill may still do nothing when the
            // control is clean, in which case this returns null.
            get
            {
                if (_Item2 == null)
                {
                    Fill();
                }
                return _Item2;
            }
        }

        public bool ContainsListCollection
        {
            get
            {
                return ((IListSource)_Item.Tables[0]).ContainsListCollection;
            }
        }

        public System.Collections.IList GetList()
        {
            return ((IListSource)_Item.Tables[0]).GetList();
        }

        /// <summary>
        /// Wraps the reply in the toolbar menu unless callbackwrap was cleared. Single-item
        /// requests clear it because their output is already wrapped.
        /// </summary>
        public string GetCallbackResult()
        {
            if (this.callbackwrap)
            {
                this._callbackresult = Wrap(_callbackresult);
            }
            return _callbackresult;
        }

        /// <summary>
        /// Parses callback arguments as a query string. A missing "__ecmcurrentpage" becomes page
        /// 0, because converting a null string yields 0. Setting _ExecuteFillOnCallBack lets Fill
        /// run even when the control is clean.
        /// </summary>
        public void RaiseCallbackEvent(string eventArgs)
        {
            _callbackresult = "";
            this.PostBackData = new NameValueCollection();
            PostBackData = HttpUtility.ParseQueryString(eventArgs);
            _currentPage = Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
            long Id = Convert.ToInt64(PostBackData["__ecmid"]);
            string request = PostBackData["pagerequest"];
            this._ExecuteFillOnCallBack = true;

            // Bubble and showcontent requests format one content item through the markup file, and
            // paging requests refill the collection for the new page.
            if ((request == "bubble") || (request == "showcontent"))
            {
                Jallavik.Cms.Common.ContentBase ec = GetContentToShow(Id, LanguageID, CacheInterval);

                if (ec != null)
                {
                    MarkupData md = Markup.ReadMarkup(MarkupLanguage, "Collection", this.Page, PostBackData);

                    _IncludeIcons = true;
                    if (request == "bubble")
                    {
                        // Placeholders 1 to 4 are empty because no collection context applies to a
                        // single item. From 5 on, the order matches the repeater, except that {12}
                        // is the hyperlink rather than the menu and there is no file path.
                        _callbackresult = string.Format(md.BubbleFormat,
                            new object[]{
                        ServerName,
                        "", "", "", "",
                        ec.Id,
                        ec.Language,
                        ec.Title,
                        ec.ContentType.ToString(),
                        ec.Teaser,
                        ec.Html,
                        ec.QuickLink,
                        ec.HyperLink,
                        GetContentImage(ec),
                        LinkTarget.ToString(),
                        EkFunctions.GetItemStatusEnum(ec.ContentStatus),
                        ec.FolderId,
                        ec.LastEditorLname,
                        ec.LastEditorFname,
                        ec.DisplayDateCreated,
                        ec.DisplayDateModified,
                        ec.Comment,
                        ec.Image,
                        ec.ImageThumbnail
                        }
                            );
                    }
                    else
                    {
                        // The markup file's physical path, made relative to the application root
                        // with backslashes doubled, is passed to the toolbar so it can update the
                        // target element.
                        string ctltype = (System.Web.HttpContext.Current.Server.MapPath(MarkupLanguage)).Replace(System.Web.HttpContext.Current.Request.PhysicalApplicationPath, "");
                        string wrapmenu =
                            "&amp;ctlupdateid=" + HttpUtility.UrlEncode(PostBackData["__ecmdiv"]) +
                            "&amp;ctlmarkup=" + ctltype.Replace("\\", @"\\") +
                            "&amp;cltid=" + this.ClientID + "&amp;ctltype=Collection";
                        _callbackresult = String.Format(md.ContentFormat,
                            new object[]{ 
                        ServerName,
                        "", "", "", "",
                        ec.Id,
                        ec.Language,
                        ec.Title,
                        ec.ContentType.ToString(),
                        ec.Teaser,
                        ec.Html,
                        ec.QuickLink,
                        ec.HyperLink,
                        GetContentImage(ec),
                        LinkTarget.ToString(),
                        EkFunctions.GetItemStatusEnum(ec.ContentStatus),
                        ec.FolderId,
                        ec.LastEditorLname,
                        ec.LastEditorFname,
                        ec.DisplayDateCreated,
                        ec.DisplayDateModified,
                        ec.Comment,
                        ec.Image,
                        ec.ImageThumbnail
                        });
                        _callbackresult = WrapAjaxToolBar(_callbackresult, ec, wrapmenu);
                    }

                    // The whole reply is HTML-decoded before it is returned.
                    this._callbackresult = HttpUtility.HtmlDecode(_callbackresult);
                    this.callbackwrap = false;/*we wrap the whole collection just once in GetCallbackResult()*/
                }
            }
            else
            {                
                // Page 1 may be served from cache, while later pages are always read fresh.
                // BuildOutput places the paged markup in _callbackresult.
                Fill();               
            }
        }
        #endregion

        #endregion
    }
}
