#region Using Directives

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using Jallavik.Cms.Framework.UI;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.Diagnostics;
using System.Drawing.Design;
using System.IO;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml;

#endregion Using Directives

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Renders hierarchies of category and active content items.
    /// </summary>
    [ToolboxData("<{0}:Directory runat=server></{0}:Directory>"), DefaultProperty("Text")]
    public class Directory : Jallavik.Cms.Controls.EkXsltBase, System.Collections.IEnumerator, System.Collections.IEnumerable, System.ComponentModel.IListSource, System.Web.UI.IDataSource, System.Web.UI.ICallbackEventHandler
    {
        /// <summary>
        /// Tree loaded for the category being shown, holding its child categories (Taxonomy), its
        /// items (TaxonomyItems), path, level, folder and XML. ReadAll loads it from the cache or
        /// from Connection.LoadTaxonomy, and only while it is still null. Most rendering helpers
        /// dereference it directly, so they depend on ReadAll having succeeded first.
        /// </summary>
        protected TaxonomyData _taxonomydata = null;
        /// <summary>
        /// Owner id of a user workspace. CheckAddPermissions compares it with the caller, the share
        /// table reads and writes user share settings under it, and the shareworkspace callback
        /// sets it from the uid argument.
        /// </summary>
        protected long TaxonomyUserId = 0;
        /// <summary>
        /// Group id of a group workspace. It is used for the membership test in
        /// CheckAddPermissions, for GetCommunityGroupByID in ReadAll, for group share settings, and
        /// in the communitygroup_ menu string.
        /// </summary>
        protected long TaxonomyGroupId = 0;
        /// <summary>
        /// Full runtime type name, set in the constructor. IsCommunityDocument and IsPhotoGallery
        /// search it case-insensitively, so a derived control whose type name contains
        /// communitydocuments or photogallery switches on the workspace behaviour throughout the
        /// class.
        /// </summary>
        protected string _type = "";
        /// <summary>
        /// Category path that search and the search box work against. In URL mode it is read from
        /// the path query value; in callbacks it comes from __taxonomypath or __ecmcatoption. An
        /// empty value stands for the configured root.
        /// </summary>
        protected string SearchPath = "";
        /// <summary>
        /// Paging totals. They are set from the taxonomy request after a fresh load, or computed
        /// from the search match count, and then handed to AddPageLink. _totalRecords also fills
        /// slot {2} of the article template.
        /// </summary>
        protected int _totalPages = 1;
        protected int _totalRecords = 0;
        /// <summary>
        /// Cache key. Only GetIdentifier assigns it, and ReadAll reads it again for GetCache and
        /// PutCache instead of recomputing it.
        /// </summary>
        protected string _identifier = "";
        protected Jallavik.Cms.Common.EkEnumeration.TaxonomyType taxonomyType;
        /// <summary>
        /// Optional page used to open workspace items. When it is non-empty, item links point to it
        /// with id, TaxonomyId and LangType. Otherwise the quick link opens in a thickbox iframe
        /// sized by the two box fields below.
        /// </summary>
        protected string _DynamicContentTemplate;
        protected int _DynamicContentBoxWidth;
        protected int _DynamicContentBoxHeight;
        protected bool _showRoot;
        /// <summary>
        /// Either Group or User; set from the type callback argument. It selects the group or user
        /// site type, the permission checks, the share APIs and the path lookups, and it is passed
        /// to the breadcrumb and category templates as slot {6}.
        /// </summary>
        protected CommunityDocumentsObjectType _communityDocumentsObjcetType;

        /// <summary>
        /// Typed data set whose first table holds one row per rendered item. ReadAll clears and
        /// refills these rows. Count, the enumerator, the indexer, IListSource and the data source
        /// view all read this table.
        /// </summary>
        private ContentItem _Item = new ContentItem();
        /// <summary>
        /// Items converted by ConvertToContentBase; null until ReadAll runs with a loaded tree.
        /// EkItems and GetView treat null as the sign that Fill has not run yet.
        /// </summary>
        private Jallavik.Cms.Common.ContentBase[] _Item2 = null;
        private EkWebControl.ItemLinkTargets _itemLinkTarget = EkWebControl.ItemLinkTargets._self;
        /// <summary>
        /// Parsed markup produced by Validate. CreateCategory, FormatOuterHtml,
        /// PopulateSearchResult and ViewableText read its views and formats, so Validate must run
        /// before them. ReadAll and the bubble and search callbacks make that call.
        /// </summary>
        private MarkupData _markupdata = null;
        /// <summary>
        /// Breadcrumb pieces that Validate reads from the breadcrumb view. Validate then replaces
        /// its OuterHtml with an Ajax or URL link template, depending on the mode.
        /// </summary>
        private TaxonomyBreadCrumb _breadcrumb = null;
        /// <summary>
        /// Values passed to Markup.ReadMarkup. On a normal request these are the request
        /// parameters; once RaiseCallbackEvent has run, they are the parsed callback arguments.
        /// </summary>
        private System.Collections.Specialized.NameValueCollection PostBackData = null;
        /// <summary>
        /// Loaded in ReadAll only for group workspaces. The folder toolbar and the share icon check
        /// its folder-management flag, and compare its group admin with the current user.
        /// </summary>
        private Jallavik.Cms.CommunityGroupData commGroupData = null;

        private bool _EnablePaging = true;
        private bool _enablesearch = true;
        private bool _Recursive = true;
        private bool _enableajax = true;
        /// <summary>
        /// When true, RenderContents and ToString pass Text through Wrap, which places it inside
        /// the edit toolbar menu.
        /// </summary>
        private bool WrapMe = false;
        /// <summary>
        /// Forces Fill to rebuild even when the control is not dirty. Callback branches set it
        /// before calling Fill, so the refreshed category is rendered into the callback result.
        /// </summary>
        private bool _ExecuteFillOnCallBack = false;
        private bool _showcount = false;
        /// <summary>
        /// When true, categories with no items are listed as well, because CreateCategory lowers
        /// its item-count threshold from 1 to 0. It is set by ShowAllChecked, by
        /// __taxonomyshowall=1 in the query, or by the show-all checkbox in a callback.
        /// </summary>
        private bool _showall = false;
        /// <summary>
        /// Set together with taxonomyTemplate when the loaded category names a template. Item links
        /// in the ReadAll loop then point to that template page instead of the quick link.
        /// </summary>
        private bool hasTemplate = false;

        /// <summary>
        /// Enumerator position over the rows of _Item. Reset sets it to 0, and MoveNext advances it
        /// after each row is added.
        /// </summary>
        private int _index = -1;
        private int _taxonomycols = 1;
        private int _taxonomyitemcols = 1;
        /// <summary>
        /// One-based page number read from __ecmcurrentpage. A missing or zero value becomes 1.
        /// </summary>
        private int _currentPage = 1;
        private int _taxonomydepth = 1;
        /// <summary>
        /// Running one-based position of the item being rendered. It goes into slot {3} of the
        /// article template and advances after each row is added.
        /// </summary>
        private int CurrentItemIndex = 1;
        /// <summary>
        /// Page size for the request, where 0 means no limit. The MaxResults setter ignores
        /// negative values.
        /// </summary>
        private int _MaxNumber = 0;

        private long _taxonomyid = 0;
        private long _FolderID = 0;
        private long _AddItemFolderId = 0;
        /// <summary>
        /// Category actually displayed. It is resolved by GetRequestData or set by callbacks
        /// (navigation, new category, deleted item), so it can differ from the configured
        /// TaxonomyId.
        /// </summary>
        private long _categoryid = 0;
        /// <summary>
        /// Fallback id that GetDynamicId uses when the query string gives none and this value is
        /// positive.
        /// </summary>
        private long _taxonomyParamId = 0;

        private bool _SuppressWrapperTags = false;

        /// <summary>
        /// Seconds the last search took. The search callback fills it, and it goes into slot {27}
        /// of the search result template.
        /// </summary>
        private double TimeTaken = 0;
        private string taxonomyTemplate = "";
        private string _DynamicParameter = string.Empty;
        /// <summary>
        /// String returned by GetCallbackResult. BuildOutput sets it to Text, and
        /// RaiseCallbackEvent overwrites or extends it for each request type before wrapping it.
        /// </summary>
        private string _callbackresult = "";
        private string _taxonomytitle = "";
        private string _taxonomypath = "";
        private string _taxonomydescription = "";
        private string _taxonomyxml = "";
        private string SearchText = "";
        /// <summary>
        /// Outer markup of the view named view. FormatOuterHtml replaces its [$...] placeholders;
        /// when it is empty, the parts are concatenated instead.
        /// </summary>
        private string OuterHtml = "";
        private string _markupLanguage = "";
        /// <summary>
        /// Request type taken from the pagerequest callback argument. FormatOuterHtml checks it for
        /// search, which makes the breadcrumb root a link.
        /// </summary>
        private string _pagerequest = "";
        private string _xslt = "";
        /// <summary>
        /// Query fragment appended to paging links and to the Ajax show-all call, normally
        /// &amp;amp;__taxonomyid=&lt;id&gt;. The search callback replaces it with
        /// &amp;amp;pagerequest=search so that paging stays inside the search.
        /// </summary>
        private string _pageparam = "";
        /// <summary>
        /// Hidden input carrying the displayed category id in {0}. FormatOuterHtml appends it to
        /// every output, so client scripts can read the selected tree node.
        /// </summary>
        private string _dragdropcategoryid = "<input type=\"hidden\" id=\"taxonomyselectedtree\" name=\"taxonomyselectedtree\" value=\"{0}\"/>";
        /// <summary>
        /// Show-all checkbox template. {0} is the ClientID, so the field is named __ecmchk plus
        /// ClientID, which the default callback branch reads back as on. {1} is the onclick script
        /// and {2} the checked attribute.
        /// </summary>
        private string _showallmsg = "<input type=\"checkbox\" id=\"__ecmchk{0}\" name=\"__ecmchk{0}\"  alt=\"click here to see all the categories.\" onclick=\"{1}\" {2}/>show all";
        /// <summary>
        /// Image wrapper for back links: {0} is the image URL and {1} the alt text. OnInit replaces
        /// it with plain text for photo galleries, after which string.Format simply ignores the
        /// extra arguments.
        /// </summary>
        private string _nocatmsg = "<span id=\"__NoCatMsg\"><img id=\"__NoCatImg\" border=\"0\" name=\"__NoCatImg\" src=\"{0}\" alt=\"{1}\"/> </span>";
        private string _nocatmsgalt = string.Empty;
        private string altAddText = "";
        private string altEditText = "";
        private string altDeleteText = "";
        private string altShareText = "";
        /// <summary>
        /// Comma-separated content ids and titles the client keeps selected. They are decoded from
        /// ektselbufferid and ektselbuffertitle in callbacks, used by the delete, copy and move
        /// branches, and echoed into hidden inputs in FormatOuterHtml.
        /// </summary>
        private string EkSelContentBufferId = "";
        private string EkSelContentBufferTitle = "";
        /// <summary>
        /// Path of TaxonomyId. CreateSearchBox compares the current path with it to decide which
        /// radio button starts checked.
        /// </summary>
        private string _rootPath = "";
        /// <summary>
        /// HTML of the selected content item, shown instead of the item list when
        /// DisplaySelectedItem is on. ViewableText computes it once per control instance; a
        /// non-empty value means the selected item is shown.
        /// </summary>
        private string _viewableText = string.Empty;
        private OrderByDirection _sortdirection = OrderByDirection.Ascending;
        private EkWebControl.TaxonomyItemSortOrder _sortorder = EkWebControl.TaxonomyItemSortOrder.content_title;

        /// <summary>
        /// Output is split around the content block: litPart1 holds the text before [$Articles],
        /// this literal holds scripts for the selected item, the content block follows, and
        /// litPart3 holds the rest. OnInit adds them in that order, which is also the render order.
        /// </summary>
        private System.Web.UI.WebControls.Literal litScriptBeforeContentBlock;
        private System.Web.UI.WebControls.Literal litPart1 = new System.Web.UI.WebControls.Literal();
        private System.Web.UI.WebControls.Literal litPart3 = new System.Web.UI.WebControls.Literal();

        /// <summary>
        /// Up-one-level link built in CreateCategory. It is substituted for [$categorybacklink] as
        /// the very last step of FormatOuterHtml.
        /// </summary>
        protected string categoryBackLink = string.Empty;
        private bool _GetAnalyticsData = false;
        /// <summary>
        /// Link templates that Validate builds for categories having their own CategoryUrl. They
        /// replace the normal breadcrumb and category repeater entries for those categories only.
        /// </summary>
        private string _categoryUrlBreadCrumb = "";
        private string _categoryUrlBasedRepeater = "";
        private bool _PreserveUrlParameters = false;

        /// <summary>
        /// When true, the links built by GetPathInfo and GetCategoryPathInfo go to
        /// {5}?&lt;DynamicParameter&gt;={1}, where {5} is filled with the category template name.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("When set to true, this will link to template on Non Ajax mode.")]
        private bool _linkToTemplate = false;
        /// <summary>
        /// When true, ViewableText reads the id query value and shows that content item through the
        /// content block instead of the item list.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("This property will overwrite with specified content info instead of list of items from the category.")]
        private bool _selectedItem = false;

        /// <summary>
        /// Initializes the control type used to detect community documents and photo galleries.
        /// </summary>
        public Directory()
        {
            // Uses the runtime type rather than this class, so derived controls are recognised by
            // their own type name.
            _type = this.GetType().ToString();
        }

        public bool LinkToTemplate { get { return _linkToTemplate; } set { _linkToTemplate = value; } }
        public bool DisplaySelectedItem { get { return _selectedItem; } set {_selectedItem=value; } }

        /// <summary>
        /// Set this property to true to hide the drop down menu next to a content item when a membership user is logged-in.  Note: This only affects membership users; CMS400.NET users will always see the drop down menu when they are logged-in.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("Set this property to true to hide the drop down menu next to a content item when a membership user is logged-in. Note: This only affects membership users; CMS400.NET users will always see the drop down menu when they are logged-in.")]
        private bool _MemberMenuActive;
        public virtual bool MemberMenuActive
        {
            get
            {
                return _MemberMenuActive;
            }
            set
            {
                _MemberMenuActive = value;
            }
        }

        /// <summary>
        /// Determines whether or not to display an icon next to your navigation lists
        /// </summary>
        [Browsable(true), Bindable(true), Description("Determines whether or not to display an icon next to your navigation lists."), DefaultValue(false), Category("Jallavik"), Personalizable(), WebBrowsable(true)]
        public bool IncludeIcons
        {
            get
            {
                return _IncludeIcons;
            }
            set
            {
                // Setters of this shape act only on a real change. SetDirty lets the next Fill
                // rebuild the output, and DesignTimeFill refreshes the designer view; assigning
                // the same value again leaves the built text as it is.
                if (_IncludeIcons != value)
                {
                    _IncludeIcons = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Sets or Gets the Add Content Id
        /// </summary>	
        [Browsable(true), Bindable(true), Description("Set or Get and Folder Id where new items will be added."), DefaultValue(0), Category("Jallavik")]
        public virtual long AddItemFolderId
        {
            get
            {
                return _AddItemFolderId;
            }
            set
            {
                if (_AddItemFolderId != value)
                {
                    _AddItemFolderId = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// If true the show all checkbox remains checked by default.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("false"), Browsable(true), Description("When set to True a checkmark appears by default in the \"show all\" check box.")]
        public virtual bool ShowAllChecked
        {
            get
            {
                return _showall;
            }
            set
            {
                if (_showall != value)
                {
                    _showall = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Taxonomy Id to show.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("0"), Browsable(true), WebBrowsable(true), Description("Enter the ID number of the taxonomy or category to appear in this server control. Root is 0."), Personalizable(), Editor(typeof(TaxonomyIdUiTypeEditor), typeof(UITypeEditor))]
        public virtual long TaxonomyId
        {
            get
            {
                return _taxonomyid;
            }
            set
            {
                if (_taxonomyid != value)
                {
                    _taxonomyid = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Taxonomy depth to show.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("1"), Browsable(true), Description("Enter the number of taxonomy levels to appear below each taxonomy/category. For example, if the taxonomy is Businesses > Restaurants > Pizza and you set TaxonomyDepth to 2, only Business and Restaurants appear.")]
        public virtual int TaxonomyDepth
        {
            get
            {
                return _taxonomydepth;
            }
            set
            {
                if (_taxonomydepth != value)
                {
                    _taxonomydepth = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Taxonomy columns to show.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("1"), Browsable(true), Description("This aligns the taxonomy categories in number of columns."), Personalizable(), WebBrowsable(true)]
        public int TaxonomyCols
        {
            get
            {
                return _taxonomycols;
            }
            set
            {
                if (_taxonomycols != value)
                {
                    _taxonomycols = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Taxonomy items columns to show.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("1"), Browsable(true), Description("This aligns the taxonomy categories in number of columns."), Personalizable(), WebBrowsable(true)]
        public int TaxonomyItemCols
        {
            get
            {
                return _taxonomyitemcols;
            }
            set
            {
                if (_taxonomyitemcols != value)
                {
                    _taxonomyitemcols = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Enable/Disable search box.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(true), Browsable(true), Description("When set to True, this property displays a search box to search thru the taxonomy."), Personalizable(), WebBrowsable(true)]
        public virtual bool EnableSearch
        {
            get
            {
                return _enablesearch;
            }
            set
            {
                if (_enablesearch != value)
                {
                    _enablesearch = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Set to True to enable paging if the total records exeeds the MaxResult value. Use this property with non zero value of MaxResults.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("Set to True to enable paging if the total records exeeds the MaxResult value. Use this property with non zero value of MaxResults."), Personalizable(), WebBrowsable(true)]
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
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Indicates if the number of taxonomy items appears next to each category when displayed in the Web site.  The default is: False
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("Indicates if the number of taxonomy items appears next to each category when displayed in the Web site. The default is: False"), Personalizable(), WebBrowsable(true)]
        public bool ShowCount
        {
            get
            {
                return _showcount;
            }
            set
            {
                if (_showcount != value)
                {
                    _showcount = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Set the QueryString parameter to use when finding the Dynamic ID (Either ID or TaxonomyID. Default value = __taxonomyid)
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        Description("Gets or Sets the QueryString parameter to read a Content ID dynamically - Set to \"Use Default\" if you wish to always display the default ContentID (static.)"),
        TypeConverterAttribute(typeof(DynamicContentIDTypeConverter)),
        DefaultValue("None - Use Default")]
        public string DynamicParameter
        {
            get
            {
                return _DynamicParameter;
            }
            set
            {
                // CheckForSpecialChars runs on every assignment, even when the value is unchanged,
                // before the dirty check.
                CheckForSpecialChars("DynamicParameter", value);
                if (_DynamicParameter != value)
                {
                    SetDirty();
                    _DynamicParameter = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Cacheinterval sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred).
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."), Personalizable(), WebBrowsable(true)]
        public virtual double CacheInterval
        {
            get
            {
                return _cacheIntervalValue;
            }
            set
            {
                // No SetDirty here: a new interval affects only later cache writes and
                // GetContentToShow calls, not text already built.
                if (_cacheIntervalValue != value)
                {
                    _cacheIntervalValue = value;
                }
            }
        }

        /// <summary>
        /// The target attribute of the link
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(EkWebControl.ItemLinkTargets._self)]
        [Description("The target attribute of the link.")]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get
            {
                return _itemLinkTarget;
            }
            set
            {
                if (_itemLinkTarget != value)
                {
                    SetDirty();
                    _itemLinkTarget = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Enable/Disable ajax based retrieval.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(true), Description("Enable/Disable ajax based retrival."), Personalizable(), WebBrowsable(true)]
        public virtual bool EnableAjax
        {
            get
            {
                return _enableajax;
            }
            set
            {
                if (_enableajax != value)
                {
                    SetDirty();
                    _enableajax = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// The maximum number of results to be returned. A Value of 0(zero) means unlimited
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("The maximum number of results to be returned. If set to zero, there is no limit."), Personalizable(), WebBrowsable(true)]
        public int MaxResults
        {
            get
            {
                return _MaxNumber;
            }
            set
            {
                // Negative values are ignored without error, so the previous value stays. 0 is
                // accepted and means no page limit.
                if (_MaxNumber != value && value >= 0)
                {
                    _MaxNumber = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Sets/Gets the Folder ID used when searching.
        /// </summary>
        public long FolderID
        {
            get
            {
                return _FolderID;
            }
            set
            {
                // No SetDirty: the folder only feeds later search requests and the add-page
                // button.
                _FolderID = value;
            }
        }

        /// <summary>
        /// true indicates search should include subfolders.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("Set Recursive to true if you wish to grab results in subfolders of your FolderPath.")]
        public virtual bool Recursive
        {
            get
            {
                return _Recursive;
            }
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

        /// <summary>
        /// MarkupLanguage File to use - If left blank then predefined default markup will be used.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(""), Description("Enter name of a markup file that manages the display of this server control."), Personalizable(), WebBrowsable(true)]
        public string MarkupLanguage
        {
            get
            {
                return _markupLanguage;
            }
            set
            {
                if (_markupLanguage != value)
                {
                    SetDirty();
                    _markupLanguage = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Sort direction of the output.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(OrderByDirection.Ascending), Description("Set the direction of the output."), Personalizable(), WebBrowsable(true)]
        public OrderByDirection SortDirection
        {
            get
            {
                return _sortdirection;
            }
            set
            {
                if (_sortdirection != value)
                {
                    SetDirty();
                    _sortdirection = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// [TO BE OBSOLETED]
        /// Sort order of the items.
        /// </summary>
        [Obsolete("Use OrderItemsBy property to sort results ")]
        [Browsable(false), Bindable(true), Category("Jallavik"), DefaultValue(EkWebControl.TaxonomyItemSortOrder.content_title), Description("Set the direction of the output."), Personalizable(), WebBrowsable(true)]
        public EkWebControl.TaxonomyItemSortOrder ItemSortOrder
        {
            get
            {
                return _sortorder;
            }
            set
            {
                if (_sortorder != value)
                {
                    // This property and OrderItemsBy share _sortorder. The write goes through
                    // OrderItemsBy, which repeats the change check and marks the control dirty.
                    SetDirty();
                    OrderItemsBy = value;
                    DesignTimeFill();
                }
            }
        }
        /// <summary>
        /// Sort order of the items.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(EkWebControl.TaxonomyItemSortOrder.content_title), Description("Set the direction of the output."), Personalizable(), WebBrowsable(true)]
        public EkWebControl.TaxonomyItemSortOrder OrderItemsBy
        {
            get
            {
                return _sortorder;
            }
            set
            {
                if (_sortorder != value)
                {
                    SetDirty();
                    _sortorder = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// If true get the analytics data as well for each content item, else get only content data  
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false), Description("If set to true, retrives the analytics data of every item in the taxonomy for display"), Personalizable(), WebBrowsable(true)]
        public bool GetAnalyticsData
        {
            get
            {
                return _GetAnalyticsData;
            }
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

        /// <summary>
        /// Determines whether or not to show the actual root name instead of top
        /// </summary>
        [Browsable(true), Bindable(true), Description("Determines whether or not to show the actual root name instead of top"), DefaultValue(false), Category("Jallavik"), Personalizable(), WebBrowsable(true)]
        public bool ShowRoot
        {
            get
            {
                return _showRoot;
            }
            set
            {
                // No SetDirty: a new ShowRoot value shows only when the breadcrumb is next built
                // for another reason.
                _showRoot = value;
            }
        }       

        /// <summary>
        /// preserves the current page url parameters while rendering the link 
        /// </summary>
        [Browsable(true), Bindable(true), Description("Determines whether or not to preserve the URL parameters on the page"), DefaultValue(false), Category("Jallavik"), Personalizable(), WebBrowsable(true)]
        public bool PreserveUrlParameters
        {
            get
            {
                return _PreserveUrlParameters;
            }
            set
            {
                _PreserveUrlParameters = value;
            }
        }

        /// <summary>
        /// Title of taxonomy. This is a read-only property.
        /// </summary>
        public string TaxonomyTitle
        {
            get
            {
                return _taxonomytitle;
            }
        }

        /// <summary>
        /// Taxonomy path
        /// </summary>
        public string TaxonomyPath
        {
            get
            {
                return _taxonomypath;
            }
        }

        /// <summary>
        /// Taxonomy description
        /// </summary>
        public string TaxonomyDescription
        {
            get
            {
                return _taxonomydescription;
            }
        }

        /// <summary>
        /// Taxonomy xml
        /// </summary>
        public string TaxonomyXml
        {
            get
            {
                return _taxonomyxml;
            }
        }

        /// <summary>
        /// returns _taxonomydata
        /// </summary>
        public TaxonomyData TaxonomyTreeData
        {
            get
            {
                return _taxonomydata;
            }
        }

        /// <summary>
        /// The category currently displayed.
        /// </summary>
        private long CategoryId
        {
            get
            {
                return _categoryid;
            }
            set
            {
                _categoryid = value;
            }
        }

        /// <summary>
        /// Taxonomy id passed in as a parameter.
        /// </summary>
        public long TaxonomyParamId
        {
            get
            {
                return _taxonomyParamId;
            }
            set
            {
                _taxonomyParamId = value;
            }
        }

        #region Helper Functions
        /// <summary>
        /// provides the id field for the cache buffer.
        /// </summary>
        /// <param name="TaxonomyId"></param>
        /// <param name="LanguageID"></param>
        /// <returns></returns>
        private string GetIdentifier(long TaxonomyId, int LanguageID)
        {
            // The key is the prefix followed by the id and the language, with no separator: id 12
            // and language 1033 give taxonomy_121033. Only these two values make up the key, and
            // the result is also kept in _identifier for ReadAll.
            _identifier = "taxonomy_" + TaxonomyId + LanguageID;
            return _identifier;
        }

        /// <summary>
        /// Converts TaxonomyItemData to ContentBase[].
        /// </summary>
        /// <param name="_itemdata"></param>
        /// <returns></returns>
        private Jallavik.Cms.Common.ContentBase[] ConvertToContentBase(Jallavik.Cms.TaxonomyItemData[] _itemdata)
        {
            // Null input gives null, which ReadAll stores in _Item2 so that the item loop is
            // skipped. Otherwise one ContentBase is made per item in the same order, copying
            // display fields and casting ItemType to the content type enumeration.
            Jallavik.Cms.Common.ContentBase[] _items = null;
            if (_itemdata != null)
            {

                _items = new Jallavik.Cms.Common.ContentBase[_itemdata.Length];
                for (int i = 0; i < _itemdata.Length; i++)
                {
                    _items[i] = new Jallavik.Cms.Common.ContentBase();
                    _items[i].Id = _itemdata[i].ItemId;
                    _items[i].Language = _itemdata[i].ItemLanguageId;
                    _items[i].Title = _itemdata[i].Title;
                    _items[i].ContentStatus = _itemdata[i].TaxonomyItemStatus.ToString();
                    _items[i].Html = _itemdata[i].Html;
                    _items[i].Image = _itemdata[i].Image;
                    _items[i].ImageThumbnail = _itemdata[i].Thumbnail;
                    _items[i].Teaser = _itemdata[i].Teaser;
                    _items[i].QuickLink = _itemdata[i].QuickLink;
                    _items[i].LastEditorFname = _itemdata[i].FirstName;
                    _items[i].LastEditorLname = _itemdata[i].EditorLastName;
                    _items[i].DisplayDateModified = _itemdata[i].TaxonomyItemDisplayDateModified;
                    _items[i].DisplayDateCreated = _itemdata[i].TaxonomyItemDisplayDateCreated;
                    _items[i].ContentType = (Jallavik.Cms.Common.EkEnumeration.CMSContentType)_itemdata[i].ItemType;
                    _items[i].ContentSubType = _itemdata[i].ContentSubType;
                    _items[i].FolderId = _itemdata[i].FolderId;
                    _items[i].GoLiveDate = _itemdata[i].GoLiveDate;
                    _items[i].EndDate = _itemdata[i].EndDate;
                    // Asset and analytics copying share one try block. Any exception there is
                    // swallowed, so the item keeps the fields already copied and may lack
                    // AssetInfo or AnalyticsInfo.
                    try
                    {
                        Jallavik.Cms.Common.AssetData _asset = new Jallavik.Cms.Common.AssetData();
                        if (_itemdata[i].AssetInfo != null)
                        {
                            _asset.FileExtension = _itemdata[i].AssetInfo.FileExtension;
                            _asset.FileName = _itemdata[i].AssetInfo.FileName;
                            _asset.Icon = _itemdata[i].AssetInfo.Icon;
                            _asset.ImageUrl = _itemdata[i].AssetInfo.ImageUrl;
                            _asset.MimeType = _itemdata[i].AssetInfo.MimeType;
                            _asset.MimeName = _itemdata[i].AssetInfo.MimeName;
                            _asset.PluginType = _itemdata[i].AssetInfo.PluginType;
                            _asset.PublishPdfActive = _itemdata[i].AssetInfo.PublishPdfActive;
                            _asset.Status = _itemdata[i].AssetInfo.Status;
                            _asset.Version = _itemdata[i].AssetInfo.Version;
                            _asset.Type = _itemdata[i].AssetInfo.Type;
                            _asset.Id = _itemdata[i].AssetInfo.Id;
                            _items[i].AssetInfo = _asset;
                        }
                        // Analytics are copied when GetAnalyticsData is set, and also whenever the
                        // sort order is rating average or view count.
                        if (this.GetAnalyticsData || OrderItemsBy == EkWebControl.TaxonomyItemSortOrder.content_rating_average || OrderItemsBy == EkWebControl.TaxonomyItemSortOrder.content_view_count)
                        {
                            _items[i].AnalyticsInfo = new Jallavik.Cms.Common.AnalyticsData();
                            _items[i].AnalyticsInfo.ContentRatingAverage = _itemdata[i].AnalyticsInfo.ContentRatingAverage;
                            _items[i].AnalyticsInfo.ContentRatingCount = _itemdata[i].AnalyticsInfo.ContentRatingCount;
                            _items[i].AnalyticsInfo.ContentViewCount = _itemdata[i].AnalyticsInfo.ContentViewCount;
                        }
                    }
                    catch { }
                }
            }
            return _items;
        }

        /// <summary>
        /// Returns template path based on path inherited from.
        /// </summary>
        /// <param name="baseData"></param>
        /// <param name="path"></param>
        /// <param name="taxonomyId"></param>
        /// <returns></returns>
        private string GetTemplate(TaxonomyBaseData[] baseData, string path, out long taxonomyId)
        {
            // Starts at -1, so a path with no match reports no taxonomy id. A path matches either
            // as stored or with each backslash doubled; e.g. a stored \A\B matches the argument
            // \\A\\B that BuildPathNavigator builds. A null array throws in the foreach and the
            // catch returns an empty string.
            taxonomyId = -1;
            try
            {
                foreach (TaxonomyBaseData data in baseData)
                {
                    if (data.Path == path || data.Path.Replace("\\", "\\\\") == path)
                    {
                        taxonomyId = data.TaxonomyId;
                        return data.CategoryUrl;
                    }
                }

                return string.Empty;
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Returns template path of the given taxonomy.
        /// </summary>
        /// <param name="baseData"></param>
        /// <param name="taxonomyId"></param>
        /// <returns></returns>
        private string GetTemplate(TaxonomyBaseData[] baseData, long taxonomyId)
        {
            // Returns the CategoryUrl of the entry with that id. It returns an empty string when
            // nothing matches or when baseData is null, because the foreach throws and the catch
            // returns empty. Callers read an empty result as "use the standard breadcrumb
            // template".
            try
            {
                foreach (TaxonomyBaseData data in baseData)
                {
                    if (data.TaxonomyId == taxonomyId)
                    {
                        return data.CategoryUrl;
                    }
                }

                return string.Empty;
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// gets the top level text
        /// </summary>
        /// <returns></returns>
        private string GetTaxNodeName()
        {
            // Splits the base category path at backslashes and takes the last segment. For
            // \Businesses\Restaurants the parts are an empty string, Businesses and Restaurants,
            // so the result is Restaurants. A one-segment path, or the empty path returned at
            // design time, gives an empty string.
            string[] arr = GetPathById(this.GetBasePathId()).Split(new Char[] { Convert.ToChar("\\") });
            if (arr.Length > 1)
            {
                return arr[arr.Length-1];
            }
            return "";
        }

        /// <summary>
        /// Build navigation setup.
        /// </summary>
        /// <param name="pathurl"></param>
        /// <param name="pathcutoff"></param>
        /// <returns></returns>
        private string BuildPathNavigator(TaxonomyBaseData[] baseData, string pathurl, string pathcutoff, string template)
        {
            // Builds the breadcrumb from pathcutoff (the base category) down to pathurl (the
            // current one). Every link uses one format string with slots {0} ClientID, {1}
            // taxonomy id, {2} path, {3} link text, {5} template, {6} workspace type and {7}
            // category URL; {4} is always empty.
            string pathnav = "";
            string[] patharr = pathurl.Split(new Char[] { Convert.ToChar("\\") });
            string[] arrcut = pathcutoff.Split(new Char[] { Convert.ToChar("\\") });
            string outerhtml = _breadcrumb.OuterHtml;
            string catTemplateUrl = "";
            string taxTopLevel = "";
            // Equal paths mean the base category itself is displayed, which the else branch
            // handles. Otherwise the root becomes a link and each deeper segment follows it.
            if (pathurl != pathcutoff)
            {
                bool breadswitch = false;
                // The root uses the category-URL template when the base category has its own
                // CategoryUrl, and the breadcrumb view template otherwise.
                catTemplateUrl = GetTemplate(baseData, this.GetBasePathId());
                if (!string.IsNullOrEmpty(catTemplateUrl))
                {
                    outerhtml = _categoryUrlBreadCrumb;
                }
                else
                {
                    outerhtml = _breadcrumb.OuterHtml;
                }

                // With ShowRoot, the word Top in the root link text is replaced by the last
                // segment of the base path. If that segment is empty, the plain root link is used
                // instead.
                if (ShowRoot){
                    taxTopLevel=GetTaxNodeName();
                    if (taxTopLevel != "")
                        pathnav = string.Format(outerhtml, this.ClientID, this.GetBasePathId(),"",string.Format(_breadcrumb.HyperLink , _breadcrumb.RootLink.Replace("Top",taxTopLevel)), "", template, _communityDocumentsObjcetType, GetCategoryUrl(catTemplateUrl));
                    else
                        pathnav = string.Format(outerhtml, this.ClientID, this.GetBasePathId(), "", string.Format(_breadcrumb.HyperLink,_breadcrumb.RootLink), "", template, _communityDocumentsObjcetType, GetCategoryUrl(catTemplateUrl));
                }
                else
                    pathnav = string.Format(outerhtml, this.ClientID, this.GetBasePathId(),"",string.Format(_breadcrumb.HyperLink,_breadcrumb.RootLink), "", template, _communityDocumentsObjcetType, GetCategoryUrl(catTemplateUrl));
                // tpath becomes the link's path argument and orpath the lookup key for
                // GetTemplate. Both start from the cutoff path with backslashes doubled, and each
                // step adds one doubled-backslash segment.
                string tpath = pathcutoff.Replace("\\", "\\\\");
                string orpath = tpath;
                string title = "";
                // Walks only the segments below the cutoff. For pathurl \A\B\C and pathcutoff \A
                // the arrays have 4 and 2 parts, so i runs over 2 and 3 and produces links for B
                // and C.
                for (int i = arrcut.Length; i < patharr.Length; i++)
                {
                    
                    title = "";
                    // A single separator goes between the root link and the first segment.
                    if (!breadswitch)
                    {
                        pathnav += _breadcrumb.Separator;
                        breadswitch = true;
                    }
                    tpath = tpath + "\\\\" + patharr[i];
                    orpath = orpath + "\\\\" + patharr[i];

                    if ((IsCommunityDocument() || IsPhotoGallery()) && i > arrcut.Length - 1 || !IsCommunityDocument() && !IsPhotoGallery() && i >= arrcut.Length - 1)
                    {
                        // Titles are escaped one level deeper than the final page needs
                        // (&amp;quot;, &amp;lt;), because BuildOutput HTML-decodes the whole
                        // output once; after that decode the page holds &quot; and &lt;.
                        title = patharr[i];
                        title = title.Replace("&", "&amp;");
                        title = title.Replace("\"", "&amp;quot;");
                        title = title.Replace("<", "&amp;lt;");
                        title = title.Replace(">", "&amp;gt;");
                        // tpath is URL-encoded, then & and double quotes are escaped for HTML and
                        // single quotes for the JavaScript string in the Ajax onclick. orpath
                        // stays unencoded for the template lookup.
                        tpath = System.Web.HttpUtility.UrlEncode(tpath);
                        tpath = tpath.Replace("&", "&amp;");
                        tpath = tpath.Replace("'", "\\'");
                        tpath = tpath.Replace("\"", "&amp;quot;");
                        long txid = -1;
                        // txid receives the matching category id, or -1 when the segment is not in
                        // baseData. On the receiving side, a -1 id makes the default callback and
                        // GetRequestData resolve the category from the path argument instead.
                        catTemplateUrl = GetTemplate(baseData, orpath, out txid);
                        if (!string.IsNullOrEmpty(catTemplateUrl))
                        {
                            outerhtml = _categoryUrlBreadCrumb;
                        }
                        else
                        {
                            outerhtml = _breadcrumb.OuterHtml;
                        }
                        pathnav += string.Format(outerhtml, this.ClientID, txid, tpath, string.Format(_breadcrumb.ActiveLink, title), "", template, _communityDocumentsObjcetType, GetCategoryUrl(catTemplateUrl));
                        // No separator follows the last segment.
                        if (i != patharr.Length - 1)
                        {
                            pathnav += _breadcrumb.Separator;
                        }
                    }

                }
            }
            else
            {
                // When the base category itself is shown, the root is rendered with the
                // active-link template, so it is plain text rather than a link. The exception is
                // ShowRoot with a non-empty segment name, which uses the hyperlink template.
                catTemplateUrl = GetTemplate(baseData, this.GetBasePathId());
                if (!string.IsNullOrEmpty(catTemplateUrl))
                {
                    outerhtml = _categoryUrlBreadCrumb;
                }
                else
                {
                    outerhtml = _breadcrumb.OuterHtml;
                }
                if (ShowRoot)
                {
                    taxTopLevel=GetTaxNodeName();
                    if (taxTopLevel != "")
                        pathnav = string.Format(outerhtml, this.ClientID, this.GetBasePathId(),"",string.Format(_breadcrumb.HyperLink,  _breadcrumb.RootLink.Replace("Top",taxTopLevel)), "", template, _communityDocumentsObjcetType, GetCategoryUrl(catTemplateUrl));
                    else
                        pathnav = string.Format(outerhtml, this.ClientID, this.GetBasePathId(),"", string.Format(_breadcrumb.ActiveLink, _breadcrumb.RootLink), "", template, _communityDocumentsObjcetType, GetCategoryUrl(catTemplateUrl));
                }
                else
                    pathnav = string.Format(outerhtml, this.ClientID, this.GetBasePathId(),"", string.Format(_breadcrumb.ActiveLink, _breadcrumb.RootLink), "", template, _communityDocumentsObjcetType, GetCategoryUrl(catTemplateUrl));
            }

            if (pathnav.Length > 0)
            {
                System.Text.RegularExpressions.Regex r = new System.Text.RegularExpressions.Regex(@"__taxonomypath\=[^'\r\n]+'");
                foreach (System.Text.RegularExpressions.Match m in r.Matches(pathnav))
                {
                    pathnav.Replace(m.ToString(), System.Web.HttpUtility.UrlEncode(m.ToString()));
                }
            }

            return pathnav;
        }
        /// <summary>
        /// Variant without ancestor data: GetTemplate returns empty for the null array, so the
        /// standard breadcrumb template is used throughout. The search results rely on it.
        /// </summary>
        private string BuildPathNavigator(string pathurl, string pathcutoff, string template)
        {
            return BuildPathNavigator((TaxonomyBaseData[])null, pathurl, pathcutoff, template);
        }

        /// <summary>
        /// Creates taxonomy navigation links.
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string CreateNavigator(TaxonomyData data)
        {
            // Works out the base path (the cutoff), loads all ancestors of the current path to
            // find per-category URLs, and hands both to BuildPathNavigator. At design time the
            // base path stays empty.
            string path = "";
            int siteType = 0;
            if (RunTime)
            {
                // Workspaces look up the path of TaxonomyId within the group or user site type and
                // use the same site type for the ancestor query. Other controls use GetBasePathId
                // and site type 0.
                if (IsCommunityDocument() || IsPhotoGallery())
                {
                    if (_communityDocumentsObjcetType == CommunityDocumentsObjectType.Group)
                    {
                        path = Connection.api.EkContentRef.GetPathByCatId(this.TaxonomyId, (int)Jallavik.Cms.Common.EkEnumeration.SiteType.CommunityGroup);
                        siteType = (int)Jallavik.Cms.Common.EkEnumeration.SiteType.CommunityGroup;
                    }
                    else
                    {
                        path = Connection.api.EkContentRef.GetPathByCatId(this.TaxonomyId, (int)Jallavik.Cms.Common.EkEnumeration.SiteType.CommunityUser);
                        siteType = (int)Jallavik.Cms.Common.EkEnumeration.SiteType.CommunityUser;
                    }
                }
                else
                {
                    path = Connection.api.EkContentRef.GetPathByCatId(this.GetBasePathId());
                }
            }
            string nav = "";

            string currentPath = _taxonomydata.Path; // taxonomies path
            TaxonomyBaseData[] baseData = Connection.api.EkContentRef.GetTaxonomyRecursiveToParent(currentPath, _taxonomydata.LanguageId, siteType);
            nav = BuildPathNavigator(baseData, currentPath, path, _taxonomydata.TemplateName);
            // The item count is appended only below the base category and only with ShowCount,
            // e.g. " (12) ".
            if (path != _taxonomydata.Path && _showcount)
            {
                nav += " (" + _taxonomydata.ItemCount + ") ";
            }
            return nav;
        }

        /// <summary>
        /// Returns the taxonomy id the breadcrumb path is based on.
        /// </summary>
        /// <returns></returns>
        private long GetBasePathId()
        {
            // A query value replaces TaxonomyId only at run time, for non-workspace Ajax controls
            // whose DynamicParameter is set and is not __taxonomyid. With DynamicParameter cat and
            // ?cat=42 the result is 42. A value that does not convert falls into the catch and
            // then to GetDynamicId.
            try
            {
                if (RunTime && this.Page.Request.QueryString[DynamicParameter] != null && !IsCommunityDocument() && !IsPhotoGallery() && EnableAjax && DynamicParameter.ToString() != "" && DynamicParameter.ToString() != "__taxonomyid")
                {
                    return Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
                }
                return TaxonomyId;
            }
            catch
            {
                return GetDynamicId();
            }
        }

        /// <summary>
        /// Returns the site relative category url ready for appending parameters.
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        private string GetCategoryUrl(string path)
        {
            // Appends ? or & so templates can add name=value pairs directly after slot {7}.
            // cat.aspx becomes <SitePath>cat.aspx?, and cat.aspx?x=1 becomes
            // <SitePath>cat.aspx?x=1&. An empty path stays empty.
            if (!string.IsNullOrEmpty(path))
            {
                if (path.Contains("?"))
                {
                    return Connection.api.SitePath + path + "&";
                }
                return Connection.api.SitePath + path + "?";
            }
            return string.Empty;
        }

        /// <summary>
        /// Configures report for each taxonomy category.
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private string CreateCategory(TaxonomyData data)
        {
            // Renders the child categories of the loaded tree with the category view's repeater,
            // and as a side effect builds categoryBackLink. The return value holds only the
            // repeated entries; FormatOuterHtml later places them into the category view's outer
            // markup.
            System.Text.StringBuilder holder = new System.Text.StringBuilder();
            System.Text.StringBuilder block = new System.Text.StringBuilder();
            // Read before the null checks, so _markupdata must already hold Validate's result.
            string categoryMarkupHtml = Markup.GetMarkupView(_markupdata.View, "category").Repeater;
            if (_taxonomydata != null)
            {
                if (_taxonomydata.Taxonomy != null)
                {
                    string path = "";
                    string name = "";
                    int zerorec = 1;
                    string catname = string.Empty;
                    string hiddentags = "";
               
                    // zerorec is the minimum item count a category needs in order to be listed: 1
                    // normally, 0 with show-all.
                    if (_showall)
                    {
                        zerorec = 0;
                    }

                    // With one column, each listed category is one repeater entry. With several
                    // columns, rows of up to TaxonomyCols listed categories are built from the
                    // ekcolrepeat cell markup, and each row is written into the repeater at
                    // [$ekcolrepeat].
                    if (TaxonomyCols == 1)
                    {
                        for (int i = 0; i < _taxonomydata.Taxonomy.Length; i++)
                        {
                            if (_taxonomydata.Taxonomy[i].ItemCount >= zerorec)
                            {
                                // The path is HTML-decoded; quotes and angle brackets are then
                                // escaped one level deeper to survive the decode in BuildOutput.
                                // Next it is URL-encoded, and finally single quotes are escaped
                                // for the JavaScript argument inside the link.
                                path = System.Web.HttpUtility.HtmlDecode(_taxonomydata.Taxonomy[i].Path);
                                path = path.Replace("\"", "&amp;quot;");
                                path = path.Replace("<", "&amp;lt;");
                                path = path.Replace(">", "&amp;gt;");
                                path = System.Web.HttpUtility.UrlEncode(path);
                                path = path.Replace("'", "\\'");
                                // catname keeps the decoded name for the edit toolbar, before the
                                // escaping that is applied to the displayed name.
                                name = System.Web.HttpUtility.HtmlDecode(_taxonomydata.Taxonomy[i].Name);
                                catname = name;
                                name = name.Replace("\"", "&amp;quot;");
                                name = name.Replace("<", "&amp;lt;");
                                name = name.Replace(">", "&amp;gt;");
                                hiddentags = categoryMarkupHtml;
                                hiddentags = Markup.ReplaceTag(hiddentags, "ekcolrepeat");
                                // Categories with their own CategoryUrl use the category-URL
                                // repeater built by Validate instead of the view's repeater.
                                if (!string.IsNullOrEmpty(_taxonomydata.Taxonomy[i].CategoryUrl))
                                {
                                    hiddentags = _categoryUrlBasedRepeater;
                                }
                                if (_showcount)
                                {
                                    // Slots: {0} ClientID, {1} category id, {2} path, {3} name,
                                    // {4} item count text, {5} template name, {6} workspace type,
                                    // {7} category URL. [$ManageCategoryLink] then receives the
                                    // folder toolbar for that category.
                                    block.Append(string.Format(hiddentags, this.ClientID, _taxonomydata.Taxonomy[i].TaxonomyId, path, name, " (" + _taxonomydata.Taxonomy[i].ItemCount + ")", _taxonomydata.Taxonomy[i].TemplateName,_communityDocumentsObjcetType, GetCategoryUrl(_taxonomydata.Taxonomy[i].CategoryUrl)).Replace("[$ManageCategoryLink]", ManageWorkspaceFolderToolbar(catname, _taxonomydata.Taxonomy[i].TaxonomyId)));
                                }
                                else
                                {
                                    block.Append(string.Format(hiddentags, this.ClientID, _taxonomydata.Taxonomy[i].TaxonomyId, path, name, " ", _taxonomydata.Taxonomy[i].TemplateName, _communityDocumentsObjcetType, GetCategoryUrl(_taxonomydata.Taxonomy[i].CategoryUrl)).Replace("[$ManageCategoryLink]", ManageWorkspaceFolderToolbar(catname, _taxonomydata.Taxonomy[i].TaxonomyId)));
                                }
                            }
                        }
                    }
                    else
                    {
                        // ReadTag receives the repeater by reference. The cell markup it returns
                        // is formatted once per category, and what is left in categoryMarkupHtml
                        // is the row markup containing [$ekcolrepeat].
                        string markup = Markup.ReadTag(ref categoryMarkupHtml, "ekcolrepeat");
                        int i = 0;
                        while (i < _taxonomydata.Taxonomy.Length)
                        {
                            string rowhtml = "";
                            int iz = 0;
                            // iz counts only listed categories, so a hidden category does not take
                            // up a column. With TaxonomyCols 3 and item counts 5, 0, 2, 4 without
                            // show-all, the first row holds categories 0, 2 and 3.
                            while (iz < TaxonomyCols)
                            {
                                if (i >= _taxonomydata.Taxonomy.Length)
                                {
                                    break;
                                }
                                if (_taxonomydata.Taxonomy[i].ItemCount >= zerorec)
                                {
                                    path = System.Web.HttpUtility.HtmlDecode(_taxonomydata.Taxonomy[i].Path);
                                    path = path.Replace("\"", "&amp;quot;");
                                    path = path.Replace("<", "&amp;lt;");
                                    path = path.Replace(">", "&amp;gt;");
                                    path = System.Web.HttpUtility.UrlEncode(path);
                                    path = path.Replace("'", "\\'");
                                    name = System.Web.HttpUtility.HtmlDecode(_taxonomydata.Taxonomy[i].Name);
                                    catname = name;
                                    name = name.Replace("\"", "&amp;quot;");
                                    name = name.Replace("<", "&amp;lt;");
                                    name = name.Replace(">", "&amp;gt;");
                                    hiddentags = markup;
                                    if (!string.IsNullOrEmpty(_taxonomydata.Taxonomy[i].CategoryUrl))
                                    {
                                        hiddentags = _categoryUrlBasedRepeater;
                                    }
                                    if (_showcount)
                                    {
                                        rowhtml += String.Format(hiddentags, this.ClientID, _taxonomydata.Taxonomy[i].TaxonomyId, path, name, " (" + _taxonomydata.Taxonomy[i].ItemCount + ")", _taxonomydata.Taxonomy[i].TemplateName, _communityDocumentsObjcetType, GetCategoryUrl(_taxonomydata.Taxonomy[i].CategoryUrl)).Replace("[$ManageCategoryLink]", ManageWorkspaceFolderToolbar(catname, _taxonomydata.Taxonomy[i].TaxonomyId));
                                    }
                                    else
                                    {
                                        rowhtml += String.Format(hiddentags, this.ClientID, _taxonomydata.Taxonomy[i].TaxonomyId, path, name, "", _taxonomydata.Taxonomy[i].TemplateName, _communityDocumentsObjcetType, GetCategoryUrl(_taxonomydata.Taxonomy[i].CategoryUrl)).Replace("[$ManageCategoryLink]", ManageWorkspaceFolderToolbar(catname, _taxonomydata.Taxonomy[i].TaxonomyId));
                                    }
                                    iz += 1;
                                }
                                i += 1;
                            }
                            block.Append(categoryMarkupHtml.Replace("[$ekcolrepeat]", rowhtml));
                        }
                    }
                }
            }


			// The back link is built from the categorybacklink view, separately from the list
			// above.
			categoryBackLink = Markup.GetMarkupView(_markupdata.View, "categorybacklink").OuterHtml;
			// ViewableText also fills the content block on its first call. When a selected item is
			// shown, the back link returns to the list for the current path; {1} is -1, so the
			// receiver resolves the category from that path.
			if (ViewableText())
            {
                categoryBackLink = Markup.RemoveTag(categoryBackLink, "ekdisablebacklink", 0);
                categoryBackLink = Markup.ReplaceTag(categoryBackLink, "ekactivebacklink");
                categoryBackLink = categoryBackLink.Replace("[$CategoryLink]", string.Format("<a href=\"" + GetPathInfo() + "\">{3}</a>  {4} ", ClientID, -1, _taxonomydata.Path, string.Format(_nocatmsg, Connection.api.ApplicationPath + "images/application/folder_view.gif", _nocatmsgalt), "", ""));
                categoryBackLink = Markup.ReplaceTag(categoryBackLink, "ekdisablebacklink");
                categoryBackLink = Markup.ReplaceTag(categoryBackLink, "ekactivebacklink");
            }
            else if (!string.IsNullOrEmpty(categoryBackLink))
            {
                // The link is active when there is a level above: for the global taxonomy, level
                // above 1 and the configured TaxonomyId smaller than the current category's id;
                // for workspace taxonomies, level above 2. Otherwise the disabled variant with the
                // greyed image is used.
                if ((_taxonomydata.TaxonomyType == EkEnumeration.TaxonomyType.Global && (_taxonomydata.Level > 1 && TaxonomyId < _taxonomydata.TaxonomyId)) || (_taxonomydata.TaxonomyType != EkEnumeration.TaxonomyType.Global && _taxonomydata.Level > 2))
                {
                    categoryBackLink = Markup.RemoveTag(categoryBackLink, "ekdisablebacklink", 0);
                    categoryBackLink = Markup.ReplaceTag(categoryBackLink, "ekactivebacklink");
                    _nocatmsgalt = "Click here to navigate one level up.";
                    // The Ajax link reloads the parent through __LoadTaxonomy with an empty path.
                    // The URL link uses GetPathInfo with the parent id in {1}.
                    if (EnableAjax)
                    {
                        categoryBackLink = categoryBackLink.Replace("[$CategoryLink]", string.Format("<a href=\"#\" onclick=\"__LoadTaxonomy(IAjax.getArguements(),'control={0}&__taxonomyid={1}&__taxonomypath={2}');return false;\">{3}</a>", ClientID, _taxonomydata.ParentId, "", string.Format(_nocatmsg, Connection.api.ApplicationPath + "images/application/folder_up.gif", _nocatmsgalt), "", ""));
                    }
                    else
                    {
                        categoryBackLink = categoryBackLink.Replace("[$CategoryLink]", string.Format("<a href=\"" + GetPathInfo() + "\">{3}</a>  {4} ", ClientID, _taxonomydata.ParentId, "", string.Format(_nocatmsg, Connection.api.ApplicationPath + "images/application/folder_up.gif", _nocatmsgalt), "", ""));
                    }
                    categoryBackLink = Markup.ReplaceTag(categoryBackLink, "ekdisablebacklink");
                    categoryBackLink = Markup.ReplaceTag(categoryBackLink, "ekactivebacklink");
                }
                else
                {
                    categoryBackLink = Markup.RemoveTag(categoryBackLink, "ekactivebacklink", 0);
                    categoryBackLink = Markup.ReplaceTag(categoryBackLink, "ekdisablebacklink");
                    categoryBackLink = categoryBackLink.Replace("[$CategoryLink]", string.Format(_nocatmsg, Connection.api.ApplicationPath + "images/application/folder_up_dis.gif", ""));
                    categoryBackLink = Markup.ReplaceTag(categoryBackLink, "ekdisablebacklink");
                    categoryBackLink = Markup.ReplaceTag(categoryBackLink, "ekactivebacklink");
                }
            }
            else if (block.Length == 0)
            {
                // The no-subfolder message appears only when the back link markup is empty and no
                // category was listed, because this branch comes after both back link branches.
                block.Append(Connection.api.EkMsgRef.GetMessage("msg no subfolder") ?? "");
            }

            holder.Append(block.ToString());
            return holder.ToString();
        }

        /// <summary>
        /// Returns manage workspace folder markup
        /// </summary>
        /// <returns></returns>
        private string ManageWorkspaceFolderToolbar(string text, long id)
        {
            // Returns the [$ManageCategoryLink] markup for one category. Anonymous visitors at run
            // time get a plain icon, and users without add permission get nothing. Group
            // workspaces where this user may not manage folders get a non-clickable icon; everyone
            // else gets an edit link.
            string html = "";
            if (RunTime && Connection.api.UserId == 0)
            {
                html = "<img alt=\"\" src=\"" + Connection.api.ApplicationPath + "images/application/workspace/resources.gif\" />";
            }
            else
            {
                string link = "";
                if (this.CheckAddPermissions())
                {
                    // Blocked when the group does not let members manage folders and the user is
                    // neither the group admin nor a CMS admin.
                    if (this._communityDocumentsObjcetType == CommunityDocumentsObjectType.Group && commGroupData != null && !commGroupData.AllowMembersToManageFolders && commGroupData.GroupAdmin.Id != Connection.api.UserId && !Connection.api.IsAdmin())
                    {
                        link = "<span class=\"WorkspaceMenu\"><img border=\"0\" src=\"" + Connection.api.AppImgPath + "workspace/resources.gif\" title=\"" + altEditText + "\" alt=\"" + altEditText + "\" /></span>";
                    }
                    else
                    {
                        // Opens the inline edit panel that FormatOuterHtml renders as
                        // ClientID_EditNewCategoryPanel. It passes the category name, its id, and
                        // the delete confirmation text with the name put into {0}.
                        link = "<a href=\"#EkTB_inline?height=150&width=300&inlineId=" + ClientID + "_EditNewCategoryPanel&modal=true&caption=false\" class=\"ek_thickbox\" onclick=\"WorkspaceShowEditPanel(this, '" + ClientID + "', true, '" + text + "', " + id + ", '" + string.Format(altDeleteText, text) + "');return false;\"><span class=\"WorkspaceMenu\"><img border=\"0\" src=\"" + Connection.api.AppImgPath + "workspace/folder_edit.gif" + "\" title=\"" + altEditText + "\" alt=\"" + altEditText + "\" /></span></a>";
                    }
                }
                else
                {
                    link = "";
                }
                html = string.Concat(
                        link
                     );
            }
            return html;
        }

        /// <summary>
        /// Returns search box data.
        /// </summary>
        private string CreateSearchBox(string path, bool switchbox)
        {
            // Both radios share the name __ecmcatoption. The first carries the base path ("the
            // directory") and the second carries SearchPath ("this category"); the search callback
            // reads __ecmcatoption and __ecmcatsearchtxt by these names.
            System.Text.StringBuilder holder = new System.Text.StringBuilder();
            string catSwitch = "  checked=\"checked\" ";
            string dirSwitch = " checked=\"checked\" ";
            // switchbox is true when a breadcrumb exists. The current path is _taxonomypath when
            // set, else SearchPath. If it differs from the root path (ignoring case) the second
            // radio is checked; if it equals the root, the first. With no path, or without a
            // breadcrumb, the first radio is checked.
            if (switchbox)
            {
                if (_rootPath == "")
                {
                    _rootPath = GetPathById(TaxonomyId);
                }
                string p = SearchPath;
                if (_taxonomypath.Trim().Length > 0)
                {
                    p = _taxonomypath;
                }
                if (p.Length > 0)
                {
                    if (p.ToLower() != _rootPath.ToLower())
                    {
                        dirSwitch = "";
                    }
                    else
                    {
                        catSwitch = "";
                    }
                }
                else
                {
                    catSwitch = "";
                }
            }
            else
            {
                catSwitch = "";
            }
            // SearchPath defaults to the given path, so the second radio always has a value.
            if (SearchPath.Length == 0)
            {
                SearchPath = path;
            }

            holder.Append("<table><tr><td align=\"center\">");
            holder.Append("<input type=\"radio\" id=\"__ecmcatoption\" name=\"__ecmcatoption\" value=\"" + HttpUtility.HtmlAttributeEncode(path) + "\" " + dirSwitch + " />" + Connection.api.EkMsgRef.GetMessage("lbl the directory") + "<input type=\"radio\" id=\"__ecmcatoptionDir\" name=\"__ecmcatoption\" value=\"" + HttpUtility.HtmlAttributeEncode(SearchPath) + "\" " + catSwitch + " />" + Connection.api.EkMsgRef.GetMessage("lbl this Category"));
            holder.Append("</td></tr><tr><td>");
            // Pressing a key in the text box goes through IAjax.ValidateTaxonomyKey with the
            // ClientID. The button starts the search callback with pagerequest=search and the
            // control id.
            holder.Append(Connection.api.EkMsgRef.GetMessage(RES_ISRCH_BTN) + ": <input type=\"text\" id=\"__ecmcatsearchtxt\" name=\"__ecmcatsearchtxt\" onkeypress=\"return IAjax.ValidateTaxonomyKey(event,'" + ClientID + "');\" value=\"" + HttpUtility.HtmlAttributeEncode(SearchText) + "\"/><input type=\"button\" id=\"__ecmcatsearchbtn\" name=\"__ecmcatsearchbtn\" value=\"" + Connection.api.EkMsgRef.GetMessage(RES_ISRCH_BTN) + "\" onclick=\"__LoadTaxonomy(IAjax.getArguements(),'pagerequest=search&control=" + ClientID + "');\"/>");
            holder.Append("</td></tr></table>");
            return holder.ToString();
        }

        /// <summary>
        /// Returns addpage data.
        /// </summary>
        private string CreateAddPageButton()
        {
            // Calls the client page wizard with the search folder, the language and TaxonomyId.
            // FormatOuterHtml places the result at [$AddPage].
            System.Text.StringBuilder holder = new System.Text.StringBuilder();
            holder.Append("<a href=\"#\" onclick=\"return Jallavik.PageBuilder.Wizards.showAddPage({mode: 'add', folderId: " + FolderID.ToString() + ", language: " + LanguageID.ToString() + ", taxonomyid: " + TaxonomyId + "});\">AddPage</a>");
            return holder.ToString();
        }

        /// <summary>
        /// Validates Xml markup required for this control.
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        private MarkupData Validate(MarkupData data)
        {
            // Extracts the breadcrumb pieces, rewrites link templates for the current Ajax or URL
            // mode, and returns the same MarkupData with its first category view's repeater
            // changed. The [$CategoryLink] placeholder is replaced in place, so the result
            // reflects the mode at the time of the call.
            _breadcrumb = new TaxonomyBreadCrumb();
            string outerhtml = Markup.GetMarkupView(data.View, "breadcrumb").OuterHtml;
            // Each ReadTag gets the breadcrumb markup by reference. Whatever remains after the
            // five reads becomes the breadcrumb OuterHtml, which the category branch below may
            // then replace.
            _breadcrumb.Title = Markup.ReadTag(ref outerhtml, "bctitle");
            _breadcrumb.RootLink = Markup.ReadTag(ref outerhtml, "bcrootlink");
            _breadcrumb.ActiveLink = Markup.ReadTag(ref outerhtml, "bcactivelink");
            _breadcrumb.HyperLink = Markup.ReadTag(ref outerhtml, "bchyperlink");
            _breadcrumb.Separator = Markup.ReadTag(ref outerhtml, "bcseparator");
            _breadcrumb.OuterHtml = outerhtml;
            // Only the first view whose mode is category is processed, because both branches
            // break. Without such a view, the breadcrumb keeps the markup read above and the
            // category-URL templates stay empty.
            for (int i = 0; i < data.View.Length; i++)
            {
                if (data.View[i].ViewMode == "category")
                {
                    // Category-URL variants use GetCategoryPathInfo, so in every mode they link
                    // through {7}, the category's own URL.
                    _categoryUrlBreadCrumb =  "<a href=\"" + GetCategoryPathInfo() + "\"><b>{3}</b></a>";
                    _categoryUrlBasedRepeater = data.View[i].Repeater != "" ? data.View[i].Repeater.Replace("[$CategoryLink]", "<a href=\"" + GetCategoryPathInfo() + "\"><b>{3}</b></a>  {4} ") : "";
                    if (EnableAjax)
                    {
                        // Ajax mode: links call __LoadTaxonomy with control, id, path and, for the
                        // breadcrumb only, type. {4} after the category link receives the item
                        // count text.
                        _breadcrumb.OuterHtml = "<a href=\"#\" onclick=\"__LoadTaxonomy(IAjax.getArguements(),'control={0}&__taxonomyid={1}&__taxonomypath={2}&type={6}');return false;\"><b>{3}</b></a>";
                        data.View[i].Repeater = data.View[i].Repeater != "" ? data.View[i].Repeater.Replace("[$CategoryLink]", "<a href=\"#\" onclick=\"__LoadTaxonomy(IAjax.getArguements(),'control={0}&__taxonomyid={1}&__taxonomypath={2}');return false;\"><b>{3}</b></a>  {4} ") : "";
                        break;
                    }
                    else
                    {
                        // URL mode: links go to the page URL that GetPathInfo builds.
                        _breadcrumb.OuterHtml = "<a href=\"" + GetPathInfo() + "\"><b>{3}</b></a>";
                        data.View[i].Repeater = data.View[i].Repeater != "" ? data.View[i].Repeater.Replace("[$CategoryLink]", "<a href=\"" + GetPathInfo() + "\"><b>{3}</b></a>  {4} ") : "";
                        break;
                    }
                }
            }
            return data;
        }

        /// <summary>
        /// Format's Category path.
        /// </summary>
        /// <returns></returns>
        private string GetCategoryPathInfo()
        {
            // Returns a format string, not a URL: {1} is the id, {2} the path, {5} the template
            // name and {7} the category URL ending in ? or &. With DynamicParameter __taxonomyid
            // and show-all off it is {7}__taxonomyid={1}&path={2}&__taxonomyshowall=0. At design
            // time the link is #.
            string infoPath = string.Empty;
            if (LinkToTemplate)
            {
                infoPath = "{5}?" + DynamicParameter + "={1}";
            }
            else
            {
                infoPath = "#";
                if (DesignTime == false)
                {
                    infoPath = "{7}" + DynamicParameter + "={1}&path={2}&__taxonomyshowall=" + Convert.ToInt32(_showall);
                }
            }
            return infoPath;
        }


        /// <summary>
        /// Format's content path.
        /// </summary>
        /// <returns></returns>
        private string GetPathInfo()
        {
            // Same shape as GetCategoryPathInfo, but based on the current page's PATH_INFO rather
            // than a category URL.
            string infoPath = string.Empty;
            string removeSpecialParams = "";

            if (LinkToTemplate)
            {
                infoPath = "{5}?" + DynamicParameter + "={1}";
            }
            else
            {
                infoPath = "#";
                if (DesignTime == false)
                {
                    infoPath = this.Page.Request.ServerVariables["PATH_INFO"];
                    // With PreserveUrlParameters, every other query pair is copied URL-encoded
                    // ahead of the control's own parameters, which are then written once. E.g.
                    // /dir.aspx?x=1&__taxonomyid=5 gives
                    // /dir.aspx?x=1&__taxonomyid={1}&path={2}&__taxonomyshowall=0.
                    if (this.Page.Request.QueryString.AllKeys.Length != 0 && this._PreserveUrlParameters == true)
                    {
                        foreach (string currentKey in this.Page.Request.QueryString.Keys)
                        {
                            if (currentKey != DynamicParameter && currentKey != "path" && currentKey != "__taxonomyshowall")
                            {
                                removeSpecialParams = removeSpecialParams + HttpUtility.UrlEncode(currentKey) + "=" + HttpUtility.UrlEncode(this.Page.Request.QueryString[currentKey]) + "&";
                            }
                        }
                    }
                    infoPath = infoPath + "?" + removeSpecialParams + DynamicParameter + "={1}&path={2}&__taxonomyshowall=" + Convert.ToInt32(_showall);
                }
            }
            return infoPath;
        }

        /// <summary>
        /// Gets the Home path that taxonomy is based on. 
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        private string GetPathById(long id)
        {
            // At design time there is no connection to ask, so the path is empty.
            if (RunTime)
            {
                return Connection.api.EkContentRef.GetPathByCatId(id);
            }
            else
            {
                return string.Empty;
            }
        }
        #endregion Helper Functions


        /// <summary>
        /// Used by FillAll
        /// </summary>
        protected virtual void ReadAll()
        {
            // Loads the category (cache first), converts its items, and builds _DisplayText either
            // through the XSLT or through the markup views. Fill calls it before BuildOutput. Any
            // exception leaves a placeholder naming TaxonomyId in _DisplayText and the message in
            // _Error.
            try
            {
                // In the designer without the web service nothing is loaded, and _DisplayText is
                // left as it was.
                if (!CmsConnection.WSExists && DesignTime)
                {
                    return;
                }
                // The cache is tried only at run time and only while nothing is loaded yet.
                // GetIdentifier inside the condition also sets _identifier, which the later
                // PutCache reuses.
                if (RunTime && _taxonomydata == null && Cache.IsCached(GetIdentifier(TaxonomyId, LanguageID)) && Cache.Cacheable())
                {
                    _taxonomydata = (TaxonomyData)Cache.GetCache(_identifier);
                }
                //set text
                if (IsCommunityDocument() || IsPhotoGallery())
                {
                    altAddText = Connection.api.EkMsgRef.GetMessage("manage workspace");
                    altEditText = Connection.api.EkMsgRef.GetMessage("edit workspace");
                    altDeleteText = Connection.api.EkMsgRef.GetMessage("delete workspace");
                    altShareText = Connection.api.EkMsgRef.GetMessage("share workspace");
                }
                else
                {
                    altAddText = Connection.api.EkMsgRef.GetMessage("add category page title");
                    altEditText = Connection.api.EkMsgRef.GetMessage("edit category page title");
                    altDeleteText = Connection.api.EkMsgRef.GetMessage("delete category confirm");
                }

                if (_taxonomydata == null)
                {

                    TaxonomyRequest tr = new TaxonomyRequest();

                    // GetRequestData resolves CategoryId and copies paging, language, depth,
                    // preview and analytics settings into the request. Passing true makes the
                    // request target CategoryId.
                    this.GetRequestData(ref tr,true);
                    
                    tr.SortDirection = SortDirection.ToString();
                    tr.SortOrder = OrderItemsBy.ToString();
                    _taxonomydata = Connection.LoadTaxonomy(ref tr);
                    // Paging totals come back on the request. A cache hit skips this block, so in
                    // that case they keep their current values.
                    _totalPages = tr.TotalPages;
                    _totalRecords = tr.RecordsAffected;
                    if (Cache.Cacheable())
                    {
                        // Stored under the GetIdentifier key for CacheInterval seconds, when the
                        // cache allows it.
                        Cache.PutCache(_identifier, _taxonomydata, CacheInterval);
                    }

                }
                if (_taxonomydata != null)
                {
                    _taxonomytitle = (string)_taxonomydata.Name;
                    _taxonomydescription = (string)_taxonomydata.Description;
                    _taxonomypath = (string)_taxonomydata.Path;
                    _taxonomyxml = (string)_taxonomydata.TaxonomyXml;
                    // Group data is loaded before rendering because the folder toolbar and the add
                    // panel check it.
                    if (_communityDocumentsObjcetType == CommunityDocumentsObjectType.Group)
                    {
                        CommunityGroupAPI commgroupapi = new CommunityGroupAPI();
                        commGroupData = commgroupapi.GetCommunityGroupByID(this.TaxonomyGroupId);
                    }
                    // A category template switches item links to that template in the loop below.
                    if (!string.IsNullOrEmpty(_taxonomydata.TemplateName))
                    {
                        hasTemplate = true;
                        taxonomyTemplate = _taxonomydata.TemplateName;
                    }

                    _Item2 = ConvertToContentBase(_taxonomydata.TaxonomyItems);

                    // With an XSLT, the output comes from GetDisplayString and none of the markup
                    // rendering below runs.
                    if (DisplayXslt.Length > 0)
                    {
                        _DisplayText = new System.Text.StringBuilder();
                        _DisplayText.Append(GetDisplayString());
                    }
                    else
                    {
                        System.Text.StringBuilder navigatehtml = new System.Text.StringBuilder();
                        System.Text.StringBuilder categoryhtml = new System.Text.StringBuilder();
                        System.Text.StringBuilder holder = new System.Text.StringBuilder();

                        string p = "";

                        // Request parameters are used only when no callback has already supplied
                        // PostBackData.
                        if (PostBackData == null && RunTime)
                        {
                            PostBackData = System.Web.HttpContext.Current.Request.Params;
                        }

                        // An empty MarkupLanguage asks ReadMarkup for its default markup. Either
                        // way, Validate prepares the breadcrumb and category templates before
                        // anything is rendered.
                        if (MarkupLanguage == "")
                        {
                            _markupdata = Validate(Markup.ReadMarkup("", "Directory", this.Page, PostBackData));
                        }
                        else
                        {
                            _markupdata = Validate(Markup.ReadMarkup(MarkupLanguage, "Directory", this.Page, PostBackData));
                        }

                        OuterHtml = Markup.GetMarkupView(_markupdata.View, "view").OuterHtml;
                        string repeatmarkup = Markup.GetMarkupView(_markupdata.View, "article").Repeater;

                        // The navigator and the categories are rendered before the items.
                        // CreateCategory also decides the back link and, through ViewableText,
                        // whether a selected item replaces the list.
                        navigatehtml.Append(CreateNavigator(_taxonomydata));
                        categoryhtml.Append(CreateCategory(_taxonomydata));

                        if (_Item2 != null)
                        {
                            if (_Item2.Length > 0)
                            {
                                // NormalizeBaseArray takes the array by reference, so the length
                                // is read only after it returns.
                                NormalizeBaseArray(ref _Item2);
                                int arrlen = _Item2.Length;
                                // Rows are cleared so that a second fill does not duplicate them,
                                // and the enumerator is reset before MoveNext is called for each
                                // item.
                                _Item.Tables[0].Rows.Clear();
                                Reset();
                                string rteaser = "";
                                string rquicklink = "";
                                string larrowcollapse = "";
                                // qlinkhtml is the query name used in template links: ekfrm by
                                // default, and id for items whose teaser is shown.
                                string qlinkhtml = "ekfrm";
                                string tagstore = string.Empty;
                                string holder2 = "";
                                int colCounter = 1;
                                // With one item column, Markup.ReplaceTag processes the
                                // ekcolrepeat tag and each item formats the whole repeater. With
                                // more columns, ReadTag extracts the cell markup into tagstore and
                                // the remaining repeater becomes the row wrapper.
                                if (TaxonomyItemCols == 1)
                                {
                                    repeatmarkup = Markup.ReplaceTag(repeatmarkup, "ekcolrepeat");
                                }
                                else
                                {
                                    tagstore = Markup.ReadTag(ref repeatmarkup, "ekcolrepeat");
                                }

                                for (int i = 0; i < arrlen; i++)
                                {
                                    try
                                    {
                                        ContentItem.ContentRow r = (ContentItem.ContentRow)_Item.Tables[0].NewRow();
                                        r.DateModified = _Item2[i].DateModified;
                                        r.ID = _Item2[i].Id;
                                        r.Title = HttpUtility.HtmlDecode(_Item2[i].Title);
                                        r.QuickLink = HttpUtility.HtmlDecode(_Item2[i].QuickLink);
                                        rteaser = "";
                                        qlinkhtml = "ekfrm";
                                        // For content types other than 2 and 4, the teaser is
                                        // shown and template links use id=. Its &lt; and &gt; are
                                        // escaped once more, so the decode in BuildOutput leaves
                                        // them as entities rather than tags.
                                        if (Convert.ToInt64(_Item2[i].ContentType) != 2 && Convert.ToInt64(_Item2[i].ContentType) != 4)
                                        {
                                            rteaser = _Item2[i].Teaser;
                                            rteaser = rteaser.Replace("&lt;", "&amp;lt;");
                                            rteaser = rteaser.Replace("&gt;", "&amp;gt;");
                                            qlinkhtml = "id";
                                        }
                                        r.Teaser = rteaser;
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

                                        // The quick link gets DynamicParameter=<category id>
                                        // appended; see GetFormattedQuickLink.
                                        rquicklink = GetFormattedQuickLink(_Item2[i].QuickLink, _taxonomydata.TaxonomyId);

                                        // For asset types other than 104: non-image assets of type
                                        // 101 or 102, and PDF files, keep the formatted quick
                                        // link; any other asset links straight to its file name.
                                        // AssetInfo must be set here; if it is not, the exception
                                        // is caught below and the item is skipped.
                                        if (Jallavik.Cms.Common.EkConstants.IsAssetContentType(Convert.ToInt64(_Item2[i].ContentType), true) && Convert.ToInt64(_Item2[i].ContentType) != 104)
                                        {
                                            if (!Jallavik.Cms.Common.EkFunctions.IsImage(Path.GetExtension(_Item2[i].AssetInfo.FileName)) &&
                                                (Convert.ToInt64(_Item2[i].ContentType) == 102 ||
                                                Convert.ToInt64(_Item2[i].ContentType) == 101 ||
                                                Path.GetExtension(_Item2[i].AssetInfo.FileName).ToLower() == ".pdf"))
                                            {
                                                //the url is already set
                                                rquicklink = rquicklink;
                                            }
                                            else
                                            {
                                                rquicklink = _Item2[i].AssetInfo.FileName;
                                            }
                                        }
                                        // larrowcollapse starts as the item link and goes into
                                        // slot {29}; a category template may replace it below.
                                        larrowcollapse = rquicklink;
                                        // The title is escaped in the same way as the teaser, for
                                        // the same decode step.
                                        p = _Item2[i].Title;
                                        p = p.Replace("&lt;", "&amp;lt;");
                                        p = p.Replace("&gt;", "&amp;gt;");
                                        

                                        // Type 106 items whose quick link is an image use that
                                        // link as their image and derive the thumbnail from it.
                                        // Slots {21} and {22} then carry both values.
                                        if (Convert.ToInt64(_Item2[i].ContentType) == 106)
                                        {
                                            if (Jallavik.Cms.Common.EkFunctions.IsImage(Path.GetExtension(_Item2[i].QuickLink)))
                                            {
                                                _Item2[i].Image = _Item2[i].QuickLink;
                                                _Item2[i].ImageThumbnail = Jallavik.Cms.Common.EkFunctions.GetThumbnailForContent(_Item2[i].Image);
                                            }
                                        }
                                        // With a category template, items of types outside 100 to
                                        // 1099 (and not type 7) link to the template. If _sitePath
                                        // is / and the template is page.aspx, item 30 in language
                                        // 1033 with a shown teaser gives
                                        // /page.aspx?id=30&LangType=1033.
                                        if (hasTemplate && Convert.ToInt64(_Item2[i].ContentType) != 7)
                                        {
                                            if (Convert.ToInt32(_Item2[i].ContentType) >= 100 && Convert.ToInt32(_Item2[i].ContentType) <= 1099)
                                            {
                                                larrowcollapse = larrowcollapse;
                                            }
                                            else
                                            {
                                                larrowcollapse = _sitePath + taxonomyTemplate + "?" + qlinkhtml + "=" + _Item2[i].Id + "&LangType=" + _Item2[i].Language;
                                            }

                                        }
                                        string imagelink = "";
                                        string qLinkFilename = "";
                                        bool dmsMenuRendered = false;
                                        // Default link HTML for slot {11}. In non-preview mode,
                                        // types that can open in Office also call
                                        // viewMSOfficeFile.
                                        if (OpenWithOfficeSupported((int)_Item2[i].ContentType) && !Connection.api.CmsPreview)
                                        {
                                            imagelink = "<a href=\"" + rquicklink + "\" onclick=\"viewMSOfficeFile('" + rquicklink + "');\">" + p + "</a>";
                                        }
                                        else
                                        {
                                            imagelink = "<a href=\"" + rquicklink + "\">" + p + "</a>";
                                        }
                                        // Logged-in users outside preview get the menu wrapper
                                        // instead: CMS users always, membership users only with
                                        // MemberMenuActive. Types 1111 and 7 never get it.
                                        if (Connection.IsLoggedIn() && !Connection.api.CmsPreview)
                                        {
                                            if (Connection.api.RequestInformationRef.IsMembershipUser == 0 || (Connection.api.RequestInformationRef.IsMembershipUser == 1 && MemberMenuActive))
                                            {
                                                if ((int)_Item2[i].ContentType != 1111 && Convert.ToInt64(_Item2[i].ContentType) != 7)
                                                {

                                                    // For types 102 and 106 and Office-openable types,
                                                    // the asset handle is looked up and prefixed with a
                                                    // folder path. The item's own folder is used when
                                                    // the tree's FolderId is -1, otherwise the tree's
                                                    // folder. The Office onclick below uses
                                                    // qLinkFilename.
                                                    if (Convert.ToInt64(_Item2[i].ContentType) == 102 || Convert.ToInt64(_Item2[i].ContentType) == 106 || OpenWithOfficeSupported((int)_Item2[i].ContentType))
                                                    {
                                                        var objAssetData = new AssetManagement.AssetManagementService().GetAssetData(_Item2[i].AssetInfo.Id);
                                                        if (TaxonomyTreeData.FolderId == -1)
                                                        {
                                                            qLinkFilename = GetFolderPath(_Item2[i].FolderId) + objAssetData.Handle;
                                                        }
                                                        else
                                                        {
                                                            qLinkFilename = GetFolderPath(TaxonomyTreeData.FolderId) + objAssetData.Handle;
                                                        }
                                                    }
                                                    string Guid0;
                                                    string PhotoGallerySubTypeInfo;
                                                    string initalDMSMenuMarkup;
                                                    // The guid keeps element ids unique even when an
                                                    // item appears twice. Id and Language are added
                                                    // numerically before the string is joined, so id 30
                                                    // and language 1033 give 1063 followed by the guid.
                                                    Guid0 = System.Guid.NewGuid().ToString();
                                                    PhotoGallerySubTypeInfo = this.IsPhotoGallery() ? "photo" : "";
                                                    initalDMSMenuMarkup = _Item2[i].Id + _Item2[i].Language + Guid0;

                                                    imagelink = "<div class=\"jallavik dmsWrapper\"";
                                                    imagelink += " id=\"dmsWrapper" + initalDMSMenuMarkup + "\">";
                                                    imagelink += "<input type=\"hidden\" value=\"" + this.ClientID + "\" class=\"dmsItemClientId\" name=\"dmsItemClientId" + initalDMSMenuMarkup + "\"/>";
                                                    imagelink += "<p class=\"dmsItemWrapper\"";
                                                    imagelink += " id=\"dmsItemWrapper" + initalDMSMenuMarkup + "\"";
                                                    imagelink += " title=\"View Menu\"";
                                                    imagelink += ">";
                                                    // Descriptor for the menu script, placed in a
                                                    // single-quoted value: id, parent folder, language,
                                                    // status, guid, menu type from GetDmsMenuTypeString,
                                                    // numeric content type and photo subtype.
                                                    imagelink += "<input type=\"hidden\" value='{\"id\":" + _Item2[i].Id + ",";
                                                    imagelink += "\"parentId\":" + _Item2[i].FolderId + ",";
                                                    imagelink += "\"languageId\":" + _Item2[i].Language + ",";
                                                    imagelink += "\"status\":\"" + _Item2[i].ContentStatus + "\",";
                                                    imagelink += "\"guid\":\"" + Guid0 + "\",";
                                                    imagelink += "\"communityDocumentsMenu\":\"" + this.GetDmsMenuTypeString() + "\",";
                                                    imagelink += "\"contentType\":" + Convert.ToInt64(_Item2[i].ContentType) + ",";
                                                    imagelink += "\"dmsSubtype\":\"" + PhotoGallerySubTypeInfo + "\"}' ";
                                                    imagelink += "id=\"dmsContentInfo" + initalDMSMenuMarkup + "\" />";
                                                    imagelink += "<a";
                                                    imagelink += " id=\"dmsViewItemAnchor" + initalDMSMenuMarkup + "\"";
                                                    // The view anchor depends on the item. Office files
                                                    // open through viewMSOfficeFile unless the link is a
                                                    // download, and photos open in the thickbox with
                                                    // their teaser element. Workspace documents open
                                                    // workspace.aspx in an iframe or download directly;
                                                    // other assets follow the link. event.cancelBubble
                                                    // stops the click from also reaching the enclosing
                                                    // wrapper.
                                                    if (Jallavik.Cms.Common.EkConstants.IsAssetContentType(Convert.ToInt64(_Item2[i].ContentType), true) && Convert.ToInt64(_Item2[i].ContentType) != 104)
                                                    {
                                                        if (OpenWithOfficeSupported((int)_Item2[i].ContentType))
                                                        {
                                                            imagelink += " class=\"dmsViewItemAnchor\"";
                                                            imagelink += " href=\"" + rquicklink + "\"";
                                                            //Added because this fails when downloading asset intead of viewing.
                                                            if (rquicklink.ToLower().IndexOf("downloadasset.aspx") == -1)
                                                            {
                                                                imagelink += " onclick=\"viewMSOfficeFile('" + qLinkFilename + "');event.cancelBubble=true;return false;\"";
                                                            }
                                                            else
                                                            {
                                                                imagelink += " onclick=\"event.cancelBubble=true;\"";
                                                            }
                                                        }
                                                        else
                                                            if (IsCommunityDocument() || IsPhotoGallery())
                                                            {
                                                                if (IsPhotoGallery())
                                                                {
                                                                    imagelink += " class=\"dmsViewItemAnchor\"";
                                                                    imagelink += " href=\"" + rquicklink + "\"";
                                                                    imagelink += " onclick=\"ektb_show(document.getElementById('TellaraPhotoGallery" + _Item2[i].Id + "_Teaser'), this.href, this.rel,'" + Connection.api.EkMsgRef.GetMessage("close title") + "');event.cancelBubble=true;return false;\"";

                                                                }
                                                                else
                                                                {
                                                                    ContentAPI capi = new ContentAPI();
                                                                    long languageId = _Item2[i].Language;
                                                                    // A language of 0 or less falls back to the default
                                                                    // content language for the workspace.aspx link.
                                                                    if (languageId <= 0)
                                                                    { languageId = capi.DefaultContentLanguage; }
                                                                    if (rquicklink.ToLower().IndexOf("downloadasset.aspx") > -1)
                                                                    {
                                                                        imagelink +=" href=\"" + rquicklink + "\"";
                                                                    }
                                                                    else
                                                                    {
                                                                        imagelink += " href=\"" + capi.ApplicationPath + "workspace.aspx?id=" + _Item2[i].Id + "&LangType=" + languageId + "&taxoverride=" + _taxonomydata.TaxonomyId + "&EkTB_iframe=true&height=480&width=640\"";
                                                                    }
                                                                    imagelink += " class=\"dmsViewItemAnchor\"";
                                                                    //Added because this fails when downloading asset intead of viewing.
                                                                    if (rquicklink.ToLower().IndexOf("downloadasset.aspx") == -1)
                                                                    {
                                                                        imagelink += " onclick=\"ShowDynamicContentBox(this);event.cancelBubble=true;return false;\"";
                                                                    }
                                                                    else
                                                                    {
                                                                        imagelink += " onclick=\"event.cancelBubble=true;\"";
                                                                    }
                                                                }
                                                            }
                                                            else
                                                            {
                                                                imagelink += " class=\"dmsViewItemAnchor\"";
                                                                imagelink += " href=\"" + rquicklink + "\"";
                                                                imagelink += " onclick=\"event.cancelBubble=true;\"";
                                                            }
                                                    }
                                                    else if (IsCommunityDocument() || IsPhotoGallery())
                                                    {
                                                        // Non-asset workspace items: with a dynamic content
                                                        // template, the link points to that page with id,
                                                        // TaxonomyId and LangType. Without one, the quick
                                                        // link gets TaxonomyId and LangType and opens in a
                                                        // thickbox iframe of the configured size, unless it
                                                        // is a javascript: link.
                                                        if (_DynamicContentTemplate != null && _DynamicContentTemplate != "")
                                                        {
                                                            imagelink += " onclick=\"event.cancelBubble=true;\"";
                                                            imagelink += " class=\"dmsViewItemAnchor\"";
                                                            rquicklink = this.ResolveClientUrl(_DynamicContentTemplate);
                                                            if (rquicklink.IndexOf("?") != -1)
                                                            {
                                                                rquicklink = rquicklink + "&id=" + _Item2[i].Id;
                                                            }
                                                            else
                                                            {
                                                                rquicklink = rquicklink + "?id=" + _Item2[i].Id;
                                                            }
                                                            rquicklink = rquicklink + "&TaxonomyId=" + this.TaxonomyId + "&LangType=" + _Item2[i].Language;
                                                            imagelink += " href=\"" + rquicklink + "\"";
                                                        }
                                                        else
                                                        {
                                                            rquicklink = rquicklink + "&TaxonomyId=" + this.TaxonomyId + "&LangType=" + _Item2[i].Language;
                                                            if (rquicklink.ToLower().IndexOf("javascript:") != -1)
                                                            {
                                                                imagelink += " onclick=\"event.cancelBubble=true;\"";
                                                                imagelink += " class=\"dmsViewItemAnchor\"";
                                                                imagelink += " href=\"" + rquicklink + "\"";
                                                            }
                                                            else
                                                            {
                                                                if (IsPhotoGallery())
                                                                {
                                                                    imagelink += " onclick=\"ektb_show(document.getElementById('TellaraPhotoGallery" + _Item2[i].Id + "_Teaser'), this.href, this.rel,'" + Connection.api.EkMsgRef.GetMessage("close title") + "');event.cancelBubble=true;return false;\"";
                                                                }
                                                                else
                                                                {
                                                                    imagelink += " onclick=\"ektb_show('" + Cms.API.JS.EscapeAndEncode(_Item2[i].Title) + "', this.href, this.rel,'" + Connection.api.EkMsgRef.GetMessage("close title") + "');event.cancelBubble=true;return false;\"";
                                                                }
                                                                imagelink += " class=\"ek_thickbox dmsViewItemAnchor\"";
                                                                imagelink += " href=\"" + rquicklink + "&EkTB_iframe=true&height=" + _DynamicContentBoxHeight + "&width=" + _DynamicContentBoxWidth + "\"";

                                                            }
                                                        }
                                                    }
                                                    else
                                                    {
                                                        imagelink += " onclick=\"event.cancelBubble=true;\"";
                                                        imagelink += " class=\"dmsViewItemAnchor\"";
                                                        imagelink += " href=\"" + rquicklink + "\"";
                                                    }
                                                    imagelink += " title=\"View: " + _Item2[i].Title + "\"";
                                                    imagelink += ">";
                                                    // EkItems returns _Item2 here because it is already
                                                    // set, so the icon belongs to item i.
                                                    if (_IncludeIcons == true)
                                                    {
                                                        imagelink += "<img alt=\"Icon\" src=\"" + GetContentImageUrl(EkItems[i]) + "\" />";
                                                    }
                                                    imagelink += p;
                                                    imagelink += "</a>";
                                                    imagelink += "</p>";
                                                    imagelink += "</div>";
                                                    dmsMenuRendered = true;
                                                }
                                            }
                                        }
                                        // Without the menu wrapper, the icon is prepended to the
                                        // plain link.
                                        if (!dmsMenuRendered && IncludeIcons == true)
                                        {
                                            imagelink = "<img alt=\"Icon\" src=\"" + GetContentImageUrl(EkItems[i]) + "\" />" + imagelink;
                                        }
                                        if (TaxonomyItemCols == 1)
                                        {
                                            // Slots: {0} ServerName, {1} category id, {2} total
                                            // records, {3} running index, {4} id, {5} language,
                                            // {6} title, {7} type, {8} teaser, {9} HTML, {10} link
                                            // URL, {11} link HTML, {12} icon image, {13} link
                                            // target, {14} status, {15} folder, {16}/{17} editor
                                            // last/first name, {18}/{19} created/modified, {20}
                                            // comment, {21} image, {22} thumbnail, {23}–{28}
                                            // empty, {29} template link.
                                            holder.Append(String.Format(repeatmarkup, ServerName, _taxonomydata.TaxonomyId
                                                , _totalRecords
                                                , CurrentItemIndex
                                                , _Item2[i].Id
                                                , _Item2[i].Language
                                                , p
                                                , _Item2[i].ContentType.ToString()
                                                , rteaser
                                                , _Item2[i].Html
                                                , rquicklink
                                                , imagelink
                                                , "<img border=\"0\" class=\"" + ImageIconCss + "\" src=\"" + GetContentImageUrl(EkItems[i]) + "\"/>"
                                                , LinkTarget.ToString()
                                                , Jallavik.Cms.Common.EkFunctions.GetItemStatusEnum(_Item2[i].ContentStatus)
                                                , _Item2[i].FolderId
                                                , _Item2[i].LastEditorLname
                                                , _Item2[i].LastEditorFname
                                                , _Item2[i].DisplayDateCreated
                                                , _Item2[i].DisplayDateModified
                                                , _Item2[i].Comment
                                                , _Item2[i].Image
                                                , _Item2[i].ImageThumbnail
                                                , ""
                                                , ""
                                                , ""
                                                , ""
                                                , ""
                                                , ""
                                                , larrowcollapse));
                                        }
                                        else
                                        {
                                            // Cells collect in holder2 until colCounter reaches
                                            // TaxonomyItemCols, and then one row is written. With
                                            // 2 columns and 3 items: item 0 is buffered, item 1
                                            // completes the first row, and item 2 stays buffered
                                            // until after the loop.
                                            if (colCounter == TaxonomyItemCols)
                                            {
                                                holder2 += String.Format(tagstore, ServerName, _taxonomydata.TaxonomyId
                                                , _totalRecords
                                                , CurrentItemIndex
                                                , _Item2[i].Id
                                                , _Item2[i].Language
                                                , p
                                                , _Item2[i].ContentType.ToString()
                                                , rteaser
                                                , _Item2[i].Html
                                                , rquicklink
                                                , imagelink
                                                , "<img border=\"0\" class=\"" + ImageIconCss + "\" src=\"" + GetContentImageUrl(EkItems[i]) + "\"/>"
                                                , LinkTarget.ToString()
                                                , Jallavik.Cms.Common.EkFunctions.GetItemStatusEnum(_Item2[i].ContentStatus)
                                                , _Item2[i].FolderId
                                                , _Item2[i].LastEditorLname
                                                , _Item2[i].LastEditorFname
                                                , _Item2[i].DisplayDateCreated
                                                , _Item2[i].DisplayDateModified
                                                , _Item2[i].Comment
                                                , _Item2[i].Image
                                                , _Item2[i].ImageThumbnail
                                                , ""
                                                , ""
                                                , ""
                                                , ""
                                                , ""
                                                , ""
                                                , larrowcollapse);
                                                holder.Append(repeatmarkup.Replace("[$ekcolrepeat]", holder2));
                                                holder2 = "";
                                                colCounter = 1;
                                            }
                                            else
                                            {
                                                holder2 += String.Format(tagstore, ServerName, _taxonomydata.TaxonomyId
                                                , _totalRecords
                                                , CurrentItemIndex
                                                , _Item2[i].Id
                                                , _Item2[i].Language
                                                , p
                                                , _Item2[i].ContentType.ToString()
                                                , rteaser
                                                , _Item2[i].Html
                                                , rquicklink
                                                , imagelink
                                                , "<img border=\"0\" class=\"" + ImageIconCss + "\" src=\"" + GetContentImageUrl(EkItems[i]) + "\"/>"
                                                , LinkTarget.ToString()
                                                , Jallavik.Cms.Common.EkFunctions.GetItemStatusEnum(_Item2[i].ContentStatus)
                                                , _Item2[i].FolderId
                                                , _Item2[i].LastEditorLname
                                                , _Item2[i].LastEditorFname
                                                , _Item2[i].DisplayDateCreated
                                                , _Item2[i].DisplayDateModified
                                                , _Item2[i].Comment
                                                , _Item2[i].Image
                                                , _Item2[i].ImageThumbnail
                                                , ""
                                                , ""
                                                , ""
                                                , ""
                                                , ""
                                                , ""
                                                , larrowcollapse);
                                                colCounter += 1;
                                            }
                                        }
                                        // The row is added only after formatting succeeds, so an
                                        // item that throws produces neither a row nor HTML, and
                                        // the loop continues with the next item.
                                        _Item.Tables[0].Rows.Add(r);
                                        CurrentItemIndex += 1;
                                        this.MoveNext();
                                    }
                                    catch (Exception ex)
                                    {
                                        _Error = ex.ToString();
                                    }
                                }
                                // Flushes a last, partly filled row in multi-column mode.
                                if (holder2.Length > 0)
                                {
                                    if (TaxonomyItemCols > 1)
                                    {
                                        holder.Append(repeatmarkup.Replace("[$ekcolrepeat]", holder2));
                                    }
                                }
                            }
                        }
                        p = holder.ToString();
                        // Workspaces get a hidden loading indicator placed ahead of the items.
                        if (IsCommunityDocument() || IsPhotoGallery())
                        {
                            System.Text.StringBuilder dmsloadingdb = new System.Text.StringBuilder();
                            dmsloadingdb.Append("<div id=\"dmsMenuLoading\" style=\"display:none;\">");
                            dmsloadingdb.Append("<p><img alt=\"Loading\" title=\"" + "Loading" + "\" src=\"" + Connection.api.ApplicationPath + "DmsMenu/images/loading.gif" + "\" /></p>");
                            dmsloadingdb.Append("</div>");
                            p = dmsloadingdb.ToString() + p;
                        }

                        // A selected item replaces the list. If the content block shows it, the
                        // list is dropped and the item's HTML goes into the literal rendered
                        // before the block; otherwise the item's HTML takes the list's place.
                        litScriptBeforeContentBlock.Text = "";
                        if (!String.IsNullOrEmpty(_viewableText))
                        {
                            if (block.Visible)
                            {
                                p = "";
                                // scripts required must
                                // be rendered before content
                                litScriptBeforeContentBlock.Text = _viewableText;
                            }
                            else
                            {
                                p = _viewableText;
                            }
                        }
                        // Root path used by the search box; the final layout is then written into
                        // _DisplayText.
                        _rootPath = GetPathById(TaxonomyId);
                        FormatOuterHtml(navigatehtml.ToString(), categoryhtml.ToString(), p, _rootPath);
                    }
                }

            }
            catch (Exception ex)
            {
                // Any failure leaves only the placeholder naming TaxonomyId.
                _DisplayText = new System.Text.StringBuilder();
                _DisplayText.Append(DesignTimeParse("Taxonomy[TaxonomyId = " + TaxonomyId + "]"));
                _Error = ex.Message.ToString();
            }
        }

        private bool ViewableText()
        {
            // Returns true when a selected item is to be shown. The first call with
            // DisplaySelectedItem reads the id query value (0 when missing or invalid) and fills
            // the content block. If the block produced text, it becomes visible and the item's
            // HTML is stored; later calls return true only while that HTML is set.
            bool ret_val = false;

            if (this.DisplaySelectedItem && string.IsNullOrEmpty(_viewableText))
            {
                long contentid = this.GetContentParameter();

                block.DefaultContentID = contentid;
                block.Page = this.Page;
                block.Fill();
                if (!string.IsNullOrEmpty(block.Text))
                {
                    block.Visible = true;
                    if (block.EkItem != null)
                    {
                        // Uses the markup's ContentFormat, which has the same slot layout as the
                        // article template. Without item data, the block's own text is used
                        // instead.
                        _viewableText = string.Format(_markupdata.ContentFormat, ServerName, this.CategoryId,
                        "", "", block.EkItem.Id, block.EkItem.Language, block.EkItem.Title,
                            block.EkItem.ContentType.ToString(), block.EkItem.Teaser, "", block.EkItem.QuickLink, block.EkItem.HyperLink, "<img border=\"0\" class=\"" + ImageIconCss + "\" src=\"" + GetContentImageUrl(block.EkItem) + "\"/>", LinkTarget.ToString(), Jallavik.Cms.Common.EkFunctions.GetItemStatusEnum(block.EkItem.ContentStatus), block.EkItem.FolderId, block.EkItem.LastEditorLname, block.EkItem.LastEditorFname, block.EkItem.DisplayDateCreated, block.EkItem.DisplayDateModified, block.EkItem.Comment, block.EkItem.Image, block.EkItem.ImageThumbnail, "", "", "", "", "", "", "");
                    } else {
                        _viewableText = block.Text;
                    }
                    ret_val = true;
                }
            }
            else if (!string.IsNullOrEmpty(_viewableText))
            {
                ret_val = true;
            }

            return ret_val;
        }

        /// <summary>
        /// Setup parameter for ajax call.
        /// </summary>
        protected void GetWorkspaceUserData(ref WorkSpaceUserRequest tr)
        {
            // Both workspace helpers only hand the request to GetRequestData through a
            // TaxonomyRequest-typed variable; the user variant always passes true.
            TaxonomyRequest mtr = tr;
            GetRequestData(ref mtr,true);
            
        }

        /// <summary>
        /// Setup parameter for ajax call.
        /// </summary>
        protected void GetWorkspaceGroupData(ref WorkSpaceGroupRequest  tr, bool bResetTaxonomyId)
        {
                TaxonomyRequest mtr = tr;
                GetRequestData(ref mtr,bResetTaxonomyId);
        }

        /// <summary>
        /// Validates and Initializes parameters for API Request.
        /// </summary>
        protected void GetRequestData(ref TaxonomyRequest tr,bool bResetTaxonomyId)
        {
            // An empty DynamicParameter becomes __taxonomyid. The assignment goes through the
            // property setter, which runs its checks.
            DynamicParameter = (DynamicParameter.ToString() == "") ? "__taxonomyid" : DynamicParameter.ToString();
            // Ajax mode: on the first non-postback request the category comes from GetDynamicId.
            // Afterwards a positive CategoryId is kept, so callbacks stay on the category they
            // navigated to, and a non-positive one falls back to TaxonomyId.
            if (EnableAjax)
            {
                if ((RunTime && !this.Page.IsPostBack) && bResetTaxonomyId)
                {
                    CategoryId = GetDynamicId();
                }
                else if (CategoryId <= 0)
                {
                    CategoryId = TaxonomyId;
                }
            }
            else
            {
                // URL mode: each request carries its state in the query string, so show-all, path
                // and page number are read from it.
                if (CategoryId == 0)
                {
                    CategoryId = GetDynamicId();
                }
                if (RunTime)
                {
                    if (this.Page.Request.QueryString["__taxonomyshowall"] != null)
                    {
                        if (Convert.ToInt32(this.Page.Request.QueryString["__taxonomyshowall"]) == 1)
                        {
                            _showall = true;
                        }
                    }
                    SearchPath = this.Page.Request.QueryString["path"];
                    SearchPath = (SearchPath == null) ? "" : SearchPath;
                    // A path without a usable id resolves the category by path; doubled
                    // backslashes from the links are reduced first.
                    if (SearchPath.Length > 0 && CategoryId <= 0)
                    {
                        Connection.contentapi.ContentLanguage = LanguageID;
                        CategoryId = Connection.contentapi.EkContentRef.GetTaxonomyIdByPath(SearchPath.Replace(@"\\", "\\"));
                    }
                    _currentPage = Convert.ToInt32(System.Web.HttpContext.Current.Request.Params["__ecmcurrentpage"]);
                    _currentPage = (_currentPage == 0) ? 1 : _currentPage;
                }
            }
            // Without a reset, the request keeps whatever TaxonomyId the caller set, and
            // _pageparam reflects that value.
            if (bResetTaxonomyId)
            {
                tr.TaxonomyId = CategoryId;
            }
            _pageparam = "&amp;__taxonomyid=" + tr.TaxonomyId;
            if (this.DesignTime == false)
            {
                tr.Preview = Connection.api.CmsPreview;
            }
            else
            {
                Text = "Directory:this.id";
            }
            tr.CurrentPage = _currentPage;
            // The page size is set only when paging or Ajax is enabled; otherwise it is left as
            // the request had it.
            if (EnablePaging || EnableAjax)
            {
                tr.PageSize = MaxResults;
            }
            // A LanguageID of 0 falls back to 1033.
            if (LanguageID == 0)
            {
                tr.TaxonomyLanguage = 1033;
            }
            else
            {
                tr.TaxonomyLanguage = LanguageID;
            }
            // Worked example: TaxonomyDepth 2 sends depth 3. Zero or negative values are sent
            // unchanged.
            if (TaxonomyDepth > 0)
            {
                //_taxonomydepth only counts depth of subfolders. Taxonomy depth requires TopLevel Folder
                tr.Depth = TaxonomyDepth + 1;
            }
            else
            {
                tr.Depth = TaxonomyDepth;
            }

            // Items and item counts are always requested. The counts drive the show-all filter and
            // ShowCount.
            tr.IncludeItems = true;
            tr.ReadCount = true;

            if (_GetAnalyticsData == true)
            {
                tr.GetAnalyticsData = true;
            }
        }

        private bool IsCommunityDocument()
        {
            // Case-insensitive substring test on the runtime type name.
            if (_type.ToLower().IndexOf("communitydocuments") != -1)
            {
                return true;
            }
            return false;
        }

        private bool IsPhotoGallery()
        {
            if (_type.ToLower().IndexOf("photogallery") != -1)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Get a formatted link for rendering
        /// </summary>
        /// <param name="qlink">a link to an item</param>
        /// <param name="catid">The taxonomy id</param>
        /// <returns>the correctly formatted link</returns>
        private string GetFormattedQuickLink(string qlink, long catid)
        {
            // javascript: and downloadasset.aspx links are returned unchanged. A link without a
            // query string gets ?<DynamicParameter>=<catid>. A link with one gets
            // &<DynamicParameter>=<catid>, unless DynamicParameter is id and an id parameter is
            // already present. E.g. page.aspx?id=5 with __taxonomyid and catid 8 gives
            // page.aspx?id=5&__taxonomyid=8.
            string formattedQlink = qlink;

            if (formattedQlink.ToLower().IndexOf("javascript:") == -1)
            {
                if (formattedQlink.ToLower().IndexOf("downloadasset.aspx") == -1)
                {
                    if (formattedQlink.LastIndexOf("?") == -1 || formattedQlink.LastIndexOf("?") == formattedQlink.Length - 1)
                    {
                        formattedQlink = formattedQlink + "?" + DynamicParameter + "=" + catid;
                    }
                    else if ((formattedQlink.LastIndexOf("?id") == -1 && formattedQlink.LastIndexOf("&id") == -1) || DynamicParameter.ToLowerInvariant() != "id")
                    {
                        formattedQlink = formattedQlink + "&" + DynamicParameter + "=" + catid;
                    }
                }
            }

            return formattedQlink;

        }

        /// <summary>
        /// Populates search results data.
        /// </summary>
        /// <param name="catlist"></param>
        /// <param name="result"></param>
        /// <returns></returns>
        private string PopulateSearchResult(string[] catlist, Jallavik.Cms.WebSearch.SearchData.SearchResponseData[] result)
        {
            // Renders search hits with the article_search repeater and the matching categories
            // with the category repeater, builds a breadcrumb for the searched path, and lets
            // FormatOuterHtml assemble the page. The assembled text is returned as the callback
            // result.
            System.Text.StringBuilder repeat = new System.Text.StringBuilder();
            System.Text.StringBuilder navrepeat = new System.Text.StringBuilder();
            string repeatmarkup = Markup.GetMarkupView(_markupdata.View, "article_search").Repeater;
            string navrepmarkup = Markup.GetMarkupView(_markupdata.View, "category").Repeater;
            string navstr;
            string str;
            string artstr;
            string rpath;
            string npath;
            if (result != null)
            {
                if (result.Length > 0)
                {
                    int arrlen = result.Length;
                    for (int i = 0; i < arrlen; i++)
                    {
                        // Search slots differ from the article list: {1} is CategoryId, {3} the
                        // one-based hit number, {8} the summary, {25} the HTML-encoded search
                        // text, {26} characterization, {27} seconds taken, {28} size.
                        repeat.Append(string.Format(repeatmarkup, ServerName, CategoryId,
                                            "", i + 1, result[i].ContentID, result[i].ContentLanguage, result[i].Title,
                                            result[i].ContentType, result[i].Summary, "", result[i].QuickLink, "<a href=\"" + result[i].QuickLink + "\">" + result[i].Title + "</a>", "<img border=\"0\" src=\"" + result[i].FileImage + "\"/>", LinkTarget.ToString(), "", result[i].FolderID, result[i].LastAuthor, "", "", "", "", "", "", "", "", HttpUtility.HtmlEncode(SearchText), result[i].Characterization, TimeTaken, result[i].Size, ""));
                    }

                }
            }
            // Each non-empty category becomes a numbered link with id -1, so following it resolves
            // the category by path. Backslashes are doubled and quotes escaped for the script
            // argument, and the label shows the path with colons: Top\Sub gives "1. Top : Sub".
            // With EnableSearch, slot {0} carries _pageparam after the ClientID.
            if (catlist.Length > 0)
            {
                int c = 1;
                for (int i = 0; i < catlist.Length; i++)
                {
                    if (catlist[i].Length > 0)
                    {
                        if (EnableSearch)
                            navrepeat.Append(string.Format(navrepmarkup, this.ClientID + _pageparam, -1, catlist[i].Replace("\\", "\\\\").Replace("'", "\\'"), c + ". " + catlist[i].Replace("\\", " : "), ""));
                        else
                            navrepeat.Append(string.Format(navrepmarkup, this.ClientID, -1, catlist[i].Replace("\\", "\\\\").Replace("'", "\\'"), c + ". " + catlist[i].Replace("\\", " : "), ""));
                        c += 1;
                    }
                }
            }
            //Convert to string
            navstr = navrepeat.ToString();
            str = "";
            artstr = repeat.ToString();
            // An empty hit list shows a fixed message instead of an empty list.
            if (artstr == "")
            {
                artstr = "No record exists.";
            }
            rpath = "";
            npath = GetPathById(TaxonomyId);
            // The breadcrumb runs from the root path down to the searched path (or the root when
            // none is given), without per-category templates.
            if (RunTime)
            {
                if (string.IsNullOrEmpty(SearchPath))
                {
                    rpath = npath;
                }
                else
                {
                    rpath = SearchPath;
                }
                rpath = rpath.Replace("'", "\\'");
                str = BuildPathNavigator(rpath, npath, "");

            }
            // Message texts are set again here because the search callback does not run ReadAll.
            if (IsCommunityDocument() || IsPhotoGallery())
            {
                altAddText = Connection.api.EkMsgRef.GetMessage("manage workspace");
                altEditText = Connection.api.EkMsgRef.GetMessage("edit workspace");
                altDeleteText = Connection.api.EkMsgRef.GetMessage("delete workspace");
                altShareText = Connection.api.EkMsgRef.GetMessage("share workspace");

            }
            else
            {
                altAddText = Connection.api.EkMsgRef.GetMessage("add category page title");
                altEditText = Connection.api.EkMsgRef.GetMessage("edit category page title");
            }
            FormatOuterHtml(str, navstr, artstr, npath);
            return _DisplayText.ToString();
        }

        /// <summary>
        /// Formats ouput based on markup.
        /// </summary>
        private void FormatOuterHtml(string linkhtml, string categoryhtml, string itemhtml, string path)
        {
            // Assembles the final HTML into _DisplayText: breadcrumb, categories, items, search
            // box, add links, management panels, hidden category id, show-all checkbox, custom
            // parameters and back link. It is the last rendering step for both ReadAll and the
            // search results.
            _DisplayText = new System.Text.StringBuilder();
            bool breadswitch = true;
            string itemOuterhtml = Markup.GetMarkupView(_markupdata.View, "article").OuterHtml;
            string categoryOuterhtml = Markup.GetMarkupView(_markupdata.View, "category").OuterHtml;
            string addPanelName = this.ClientID + "_AddNewCategoryPanel";
            string editPanelName = this.ClientID + "_EditNewCategoryPanel";
            string WorkspaceMenu = "<a href=\"#EkTB_inline?height=200&width=400&inlineId=" + this.ClientID + "_AddNewCategoryPanel&modal=true&caption=false\" class=\"ek_thickbox\" onclick=\"WorkspaceShowAddPanel(this, '" + this.ClientID + "');return false;\"><span class=\"WorkspaceMenu\"><img border=\"0\" src=\"" + Connection.api.AppImgPath + "workspace/folder_gear.gif" + "\" title=\"" + altAddText + "\" alt=\"" + altAddText + "\" /></span></a>";
            string addUI = "";
            string searchBox = "";
            // An empty breadcrumb is replaced by the root alone: a link on search pages, plain
            // text otherwise. breadswitch turns false, so the search box checks the directory
            // option.
            if (linkhtml == "")
            {
                breadswitch = false;
                if (_pagerequest == "search")
                {
                    linkhtml = String.Format(_breadcrumb.OuterHtml, this.ClientID, TaxonomyId, "", string.Format(_breadcrumb.HyperLink, _breadcrumb.RootLink), "", "", _communityDocumentsObjcetType);
                }
                else
                {
                    linkhtml = string.Format(_breadcrumb.ActiveLink, _breadcrumb.RootLink);
                }
            }

            linkhtml = _breadcrumb.Title + linkhtml;
            categoryhtml = categoryOuterhtml.Replace("[$ekrepeat]", categoryhtml);

            // When the content block shows a selected item, itemhtml is passed through unwrapped.
            // Otherwise an empty list gets one empty li, so the article list element is not empty.
            if (!block.Visible)
            {
                if (itemhtml.Length == 0)
                {
                    itemhtml = "<li></li>";
                }
                itemhtml = itemOuterhtml.Replace("[$ekrepeat]", itemhtml);
            }
            string getAddArticleLink = "";
            string getAddAssetLink = "";
            System.Text.StringBuilder manageholder = new System.Text.StringBuilder();

            long _tid = 0;
            if (_taxonomydata != null)
            {
                // _tid is the folder that new items and sub-categories go into: the workspace's
                // folder, or AddItemFolderId for plain categories.
                if (IsCommunityDocument() || IsPhotoGallery())
                    _tid = _taxonomydata.FolderId;
                else
                    _tid = AddItemFolderId;
                string MenuLink = Connection.api.ApplicationPath + "membership_add_content.aspx?mode=add&amp;mode_id=" + _tid + "&amp;lang_id=" + Connection.api.RequestInformationRef.ContentLanguage + "&amp;HideCategoryTab=true&amp;TaxonomyId=" + this.TaxonomyId + "&amp;SelTaxonomyId=" + _taxonomydata.TaxonomyId;

                // CMS users on plain categories get the editor page; membership users and
                // workspaces get the membership add page. Both pages receive the configured and
                // the current category.
                if (!IsCommunityDocument() && !IsPhotoGallery() && Connection.api.RequestInformationRef.IsMembershipUser == 0)
                {
                    MenuLink = Connection.api.ApplicationPath + "editarea.aspx?LangType=" + Connection.api.RequestInformationRef.ContentLanguage + "&amp;id=" + _tid + "&amp;type=add&amp;TaxonomyId=" + this.TaxonomyId + "&amp;SelTaxonomyId=" + _taxonomydata.TaxonomyId;
                }

                // The add-content link opens MenuLink in a popup window. The add-asset link opens
                // the document manager in a thickbox, with image settings for photo galleries and
                // document settings otherwise.
                if (CheckItemAddPermissions() == true)
                {
                    getAddArticleLink = "<div class=\"Tellara_AddContentLink\"><a href=\"javascript://\" alt=\"" + Connection.api.EkMsgRef.GetMessage("alt add content button text") + "\" id=\"" + this.ClientID + "AddArticle\" onclick=\"window.open('" + MenuLink + "', 'Edit', 'toolbar=0,location=0,directories=0,status=1,menubar=0,scrollbars=1,resizable=1,width=" + 700 + ",height=" + 790 + "');return false;\" title=\"" + Connection.api.EkMsgRef.GetMessage("add new content to collection") + "\">" + Connection.api.EkMsgRef.GetMessage("btn add content") + "</a></div>";

                    if (this.IsPhotoGallery())
                    {
                        getAddAssetLink = "<div class=\"Tellara_AddAssetLink\"><a href=\"" + Connection.api.ApplicationPath + "community/ManageCommunityDocuments.aspx?folderId=" + _tid + "&LangType=" + Connection.api.RequestInformationRef.ContentLanguage + "&TaxonomyId=" + _taxonomydata.TaxonomyId + "&prop=image&imgprop=" + this.IsPhotoGallery().ToString() + "&EkTB_iframe=true&height=500&width=550&modal=true&closeWindow=true\" title=\"" + Connection.api.EkMsgRef.GetMessage("Document Management System") + "\" onclick=\"ShowWorkspaceSharePanel(this, '" + this.ClientID + "','" + Connection.api.EkMsgRef.GetMessage("close title") + "');return false;\" >" + Connection.api.EkMsgRef.GetMessage("lbl add asset text") + "</a></div>";
                    }
                    else
                    {
                        getAddAssetLink = "<div class=\"Tellara_AddAssetLink\"><a href=\"" + Connection.api.ApplicationPath + "community/ManageCommunityDocuments.aspx?folderId=" + _tid + "&LangType=" + Connection.api.RequestInformationRef.ContentLanguage + "&TaxonomyId=" + _taxonomydata.TaxonomyId + "&prop=doc&imgprop=" + this.IsPhotoGallery().ToString() + "&EkTB_iframe=true&height=120&width=400&modal=true&scrolling=false&closeWindow=true\" title=\"" + Connection.api.EkMsgRef.GetMessage("Document Management System") + "\" onclick=\"ShowWorkspaceSharePanel(this, '" + this.ClientID + "','" + Connection.api.EkMsgRef.GetMessage("close title") + "');return false;\" >" + Connection.api.EkMsgRef.GetMessage("lbl add asset text") + "</a></div>";

                    }
                }

                // Path with doubled backslashes, for use inside the JavaScript string arguments of
                // the panels.
                string txPath = _taxonomypath.Replace("\\", "\\\\");
                if (CheckAddPermissions())
                {

                    // Workspaces also get the copy/move/clear menu and the hidden inputs that hold
                    // the selected ids and titles.
                    if (IsCommunityDocument() || IsPhotoGallery())
                    {
                        manageholder.Append("<input type=\"hidden\" id=\"TellaraSelBufferTitle\" name=\"TellaraSelBufferTitle\" value=\"" + EkSelContentBufferTitle + "\" />");
                        manageholder.Append("<input type=\"hidden\" id=\"TellaraSelBufferId\" name=\"TellaraSelBufferId\" value=\"" + EkSelContentBufferId + "\" />");
                        manageholder.Append("<div class=\"Tellara_AccordianMain\" style=\"visibility:hidden;\">");
                        manageholder.Append("    <div class=\"Tellara_Accordian\"><a href=\"#\" onclick=\"return false;\">" + Connection.api.EkMsgRef.GetMessage("lbl manage") + "</a></div>");
                        manageholder.Append("    <div class=\"Tellara_AccordianItem\">");
                        manageholder.Append("    <ul>");
                        manageholder.Append("        <li id=\"__buttons_copy\" class=\"Tellara_CopyItemsLink\"><a href=\"#\" onclick=\"CopySelectedItems('" + this.ClientID + "', " + _taxonomydata.FolderId + "," + _taxonomydata.TaxonomyId + ");return false;\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl copy items") + "\" alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl copy items") + "\">" + Connection.api.EkMsgRef.GetMessage("lbl copy items") + "</a></li>");
                        manageholder.Append("        <li id=\"__buttons_move\" class=\"Tellara_MoveItemsLink\"><a href=\"#\" onclick=\"MoveSelectedItems('" + this.ClientID + "', " + _taxonomydata.FolderId + "," + _taxonomydata.TaxonomyId + ");return false;\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl move items") + "\" alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl move items") + "\">" + Connection.api.EkMsgRef.GetMessage("lbl move items") + "</a></li>");
                        manageholder.Append("        <li id=\"__buttons_clear\" class=\"Tellara_ClearItemsLink\"><a href=\"#\" onclick=\"ClearBuffer();return false;\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl clear items") + "\" alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl clear items") + "\">" + Connection.api.EkMsgRef.GetMessage("lbl clear items") + "</a></li>");
                        // Buffered titles are comma-separated and shown one per line.
                        manageholder.Append("        <li><div id=\"CopyBuffer\" class=\"Tellara_CopyBuffer\">" + EkSelContentBufferTitle.Replace(",", "<br/>") + "</div></li>");
                        manageholder.Append("    </ul>");
                        manageholder.Append("    </div>");
                        manageholder.Append("</div>");
                    }

                    // The add panel and the edit panel are hidden inline blocks. The thickbox
                    // links from WorkspaceMenu and ManageWorkspaceFolderToolbar open them by their
                    // ids, ClientID plus _AddNewCategoryPanel or _EditNewCategoryPanel.
                    addUI = WorkspaceMenu;
                    addUI += "<div id=\"" + addPanelName + "\" style=\"display:none;\">";
                    addUI += "<div id=\"" + this.ClientID + "_addWS\"><div class=\"EkTB_dialog\"><div class=\"EkTB_dialog_header\"><span>" + altAddText + " </span>";

                    // The share icon appears only at level 2. In group workspaces it is shown only
                    // to users allowed to manage folders, the group admin, or CMS admins.
                    if (this._taxonomydata.Level == 2)
                    {
                        if (IsCommunityDocument() || IsPhotoGallery())
                        {
                            if (_communityDocumentsObjcetType == CommunityDocumentsObjectType.Group)
                            {
                                if (commGroupData != null && (commGroupData.AllowMembersToManageFolders == true || commGroupData.GroupAdmin.Id == Connection.api.UserId || Connection.api.IsAdmin()))
                                {
                                    addUI += "<a href=\"" + HttpContext.Current.Request.Url.PathAndQuery + "#\" onclick=\"WorkspaceShowSharePanel('" + this.ClientID + "', true);\"><img src=\"" + Connection.api.ApplicationPath + "images/application/workspace/folder_lock.gif\" border=\"0\" alt=\"" + altShareText + "\" title=\"" + altShareText + "\" /></a>";
                                }
                            }
                            else
                            {
                                addUI += "<a href=\"" + HttpContext.Current.Request.Url.PathAndQuery + "#\"onclick=\"WorkspaceShowSharePanel('" + this.ClientID + "', true);return false;\"><img src=\"" + Connection.api.ApplicationPath + "images/application/workspace/folder_lock.gif\" border=\"0\" alt=\"" + altShareText + "\" title=\"" + altShareText + "\" /></a>";
                            }
                        }
                    }

                    addUI += "<a href=\"" + HttpContext.Current.Request.Url.PathAndQuery + "#\" onclick=\"ektb_remove();return false;\"><img border=\"0\" src=\"" + Connection.api.ApplicationPath + "images/application/workspace/close.gif\" alt=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" /></a></div><table>";
                    addUI += "<tr><td><label for=\"" + this.ClientID + "_EkSubCategoryTitle\">" + Connection.api.EkMsgRef.GetMessage("generic name") + "</label></td><td><input type=\"text\" id=\"" + this.ClientID + "_EkSubCategoryTitle\" name=\"" + this.ClientID + "_EkSubCategoryTitle\" value=\"\" onkeydown=\"WorkspaceClickButton(event, '" + this.ClientID + "','" + txPath + "'," + _tid + ",'add', '" + (IsCommunityDocument() || IsPhotoGallery() ? _communityDocumentsObjcetType.ToString() : "") + "');\" /></td></tr>";
                    addUI += "<tr><td></td><td><input type=\"button\" class=\"EkTB_Button\" onclick=\"WorkspaceAddCategory('" + this.ClientID + "','" + txPath + "'," + _tid + ",'add', '" + (IsCommunityDocument() || IsPhotoGallery() ? _communityDocumentsObjcetType.ToString() : "") + "');return false;\" alt=\"" + Connection.api.EkMsgRef.GetMessage("alt add folder button text") + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("alt add folder button text") + "\" value=\"" + Connection.api.EkMsgRef.GetMessage("btn add") + "\" />&#160;<input type=\"button\" class=\"EkTB_Button\" onclick=\"ektb_remove();\" alt=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" value=\"" + Connection.api.EkMsgRef.GetMessage("btn cancel") + "\" /></td></tr>";
                    if (IsCommunityDocument() || IsPhotoGallery())
                    {
                        // Share choices for a new workspace folder: values 1, 2, 3 and 0 sit under
                        // the public, friends, selected friends and private headers. Group
                        // workspaces offer only public and private and default to private; user
                        // workspaces default to friends.
                        addUI += "<tr><td colspan=\"2\"><fieldset><legend>" + Connection.api.EkMsgRef.GetMessage("lbl share") + "</legend><table class=\"EkWksShareFolders\"><tr><th>" + Connection.api.EkMsgRef.GetMessage("lbl public") + "</th>";
                        if (_communityDocumentsObjcetType != CommunityDocumentsObjectType.Group)
                        {
                            addUI += "<th>" + Connection.api.EkMsgRef.GetMessage("lbl friends") + "</th><th>" + Connection.api.EkMsgRef.GetMessage("lbl selected friends") + "</th>";
                        }
                        addUI += "<th>" + Connection.api.EkMsgRef.GetMessage("lbl private") + "</th></tr>";

                        addUI += "<td class=\"EkWksChoice\"><input type=\"radio\" value=\"1\" name=\"" + this.ClientID + "_workspace_choice_add\" id=\"" + this.ClientID + "_workspace_choice_add_1\"/></td>";
                        if (_communityDocumentsObjcetType != CommunityDocumentsObjectType.Group)
                        {
                            addUI += "<td class=\"EkWksChoice\"><input type=\"radio\" value=\"2\" checked name=\"" + this.ClientID + "_workspace_choice_add\" id=\"" + this.ClientID + "_workspace_choice_add_2\"/></td>";
                            addUI += "<td class=\"EkWksChoice\"><input type=\"radio\" value=\"3\" name=\"" + this.ClientID + "_workspace_choice_add\" id=\"" + this.ClientID + "_workspace_choice_add_3\"/></td>";
                        }
                        addUI += "<td class=\"EkWksChoice\"><input type=\"radio\" " + (this._communityDocumentsObjcetType == CommunityDocumentsObjectType.Group ? "checked" : string.Empty) + " value=\"0\" name=\"" + this.ClientID + "_workspace_choice_add\" id=\"" + this.ClientID + "_workspace_choice_add_0\"/></td>";
                        addUI += "</tr>";
                        addUI += "</table>";

                        addUI += "</fieldset></td></tr>";
                    }
                    addUI += "</table></div></div>";
                    // The share table for existing folders is placed inside the add panel.
                    addUI += WorkspaceShareUI();
                    addUI += "</div>";


                    addUI += "<div id=\"" + editPanelName + "\" style=\"display:none;\">";
                    addUI += "<div class=\"EkTB_dialog\"><div class=\"EkTB_dialog_header\"><span>" + altEditText + " </span>";
                    addUI += "<a href=\"" + HttpContext.Current.Request.Url.PathAndQuery + "#\" onclick=\"ektb_remove();\"><img border=\"0\" src=\"" + Connection.api.ApplicationPath + "images/application/workspace/close.gif\" alt=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" /></a></div><table>";
                    addUI += "<tr><td><label for=\"" + this.ClientID + "_EkSubCategoryTitle\">" + Connection.api.EkMsgRef.GetMessage("generic name") + "</label></td><td><input type=\"text\" id=\"" + this.ClientID + "_EkSubCategoryTitleEdit\" name=\"" + this.ClientID + "_EkSubCategoryTitleEdit\" value=\"\" onkeydown=\"WorkspaceClickButton(event, '" + this.ClientID + "','" + txPath + "'," + _tid + ",'update', '" + (IsCommunityDocument() || IsPhotoGallery() ? _communityDocumentsObjcetType.ToString() : "") + "');\" /><input type=\"hidden\" id=\"" + this.ClientID + "_EkSubCategoryIdEdit\" name=\"" + this.ClientID + "_EkSubCategoryIdEdit\" value=\"\" /></td></tr><input type=\"hidden\" id=\"" + this.ClientID + "_EkSubCategoryDeleteMsg\" name=\"" + this.ClientID + "_EkSubCategoryDeleteMsg\" value=\"\" /></td></tr>";
                    addUI += "<tr><td></td><td><input type=\"button\" class=\"EkTB_Button\" onclick=\"WorkspaceAddCategory('" + this.ClientID + "','" + txPath + "'," + _tid + ",'update','" + (IsCommunityDocument() || IsPhotoGallery() ? _communityDocumentsObjcetType.ToString() : "") + "');return false;\" alt=\"" + Connection.api.EkMsgRef.GetMessage("alt add folder button text") + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("alt add folder button text") + "\" value=\"" + Connection.api.EkMsgRef.GetMessage("btn save") + "\" />&#160;<input type=\"button\" class=\"EkTB_Button\" onclick=\"WorkspaceShowDeletePanel(this, '" + this.ClientID + "');return false;\" value=\"" + Connection.api.EkMsgRef.GetMessage("btn delete") + "\" />&#160;<input type=\"button\" class=\"EkTB_Button\" onclick=\"ektb_remove();\" alt=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" value=\"" + Connection.api.EkMsgRef.GetMessage("btn cancel") + "\" /></td></tr></table></div></div>";
                    addUI += "<input type=\"hidden\" id=\"" + this.ClientID + "_image_ids\" value=\"\" />";

                }
            }
            // The search box is built after the breadcrumb decision, because breadswitch sets its
            // default option.
            if (EnableSearch)
            {
                searchBox = CreateSearchBox(path, breadswitch);
            }
            // A content block holding an item puts the [$Articles] marker back; RenderContents
            // later splits the text there to place the block.
            if (block.EkItem != null && block.EkItem.Id!=0)
            {
                itemhtml = "[$Articles]";
            }
            // Callbacks return the view markup with all placeholders filled. Normal requests do
            // the same, but when the category has no items or there is no item HTML, the text
            // tax_article_bg is also removed from the markup.
            if (RunTime && this.Page.IsCallback)
            {
                if (OuterHtml.Trim().Length > 0)
                {
                    _DisplayText.Append(OuterHtml.Replace("[$SearchBox]", searchBox)
                        .Replace("[$AddPage]", CreateAddPageButton())
                        .Replace("[$BreadCrumb]", linkhtml).Replace("[$Categories]", categoryhtml)
                        .Replace("[$Articles]", itemhtml).Replace("[$AddArticle]", getAddArticleLink).Replace("[$AddAsset]", getAddAssetLink).Replace("[$AddButton]", addUI)
                        .Replace("[$ManageContent]", manageholder.ToString()));
                }
                else
                {
                    _DisplayText.Append(linkhtml + categoryhtml + itemhtml);
                }
            }
            else
            {
                if (OuterHtml.Trim().Length > 0)
                {
                    if (itemhtml.Length > 0)
                    {
                        if (_taxonomydata.ItemCount>0)
                            _DisplayText.Append(OuterHtml.Replace("[$SearchBox]", searchBox)
                                .Replace("[$AddPage]", CreateAddPageButton())
                                .Replace("[$BreadCrumb]", linkhtml).Replace("[$Categories]", categoryhtml)
                                .Replace("[$Articles]", itemhtml).Replace("[$AddArticle]", getAddArticleLink).Replace("[$AddAsset]", getAddAssetLink).Replace("[$AddButton]", addUI)
                                .Replace("[$ManageContent]", manageholder.ToString()));
                        else
                            _DisplayText.Append(OuterHtml.Replace("[$SearchBox]", searchBox)
                                .Replace("[$AddPage]", CreateAddPageButton())
                                .Replace("[$BreadCrumb]", linkhtml).Replace("[$Categories]", categoryhtml)
                                .Replace("[$Articles]", itemhtml).Replace("tax_article_bg","").Replace("[$AddArticle]", getAddArticleLink).Replace("[$AddAsset]", getAddAssetLink).Replace("[$AddButton]", addUI)
                                .Replace("[$ManageContent]", manageholder.ToString()));
                    }
                    else
                    {
                        _DisplayText.Append(OuterHtml.Replace("[$SearchBox]", searchBox)
                            .Replace("[$AddPage]", CreateAddPageButton())
                            .Replace("[$BreadCrumb]", linkhtml).Replace("[$Categories]", categoryhtml)
                            .Replace("[$Articles]", itemhtml).Replace("tax_article_bg", "").Replace("[$AddArticle]", getAddArticleLink).Replace("[$AddAsset]", getAddAssetLink).Replace("[$AddButton]", addUI)
                            .Replace("[$ManageContent]", manageholder.ToString()));
                    }
                }
                else
                {
                    // Without view markup the parts are simply joined.
                    _DisplayText.Append(searchBox + linkhtml + categoryhtml + itemhtml);
                }
            }
            // The hidden tree id normally carries a positive CategoryId. For workspaces when
            // CallBackCheck() is true, or when CategoryId is not positive, it carries the loaded
            // category's id, or TaxonomyId when nothing was loaded.
            if (CategoryId > 0 && ((!IsCommunityDocument() && !IsPhotoGallery()) || CallBackCheck() == false))
            {
                _DisplayText.Append(String.Format(_dragdropcategoryid, CategoryId));
            }
            else
            {
                if (_taxonomydata != null)
                {
                    _DisplayText.Append(String.Format(_dragdropcategoryid, _taxonomydata.TaxonomyId));
                }
                else
                {
                    _DisplayText.Append(String.Format(_dragdropcategoryid, TaxonomyId));
                }
            }

            // RemoveLabel runs on the assembled text; show-all, custom parameters and the back
            // link are substituted afterwards.
            string tempid = Markup.RemoveLabel(_DisplayText.ToString());
            string switchcontrol = "";
            if (_showall)
            {
                switchcontrol = " checked ";
            }

            // The show-all checkbox appears only for logged-in users. In Ajax mode it reloads
            // through __LoadTaxonomy with _pageparam; otherwise it calls __LoadTaxonomyShowAll.
            // For anonymous visitors the placeholder is removed.
            if (EnableAjax)
            {
                if (RunTime && Connection.contentapi.UserId > 0)
                {
                    tempid = tempid.Replace("[$ShowAllCategory]", string.Format(_showallmsg, this.ClientID, "__LoadTaxonomy(IAjax.getArguements(),'control=" + this.ClientID + _pageparam.Replace(@"\", @"\\").Replace("'", "'") + "')", switchcontrol));
                }
                else
                {
                    tempid = tempid.Replace("[$ShowAllCategory]", "");
                }
            }
            else
            {
                if (RunTime && Connection.contentapi.UserId > 0)
                {
                    tempid = tempid.Replace("[$ShowAllCategory]", string.Format(_showallmsg, this.ClientID, "__LoadTaxonomyShowAll(this);", switchcontrol));
                }
                else
                {
                    tempid = tempid.Replace("[$ShowAllCategory]", "");
                }
            }
            // The builder is emptied and refilled with the final text.
            _DisplayText.Length = 0;
            if (_markupdata != null)
            {
                if (_markupdata.CustomParams != null)
                {
                    Markup.ApplyParam(ref tempid, _markupdata.CustomParams);
                }
            }
            tempid = tempid.Replace("[$categorybacklink]", categoryBackLink);
            _DisplayText.Append(tempid);
        }

        private int WorkspaceShareOption(ref System.Collections.Generic.List<string> parms, long folderId)
        {
            // Entries have the form folderId,option. The option of the first entry containing the
            // folder id followed by a comma is returned, or 0 when none does; entry 42,3 for
            // folder 42 gives 3.
            int ret = 0;
            foreach (String xId in parms)
            {
                if (xId.IndexOf(folderId + ",") != -1)
                {
                    ret = Convert.ToInt32(xId.Split(new char[] { ',' })[1]);
                    break;
                }
            }
            return ret;
        }

        /// <summary>
        /// Returns workspace share UI
        /// </summary>
        /// <returns></returns>
        private string WorkspaceShareUI()
        {
            // Builds the share dialog for workspaces: one row for the current folder, labelled
            // root, and one per child category. Each row is a radio group named
            // ClientID_workspace_choice_<folderId>, with the stored option checked. The Share
            // button passes the comma-joined group names, the group or user id and the numeric
            // workspace type to WorkspaceShareOnClick.
            System.Text.StringBuilder holder = new System.Text.StringBuilder();
            try
            {
                if (_taxonomydata != null)
                {
                    if (IsCommunityDocument() || IsPhotoGallery())
                    {
                        System.Collections.Generic.List<string> parms = null;
                        int folderOpt = 0;
                        int cols = 4;
                        System.Text.StringBuilder ids = new System.Text.StringBuilder();
                        holder.Append("<div style=\"display:none;width:100%;\" id=\"" + this.ClientID + "_WorkspaceShare\">");
                        holder.Append("<div class=\"EkTB_dialog_header\"><span>" + Connection.api.EkMsgRef.GetMessage("share workspace") + " </span><a href=\"" + HttpContext.Current.Request.Url.AbsolutePath + "#\" onclick=\"ektb_remove();return false;\"><img border=\"0\" src=\"" + Connection.api.ApplicationPath + "images/application/workspace/close.gif\" alt=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" /></a></div>");
                        holder.Append("<table class=\"EkWksShareFolders\">");
                        holder.Append("<tr><th></th><th>" + Connection.api.EkMsgRef.GetMessage("lbl public") + "</th>");
                        // User workspaces read the user's share settings and add the friends
                        // columns; group workspaces read the group's settings. cols becomes the
                        // colspan of the button row.
                        if (_communityDocumentsObjcetType != CommunityDocumentsObjectType.Group)
                        {
                            parms = Connection.contentapi.GetWorkSpaceShare(TaxonomyUserId, Jallavik.Cms.Common.EkEnumeration.WorkSpace.User);
                            holder.Append("<th>" + Connection.api.EkMsgRef.GetMessage("lbl friends") + "</th><th>" + Connection.api.EkMsgRef.GetMessage("lbl selected friends") + "</th>");
                            cols = 2;
                        }
                        else
                        {
                            parms = Connection.contentapi.GetWorkSpaceShare(TaxonomyGroupId, Jallavik.Cms.Common.EkEnumeration.WorkSpace.Group);
                        }
                        holder.Append("<th>" + Connection.api.EkMsgRef.GetMessage("lbl private") + "</th></tr>");
                        if (parms != null && parms.Count > 0)
                        {
                            folderOpt = WorkspaceShareOption(ref parms, _taxonomydata.FolderId);
                        }
                        else
                        {
                            folderOpt = 0;
                        }
                        holder.Append("<tr><td class=\"EkWksName\">" + Connection.api.EkMsgRef.GetMessage("lbl root") + "</td>");
                        holder.Append("<td class=\"EkWksChoice\"><input type=\"radio\" value=\"1\" " + (folderOpt == 1 ? "checked" : string.Empty) + " name=\"" + this.ClientID + "_workspace_choice_" + _taxonomydata.FolderId + "\" id=\"" + this.ClientID + "_workspace_choice_" + _taxonomydata.FolderId + "1\"/></td>");
                        if (_communityDocumentsObjcetType != CommunityDocumentsObjectType.Group)
                        {
                            holder.Append("<td class=\"EkWksChoice\"><input type=\"radio\" value=\"2\" " + (folderOpt == 2 ? "checked" : string.Empty) + " name=\"" + this.ClientID + "_workspace_choice_" + _taxonomydata.FolderId + "\" id=\"" + this.ClientID + "_workspace_choice_" + _taxonomydata.FolderId + "2\"/></td>");
                            holder.Append("<td class=\"EkWksChoice\"><input type=\"radio\" value=\"3\" " + (folderOpt == 3 ? "checked" : string.Empty) + " name=\"" + this.ClientID + "_workspace_choice_" + _taxonomydata.FolderId + "\" id=\"" + this.ClientID + "_workspace_choice_" + _taxonomydata.FolderId + "3\"/></td>");
                        }
                        holder.Append("<td class=\"EkWksChoice\"><input type=\"radio\" value=\"0\" " + (folderOpt == 0 ? "checked" : string.Empty) + " name=\"" + this.ClientID + "_workspace_choice_" + _taxonomydata.FolderId + "\" id=\"" + this.ClientID + "_workspace_choice_" + _taxonomydata.FolderId + "0\"/></td>");
                        holder.Append("</tr>");
                        ids.Append(this.ClientID + "_workspace_choice_" + _taxonomydata.FolderId + ",");
                        foreach (TaxonomyData data in _taxonomydata.Taxonomy)
                        {
                            folderOpt = (parms != null) ? WorkspaceShareOption(ref parms, data.FolderId) : 0;
                            holder.Append("<tr><td class=\"EkWksName\">" + data.Name + "</td>");
                            holder.Append("<td class=\"EkWksChoice\"><input type=\"radio\" value=\"1\" " + (folderOpt == 1 ? "checked" : string.Empty) + " name=\"" + this.ClientID + "_workspace_choice_" + data.FolderId + "\" id=\"" + this.ClientID + "_workspace_choice_" + data.FolderId + "1\"/></td>");
                            if (_communityDocumentsObjcetType != CommunityDocumentsObjectType.Group)
                            {
                                holder.Append("<td class=\"EkWksChoice\"><input type=\"radio\" value=\"2\" " + (folderOpt == 2 ? "checked" : string.Empty) + " name=\"" + this.ClientID + "_workspace_choice_" + data.FolderId + "\" id=\"" + this.ClientID + "_workspace_choice_" + data.FolderId + "2\"/></td>");
                                holder.Append("<td class=\"EkWksChoice\"><input type=\"radio\" value=\"3\" " + (folderOpt == 3 ? "checked" : string.Empty) + " name=\"" + this.ClientID + "_workspace_choice_" + data.FolderId + "\" id=\"" + this.ClientID + "_workspace_choice_" + data.FolderId + "3\"/></td>");
                            }
                            holder.Append("<td class=\"EkWksChoice\"><input type=\"radio\" value=\"0\" " + (folderOpt == 0 ? "checked" : string.Empty) + " name=\"" + this.ClientID + "_workspace_choice_" + data.FolderId + "\" id=\"" + this.ClientID + "_workspace_choice_" + data.FolderId + "0\"/></td>");
                            holder.Append("</tr>");
                            ids.Append(this.ClientID + "_workspace_choice_" + data.FolderId + ",");
                        }
                        holder.Append("<tr><td></td><td colspan=\"" + cols + "\"><input type=\"button\" class=\"EkTB_Button\" onclick=\"ektb_remove();WorkspaceShareOnClick('" + this.ClientID + "','" + ids.ToString().Trim(new char[] { ',' }) + "', " + (_communityDocumentsObjcetType == CommunityDocumentsObjectType.Group ? TaxonomyGroupId : TaxonomyUserId)+ ", " + Convert.ToInt32(this._communityDocumentsObjcetType) + ")\" value=\"" + Connection.api.EkMsgRef.GetMessage("lbl share") + "\"/>");
                        holder.Append("&#160;<input type=\"button\" class=\"EkTB_Button\" onclick=\"ektb_remove();\" alt=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("close title") + "\" value=\"" + Connection.api.EkMsgRef.GetMessage("btn cancel") + "\" /></td></tr>");
                        holder.Append("</table>");
                        holder.Append("</div>");
                    }
                }
            }
            catch
            {
                // Any exception yields an empty dialog rather than a partial table.
                holder.Length = 0;
            }
            return holder.ToString();
        }

        /// <summary>
        /// Render custom tag.
        /// </summary>
        ///<param name="output"></param>
        ///<param name="controlid"></param> 
        private void RenderCustomTag(string output, string controlid)
        {
            // The control must exist and be either a Literal or an HtmlGenericControl; anything
            // else fails at the cast or at the property access.
            Control ctrl = this.FindControl(controlid);
            if (ctrl is Literal)
            {
                ((Literal)ctrl).Text = output;
            }
            else
            {
                ((HtmlGenericControl)ctrl).InnerHtml = output;
            }
        }

        long GetDynamicId()
        {
            // Order of sources: in the designer, or with a static parameter, TaxonomyId. Otherwise
            // the DynamicParameter query value when CallBackCheck() allows it, then a positive
            // TaxonomyParamId, then TaxonomyId. A query value that does not convert also falls
            // back to TaxonomyId.
            if (DesignTime)
            {
                return TaxonomyId;
            }
            if (Static)
            {
                return TaxonomyId;
            }
            else
            {
                try
                {
                    if (CallBackCheck() && this.Page.Request.QueryString[DynamicParameter] != null)
                    {
                        return Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
                    }
                    else if (TaxonomyParamId > 0)
                    {
                        return TaxonomyParamId;
                    }
                    else
                    {
                        return TaxonomyId;
                    }
                }
                catch
                {
                    return TaxonomyId;
                }
            }
        }

        /// <summary>
        /// returns javascript block for dms menu
        /// </summary>
        /// <returns></returns>
        private string GetDmsMenu()
        {
            // Client function that turns both menu flags off. Render emits it for every control,
            // and workspace controls then call CommunityDocumentsInit to turn them on.
            System.Text.StringBuilder holder = new System.Text.StringBuilder();
            holder.Append("function DmsMenuInit(){");
            holder.Append("   dmsDynamicContentBox = false; ");
            holder.Append("   dmsCommunityDocuments = false; ");
            holder.Append("}");
            return holder.ToString();
        }

        /// <summary>
        /// return javascript block for accordian menu.
        /// </summary>
        /// <returns></returns>
        private string GetAccordianJavascript()
        {
            System.Text.StringBuilder holder = new System.Text.StringBuilder();
            holder.Append("function CommunityDocumentsInit(){");
            // Sets the dynamic content box flag when a template is set, hides the accordion, shows
            // the buffer, and binds the accordion link to toggle the next element. unbind first
            // keeps repeated calls from the callback script from stacking click handlers.
            if (_DynamicContentTemplate != "")
            {
                holder.Append("   dmsDynamicContentBox = true; ");
            }
            holder.Append("   dmsCommunityDocuments = true; ");
            holder.Append("   $jallavik(\"div.Tellara_Accordian\").hide();");
            holder.Append("   $jallavik(\"div.Tellara_AccordianItem\").hide();ShowBuffer();");
            holder.Append("   $jallavik(\"div.Tellara_Accordian a\").unbind('click').click(function(){");
            holder.Append("      $jallavik(this).parent().next().slideToggle(\"slow\");");
            holder.Append("      return false;");
            holder.Append("   });");
            holder.Append("}");
            return holder.ToString();
        }


        /// <summary>
        /// Check Edit Content Permission.
        /// </summary>
        /// <returns></returns>
        private bool CheckAddPermissions()
        {
            // Group workspaces: CMS admins or members of TaxonomyGroupId. User workspaces: CMS
            // admins or the owner TaxonomyUserId. Plain categories: members of the
            // EditContentOnMultiTargettedTaxonomy role.
            bool ret = false;
            if (IsCommunityDocument() || IsPhotoGallery())
            {
                if (_communityDocumentsObjcetType == CommunityDocumentsObjectType.Group)
                {
                    if (Connection.contentapi.IsAdmin() || Connection.communityGroupApi.IsUserInCommunityGroup(TaxonomyGroupId, Connection.communityGroupApi.RequestInformationRef.CallerId))
                    {
                        ret = true;
                    }
                }
                else
                {
                    if (Connection.contentapi.IsAdmin() || Connection.contentapi.RequestInformationRef.CallerId == TaxonomyUserId)
                    {
                        ret = true;
                    }
                }
            }
            else
            {
                if (Connection.contentapi.IsARoleMember(EkEnumeration.CmsRoleIds.EditContentOnMultiTargettedTaxonomy))
                {
                    ret = true;
                }
            }
            return ret;
        }

        /// <summary>
        /// Check Add Content Permission.
        /// </summary>
        /// <returns></returns>
        private bool CheckItemAddPermissions()
        {
            // Workspaces reuse the folder permission test. Plain categories need read-write
            // permission on AddItemFolderId in the current content language.
            if (IsCommunityDocument() || IsPhotoGallery())
            {
                return this.CheckAddPermissions();
            }
            return Connection.IsAllowed(AddItemFolderId, Connection.ContentLanguage(), PermissionedAction.ReadWrite, PermissionedType.CommunityFolder);
        }

        /// <summary>
        /// Returns dms menu attribute value.
        /// </summary>
        /// <returns></returns>
        private string GetDmsMenuTypeString()
        {
            // Value for the menu descriptor: communityuser, communitygroup_<group id>, or
            // taxonomy.
            if (IsCommunityDocument() || IsPhotoGallery())
            {
                if (_communityDocumentsObjcetType == CommunityDocumentsObjectType.User)
                {
                    return "communityuser";
                }
                else
                {
                    return "communitygroup_" + TaxonomyGroupId.ToString();
                }
            }
            else
            {
                return "taxonomy";
            }
        }

        //Get content parameter for read a dynamic ID
        long GetContentParameter()
        {
            // Returns the id query value as a number. A missing value gives 0, and a value that
            // does not convert is caught and also gives 0.
            try
            {
                if (this.Page.Request.QueryString["id"] != null)
                {
                    return Convert.ToInt64(this.Page.Request.QueryString["id"]);
                }
                return 0;
            }
            catch
            {
                return 0;
            }
        }
        #region properties

        /// <summary>
        /// Sets the XLT file to use.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(""), Description("The Xslt to use to render the control (optional)"), TypeConverter(typeof(string))]
        public override string DisplayXslt
        {
            get
            {
                return _xslt;
            }
            set
            {
                // A change marks the control dirty; ReadAll chooses the XSLT path whenever this is
                // non-empty.
                if (_xslt != value)
                {
                    SetDirty();
                    _xslt = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Suppresses the output of span/div tags around the control. This property is always false because Ajax uses div tags to rewrite the region around the control.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false), Browsable(false), Description("Suppresses the output of span/div tags around the control. As of release 7.5.2, this property is hidden by default. This property is set to false because Ajax uses <div> tags to rewrite the region around the tag. You cannot change the value to <b>True</b>.")]
        public override bool SuppressWrapperTags
        {
            get
            {
                return _SuppressWrapperTags;
            }
            // The getter therefore returns false, because the field starts false and every set
            // stores false.
            set
            {
                //Don't set. Ajax uses span tags to rewrite content.
                _SuppressWrapperTags = false;
            }
        }
        #endregion properties

        #region Control Process
        /// <summary>
        /// XmlDoc() property calls this function to get the Xml string that matches the TaxonomyId
        /// </summary>
        protected override void CreateXml()
        {
            // Loads TaxonomyXml only when the tree is loaded and the document is still empty.
            // Otherwise, including when the tree is missing, an empty Taxonomy root element is
            // loaded. Parse errors go to _Error.
            try
            {
                if (TaxonomyTreeData != null && _Doc.InnerXml == "")
                {
                    _Doc.LoadXml(TaxonomyXml.ToString());
                }
                else
                {
                    _Doc.LoadXml("<Taxonomy></Taxonomy>");
                }
            }
            catch (Exception ex)
            {
                _Error = ex.ToString();
            }
        }
        #endregion Control Process

        #region XmlDoc
        /// <summary>
        /// XmlDoc creates an Xml document that matches the TaxonomyId.
        /// </summary>
        public override XmlDocument XmlDoc
        {
            get
            {
                // The designer loads empty.xml once, while the document is empty; at run time
                // every read runs CreateXml.
                if (DesignTime)
                {
                    if (_Doc.InnerXml.Trim().Length == 0)
                    {
                        _Doc.Load(Connection.GetApplicationPath() + "/empty.xml");
                    }
                }
                else
                {
                    CreateXml();
                }
                return _Doc;
            }
            set
            {
                SetDirty();
                _Doc = value;
            }
        }

        #endregion XmlDoc

        #region Fill

        /// <summary>
        /// Fill populates the Object with values.  If IsDirty is True, 
        /// this function calls GetAll function to populate Text and 
        /// ParsedText objects and set IsDirty to False
        /// </summary>
        public override void Fill()
        {
            // && binds tighter than ||: the output is rebuilt when dirty and CallBackCheck()
            // allows, or whenever a callback forced it. ReadAll builds _DisplayText, BuildOutput
            // turns it into Text, and SetClean keeps later calls from rebuilding.
            if (Dirty && CallBackCheck() || _ExecuteFillOnCallBack)
            {
                _FillCount += 1;
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }


        #endregion fill

        /// <summary>
        /// Returns the user specified HTML to be applied to the output
        /// </summary>
        public override string Wrap(string Html)
        {
            // At run time outside preview, the HTML is placed inside the edit toolbar menu for
            // this taxonomy. Any failure, such as the tree not being loaded, returns the HTML
            // unchanged.
            if (RunTime)
            {
                if (!Connection.api.CmsPreview)
                {
                    try
                    {
                        Jallavik.Cms.ToolBar.EkWebMenu wm = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
                        wm.SetMenuGuid = "TaxonomyCustomGuid" + TaxonomyId;
                        wm.MenuContent.Append(Html);
                        wm.ObjectInformation.ObjectPath = _taxonomydata.Path;
                        wm.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                        wm.DisplayType.DisplayType = wm.DisplayType.Taxonomy;
                        return wm.Render().ToString();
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
            else
            {
                return Html;
            }
        }

        /// <summary>
        /// Renders EnableAjax properties to Html. 
        /// </summary>
        /// <param name="writer">HTML object, represents the output stream into which server control's content is rendered</param>
        protected override void Render(HtmlTextWriter writer)
        {
            // Client script is written on normal requests only, not on callbacks, and only when
            // paging, custom markup or Ajax is in use. Callbacks rely on the functions already on
            // the page.
            if (RunTime)
            {
                if (this.Page.IsCallback == false)
                {
                    if (EnablePaging || MarkupLanguage != "" || EnableAjax)
                    {
                        string clientId = this.ClientID;
                        // __LoadTaxonomy escapes backslashes and single quotes in the control's
                        // own parameters, puts them before the collected form arguments, and
                        // starts the server callback. The result goes to IAjax.DisplayResult and
                        // errors to IAjax.DisplayError.
                        string postBack = this.Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
                        writer.Write(" <script type=\"text/javascript\">" + Environment.NewLine);
                        writer.Write("     function __LoadTaxonomy(args,context){" + Environment.NewLine);
                        writer.Write("          args=context.replace(/\\\\/g, \"\\\\\\\\\").replace(/'/g, \"\\\\'\")+\"&\"+args;" + Environment.NewLine);
                        writer.Write(postBack + ";" + Environment.NewLine);
                        writer.Write("     }" + Environment.NewLine);
                        writer.Write("     function OnDirectoryItemShow(id,type,tag){");
                        // Numeric types of 100 and above open showcontent.aspx in a popup; other
                        // types load the item through the showcontent callback into the given
                        // element.
                        writer.Write("         if(IAjax.Digit(type) && type>=100){" + Environment.NewLine);
                        writer.Write("             IAjax.Pop('" + _appPath + "showcontent.aspx?id='+id);" + Environment.NewLine);
                        writer.Write("         } else {" + Environment.NewLine);
                        writer.Write("             __LoadTaxonomy(IAjax.getArguements(),'pagerequest=showcontent&__ecmid='+id+'&control=" + clientId + "&__ecmdiv='+tag);" + Environment.NewLine);
                        writer.Write("         }" + Environment.NewLine);
                        writer.Write("     }" + Environment.NewLine);
                        writer.Write("     function OnDirectoryItemBubble(id,width,event){");
                        writer.Write("         __LoadTaxonomy(IAjax.getArguements(),'pagerequest=bubble&__ecmid='+id+'&control=" + clientId + "&bubblewidth='+width+'&X='+EBubble.EventX(event)+'&Y='+EBubble.EventY(event));" + Environment.NewLine);
                        writer.Write("     }" + Environment.NewLine);
                        writer.Write(GetDmsMenu() + Environment.NewLine);
                        // OnAddCategory sends the addworkspacecategory callback; its parameter
                        // names match the ones RaiseCallbackEvent reads.
                        writer.Write("     function OnAddCategory(name, selectedTreeId, parentId, action, id, type, share){" + Environment.NewLine);
                        writer.Write("         __LoadTaxonomy(IAjax.getArguements(),'pagerequest=addworkspacecategory&__categoryname='+name+'&control=" + clientId + "&__selectedTreeId='+selectedTreeId+'&__folderId='+parentId+'&__action='+action+'&__taxonomyId='+id+'&type='+type+'&share='+share);" + Environment.NewLine);
                        writer.Write("     }" + Environment.NewLine);
                        if (IsCommunityDocument() || IsPhotoGallery())
                        {
                            writer.Write(GetAccordianJavascript() + Environment.NewLine);
                            writer.Write(" alertCopyStr='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("lbl copy")) + "';" + Environment.NewLine);
                            writer.Write(" alertMoveStr='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("lbl move")) + "';" + Environment.NewLine);
                            writer.Write(" alertDeleteStr='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("lbl delete")) + "';" + Environment.NewLine);
                            writer.Write(" alertWorkspace='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("js alert workspace req")) + "';" + Environment.NewLine);
                            writer.Write(" alertCatName='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("js alert cat name req")) + "';" + Environment.NewLine);
                            writer.Write(" ErrCatName='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("js err cat name")) + "';" + Environment.NewLine);
                            writer.Write(" ErrWorkSpaceName='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("js err workspace name")) + "';" + Environment.NewLine);
                            writer.Write(" $jallavik(document).ready(function(){" + Environment.NewLine);
                            writer.Write("     DmsMenuInit();" + Environment.NewLine);
                            writer.Write("     CommunityDocumentsInit();" + Environment.NewLine);
                            writer.Write(" });" + Environment.NewLine);
                        }
                        else
                        {
                            writer.Write(" alertCopyStr='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("lbl copy")) + "';" + Environment.NewLine);
                            writer.Write(" alertMoveStr='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("lbl move")) + "';" + Environment.NewLine);
                            writer.Write(" alertDeleteStr='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("lbl delete")) + "';" + Environment.NewLine);
                            writer.Write(" alertWorkspace='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("js alert workspace req")) + "';" + Environment.NewLine);
                            writer.Write(" alertCatName='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("js alert cat name req")) + "';" + Environment.NewLine);
                            writer.Write(" ErrCatName='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("js err cat name")) + "';" + Environment.NewLine);
                            writer.Write(" ErrWorkSpaceName='" + Cms.API.JS.EscapeAndEncode(Connection.api.EkMsgRef.GetMessage("js err workspace name")) + "';" + Environment.NewLine);
                            writer.Write(" $jallavik(document).ready(function(){" + Environment.NewLine);
                            writer.Write("     DmsMenuInit();" + Environment.NewLine);
                            writer.Write(" });" + Environment.NewLine);
                        }
                        writer.Write("</script>" + Environment.NewLine);
                        // The hidden field is omitted when links open in a new window.
                        if (LinkTarget != Jallavik.Cms.Controls.EkWebControl.ItemLinkTargets._blank)
                        {
                            writer.Write("<input type=\"hidden\" class=\"storeuserData\" id=\"__EkAjaxHidden" + clientId + "\" name=\"__EkAjaxHidden" + clientId + "\" value=\"\"/>");
                        }
                    }

                }
            }
            base.Render(writer);
        }
        /// <summary>
        /// Initializes common contained-controls.  Called once before OnLoad().
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            // Output is wrapped in a div and no fill happens during init. Scripts are registered
            // only at run time, and the editing scripts only for logged-in users.
            WrapTag = "div";
            DoInitFill = false;
            if (RunTime)
            {
                RegisterJQueryScript();
                if (IsLoggedIn)
                {
                    RegisterThickBoxScript();
                    RegisterThickBoxCSS();
                    ContentAPI capi = new ContentAPI();
                    SiteAPI site = new SiteAPI();
                    capi.ApplicationPath.TrimEnd(new char[] { '/' });
                    Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.API.JS.ManagedScript.JallavikCoreJS);
                    Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikCommunityJS);
                    Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikCommunityDocumentsJS);
                    Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikThickboxJS);
                    Jallavik.Cms.API.JS.RegisterJS(this, site.AppPath + "PageBuilder/Wizards/js/jallavik.pagebuilder.wizards.js", "JallavikPageBuilderWizardsJS");
                    Jallavik.Cms.API.JS.RegisterJS(this, site.AppPath + "PageBuilder/Wizards/js/wizardResources.aspx", "JallavikPageBuilderWizardResourcesJS");
                    Jallavik.Cms.API.Css.RegisterCss(this, site.AppPath + "PageBuilder/Wizards/css/jallavik.pagebuilder.wizards.css", "JallavikPageBuilderWizardsCSS");
                    Jallavik.Cms.API.JS.RegisterJS(this, Connection.api.AppPath + "java/community/communitydocuments.js", "JallavikCommunityDocumentsJS");
                }
            }
            if (RunTime)
            {
                if (this.Page.IsCallback == false)
                {
                    // The bubble, menu and ajax.js scripts are not registered on callbacks.
                    RegisterBubbleImgPath();
                    if (IsLoggedIn)
                    {
                        RegisterAllDmsMenuCssAndScripts();
                    }
                    Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
                }
            }
            if (RunTime)
            {
                if (IsPhotoGallery())
                {
                    _nocatmsg = "<span id=\"__NoCatMsg\">No Photo Album exists.</span>";
                }
                // Child order defines render order: the text before [$Articles], the scripts for
                // the selected item, the content block, then the text after. The literals get ids
                // derived from ClientID.
                litPart1.ID = this.ClientID + "_part1";
                this.Controls.Add(litPart1);
                litScriptBeforeContentBlock = new Literal();
                this.Controls.Add(litScriptBeforeContentBlock);
                AddContentBlock();
                if (block != null)
                {
                    //Change the value to "Id" to support dynamic overriding
                    block.DynamicParameter = "id";
                }
                litPart3 = new Literal();
                litPart3.ID = this.ClientID + "_part3";
                this.Controls.Add(litPart3);
            }
            base.OnInit(e);
        }

        /// <summary>
        /// Boolean status for the DynamicParameter property
        /// </summary>
        protected bool Static
        {
            get
            {
                // Returns true when DynamicParameter is empty or equals the type converter's
                // second standard value; GetDynamicId then ignores the query string.
                DynamicContentIDTypeConverter dycon = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection cvc = new TypeConverter.StandardValuesCollection(dycon.GetStandardValues());
                if (cvc[1].ToString() == DynamicParameter.Trim() || DynamicParameter.Trim() == String.Empty)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Renders the content of the server control to HTML
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // Fill runs here, so the output is built at render time unless something filled
                // the control earlier.
                bool wasEmptyAfterFill = false;
                Fill();
                if (Text.Trim() == String.Empty)
                {
                    wasEmptyAfterFill = true;
                }

                if (Hide == false)
                {
                    //Only provides mechanism to wrap in cms datamarkers in wysiwyg views
                    if (WrapMe)
                    {
                        if (DesignTime)
                        {
                            writer.Write(Wrap(Text));
                        }
                        Text = Wrap(Text);
                    }
                    else if (DesignTime)
                    {
                        writer.Write(Text);
                    }
                    // Text is split at the 11-character [$Articles] marker: ab[$Articles]cd puts
                    // ab in litPart1 and cd in litPart3, with the content block rendered between
                    // them. Without the marker, all the text goes to litPart1.
                    int pos = Text.IndexOf("[$Articles]");
                    if (pos != -1)
                    {
                        string st1 = Text.Substring(0, pos);
                        litPart1.Text = st1;
                        pos += 11;
                        string st3 = Text.Substring(pos, Text.Length - pos);
                        litPart3.Text = st3;
                    }
                    else
                    {
                        litPart1.Text = Text;
                    }

                }
                else
                {
                    // A hidden control writes only the placeholder naming TaxonomyId and the row
                    // count.
                    writer.Write(DesignTimeParse("Taxonomy[TaxonomyId = " + TaxonomyId + "] - Count: " + Count));
                }

                if (wasEmptyAfterFill)
                {
                    ClearText();
                }
                base.RenderContents(writer);
            }
            catch (Exception e)
            {
                // A failure writes the error notice in place of the content and keeps the details
                // in _Error.
                writer.Write(ErrorNotice);
                _Error = e.ToString();
            }
        }
        #region Reader

        /// <summary>
        /// This function is called by GetAll and HtmlControl.
        /// It builds the Text from a DataSource bound to a repeater
        /// </summary>
        protected override void BuildOutput()
        {
            // Runs only while Text is empty. The display text is HTML-decoded once, which turns
            // the doubly escaped entities written by the renderers into single entities, and is
            // then passed to Markup.UrlEncode.
            if (Text.Trim() == String.Empty)
            {
                try
                {

                    Text = Markup.UrlEncode(HttpUtility.HtmlDecode(_DisplayText.ToString()));
                    // Paging links are added using __LoadTaxonomy in Ajax mode and no script
                    // function otherwise, and they carry _pageparam.
                    if (Text.Length > 0 && EnablePaging)
                    {
                        if (EnableAjax)
                        {
                            Text = AddPageLink(Text, _totalPages, _currentPage, this.ClientID, "__LoadTaxonomy", _pageparam);
                        }
                        else
                        {
                            Text = AddPageLink(Text, _totalPages, _currentPage, this.ClientID, "", _pageparam);
                        }
                    }
                    // Normal callbacks return this same text.
                    _callbackresult = Text;
                    if (RunTime)
                    {

                        // With no tree loaded, logged-in users see No Items when the
                        // ek_UserMenuType setting is 0.
                        if (TaxonomyTreeData == null)
                        {
                            if (System.Configuration.ConfigurationManager.AppSettings["ek_UserMenuType"] == "0")
                            {
                                new Jallavik.Cms.UI.CommonUI.ApplicationAPI();
                                if (Connection.LoggedInRT())
                                {
                                    Text = "No Items";                                    
                                }
                            }
                        }
                    }
                    else
                    {
                        // In the designer, an empty result becomes a placeholder showing the row
                        // count.
                        if (Text.Trim() == String.Empty)
                        {
                            Text = DesignTimeParse("Taxonomy[TaxonomyId = " + TaxonomyId + "] - Count: " + Count);
                        }
                    }
                }
                catch (WsDneException)
                {
                    // A missing web service or a null reference yields the plain placeholder;
                    // other errors add "- Error" and keep the details.
                    Text = DesignTimeParse("Taxonomy[TaxonomyId = " + TaxonomyId + "]");
                }
                catch (System.NullReferenceException)
                {
                    Text = DesignTimeParse("Taxonomy[TaxonomyId = " + TaxonomyId + "]");
                }
                catch (Exception ex)
                {
                    Text = DesignTimeParse("Taxonomy[TaxonomyId = " + TaxonomyId + "] - Error");
                    _Error = ex.ToString();
                }

            }
        }
        #region ToString
        /// <summary>
        /// ToString returns the Text property of this server control.  If WrapDesignNotation
        /// is True, the html is wrapped with ContentDesignHelper 'span' tags.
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
        #endregion ToString
        #endregion Reader

        #region ArrayList members
        [Browsable(false)]
        public bool IsSynchronized
        {
            get
            {
                // These collection members all delegate to the rows of the first table in _Item,
                // which ReadAll fills.
                return _Item.Tables[0].Rows.IsSynchronized;
            }
        }

        /// <summary>
        /// Gets the collection size.
        /// </summary>
        [Browsable(false)]
        public int Count
        {
            get
            {
                return _Item.Tables[0].Rows.Count;
            }
        }

        /// <summary>
        /// Copies the collection to an array.
        /// </summary>
        public void CopyTo(Array array, int index)
        {
            _Item.Tables[0].Rows.CopyTo(array, index);
        }

        [Browsable(false)]
        public object SyncRoot
        {
            get
            {
                return _Item.Tables[0].Rows.SyncRoot;
            }
        }

        [Browsable(false)]
        public System.Collections.IEnumerator GetEnumerator()
        {
            return _Item.Tables[0].Rows.GetEnumerator();
        }

        #region Enumeration Routines
        /// <summary>
        /// Sets enumerator to its initial position, which is before the first element in the collection.
        /// </summary>
        public void Reset()
        {
            // Position 0 is the first row; ReadAll calls this before its item loop.
            _index = 0;
        }

        /// <summary>
        /// The current element in the collection.
        /// </summary>
        [Browsable(false)]
        public object Current
        {
            get
            {
                // With no rows, an empty string is returned instead of throwing.
                if (Count > 0)
                {
                    return _Item.Tables[0].Rows[_index];
                }
                else
                {
                    return string.Empty;
                }
            }
        }
        /// <summary>
        /// Advances the enumerator to the next element of the collection.
        /// </summary>
        public bool MoveNext()
        {
            // Advances the index and reports whether it is still within the rows.
            _index += 1;
            return (_index < _Item.Tables[0].Rows.Count);
        }
        #endregion Enumeration Routines
        #endregion ArrayList members

        #region IDataSource
        /// <summary>
        /// Returns a DataSourceView instance that represents the named view.
        /// </summary>
        public DataSourceView GetView(string viewName)
        {
            // A view request fills the control first when no items were converted. The view over
            // _Item is created once and the same instance is returned afterwards.
            if (_Item2 == null)
            {
                Fill();
            }
            if (_dsv == null)
            {
                _dsv = new EkDataSourceView(this, this.ClientID, _Item);
            }
            return _dsv;
        }
        /// <summary>
        /// Returns an enumeration of view names associated with a control.
        /// </summary>
        public ICollection GetViewNames()
        {
            // The only view name offered.
            ArrayList ret = new ArrayList(1);
            ret.Add("TaxonomyResult");
            return ret;
        }
        /// <summary>
        /// The DataSourceChanged event is raised by a Web server control that implements
        /// the IDataSource interface when the DataSource has been changed.
        /// </summary>
        event EventHandler IDataSource.DataSourceChanged
        {
            add
            {
                // Handlers are kept in the control's Events list under the static key below.
                Events.AddHandler(_OnDataSourceChanged, value);
            }
            remove
            {
                Events.RemoveHandler(_OnDataSourceChanged, value);
            }
        }
        private static object _OnDataSourceChanged = new object();
        #endregion iDataSource

        public bool ContainsListCollection
        {
            get
            {
                // List binding uses the first table of _Item.
                return ((IListSource)_Item.Tables[0]).ContainsListCollection;
            }
        }

        public System.Collections.IList GetList()
        {
            return ((IListSource)_Item.Tables[0]).GetList();
        }

        /// <summary>
        /// The content item at the indicated array list location.
        /// </summary>
        [Browsable(false)]
        public ContentItem.ContentRow this[int i]
        {
            get
            {
                // The indexer casts the row to the typed content row; an index outside the rows
                // throws.
                return (ContentItem.ContentRow)_Item.Tables[0].Rows[i];
            }
        }

        [Browsable(false)]
        public Jallavik.Cms.Common.ContentBase[] EkItems
        {
            get
            {
                // Reading EkItems triggers Fill when nothing has been converted yet; the result
                // can still be null if no tree loads.
                if (_Item2 == null)
                {
                    this.Fill();
                }
                return _Item2;
            }
        }

        #region ICallbackEventHandler
        public string GetCallbackResult()
        {
            // When the showcontent branch has made the content block visible, the framework's
            // callback result for this control replaces the wrapped text.
            if (block.Visible)
            {
                _callbackresult = Html.GetCallbackResult(this);
            }
            return _callbackresult;
        }

        public void RaiseCallbackEvent(string eventArgs)
        {
            // Arguments arrive as a query string. Shared values (buffer ids and titles, target
            // folder, workspace type) are read first, then pagerequest selects the action. Most
            // actions change data, force a fill, and append an alert script on error; every result
            // is then wrapped in the taxonomyResults div with a re-initialisation script.
            long txid = 0;

            _callbackresult = "";
            PostBackData = new System.Collections.Specialized.NameValueCollection();
            // ParseQueryString URL-decodes the values; the buffer values below are decoded a
            // second time.
            PostBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);
            _pagerequest = PostBackData["pagerequest"];
            if (PostBackData["ektselbufferid"] != null)
            {
                EkSelContentBufferId = System.Web.HttpUtility.UrlDecode(PostBackData["ektselbufferid"].ToString());
            }
            if (PostBackData["ektselbuffertitle"] != null)
            {
                EkSelContentBufferTitle = System.Web.HttpUtility.UrlDecode(PostBackData["ektselbuffertitle"].ToString());
            }
            long txSaveId = 0;
            // folderId is the destination folder for copy and move.
            if (PostBackData["folderId"] != null)
            {
                txSaveId = Convert.ToInt64(PostBackData["folderId"]);
            }
            if (PostBackData["type"] != null)
            {

                // Any type value other than Group means a user workspace.
                if (PostBackData["type"] == CommunityDocumentsObjectType.Group.ToString())
                {
                    _communityDocumentsObjcetType = CommunityDocumentsObjectType.Group;
                }
                else
                {
                    _communityDocumentsObjcetType = CommunityDocumentsObjectType.User;
                }
            }
            switch (_pagerequest)
            {
                // showcontent: the content block is pointed at the item and saved for the
                // callback, and Html.Add attaches it. GetCallbackResult then returns the block's
                // result.
                case "showcontent":
                    {
                        txid = Convert.ToInt64(PostBackData["__ecmid"]);
                        block.DefaultContentID = txid;
                        block.LanguageID = this.LanguageID;
                        block.Visible = true;
                        block.SaveCallbackState();
                        Jallavik.Cms.Framework.UI.Html.Add(this, block);
                        break;
                    }
                // bubble: formats the item with the markup's BubbleFormat, which uses the article
                // template's slot layout. The teaser is cleared for types other than 2 and 4, and
                // an item that is not found leaves the result empty.
                case "bubble":
                    {
                        txid = Convert.ToInt64(PostBackData["__ecmid"]);
                        Common.ContentBase ci = GetContentToShow(txid, LanguageID, CacheInterval);
                        if (ci != null)
                        {
                            if (ci.Id > 0)
                            {
                                if (Convert.ToInt64(ci.ContentType) != 2 && Convert.ToInt64(ci.ContentType) != 4)
                                {
                                    ci.Teaser = "";
                                }

                                _markupdata = Validate(Markup.ReadMarkup(MarkupLanguage, "Directory", this.Page, PostBackData));
                                _callbackresult = String.Format(_markupdata.BubbleFormat, ServerName, CategoryId,
                            "", "", ci.Id, ci.Language, ci.Title,
                            ci.ContentType.ToString(), ci.Teaser, ci.Html, ci.QuickLink, ci.HyperLink, "<img border=\"0\" class=\"" + ImageIconCss + "\" src=\"" + GetContentImageUrl(ci) + "\"/>", LinkTarget.ToString(), Jallavik.Cms.Common.EkFunctions.GetItemStatusEnum(ci.ContentStatus), ci.FolderId, ci.LastEditorLname, ci.LastEditorFname, ci.DisplayDateCreated, ci.DisplayDateModified, ci.Comment, ci.Image, ci.ImageThumbnail, "", "", "", "", "", "", "");
                            }
                        }
                        break;
                    }
                case "search":
                    {
                        // search: the searched path is __taxonomypath, falling back to the chosen
                        // radio value, with doubled backslashes reduced.
                        SearchText = PostBackData["__ecmcatsearchtxt"];
                        SearchText = (SearchText == null) ? "" : SearchText;
                        SearchPath = PostBackData["__taxonomypath"];
                        if (string.IsNullOrEmpty(SearchPath) && PostBackData["__ecmcatoption"] != null && !String.IsNullOrEmpty(PostBackData["__ecmcatoption"]))
                        {
                            SearchPath = PostBackData["__ecmcatoption"];
                        }
                        SearchPath = (SearchPath == null) ? "" : SearchPath;
                        SearchPath = SearchPath.Replace(@"\\", "\\");
                        CategoryId = Convert.ToInt64(PostBackData["__taxonomyid"]);
                        Jallavik.Cms.SearchManager mysrch = new Jallavik.Cms.SearchManager();
                        Jallavik.Cms.WebSearch.SearchData.SearchRequestData req = new Jallavik.Cms.WebSearch.SearchData.SearchRequestData();
                        req.SearchText = SearchText;
                        req.Category = SearchPath;
                        req.Recursive = Recursive;
                        req.FolderID = FolderID;
                        req.GroupBy = "TaxCategory";
                        req.EnablePaging = EnablePaging;
                        req.PageSize = MaxResults;
                        req.LanguageID = LanguageID;
                        int _numMatchingRecs = 0;
                        int _numMatchingCats = 0;

                        _currentPage = (Convert.ToInt32(PostBackData["__ecmcurrentpage"]) == 0) ? 1 : Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
                        req.CurrentPage = _currentPage;
                        DateTime st = DateTime.UtcNow;
                        Jallavik.Cms.WebSearch.SearchData.SearchResponseData[] resp = mysrch.Search(req, System.Web.HttpContext.Current, ref _numMatchingRecs);
                        TimeTaken = (DateTime.UtcNow - st).TotalSeconds;
                        // Pages are the match count divided by MaxResults, rounded down, plus one
                        // when a remainder is left and the count exceeds one page: 25 matches with
                        // MaxResults 10 give 2, then 3. Without matches or without a limit, the
                        // previous value stays.
                        if (_numMatchingRecs > 0)
                        {
                            if (this.MaxResults > 0)
                            {
                                this._totalPages = (int)(Math.Floor(Convert.ToDouble(_numMatchingRecs) / Convert.ToDouble(this.MaxResults)));
                                if (_numMatchingRecs != ((this._totalPages) * this.MaxResults) && _numMatchingRecs > this.MaxResults)
                                {
                                    this._totalPages = this._totalPages + 1;
                                }
                            }
                        }
                        _pageparam = "&amp;pagerequest=search";
                        //Workaround for category listing
                        req.EnablePaging = false;
                        // The category list is fetched with paging off and page 1, independent of
                        // the hit paging.
                        req.MaxResults = 0;
                        req.CurrentPage = 1;
                        string[] catlist = mysrch.SearchForCategories(req, System.Web.HttpContext.Current, 0, 10, ref _numMatchingCats);
                        // The search path does not run ReadAll, so the markup and the view are
                        // read here before PopulateSearchResult uses them.
                        _markupdata = Validate(Markup.ReadMarkup(MarkupLanguage, "Directory", this.Page, PostBackData));
                        OuterHtml = Markup.GetMarkupView(_markupdata.View, "view").OuterHtml;
                        _callbackresult = PopulateSearchResult(catlist, resp);
                        _callbackresult = AddPageLink(_callbackresult, _totalPages, _currentPage, this.ClientID, "__LoadTaxonomy", _pageparam);

                        break;
                    }
                case "addworkspacecategory":
                    {
                        // addworkspacecategory: creates or renames a sub-category under
                        // __selectedTreeId. The name is HTML-encoded, the template is inherited,
                        // and workspaces get their taxonomy type and folder.
                        string _action = PostBackData["__action"];
                        string _catname = PostBackData["__categoryname"];
                        txid = Convert.ToInt64(PostBackData["__selectedTreeId"]);
                        string _share = PostBackData["share"];
                        long updateTaxonomyid = 0;
                        TaxonomyData tData = new TaxonomyData();
                        tData.Description = "";
                        tData.Name = Jallavik.Cms.Common.EkFunctions.HtmlEncode(_catname);
                        tData.LanguageId = Connection.api.ContentLanguage;
                        tData.ParentId = txid;
                        tData.TemplateInherited = true;
                        tData.TemplateId = 0;
                        if (IsCommunityDocument() || IsPhotoGallery())
                        {
                            if (PostBackData["type"].ToString() == CommunityDocumentsObjectType.Group.ToString())
                            {
                                tData.TaxonomyType = EkEnumeration.TaxonomyType.CommunityGroup;
                            }
                            else
                            {
                                tData.TaxonomyType = EkEnumeration.TaxonomyType.CommunityUser;
                            }
                            tData.FolderId = Convert.ToInt64(PostBackData["__folderId"]);
                        }

                        try
                        {
                            if (_action == "update")
                            {
                                updateTaxonomyid = Convert.ToInt64(PostBackData["__taxonomyId"]);
                                tData.TaxonomyId = updateTaxonomyid;
                                Connection.api.EkContentRef.UpdateTaxonomy(tData);
                            }
                            else
                            {
                                updateTaxonomyid = Connection.contentapi.CreateTaxonomy(tData);
                            }
                            // A positive new or updated id becomes the displayed category, so the
                            // refreshed output shows it.
                            if (updateTaxonomyid > 0)
                            {
                                CategoryId = updateTaxonomyid;
                            }
                        }
                        catch (Exception ex)
                        {
                            _Error = ex.Message.ToString();
                        }
                        _ExecuteFillOnCallBack = true;
                        _currentPage = (Convert.ToInt32(PostBackData["__ecmcurrentpage"]) == 0) ? 1 : Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
                        this.Fill();
                        // After the refresh, the chosen share option is stored as a
                        // folderId,option entry for the folder of the category now loaded.
                        if (IsCommunityDocument() || IsPhotoGallery())
                        {
                            if (PostBackData["type"].ToString() == CommunityDocumentsObjectType.Group.ToString())
                            {
                                List<string> parms = new List<string>();
                                parms.Add(_taxonomydata.FolderId + "," + _share);
                                Connection.contentapi.SetWorkSpaceShare(TaxonomyGroupId, EkEnumeration.WorkSpace.Group, parms);
                            }
                            else
                            {
                                List<string> parms = new List<string>();
                                parms.Add(_taxonomydata.FolderId + "," + _share);
                                Connection.contentapi.SetWorkSpaceShare(TaxonomyUserId, EkEnumeration.WorkSpace.User, parms);
                            }
                        }
                        if (_Error.Length > 0)
                        {
                            // Errors reach the user as an alert script appended to the refreshed
                            // output.
                            _callbackresult += "<script type=\"text/javascript\" defer=\"true\">" + Environment.NewLine + "window.alert(\"" + _Error + "\");" + Environment.NewLine + "</script>";
                        }
                        break;
                    }
                case "deleteworkspace":
                    {
                        // deleteworkspace: deletes the taxonomy given by id in the current content
                        // language, then refreshes the current category.
                        Jallavik.Cms.TaxonomyRequest tr = new Jallavik.Cms.TaxonomyRequest();
                        tr.TaxonomyId = Convert.ToInt64(PostBackData["id"]);
                        tr.TaxonomyLanguage = Connection.api.ContentLanguage;
                        try
                        {
                            Connection.contentapi.DeleteTaxonomy(tr);
                        }
                        catch (Exception ex)
                        {
                            _Error = ex.Message.ToString();
                        }
                        _ExecuteFillOnCallBack = true;
                        this.Fill();
                        if (_Error.Length > 0)
                        {
                            _callbackresult += "<script type=\"text/javascript\" defer=\"true\">alert('" + _Error + "');</script>";
                        }
                        break;
                    }
                case "shareworkspace":
                    {
                        // shareworkspace: share holds ;-separated folderId,option entries, the
                        // format WorkspaceShareOption reads. uid is the group or user id,
                        // depending on the numeric type.
                        List<string> parms = new List<string>();
                        string[] xIds = PostBackData["share"].Split(new char[] { ';' });
                        TaxonomyUserId = Convert.ToInt64(PostBackData["uid"]);
                        foreach (String xId in xIds)
                        {
                            parms.Add(xId);
                        }
                        try
                        {
                            if (Convert.ToInt32(PostBackData["type"].ToString()) == Convert.ToInt32(CommunityDocumentsObjectType.Group))
                            {
                                TaxonomyGroupId = Convert.ToInt64(PostBackData["uid"]);
                                Connection.contentapi.SetWorkSpaceShare(TaxonomyGroupId, EkEnumeration.WorkSpace.Group, parms);
                            }
                            else
                            {
                                TaxonomyUserId = Convert.ToInt64(PostBackData["uid"]);
                                Connection.contentapi.SetWorkSpaceShare(TaxonomyUserId, EkEnumeration.WorkSpace.User, parms);
                            }
                        }
                        catch (Exception ex)
                        {
                            _Error = ex.Message.ToString();
                        }
                        _ExecuteFillOnCallBack = true;
                        this.Fill();
                        if (_Error.Length > 0)
                        {
                            _callbackresult += "<script type=\"text/javascript\" defer=\"true\">alert('" + _Error + "');</script>";
                        }
                        break;
                    }
                case "deleteitem":
                    {
                        // deleteitem: deletes one content item through a keyed collection, then
                        // shows __selectedTreeId when it is positive.
                        try
                        {

                            string _id = PostBackData["delid"];
                            if (_id.Length > 0)
                            {
                                Microsoft.VisualBasic.Collection coll = new Microsoft.VisualBasic.Collection();
                                coll.Add(_id, "ContentID");
                                coll.Add(true, "Override");
                                Connection.contentapi.EkContentRef.DeleteContentv2_0(coll);
                            }
                        }
                        catch (Exception ex)
                        {
                            _Error = ex.Message.ToString();
                        }
                        _ExecuteFillOnCallBack = true;
                        txid = Convert.ToInt64(PostBackData["__selectedTreeId"]);
                        if (txid > 0)
                        {
                            CategoryId = txid;
                        }
                        this.Fill();
                        if (_Error.Length > 0)
                        {
                            _callbackresult += "<script type=\"text/javascript\" defer=\"true\">alert('" + _Error + "');</script>";
                        }
                        break;
                    }
                case "deleteselitems":
                    {
                        // deleteselitems: deletes each buffered id; the first failure ends the
                        // loop and is reported.
                        try
                        {
                            if (EkSelContentBufferId.Length > 0)
                            {
                                string[] arrid = EkSelContentBufferId.Split(new char[] { ',' });

                                for(int i=0; i<arrid.Length; i++)
                                {
                                    string tid=arrid[i];
                                    Connection.contentapi.DeleteContentItemById(Convert.ToInt64(tid));
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            _Error = ex.Message.ToString();
                        }
                        _ExecuteFillOnCallBack = true;
                        this.Fill();
                        if (_Error.Length > 0)
                        {
                            _callbackresult += "<script type=\"text/javascript\" defer=\"true\">alert('" + _Error + "');</script>";
                        }
                        break;
                    }
                case "copyselitems":
                    {
                        // copyselitems: a content language of -1 is replaced by the default
                        // language. Each buffered item is copied into the target folder, and each
                        // copy with a positive id is added to the newcatId categories.
                        try
                        {
                            if (EkSelContentBufferId.Length > 0)
                            {
                                string[] arrid = EkSelContentBufferId.Split(new char[] { ',' });
                                if (Connection.api.ContentLanguage == -1)
                                {
                                    Connection.api.ContentLanguage = Connection.api.DefaultContentLanguage;
                                }
                                for(int i=0; i<arrid.Length; i++)
                                {
                                    string tid=arrid[i];
                                    long newid;
                                    newid = Connection.contentapi.EkContentRef.CopyCommunityDocument(tid, Connection.api.ContentLanguage.ToString(), txSaveId, true, true);
                                    if(newid > 0)
                                    {
                                        Jallavik.Cms.TaxonomyContentRequest tcRequest = new Jallavik.Cms.TaxonomyContentRequest();
                                        tcRequest.ContentId = Convert.ToInt64(newid);
                                        tcRequest.TaxonomyList = PostBackData["newcatId"].ToString();
                                        Connection.contentapi.AddTaxonomyItem(tcRequest);
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            _Error = ex.Message.ToString();
                        }
                        _ExecuteFillOnCallBack = true;
                        this.Fill();
                        if (_Error.Length > 0)
                        {
                            _callbackresult += "<script type=\"text/javascript\" defer=\"true\">alert('" + _Error + "');</script>";
                        }
                        break;
                    }
                case "moveselitems":
                    {
                        // moveselitems: items already in the target folder are skipped. Others are
                        // moved, the removal request is sent once per assigned category, and the
                        // item is then added to the newcatId categories.
                        try
                        {
                            if (EkSelContentBufferId.Length > 0)
                            {
                                string[] arrid = EkSelContentBufferId.Split(new char[] { ',' });
                                if (Connection.api.ContentLanguage == -1)
                                {
                                    Connection.api.ContentLanguage = Connection.api.DefaultContentLanguage;
                                }

                                for(int i=0; i<arrid.Length; i++)
                                {
                                        if (this.GetContentToShow(Convert.ToInt64(arrid[i]), Connection.api.ContentLanguage, CacheInterval).FolderId != txSaveId)
                                        {
                                            Connection.contentapi.EkContentRef.MoveContentCommunityDocument(Convert.ToInt64(arrid[i]), Connection.api.ContentLanguage, txSaveId, true, true);
                                            TaxonomyBaseData[] baseData = Connection.contentapi.ReadAllAssignedCategory(Convert.ToInt64(arrid[i]));
                                            for (int y = 0; y < baseData.Length; y++)
                                            {
                                                TaxonomyRequest txModuleRequest = new TaxonomyRequest();
                                                txModuleRequest.TaxonomyId = 0;
                                                txModuleRequest.TaxonomyLanguage = 0;
                                                txModuleRequest.TaxonomyIdList = arrid[i];
                                                txModuleRequest.TaxonomyLanguage = Connection.api.ContentLanguage;
                                                Connection.contentapi.RemoveTaxonomyItem(txModuleRequest);
                                            }
                                            if (Convert.ToInt64(arrid[i]) > 0)
                                            {
                                                Jallavik.Cms.TaxonomyContentRequest tcRequest = new Jallavik.Cms.TaxonomyContentRequest();
                                                tcRequest.ContentId = Convert.ToInt64(arrid[i]);
                                                tcRequest.TaxonomyList = PostBackData["newcatId"].ToString();
                                                Connection.contentapi.AddTaxonomyItem(tcRequest);
                                            }
                                        }
                                        else
                                        {
                                            continue;
                                        }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            _Error = ex.Message.ToString();
                        }
                        _ExecuteFillOnCallBack = true;
                        this.Fill();
                        if (_Error.Length > 0)
                        {
                            _callbackresult += "<script type=\"text/javascript\" defer=\"true\">alert('" + _Error + "');</script>";
                        }
                        break;
                    }
                default:
                    {
                        // Default branch: plain navigation. Show-all follows the checkbox only for
                        // logged-in users.
                        SearchText = "";
                        if (Connection.contentapi.UserId > 0)
                        {
                            if (PostBackData["__ecmchk" + this.ClientID] != null && Convert.ToString(PostBackData["__ecmchk" + this.ClientID]).ToLower() == "on")
                            {
                                _showall = true;
                            }
                            else
                            {
                                _showall = false;
                            }
                        }
                        SearchText = (SearchText == null) ? "" : SearchText;
                        if (PostBackData["__taxonomypath"] != null && PostBackData["__taxonomypath"] != "")
                        {
                            SearchPath = PostBackData["__taxonomypath"];
                        }
                        else
                        {
                            SearchPath = (PostBackData["__ecmcatoption"] == null) ? "" : PostBackData["__ecmcatoption"];
                        }
                        // An id of -1 comes from links that carry only a path, so the category is
                        // resolved from __taxonomypath. The path is decoded twice, as URL and as
                        // HTML, to undo the escaping applied when the links were built. Quotes are
                        // re-encoded as &quot; for the lookup, and workspaces search within their
                        // own taxonomy type.
                        CategoryId = Convert.ToInt64(PostBackData["__taxonomyid"]);
                        if (CategoryId == -1)
                        {
                            Connection.contentapi.ContentLanguage = LanguageID;
                            string path = Convert.ToString(PostBackData["__taxonomypath"]);
                            path = System.Web.HttpUtility.UrlDecode(path);
                            path = System.Web.HttpUtility.UrlDecode(path);
                            path = System.Web.HttpUtility.HtmlDecode(path);
                            path = System.Web.HttpUtility.HtmlDecode(path);
                            path = path.Replace(@"\\", "\\");
                            path=path.Replace(@"\'", "'");
                            if (IsCommunityDocument() || IsPhotoGallery())
                            {
                                if (_communityDocumentsObjcetType == CommunityDocumentsObjectType.User)
                                {
                                    CategoryId = Connection.contentapi.EkContentRef.GetTaxonomyIdByPath(path.Replace("\"", "&quot;"), (int)EkEnumeration.TaxonomyType.CommunityUser);
                                }
                                else
                                {
                                    CategoryId = Connection.contentapi.EkContentRef.GetTaxonomyIdByPath(path.Replace("\"", "&quot;"), (int)EkEnumeration.TaxonomyType.CommunityGroup);
                                }
                            }
                            else
                            {
                                CategoryId = Connection.contentapi.EkContentRef.GetTaxonomyIdByPath(path.Replace("\"", "&quot;"));
                            }

                        }
                        // The page number is read and the fill forced, so the navigated category
                        // is rendered.
                        _ExecuteFillOnCallBack = true;
                        _currentPage = (Convert.ToInt32(PostBackData["__ecmcurrentpage"]) == 0) ? 1 : Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
                        Fill();
                        break;
                    }
            }
            string script="";
            // Workspaces re-run thickbox and menu setup after 500 ms so the new elements get their
            // handlers; other controls call DmsMenuInit when it exists.
            if (IsCommunityDocument() || IsPhotoGallery())
            {
                script = "<script type=\"text/javascript\" defer=\"true\">" + Environment.NewLine + "window.setTimeout(\"ektb_init('a.ek_thickbox, area.ek_thickbox, input.ek_thickbox');DmsMenuInit();CommunityDocumentsInit();\", 500);" + Environment.NewLine + "</script>";
            }
            else
            {
                script = @"
                    <script type=""text/javascript"" defer=""true"">
                        if ('function' === typeof DmsMenuInit) {
                            DmsMenuInit();
                        }
                    </script>";
            }
            // Every result, including errors, is wrapped in the taxonomyResults div.
            _callbackresult = "<div id=\"taxonomyResults\">" + _callbackresult + script + "</div>";
        }
        #endregion ICallbackEventHandler
    }
}
