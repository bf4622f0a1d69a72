/*
 * Renders a community directory search form for users and groups, and answers client callbacks
 * with search results or the status of a single result. On a normal request, OnInit and
 * BuildOutput register CSS and a per-instance script block. BuildSearchUI then writes either
 * built-in HTML, when DisplayXslt is 'basic community search', or an XSLT transform of a settings
 * XML document. On a callback, RaiseCallbackEvent parses query-string style arguments into fields,
 * DoSearch turns them into metadata filters and runs the search, and BuildSearchResult renders the
 * rows as HTML or as XML plus XSLT, which GetCallbackResult returns. Add-friend and join-group
 * callbacks instead change membership and return status markup for one result cell. Per-instance
 * caches for the user id, the friend lists and profile-visibility answers sit in fields shared by
 * these methods.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.Collections;
    using System.Collections.Specialized;
    using System.ComponentModel;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Xml;

    /// <summary>
    /// Community search server control
    /// </summary>
    [DefaultProperty("DefaultCommunitySearchID")]
    [ToolboxData("<{0}:CommunitySearch runat=server></{0}:CommunitySearch>")]
    [Obsolete()]
    public class CommunitySearch : EkXsltWebPart, ICallbackEventHandler
    {
        #region Declarations

        // community search values
        private Jallavik.Cms.UserSearchData[] _communitySearchResults; // search results, if any
        /// <summary>
        /// Cache filled by AppImgPath on first use at run time. Any null or empty value counts as
        /// not yet loaded, so the path is read again from the connection until a non-empty value is
        /// stored.
        /// </summary>
        private string _imgPath = string.Empty;                      // saves the image path to speed up reloads
        private string _displayXslt = null;                          // xslt file path
        private string _Text = string.Empty;
        /// <summary>
        /// ToString passes Text through Wrap while this is true. No member of this class changes
        /// it.
        /// </summary>
        private bool _WrapMe = true;                                 // test assign HTML, include wrapper tag on ToString

        private EkWebControl.ItemLinkTargets _templateLinkTarget = EkWebControl.ItemLinkTargets._self; // target for generated links (profile icons)
        private bool _membersOnly = false;                           // if true, search members only
        /// <summary>
        /// Ids of the current user's pending friends, loaded by IsAPendingFriend. Null or an empty
        /// array both count as not loaded, so an empty list is looked up again on the next check.
        /// </summary>
        private long[] _myPendingFriends = null;
        /// <summary>
        /// Ids of users the current user has sent invites to, loaded by IsARequestedFriend with the
        /// same caching rule as the pending list.
        /// </summary>
        private long[] _myRequestedFriends = null;
        /// <summary>
        /// Backing cache for the UserId property. Zero means not yet looked up, or a lookup that
        /// returned zero, so reads keep querying the connection until a non-zero id is stored.
        /// </summary>
        private long _userId = 0;
        /// <summary>
        /// Always one of full, nonprivate, nonprivate-authenticated or none once it passes through
        /// the ResultProfile setter. FitsResultProfile compares against these exact lowercase
        /// strings.
        /// </summary>
        private string _resultProfile = "nonprivate-authenticated";
        private string _locationImage = string.Empty;
        /// <summary>
        /// Response text for the ASP.NET callback. RaiseCallbackEvent sets it and GetCallbackResult
        /// returns it, so it holds only the result of the latest callback on this instance.
        /// </summary>
        private string _callbackresult = string.Empty;
        private int _currentPage = 1;                                // current page of search results (if paging)
        private int _pageSize = 10;                                  // page size, 10 by default
        /// <summary>
        /// DoSearch recomputes both values after each search. BuildSearchResult enables a paging
        /// button only when its value differs from _currentPage.
        /// </summary>
        private int _prevPage = 1;                                   // prev page, for paging
        private int _nextPage = 1;                                   // next page, for paging
        private string _ajaxImage = string.Empty;
        /// <summary>
        /// True when DisplayXslt is 'basic community search'. It selects the built-in HTML for the
        /// form, the result table and the status replies; when false, those outputs go through XML
        /// plus XSLT.
        /// </summary>
        private bool _basicStringMode = true;
        /// <summary>
        /// Not validated. It is emitted lowercased into the client script through SetStartingTab.
        /// </summary>
        private string _startingTab = "basic";
        private bool _showNameEmail = true;

        private long _userTaxonomyID = 0;
        private long _groupTaxonomyID = 0;
        private bool _returnFriendsOnly = false;
        private string _searchHash = string.Empty;
        private string _markupLanguage = string.Empty;

        /// <summary>
        /// Basic-mode text taken from the __searchtext callback argument. DoSearch copies it into
        /// _usr.SearchText.
        /// </summary>
        private string _searchString = string.Empty;
        /// <summary>
        /// Parallel arrays: the text at index i belongs to the type at index i. DoSearch uses the
        /// user pair only when both arrays are non-null, non-empty and of equal length; the group
        /// pair below follows the same rule.
        /// </summary>
        private string[] _userSearchTextItems = null;
        private string[] _userSearchTypes = null;
        private string[] _groupSearchTextItems = null;
        private string[] _groupSearchTypes = null;

        /// <summary>
        /// A single request object reused by every DoSearch call on this instance. Values set by an
        /// earlier call, such as FriendsOnly or IsUserBasicSearch, stay in place unless a later
        /// call overwrites them.
        /// </summary>
        private Jallavik.Cms.WebSearch.SearchData.SearchRequestData _usr = new Jallavik.Cms.WebSearch.SearchData.SearchRequestData();
        private bool _enableMap = true;
        /// <summary>
        /// Null while the map is disabled. It is created by CreateMapControl and placed on the page
        /// by AddMapControl.
        /// </summary>
        private Map _map = null;
        private Jallavik.Cms.UserAPI _userAPI = null;
        /// <summary>
        /// Caches FitsResultProfile answers under a key made of the user id and the privacy flag,
        /// for example '42_True'. This avoids repeated friend and login checks for the same row.
        /// </summary>
        private Hashtable _profileHash = null;
        /// <summary>
        /// Set of the current user's friend ids as strings, loaded in one call by the first
        /// IsAFriend check.
        /// </summary>
        private Hashtable _friendsHash = null;
        private bool _useMsAjax = false;
        /// <summary>
        /// Set during a callback when the user search types contain all_users. DoSearch uses it to
        /// decide which expirytype filters to add.
        /// </summary>
        private bool _getAll = false;
        private bool _mouseOverInfo = true;
        private bool _searchPrivate = true;
        private int _maxTagCount = 5;
        private bool _unauthorizedSearching = true;
        /// <summary>
        /// Comma-separated taxonomy paths taken from __resfiltcats. Each path becomes an 'and'
        /// taxcategory filter when EnableFilteringResults is on.
        /// </summary>
        private string _resultFilteringCategories = string.Empty;
        /// <summary>
        /// After a search, holds the checkbox tree markup built by MakeTreeViewMarkUp from the
        /// matching categories. It is written into both the HTML result and the XML result.
        /// </summary>
        private string _resultFilteringCategoryXml = string.Empty;
        /// <summary>
        /// Comma-separated user category paths from __usercat. The group categories field below is
        /// filled from __groupcat in the same way.
        /// </summary>
        private string _userCategories = string.Empty;
        private string _groupCategories = string.Empty;
        /// <summary>
        /// Defaults to the managed style sheet's name. AddCssLink recognises that name and
        /// registers the managed sheet instead of treating the value as a file path.
        /// </summary>
        private string _stylesheet = Jallavik.Cms.API.Css.ManagedStyleSheet.CommunitySearch.ToString();
        private string _templateUserProfile = string.Empty;
        private string _templateGroupProfile = string.Empty;
        /// <summary>
        /// Shared fallback parameter name. Row links use it only when the user-specific or
        /// group-specific name is left at 'id'.
        /// </summary>
        private string _templateParamName = "id";
        private string _templateUserParamName = "id";
        private string _templateGroupParamName = "id";

        // taxonomy categories
        private string _treeformat = string.Empty;
        /// <summary>
        /// Item format strings for the category tree XML. GetCategoryXML assigns them before it
        /// calls CreateSubCategory, which reads them.
        /// </summary>
        private string _treechildformat = string.Empty;
        /// <summary>
        /// Filled by reference from GetMapCategory, then backslash-doubled. It is reset to empty
        /// when no categories load.
        /// </summary>
        private string _categoryPath = string.Empty;

        // is this an advanced (not basic) search
        private bool _advancedSearchMode = true;

        /// <summary>
        /// Profile page used for map links when the user or group template is empty.
        /// </summary>
        private string _mapUserProfileUrl = string.Empty;
        private bool _enableUsersResults = true;
        private bool _enableGroupResults = true;
        private bool _enableFilteringResults = true;
        private bool _infoBoxShowsEmail = false;
        /// <summary>
        /// Comma-separated ids of custom user properties. GetCustomUserPropertiesHtml and
        /// GetCustomUserPropertiesXml parse it, and a non-numeric entry makes those calls return an
        /// empty string.
        /// </summary>
        private string _customPropertyID = string.Empty;
        private bool _mouseOutHidesInfo = true;
        /// <summary>
        /// Per-row scratch values. The result builders set them for each result before building
        /// links, and JsonFormatUserData overwrites parameterName when it is called later in the
        /// same row.
        /// </summary>
        private string aliasUrl = string.Empty;
        private string parameterName = string.Empty;
        #endregion

        #region Constructor

        /// <summary>
        /// Initializes all properties
        /// </summary>
        public CommunitySearch() 
        {
            // WrapTag and _appPath belong to the base control. Clearing _appPath makes AppPath
            // reload it from the connection on first use.
            WrapTag = "div";
            _appPath = string.Empty;

            // Fresh documents mean that the XmlDoc and XsltDoc getters, GetDocXml and GetDocXsl
            // never start from null.
            _Doc = new XmlDocument();
            _XsltDoc = new XmlDocument();
            _profileHash = new Hashtable();

            // Assigning through the setters applies their side effects. LoadingImage and
            // DisplayXslt prefix the default file names with the image folder or xslt folder,
            // DisplayXslt also sets _basicStringMode, and each setter calls SetDirty.
            LoadingImage = "ajax-loader_circle_lg.gif";
            DisplayXslt = "CommunitySearchDirectory.xsl";
            // Goes through the setter, which lowercases and checks the value.
            ResultProfile = "nonprivate-authenticated";
            // At design time AppImgPath returns an empty string, so only the bare file name is
            // kept here.
            _locationImage = AppImgPath() + "earth_find24.gif";
            _mapUserProfileUrl = "workarea/UserProfile.aspx";
        }

        #endregion

        #region Properties
        /// <summary>
        /// Sets how to treat the personal tag and profile links;
        /// </summary>
        [Category("Jallavik")]
        [Description("The target attribute of the personal-tag and profile links (_blank, _self, _parent or _top), to select opening in the same window, a popup, etc.")]
        [System.ComponentModel.DefaultValue(Jallavik.Cms.Controls.EkWebControl.ItemLinkTargets._self)]
        public EkWebControl.ItemLinkTargets TemplateTarget
        {
            get
            {
                return (_templateLinkTarget);
            }
            set
            {
                // The lowercased enum name is later written as the target attribute of profile
                // links, for example '_blank'.
                _templateLinkTarget = value;
                SetDirty();
            }
        }

        /// <summary>
        /// Sets the image while Ajax is fetching data.
        /// </summary>
        [Category("Jallavik")]
        [TypeConverter(typeof(System.String))]
        [Description(" Image to show while Ajax is fetching data (defaults to \"ajax-loader_circle_lg.gif\").")]
        [DefaultValue("ajax-loader_circle_lg.gif")]
        public string LoadingImage
        {
            get
            {
                return _ajaxImage;
            }
            set
            {
                _ajaxImage = value;
                // Only the default file name is expanded. 'ajax-loader_circle_lg.gif' becomes
                // AppImgPath() followed by that name; any other value is used unchanged as the
                // image URL.
                if ("ajax-loader_circle_lg.gif" == _ajaxImage)
                {
                    _ajaxImage = AppImgPath() + _ajaxImage;
                }
                SetDirty();
            }
        }

        /// <summary>
        /// The tab to show as selected, when the control is first rendered: choose from 'basic', 'advanced' or 'location'.
        /// </summary>
        [Category("Jallavik")]
        [TypeConverter(typeof(System.String))]
        [Description("The tab to show as selected, when the control is first rendered: choose from 'basic', 'advanced' or 'location'.")]
        [DefaultValue("basic")]
        public string StartingTab
        {
            get
            {
                return _startingTab;
            }
            set
            {
                // Not checked against the three documented tabs. GetInitializationJavascript
                // lowercases it and passes it to the client.
                _startingTab = value;
                SetDirty();
            }
        }

        /// <summary>
        /// Gets/Sets the Xslt to use to render the control
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        Description("The Xslt to use to render the control (optional)"),
        System.ComponentModel.TypeConverter(typeof(Jallavik.Cms.Controls.XsltCommunitySearchTypeConverter)),
        System.ComponentModel.DefaultValue("CommunitySearchDirectory.xsl")]
        public override string DisplayXslt
        {
            set
            {
                // The path and dirty work runs only when the value changes. If a null value
                // differs from the current one, the ToLower call below throws.
                if (_displayXslt != value)
                {
                    _displayXslt = value;
                    // Only the two built-in names, compared case-insensitively after trimming, get
                    // the xslt folder prefix. For example 'CommunitySearch.xsl' becomes
                    // AppXslPath() + 'CommunitySearch.xsl'; custom names are kept as given.
                    if ("communitysearch.xsl" == _displayXslt.ToLower().Trim() || "communitysearchdirectory.xsl" == _displayXslt.ToLower().Trim())
                    {
                        _displayXslt = AppXslPath() + _displayXslt;
                    }
                    SetDirty();
                    DesignTimeFill();
                }
                // Recomputed on every assignment, even an unchanged one. The special value 'basic
                // community search' switches the control to its built-in HTML rendering instead of
                // loading an XSLT file.
                _basicStringMode = "basic community search" == _displayXslt.ToLower().Trim();

            }
            get
            {
                return _displayXslt;
            }
        }

        /// <summary>
        /// (Depreciated)
        /// </summary>
        public override XmlDocument XmlDoc
        {
            get
            {
                // At design time an empty document gets a bare root element so the designer has
                // XML to work with. At run time the document is returned as it is.
                if (DesignTime)
                {
                    // force initialization for proper rendering at design-time
                    if (_Doc.InnerXml.Trim().Length == 0)
                    {
                        _Doc.LoadXml("<?xml version=\"1.0\" encoding=\"utf-8\"?><root></root>");
                    }
                }
                return _Doc;
            }
            set
            {
                SetDirty();
                _Doc = value;
            }
        }

        /// <summary>
        /// (Depreciated)
        /// </summary>
        public override XmlDocument XsltDoc
        {
            get
            {
                // Same design-time guard as XmlDoc, applied to the XSLT document.
                if (DesignTime)
                {
                    // force initialization for proper rendering at design-time
                    if (_XsltDoc.InnerXml.Trim().Length == 0)
                    {
                        _XsltDoc.LoadXml("<?xml version=\"1.0\" encoding=\"utf-8\"?><root></root>");
                    }
                }
                return _XsltDoc;
            }
            set
            {
                SetDirty();
                // Assigning an XSLT document also flags the display XSLT as changed, in addition
                // to marking the control dirty.
                DisplayXsltDirty = true;
                _XsltDoc = value;
            }
        }

        /// <summary>
        /// The EkML file that manages the display of this server control
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(System.String)),
        Description("Enter the name of an EkML file that manages the display of this server control."),
        System.ComponentModel.DefaultValue("")]
        public string MarkupLanguage
        {
            set
            {
                SetDirty();
                _markupLanguage = value;
                DesignTimeFill();
            }
            get
            {
                return _markupLanguage;
            }
        }

        /// <summary>
        /// Length of time the data in the control's cache is available, in seconds
        /// </summary>
        [Browsable(false),
        System.Obsolete("CacheInterval is not supported by this control."),
        TypeConverter(typeof(double)),
        System.ComponentModel.DefaultValue("0"),
        Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred).")]
        public double CacheInterval
        {
            set
            {
                if (_cacheIntervalValue != value)
                {
                    _cacheIntervalValue = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
            get
            {
                return (_cacheIntervalValue);
            }
        }
        /// <summary>
        /// Gets or sets the path of the CSS file used by this control
        /// </summary>
        [Category("Jallavik"),
        Description("Allows selecting a different CSS file for the community search server control."),
        TypeConverter(typeof(System.String)),
        DefaultValue("csslib/CommunitySearch.css")]
        public string Stylesheet
        {
            set
            {
                // No SetDirty call here. AddCssLink reads the value during OnInit and again in
                // BuildOutput.
                _stylesheet = value;
            }
            get
            {
                return _stylesheet;
            }
        }

        /// <summary>
        /// Gets or sets the User Profile template, found in the site's root directory
        /// </summary>
        [Category("Jallavik"),
        Description("The  path of the user profile template. This path can be relative to the site."),
        TypeConverter(typeof(System.String))]
        [System.ComponentModel.DefaultValue("")]
        public string TemplateUserProfile
        {
            set
            {
                // Null is turned into an empty string so the Length checks in the row builders and
                // map code don't throw.
                if (value != null)
                {
                    _templateUserProfile = value;
                }
                else
                {
                    _templateUserProfile = string.Empty;
                }
                // Keeps an existing map in step. An empty template makes the map fall back to
                // _mapUserProfileUrl for its links.
                if (_map != null)
                {
                    _map.TemplateUserProfile = _templateUserProfile.Length > 0 ? _templateUserProfile : _mapUserProfileUrl;
                }

                SetDirty();
            }
            get
            {
                return _templateUserProfile;
            }
        }

        /// <summary>
        /// Gets or sets the Community Group template, found in the site's root directory
        /// </summary>
        [Category("Jallavik"),
        Description("The path of the community group template. This path can be relative to the site."),
        TypeConverter(typeof(System.String))]
        [System.ComponentModel.DefaultValue("")]
        public string TemplateGroupProfile
        {
            set
            {
                if (value != null)
                {
                    _templateGroupProfile = value;
                }
                else
                {
                    _templateGroupProfile = string.Empty;
                }
                SetDirty();
            }
            get
            {
                return _templateGroupProfile;
            }
        }

        /// <summary>
        /// Gets or sets user ID Querystring parameter, the parameter sent to the template page defined in the TemplateUserProfile property, when a user clicks the location (map) icon associated with a search result
        /// </summary>
        [Category("Jallavik"),
        Description("Gets or sets a Querystring parameter for the ID of users or groups that are returned in the search results. This parameter is passed to the template page defined in the TemplateUserProfile or TemplateGroupProfile property when a user clicks the Location (map) icon associated with a search result."),
        Obsolete("Use TemplateUserParamName property to set the Querystring parameter for the ID of users and TemplateGroupParamName property to set the Querystring parameter for the ID of groups."),
        TypeConverter(typeof(System.String))]
        [System.ComponentModel.DefaultValue("id")]
        public string TemplateParamName
        {
            set
            {
                // An empty string is ignored and the previous name is kept. Null is not equal to
                // string.Empty, so it is stored as given.
                if (value != string.Empty)
                {
                    _templateParamName = value;
                }
                SetDirty();
            }
            get
            {
                return _templateParamName;
            }
        }

        /// <summary>
        /// Gets or sets user ID Querystring parameter, the parameter sent to the template page defined in the TemplateUserProfile property, when a user clicks the location (map) icon associated with a search result
        /// </summary>
        [Category("Jallavik"),
        Description("Gets or sets a Querystring parameter for the ID of users that are returned in the search results. This parameter is passed to the template page defined in the TemplateUserProfile property when a user clicks the Location (map) icon associated with a search result."),
        TypeConverter(typeof(System.String))]
        [System.ComponentModel.DefaultValue("id")]
        public string TemplateUserParamName
        {
            set
            {
                // Same rule as TemplateParamName: an empty string keeps the old value.
                if (value != string.Empty)
                {
                    _templateUserParamName = value;
                }
                SetDirty();
            }
            get
            {
                return _templateUserParamName;
            }
        }

        /// <summary>
        /// Gets or sets group ID Querystring parameter, the parameter sent to the template page defined in the TemplateGroupProfile property, when a user clicks the location (map) icon associated with a search result
        /// </summary>
        [Category("Jallavik"),
        Description("Gets or sets a Querystring parameter for the ID of groups that are returned in the search results. This parameter is passed to the template page defined in the TemplateGroupProfile property when a user clicks the Location (map) icon associated with a search result."),
        TypeConverter(typeof(System.String))]
        [System.ComponentModel.DefaultValue("id")]
        public string TemplateGroupParamName
        {
            set
            {
                if (value != string.Empty)
                {
                    // Same rule for the group parameter name.
                    _templateGroupParamName = value;
                }
                SetDirty();
            }
            get
            {
                return _templateGroupParamName;
            }
        }

        /// <summary>
        /// Limits results for security; when true, search only returns members. When false, returns members and CMS uers.
        /// </summary>
        [Category("Jallavik"),
        Description("Allows limiting results for security; When true, search only returns members. When false, returns members and CMS uers."),
        TypeConverter(typeof(System.Boolean))]
        [System.ComponentModel.DefaultValue("false")]
        public bool MembersOnly
        {
            set
            {
                _membersOnly = value;
                // Pushed into an existing map so the Location tab applies the same member
                // restriction as the result list.
                if (_map != null)
                {
                    _map.MembersOnly = value;
                }
                SetDirty();
            }
            get
            {
                return (_membersOnly);
            }
        }

        /// <summary>
        /// If true, populates the drop-down list with additional options; First Name, Last Name, email.
        /// </summary>
        [Category("Jallavik"),
        Description("When the property is set to true, populates the drop-down list with additional options; First Name, Last Name, email."),
        TypeConverter(typeof(System.Boolean))]
        [System.ComponentModel.DefaultValue("true")]
        public bool ShowNameEmail
        {
            set
            {
                _showNameEmail = value;
                SetDirty();
            }
            get
            {
                return (_showNameEmail);
            }
        }

        /// <summary>
        /// Maximum number of personal tags to show for each user? (for each item found via the search)
        /// </summary>
        [Category("Jallavik"),
        Description("The maximum number of personal tags to show for each user in the search results."),
        TypeConverter(typeof(System.Int32))]
        [System.ComponentModel.DefaultValue("5")]
        public int MaxTagCount
        {
            set
            {
                _maxTagCount = value;
                SetDirty();
            }
            get
            {
                return (_maxTagCount);
            }
        }

        /// <summary>
        /// Gets or sets the Result Profile.
        /// </summary>
        [Category("Jallavik"),
        Description(" This property will display the information of users or friends based on the state of the user who is seeking the information."),
        TypeConverter(typeof(Jallavik.Cms.Controls.ResultProfileCommunitySearchTypeConverter))]
        [System.ComponentModel.DefaultValue("nonprivate-authenticated")]
        public string ResultProfile
        {
            set
            {
                // Lowercased and limited to four values; anything else becomes 'full'. For example
                // 'NonPrivate' is stored as 'nonprivate', while 'private' becomes 'full'. A null
                // value throws at ToLower.
                _resultProfile = value.ToLower();
                if ("full" != _resultProfile && "nonprivate" != _resultProfile && "nonprivate-authenticated" != _resultProfile && "none" != _resultProfile)
                {
                    _resultProfile = "full";
                }
                SetDirty();
            }
            get
            {
                return _resultProfile;
            }
        }

        /// <summary>
        /// Enable the mouseover pop-up info block for user pics in search results
        /// </summary>
        [Category("Jallavik"),
        Description("When the property is set to false, prevents pop-up profile from ever being shown."),
        TypeConverter(typeof(System.Boolean))]
        [System.ComponentModel.DefaultValue("true")]
        public bool EnableMouseOver
        {
            set
            {
                _mouseOverInfo = value;
                SetDirty();
            }
            get
            {
                return (_mouseOverInfo);
            }
        }

        /// <summary>
        /// True, to enable searching private user profiles
        /// </summary>
        [Category("Jallavik"),
        Description("When set to False, this property prevents users with profiles marked as private from being returned with user search results."),
        TypeConverter(typeof(System.Boolean))]
        [System.ComponentModel.DefaultValue("true")]
        public bool SearchPrivate
        {
            set
            {
                _searchPrivate = value;
                SetDirty();
            }
            get
            {
                return (_searchPrivate);
            }
        }

        /// <summary>
        /// True, if unathorized searching is allowed; false to only allow searching for authenticated users
        /// </summary>
        [Category("Jallavik"),
        Description(" When the property is set to false and user is not logged in, UI displays message that log-in is required (searching is prevented)."),
        TypeConverter(typeof(System.Boolean))]
        [System.ComponentModel.DefaultValue("true")]
        public bool EnableUnauthorizedSearching
        {
            get
            {
                return (_unauthorizedSearching);
            }
            set
            {
                _unauthorizedSearching = value;
                SetDirty();
            }
        }

        /// <summary>
        /// Page-size applies to friend search results for now
        /// </summary>
        [Category("Jallavik"),
        Description("The maximum number of user results to show per page."),
        TypeConverter(typeof(System.Int32))]
        [System.ComponentModel.DefaultValue("10")]
        public int PageSize
        {
            set
            {
                // Not range-checked. DoSearch divides the total result count by this value after
                // the search call, so zero makes that division throw and the remaining paging
                // updates in DoSearch are skipped.
                _pageSize = value;
                SetDirty();
            }
            get
            {
                return (_pageSize);
            }
        }

        /// <summary>
        /// Gets or sets the Category ID
        /// </summary>
        [Category("Jallavik"),
        Description("The taxonomy ID to use for the user-categories (if zero, then none shown). This category must be created through the taxonomy wizard."),
        TypeConverter(typeof(System.Int32))]
        [System.ComponentModel.DefaultValue("0")]
        public long UserTaxonomyID
        {
            set
            {
                _userTaxonomyID = value;
                if (_map != null)
                {
                    // The map's category follows the user taxonomy.
                    _map.MapCategory = UserTaxonomyID;
                }
                SetDirty();
            }
            get
            {
                return _userTaxonomyID;
            }
        }

        /// <summary>
        /// Gets or sets the Category ID
        /// </summary>
        [Category("Jallavik"),
        Description("The taxonomy ID to use for the group-categories (if zero, then none shown). This category must be created through the taxonomy wizard."),
        TypeConverter(typeof(System.Int32))]
        [System.ComponentModel.DefaultValue("0")]
        public long GroupTaxonomyID
        {
            set
            {
                _groupTaxonomyID = value;
                SetDirty();
            }
            get
            {
                return _groupTaxonomyID;
            }
        }

        /// <summary>
        /// Set to FALSE to hide the map functionality in this control
        /// </summary>
        [Category("Jallavik"),
        Description("Set to false to hide the map functionality in this control. This hides the Location tab when the control is displayed on a Web site and the map properties in Visual Studio."),
        TypeConverter(typeof(System.Boolean))]
        [System.ComponentModel.DefaultValue("true")]
        public bool EnableMap
        {
            set
            {
                // Turning the map on builds the map object through CreateMapControl without adding
                // it to the page. Turning it off drops the reference, so MapControl then returns
                // null.
                if (_enableMap != value)
                {
                    _enableMap = value;
                    if (_enableMap)
                    {
                        CreateMapControl();
                    }
                    else
                    {
                        _map = null;
                    }
                    SetDirty();
                }
            }
            get
            {
                return (_enableMap);
            }
        }

        /// <summary>
        /// Gets or sets the map control.
        /// </summary>
        /// <value>
        /// The map.
        /// </value>
        [Browsable(false),
        Category("Jallavik"),
        Description("This property allows you to set properties for the Location Tab’s map. These properties are identical to the properties in the Map server control. The EnableMap property must be set to true to see the sub properties."),
        TypeConverter(typeof(Map))]
        public Map MapControl
        {
            get
            {
                // Creates the map and adds it to Controls on the first read while enabled. Every
                // time _map is null and this runs, a new container table is appended. Returns null
                // when the map is disabled.
                if (EnableMap)
                {
                    if (_map == null)
                    {
                        AddMapControl();
                    }
                }
                return (_map);
            }
        }

        /// <summary>
        /// Set to TRUE to limit results to the users friends
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(System.Boolean)),
        Description("Set to true to limit results to the users friends, otherwise returns all matches (default)"),
        System.ComponentModel.DefaultValue("false")]
        public bool FriendsOnly
        {
            set
            {
                if (_returnFriendsOnly != value)
                {
                    // RaiseCallbackEvent also assigns this from the __friends argument, and
                    // DoSearch copies it into the request when users are searched.
                    _returnFriendsOnly = value;
                    SetDirty();
                }
            }
            get
            {
                return (_returnFriendsOnly);
            }
        }

        /// <summary>
        /// Set to TRUE to enable user results
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(System.Boolean)),
        Description("Set to true to enable users being included in the results (default), false prevents users from being returned in the results"),
        System.ComponentModel.DefaultValue("true")]
        public bool EnableUserResults
        {
            set
            {
                if (_enableUsersResults != value)
                {
                    _enableUsersResults = value;
                    SetDirty();
                }
            }
            get
            {
                return (_enableUsersResults);
            }
        }

        /// <summary>
        /// Set to TRUE to enable group results
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(System.Boolean)),
        Description("Set to true to enable groups being included in the results (default), false prevents groups from being returned in the results"),
        System.ComponentModel.DefaultValue("true")]
        public bool EnableGroupResults
        {
            set
            {
                if (_enableGroupResults != value)
                {
                    _enableGroupResults = value;
                    SetDirty();
                }
            }
            get
            {
                return (_enableGroupResults);
            }
        }

        /// <summary>
        /// Set to TRUE to enable filtering categories
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(System.Boolean)),
        Description("Set to true to enable showing any matching taxonomy categories, which the user can then use to reduce the results to suit their interests"),
        System.ComponentModel.DefaultValue("true")]
        public bool EnableFilteringResults
        {
            set
            {
                if (_enableFilteringResults != value)
                {
                    _enableFilteringResults = value;
                    SetDirty();
                }
            }
            get
            {
                return (_enableFilteringResults);
            }
        }

        /// <summary>
        /// Set to TRUE to enable displaying he user email in the info block
        /// </summary>
        [Category("Jallavik"),
        TypeConverter(typeof(System.Boolean)),
        Description("If true, then the the users email address will be rendered in the information box (if enabled and the viewer has the required authority)."),
        System.ComponentModel.DefaultValue("false")]
        public bool InfoBoxShowsEmail
        {
            set
            {
                _infoBoxShowsEmail = value;
            }
            get
            {
                return (_infoBoxShowsEmail);
            }
        }

        /// <summary>
        /// Gets or sets the Custom Properties to be displayed with search results
        /// </summary>
        [Category("Jallavik"),
        Description("Specifies the custom properties to include in the users information pop-up box, after the first and last names, in the search results (use a comma-delimiter for more than one ID)"),
        TypeConverter(typeof(System.String))]
        [System.ComponentModel.DefaultValue("")]
        public string CustomPropertyID
        {
            set
            {
                _customPropertyID = value;
            }
            get
            {
                return _customPropertyID;
            }
        }


        /// <summary>
        /// Gets or sets a value indicating whether 'enable mouse out hides info'.
        /// </summary>
        [Category("Jallavik"),
        Description("If true, then the the pop-up information box is hidden when the mouse moves away from a users display name in the search results. If false, then the close button must be clicked."),
        TypeConverter(typeof(System.Boolean)),
        System.ComponentModel.DefaultValue("true")]
        public bool EnableMouseOutHidesInfo
        {
            set
            {
                _mouseOutHidesInfo = value;
            }
            get
            {
                return (_mouseOutHidesInfo);
            }
        }

        /// <summary>
        /// True if using microsoft ajax, false otherwise
        /// </summary>
        [Browsable(false),
        EditorBrowsable(EditorBrowsableState.Never),
        Category("Jallavik"),
        Description("If true, uses Microsoft Ajax to perform callback. Otherwise uses Jallavik Library callback (default)."),
        TypeConverter(typeof(System.Boolean)),
        System.ComponentModel.DefaultValue("false")]
        public bool UseMsAjax
        {
            set
            {
                // When true, GetInitializationJavascript wires the ASP.NET client callback.
                // Otherwise it passes the control's UniqueID to the client library's own callback.
                _useMsAjax = value;
            }
            get
            {
                return (_useMsAjax);
            }
        }

        #endregion

 //********************* EkXsltWebPart Properties


    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public override System.Drawing.Color BorderColor
    {
      // These style overrides replace only the getter and return fixed values, so whatever is
      // assigned through the base setter is not what these properties read back.
      get
      {
          return System.Drawing.Color.Black;
      }
    }
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public override string AccessKey
    {
        get
        {
            return null;
        }
    }
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public override System.Drawing.Color BackColor
    {
      get
      {
          return System.Drawing.Color.Black;
      }
    }
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public override System.Web.UI.WebControls.BorderStyle BorderStyle
    {
      get
      {
          return System.Web.UI.WebControls.BorderStyle.Solid;
      }
    }
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public override System.Web.UI.WebControls.Unit BorderWidth
    {
        get
        {
            return System.Web.UI.WebControls.Unit.Empty;
        }
    }
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public string CatalogIconImageUrl {
      get {
          return "";
      }
    }
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public override System.Web.UI.WebControls.FontInfo Font {
      get {
          return null;
      }
    }
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public override System.Drawing.Color ForeColor
    {
        get
        {
            return System.Drawing.Color.Black;
        }
    }

    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public override System.Web.UI.WebControls.Unit Height
    {
        get
        {
            return System.Web.UI.WebControls.Unit.Empty;
        }
    }
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public override System.Web.UI.WebControls.Unit Width
    {
        get
        {
            return System.Web.UI.WebControls.Unit.Empty;
        }
    }
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public string Title {
      get {
          return "";
      }
    }
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public string TitleIconImageUrl {
      get {
          return "";
      }
    }
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public string TitleUrl {
      get {
          return "";
      }
    }

        #region ReadAll

        /// <summary>
        /// ReadAll does not apply to this control, it does not need to be overriden, following analysis.
        /// </summary>
        protected void ReadAll()
        {
        }
        #endregion

        #region Fill
        /// <summary>
        /// Format the data for display
        /// </summary>
        public override void Fill()
        {
            // License gate. Without the CMS feature, the locked message goes to Text in the
            // designer or to _Error at run time, Dirty is cleared, and nothing is built.
            if (!Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.CMS, RunTime))
            {
                if (DesignTime)
                {
                    Text = string.Format(Connection.GetMessage("feature locked error"));
                }
                else
                {
                    _Error = string.Format(Connection.GetMessage("feature locked error"));
                }
                Dirty = false;
                return;
            }
            // ReadAll is empty. BuildOutput does the work, and SetClean then marks the control as
            // filled.
            ReadAll();
            BuildOutput();
            SetClean();
        }

        /// <summary>
        /// Wraps against errors
        /// </summary>
        /// <param name="Html">the string to wrap </param>
        /// <returns>the wrapped HTML string </returns>
        public override string Wrap(string Html)
        {
            // Both branches return Html unchanged.
            string str = null;
            if (RunTime)
            {
                try
                {
                    str = Html;
                }
                catch
                {
                    str = Html;
                }
            }
            else
            {
                return (Html);
            }
            return str;
        }

        #endregion
        #region RenderContents

        /// <summary>
        /// Renders the html contents
        /// </summary>
        /// <param name="writer">HtmlTextWriter</param>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // If Text was empty before this render, it is cleared afterwards, so markup built
                // during this render is not kept on the control for later renders.
                bool afterRender = false;
                if (Text.Trim() == string.Empty)
                    afterRender = true;
                Fill();
                // Hidden or empty output falls back to the design-time placeholder returned by
                // DesignTimeParse.
                if (!Hide && Text.Trim().Length > 0)
                { writer.Write(Wrap(Text)); }
                else
                { writer.Write(DesignTimeParse("Community Search[]")); }
                if (afterRender)
                    ClearText();
                // Renders the child controls, such as the map container table added by
                // AddMapControl, after the control's own markup.
                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                // The page shows ErrorNotice, while the full exception text is kept in _Error.
                writer.Write(ErrorNotice);
                _Error = ex.ToString();
            }
        }

        /// <summary>
        /// Converts to a string, used mainly on the browser
        /// </summary>
        /// <returns>string repr of the control</returns>
        public override string ToString()
        {
            if (_WrapMe)
                return Wrap(Text);
            return Text;
        }

        #endregion
        #region OnInit

        /// <summary>
        /// Handles initialization, on page init
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            try
            {
                // Registers CSS and client script early at run time. A failure turns Preview off,
                // and base.OnInit runs in every case through the finally block.
                if (RunTime)
                {
                    AddCssLink();
                    EmitJavascript();
                }
            }
            catch
            {
                Preview = false;
            }
            finally
            {
                base.OnInit(e);
            }
        }
        #endregion

        #region BuildOutput
        /// <summary>
        /// Performs a search and builds output html
        /// </summary>
        protected override void BuildOutput()
        {
            try
            {
                // Callbacks render results from the state DoSearch left behind. Normal requests
                // register CSS and script again and build the search form.
                if (this.Page.IsCallback)
                {
                    BuildSearchResult();
                }
                else
                {
                    AddCssLink();
                    EmitJavascript();
                    BuildSearchUI();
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
                // WsDneException and NullReferenceException are dropped without a trace; any other
                // exception text is kept in _Error.
                _Error = ex.ToString();
            }
        }


        /// <summary>
        /// Runs in the beginning during callback, or if search state is persisted on Fill()
        /// </summary>
        protected void DoSearch()
        {
            // Filled by reference by the search call; the next-page check at the end depends on
            // it.
            int totalResults = 0; // total number of results
            Jallavik.Cms.UserSearchAPI searchAPI = null;
            ArrayList metadataSearchItems = null;
            string orderByMetadata = string.Empty;
            Jallavik.Cms.WebSearch.SearchData.MetaData objSearchItem = null;

            try
            {
                // Collects MetaData filters in the order they are added. At the end the list
                // becomes the request's MetaDataNameList.
                metadataSearchItems = new ArrayList();

                // The search runs only at run time. When unauthorized searching is off, it also
                // requires a logged-in user. Otherwise nothing in _usr or the results changes.
                if (!DesignTime
                    && (EnableUnauthorizedSearching || (!EnableUnauthorizedSearching && IsLoggedIn()))
                   )
                {
                    searchAPI = new Jallavik.Cms.UserSearchAPI();
                    // Advanced mode builds one filter per typed user or group field. Basic mode
                    // passes the raw text through _usr.SearchText.
                    if (_advancedSearchMode)
                    {
                        _usr.IsUserBasicSearch = false;
                        string steText = "";
                        string steType = "";
                        int userSearchItemCount = 0;
                        // Marks that user filters were added. The first group filter after them
                        // uses 'or' instead of 'and' and then clears the flag, so the group block
                        // is joined to the user block by a single 'or'.
                        bool precedingItemSeen = false;
                        // User criteria need text and type arrays that are both non-empty and of
                        // equal length. Otherwise only the user categories can produce user
                        // filters.
                        if (EnableUserResults)
                        {
                            if (null != _userSearchTextItems && _userSearchTextItems.Length > 0
                                && null != _userSearchTypes && _userSearchTypes.Length > 0
                                && _userSearchTextItems.Length == _userSearchTypes.Length)
                            {
                                for (userSearchItemCount = 0; userSearchItemCount < _userSearchTextItems.Length; userSearchItemCount++)
                                {
                                    steText = _userSearchTextItems[userSearchItemCount];
                                    // Types are trimmed and lowercased before matching, so '
                                    // First_Name ' matches first_name. The text keeps its original
                                    // case.
                                    steType = _userSearchTypes[userSearchItemCount].Trim().ToLower();
                                    switch (steType)
                                    {
                                        case "email":
                                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                            objSearchItem.MetaDataValue = steText;
                                            objSearchItem.MetaName = "docappname"; // Email
                                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                            objSearchItem.Precedence = 1;
                                            metadataSearchItems.Add(objSearchItem);
                                            // The first field filter decides the sort column;
                                            // later filters leave it alone.
                                            if (0 == orderByMetadata.Length)
                                            {
                                                orderByMetadata = objSearchItem.MetaName;
                                            }
                                            break;
                                        case "display_name":
                                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                            // For name fields, '@' becomes '_' and special
                                            // characters are quoted by
                                            // EscapeSpecialCharsForSearch. Email and tag values go
                                            // in unchanged.
                                            objSearchItem.MetaDataValue = EscapeSpecialCharsForSearch(steText.Replace("@", "_"));
                                            objSearchItem.MetaName = "docsubject"; // Display name
                                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                            objSearchItem.Precedence = 1;
                                            metadataSearchItems.Add(objSearchItem);
                                            if (0 == orderByMetadata.Length)
                                            {
                                                orderByMetadata = objSearchItem.MetaName;
                                            }
                                            break;
                                        case "first_name":
                                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                            objSearchItem.MetaDataValue = EscapeSpecialCharsForSearch(steText.Replace("@", "_"));
                                            objSearchItem.MetaName = "docauthor"; // First name
                                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                            objSearchItem.Precedence = 1;
                                            metadataSearchItems.Add(objSearchItem);
                                            if (0 == orderByMetadata.Length)
                                            {
                                                orderByMetadata = objSearchItem.MetaName;
                                            }
                                            break;
                                        case "last_name":
                                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                            objSearchItem.MetaDataValue = EscapeSpecialCharsForSearch(steText.Replace("@", "_"));
                                            objSearchItem.MetaName = "doclastauthor"; // Last name
                                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                            objSearchItem.Precedence = 1;
                                            metadataSearchItems.Add(objSearchItem);
                                            if (0 == orderByMetadata.Length)
                                            {
                                                orderByMetadata = objSearchItem.MetaName;
                                            }
                                            break;
                                        case "personal_tags":
                                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                            objSearchItem.MetaDataValue = steText;
                                            objSearchItem.MetaName = "dockeywords"; // Personal tags
                                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                            objSearchItem.Precedence = 1;
                                            metadataSearchItems.Add(objSearchItem);
                                            if (0 == orderByMetadata.Length)
                                            {
                                                orderByMetadata = objSearchItem.MetaName;
                                            }
                                            break;
                                        // all_users adds no filter. Its text only picks the sort
                                        // field, and unknown values fall back to docsubject.
                                        // Example: text 'last_name' sorts by doclastauthor.
                                        case "all_users":
                                            if (0 == orderByMetadata.Length)
                                            {
                                                switch (steText)
                                                {
                                                    case "first_name":
                                                        orderByMetadata = "docauthor";
                                                        break;
                                                    case "last_name":
                                                        orderByMetadata = "doclastauthor";
                                                        break;
                                                    case "display_name":
                                                        orderByMetadata = "docsubject";
                                                        break;
                                                    default:
                                                        orderByMetadata = "docsubject";
                                                        break;
                                                }
                                            }
                                            break;
                                        // Unknown types are handled the same way as personal_tags.
                                        default:
                                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                            objSearchItem.MetaDataValue = steText;
                                            objSearchItem.MetaName = "dockeywords"; // Personal tags
                                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                            objSearchItem.Precedence = 1;
                                            metadataSearchItems.Add(objSearchItem);
                                            if (0 == orderByMetadata.Length)
                                            {
                                                orderByMetadata = objSearchItem.MetaName;
                                            }
                                            break;
                                    }
                                    precedingItemSeen = true;
                                }
                                // Each comma-separated user category becomes an 'and' taxcategory
                                // filter, with '@' replaced by '_'. For example 'A,B' adds two
                                // filters.
                                if (_userCategories.Length > 0)
                                {
                                    string[] arCats = _userCategories.Split(',');
                                    foreach (string s in arCats)
                                    {
                                        objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                        objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                        objSearchItem.MetaDataValue = s.Replace("@", "_");
                                        objSearchItem.MetaName = "taxcategory";
                                        objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                        objSearchItem.Precedence = 1;
                                        metadataSearchItems.Add(objSearchItem);
                                    }
                                }

                                // With private profiles excluded, advanced mode adds a folderid64
                                // notEqualTo 1 filter.
                                if (false == SearchPrivate)
                                {
                                    objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                    objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.notEqualTo;
                                    objSearchItem.MetaDataValue = 1;
                                    objSearchItem.MetaName = "folderid64";
                                    objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                    objSearchItem.Precedence = 1;
                                    metadataSearchItems.Add(objSearchItem);
                                }
                                // contenttype = content type = 1 for users
                                if (MembersOnly)
                                {
                                    // The member restriction adds a contenttype filter joined with
                                    // 'and'.
                                    objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                    objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                    objSearchItem.MetaDataValue = 1;
                                    objSearchItem.MetaName = "contenttype";
                                    objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                    objSearchItem.Precedence = 1;
                                    metadataSearchItems.Add(objSearchItem);
                                }
                                // Equivalent to !(_getAll && EnableGroupResults). The user
                                // expirytype filter is left out only for an all-users listing that
                                // also includes groups.
                                if ((_getAll && !EnableGroupResults) || !_getAll)
                                {
                                    objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                    objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                    objSearchItem.MetaDataValue = 1;
                                    objSearchItem.MetaName = "expirytype"; // required for infobase search
                                    objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                    objSearchItem.Precedence = 0;
                                    metadataSearchItems.Add(objSearchItem);
                                }
                                // FriendsOnly reaches the request only when user criteria or user
                                // categories exist.
                                _usr.FriendsOnly = FriendsOnly;
                            }
                            else if (_userCategories.Length > 0)
                            {
                                // Categories alone still produce a user search: category filters,
                                // the user expirytype filter, and the flag set so the group
                                // filters that follow are joined with 'or'.
                                string[] arCats = _userCategories.Split(',');
                                foreach (string s in arCats)
                                {
                                    objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                    objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                    objSearchItem.MetaDataValue = s.Replace("@", "_");
                                    objSearchItem.MetaName = "taxcategory";
                                    objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                    objSearchItem.Precedence = 1;
                                    metadataSearchItems.Add(objSearchItem);
                                }
                                objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                objSearchItem.MetaDataValue = 1;
                                objSearchItem.MetaName = "expirytype"; // required for infobase search
                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                objSearchItem.Precedence = 0;
                                metadataSearchItems.Add(objSearchItem);
                                precedingItemSeen = true;
                                _usr.FriendsOnly = FriendsOnly;
                            }
                        }
                        // The group filters mirror the user ones, except that the first one after
                        // any user filter is joined with 'or'.
                        if (EnableGroupResults)
                        {
                            // Same pairing rule as for users: both arrays must be non-empty and of
                            // equal length.
                            if (null != _groupSearchTextItems && _groupSearchTextItems.Length > 0
                                && null != _groupSearchTypes && _groupSearchTypes.Length > 0
                                && _groupSearchTextItems.Length == _groupSearchTypes.Length)
                            {
                                for (userSearchItemCount = 0; userSearchItemCount < _groupSearchTextItems.Length; userSearchItemCount++)
                                {
                                    steText = _groupSearchTextItems[userSearchItemCount];
                                    steType = _groupSearchTypes[userSearchItemCount].Trim().ToLower();
                                    switch (steType)
                                    {
                                        case "group_name":
                                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                            objSearchItem.MetaDataValue = EscapeSpecialCharsForSearch(steText.Replace("@", "_"));
                                            objSearchItem.MetaName = "doctitle"; // Group name
                                            // Only the first group filter sees the flag as set;
                                            // the filters after it go back to 'and'.
                                            if (precedingItemSeen)
                                            {
                                                precedingItemSeen = false;
                                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                                            }
                                            else
                                            {
                                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                            }
                                            objSearchItem.Precedence = 1;
                                            metadataSearchItems.Add(objSearchItem);
                                            if (0 == orderByMetadata.Length)
                                            {
                                                orderByMetadata = objSearchItem.MetaName;
                                            }
                                            break;
                                        case "description":
                                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                            objSearchItem.MetaDataValue = EscapeSpecialCharsForSearch(steText.Replace("@", "_"));
                                            objSearchItem.MetaName = "doclastauthor"; // Group description
                                            if (precedingItemSeen)
                                            {
                                                precedingItemSeen = false;
                                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                                            }
                                            else
                                            {
                                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                            }
                                            objSearchItem.Precedence = 1;
                                            metadataSearchItems.Add(objSearchItem);
                                            break;
                                        // all_groups adds no filter. It sets the sort to doctitle
                                        // only when no sort field was chosen earlier.
                                        case "all_groups":
                                            if (0 == orderByMetadata.Length)
                                            {
                                                orderByMetadata = "doctitle";
                                            }
                                            break;
                                        case "group_tags":
                                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                            objSearchItem.MetaDataValue = steText;
                                            objSearchItem.MetaName = "dockeywords"; // Group tags
                                            if (precedingItemSeen)
                                            {
                                                precedingItemSeen = false;
                                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                                            }
                                            else
                                            {
                                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                            }
                                            objSearchItem.Precedence = 1;
                                            metadataSearchItems.Add(objSearchItem);
                                            if (0 == orderByMetadata.Length)
                                            {
                                                orderByMetadata = objSearchItem.MetaName;
                                            }
                                            break;
                                        default:
                                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                            objSearchItem.MetaDataValue = steText;
                                            objSearchItem.MetaName = "dockeywords"; // Group tags
                                            if (precedingItemSeen)
                                            {
                                                precedingItemSeen = false;
                                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                                            }
                                            else
                                            {
                                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                            }
                                            objSearchItem.Precedence = 1;
                                            metadataSearchItems.Add(objSearchItem);
                                            if (0 == orderByMetadata.Length)
                                            {
                                                orderByMetadata = objSearchItem.MetaName;
                                            }
                                            break;
                                    }
                                }
                                // Group categories follow the group field filters and can also
                                // take the single 'or' if no group field filter used it first.
                                if (_groupCategories.Length > 0)
                                {
                                    string[] arCats = _groupCategories.Split(',');
                                    foreach (string s in arCats)
                                    {
                                        objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                        objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                        objSearchItem.MetaDataValue = s.Replace("@", "_");
                                        objSearchItem.MetaName = "taxcategory";
                                        if (precedingItemSeen)
                                        {
                                            precedingItemSeen = false;
                                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                                        }
                                        else
                                        {
                                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                        }
                                        objSearchItem.Precedence = 1;
                                        metadataSearchItems.Add(objSearchItem);
                                    }
                                }
                                // Group searches add expirytype 0 with precedence 1, while the
                                // user filter uses 1 with precedence 0.
                                objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                objSearchItem.MetaDataValue = 0;
                                objSearchItem.MetaName = "expirytype"; // required for infobase search
                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                objSearchItem.Precedence = 1;
                                metadataSearchItems.Add(objSearchItem);
                            }
                            else if (_groupCategories.Length > 0)
                            {
                                string[] arCats = _groupCategories.Split(',');
                                foreach (string s in arCats)
                                {
                                    objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                    objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                    objSearchItem.MetaDataValue = s.Replace("@", "_");
                                    objSearchItem.MetaName = "taxcategory";
                                    if (precedingItemSeen)
                                    {
                                        precedingItemSeen = false;
                                        objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                                    }
                                    else
                                    {
                                        objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                    }
                                    objSearchItem.Precedence = 1;
                                    metadataSearchItems.Add(objSearchItem);
                                }
                                objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                objSearchItem.MetaDataValue = 0;
                                objSearchItem.MetaName = "expirytype"; // required for infobase search
                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                objSearchItem.Precedence = 1;
                                metadataSearchItems.Add(objSearchItem);
                            }
                            else if (_getAll && !EnableUserResults)
                            {
                                // With no group criteria at all, a get-all request that has user
                                // results turned off still adds the group expirytype filter.
                                objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                objSearchItem.MetaDataValue = 0;
                                objSearchItem.MetaName = "expirytype"; // required for infobase search
                                objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                objSearchItem.Precedence = 1;
                                metadataSearchItems.Add(objSearchItem);
                            }
                        }
                        // Categories picked in the result-filter tree narrow the results further
                        // with 'and'.
                        if (EnableFilteringResults)
                        {
                            if (_resultFilteringCategories.Length > 0)
                            {
                                string[] resultFilterCategories = _resultFilteringCategories.Split(',');
                                foreach (string s in resultFilterCategories)
                                {
                                    objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                    objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                    objSearchItem.MetaDataValue = s.Replace("@", "_");
                                    objSearchItem.MetaName = "taxcategory";
                                    objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                    objSearchItem.Precedence = 1;
                                    metadataSearchItems.Add(objSearchItem);
                                }
                            }
                        }
                    }
                    else
                    {
                        // Basic search
                        _usr.IsUserBasicSearch = true;
                        // Basic mode hands the raw text to the search through SearchText, with
                        // IsUserBasicSearch set.
                        _usr.SearchText = _searchString;
                        // The per-field 'or' filters below are added only when the text is empty,
                        // and each of them carries that empty value.
                        if (0 == _usr.SearchText.Length)
                        {
                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                            objSearchItem.MetaDataValue = _usr.SearchText;
                            objSearchItem.MetaName = "docappname"; // Email
                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                            objSearchItem.Precedence = 1;
                            metadataSearchItems.Add(objSearchItem);

                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                            objSearchItem.MetaDataValue = EscapeSpecialCharsForSearch(_usr.SearchText.Replace("@", "_"));
                            objSearchItem.MetaName = "doccomments"; // Display name
                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                            objSearchItem.Precedence = 1;
                            metadataSearchItems.Add(objSearchItem);

                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                            objSearchItem.MetaDataValue = EscapeSpecialCharsForSearch(_usr.SearchText.Replace("@", "_"));
                            objSearchItem.MetaName = "docsubject"; // Display name
                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                            objSearchItem.Precedence = 1;
                            metadataSearchItems.Add(objSearchItem);

                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                            objSearchItem.MetaDataValue = EscapeSpecialCharsForSearch(_usr.SearchText.Replace("@", "_"));
                            objSearchItem.MetaName = "docauthor"; // First name
                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                            objSearchItem.Precedence = 1;
                            metadataSearchItems.Add(objSearchItem);

                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                            objSearchItem.MetaDataValue = EscapeSpecialCharsForSearch(_usr.SearchText.Replace("@", "_"));
                            objSearchItem.MetaName = "doclastauthor"; // Last name
                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                            objSearchItem.Precedence = 1;
                            metadataSearchItems.Add(objSearchItem);

                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                            objSearchItem.MetaDataValue = _usr.SearchText;
                            objSearchItem.MetaName = "dockeywords"; // Personal tags
                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                            objSearchItem.Precedence = 1;
                            metadataSearchItems.Add(objSearchItem);

                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                            objSearchItem.MetaDataValue = EscapeSpecialCharsForSearch(_usr.SearchText.Replace("@", "_"));
                            objSearchItem.MetaName = "doctitle"; // Group name
                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.or;
                            objSearchItem.Precedence = 1;
                            metadataSearchItems.Add(objSearchItem);
                        }
                        // Basic mode expresses the private exclusion as folderid64 equalTo 0 with
                        // precedence 0, where advanced mode uses notEqualTo 1.
                        if (false == SearchPrivate)
                        {
                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                            objSearchItem.MetaDataValue = 0;
                            objSearchItem.MetaName = "folderid64";
                            objSearchItem.Precedence = 0;
                            metadataSearchItems.Add(objSearchItem);
                        }
                        // contenttype = content type = 1 for users
                        if (MembersOnly)
                        {
                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                            objSearchItem.MetaDataValue = 1;
                            objSearchItem.MetaName = "contenttype";
                            objSearchItem.Precedence = 0;
                            metadataSearchItems.Add(objSearchItem);
                        }
                        if (EnableUserResults)
                        {
                            _usr.FriendsOnly = FriendsOnly;
                        }
                        // The sort field and type filter depend on which result kinds are enabled.
                        // Users only gives expirytype 1 and sorting by docsubject. Groups only
                        // gives expirytype 0 and sorting by doctitle. Any other combination sorts
                        // by docsubject with no type filter.
                        if (EnableUserResults && !EnableGroupResults)
                        {
                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                            objSearchItem.MetaDataValue = 1;
                            objSearchItem.MetaName = "expirytype"; // required for infobase search
                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                            objSearchItem.Precedence = 0;
                            metadataSearchItems.Add(objSearchItem);
                            orderByMetadata = "docsubject";
                        }
                        else if (!EnableUserResults && EnableGroupResults)
                        {
                            objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                            objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                            objSearchItem.MetaDataValue = 0;
                            objSearchItem.MetaName = "expirytype"; // required for infobase search
                            objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                            objSearchItem.Precedence = 0;
                            metadataSearchItems.Add(objSearchItem);
                            orderByMetadata = "doctitle";
                        }
                        else
                        {
                            orderByMetadata = "docsubject";
                        }
                        if (EnableFilteringResults)
                        {
                            if (_resultFilteringCategories.Length > 0)
                            {
                                string[] resultFilterCategories = _resultFilteringCategories.Split(',');
                                foreach (string s in resultFilterCategories)
                                {
                                    objSearchItem = new Jallavik.Cms.WebSearch.SearchData.MetaData();
                                    objSearchItem.DataComparer = Jallavik.Cms.WebSearch.SearchData.MetaComparer.equalTo;
                                    objSearchItem.MetaDataValue = s.Replace("@", "_");
                                    objSearchItem.MetaName = "taxcategory";
                                    objSearchItem.Operator = Jallavik.Cms.WebSearch.SearchData.MetaOperator.and;
                                    objSearchItem.Precedence = 0;
                                    metadataSearchItems.Add(objSearchItem);
                                }
                            }
                        }
                    }
                    _usr.MetaDataNameList = (Jallavik.Cms.WebSearch.SearchData.MetaData[])metadataSearchItems.ToArray(typeof(Jallavik.Cms.WebSearch.SearchData.MetaData));
                    _usr.OrderDirection = Jallavik.Cms.WebSearch.SearchData.WebSearchOrderByDirection.Ascending;
                    // A chosen sort field sorts ascending. With no sort field, results are ordered
                    // by rank, descending.
                    if (orderByMetadata.Length > 0)
                    {
                        _usr.CustomOrderBy = orderByMetadata;
                    }
                    else
                    {
                        _usr.OrderBy = Jallavik.Cms.WebSearch.SearchData.WebSearchOrder.Rank;
                        _usr.OrderDirection = Jallavik.Cms.WebSearch.SearchData.WebSearchOrderByDirection.Descending;
                    }
                    // The viewer id and paging values are sent with every search. _currentPage
                    // comes from the __targpage argument.
                    _usr.UserId = UserId;
                    _usr.PageSize = _pageSize;
                    _usr.CurrentPage = _currentPage;
                    // With both result kinds off, no search runs and _communitySearchResults keeps
                    // its previous value, which is null on a new instance.
                    if (EnableGroupResults || EnableUserResults)
                    {
                        _communitySearchResults = searchAPI.Search(_usr, HttpContext.Current, ref totalResults);
                    }
                    if (EnableFilteringResults)
                    {

                        if (EnableGroupResults || EnableUserResults)
                        {
                            // The filter-category tree comes from a second query for the same
                            // request. Non-empty XML is turned into checkbox list markup whose
                            // clicks call the client FilterResults.
                            _resultFilteringCategoryXml = searchAPI.SearchForCategories(_usr, HttpContext.Current, _resultFilteringCategories);
                            if (_resultFilteringCategoryXml.Length > 0)
                            {
                                string searchHandler = "CommunitySearchClass.GetObject('" + this.ClientID + "').FilterResults('" + this.ClientID + "');";
                                _resultFilteringCategoryXml = MakeTreeViewMarkUp(_resultFilteringCategoryXml, searchHandler);
                            }
                        }
                    }
                    // Paging example: page 2, size 10, 25 results. Since 20 < 25, next is 3 and
                    // previous is 1. With exactly 20 results next stays 2, so the next button is
                    // disabled.
                    if (_currentPage > 1)
                    {
                        _prevPage = (_currentPage - 1);
                    }
                    else
                    {
                        _prevPage = 1;
                    }
                    int pageCount = (totalResults / _pageSize);
                    if ((_currentPage * _pageSize) < totalResults)
                    {
                        _nextPage = (_currentPage + 1);
                    }
                    else
                    {
                        _nextPage = _currentPage;
                    }
                }
            }
            catch
            {
            }
            finally
            {
                searchAPI = null;
                metadataSearchItems = null;
            }

        }

        /// <summary>
        /// Turns category tree XML, made of item elements with text, path and optional checked
        /// attributes, into a nested ul/li checkbox list whose clicks run searchHandler. Any parse
        /// or traversal failure returns an empty string.
        /// </summary>
        protected string MakeTreeViewMarkUp(string xml, string searchHandler)
        {
            StringBuilder sbr = new StringBuilder(); ;
            try
            {
                XmlDocument d = new XmlDocument();
                d.LoadXml(xml);
                if (null != d)
                {
                    XmlElement rootElement = d.DocumentElement;
                    if (null != rootElement)
                    {
                        sbr.Append("<ul id=\"taxonomyFilter\" class=\"taxonomyFilter\">");
                        TraverseAllNodes(rootElement, searchHandler, ref sbr);
                        sbr.Append("</ul>");
                        // The generated markup is parsed again only to confirm it is well-formed
                        // XML. A failure here goes to the catch, which discards the markup.
                        d.LoadXml(sbr.ToString());
                    }
                }
            }
            catch
            {
                sbr = new StringBuilder();
            }
            return sbr.ToString();
        }
        /// <summary>
        /// Forwards to the overload without ref; the same StringBuilder is appended to in place
        /// either way.
        /// </summary>
        private void TraverseAllNodes(XmlNode node, string searchHandler, ref StringBuilder sbr)
        {
            TraverseAllNodes(node, searchHandler, sbr);
        }
        /// <summary>
        /// Depth-first walk. An element with non-empty text and path emits an li with a checkbox
        /// whose value is the path, and an element that has children also opens a nested ul, closed
        /// after the recursion. Elements without those attributes, such as the root, emit nothing,
        /// but their children are still visited.
        /// </summary>
        private void TraverseAllNodes(XmlNode node, string searchHandler, StringBuilder sbr)
        {
            bool ulTagLocallyOpened = false;

            if (null != node)
            {
                // Nodes whose Attributes collection is null, such as text nodes, throw here, and
                // MakeTreeViewMarkUp turns that into an empty result.
                if (null != node.Attributes["text"] && node.Attributes["text"].Value.ToString().Length > 0
                   && null != node.Attributes["path"] && node.Attributes["path"].Value.ToString().Length > 0)
                {
                    // The folder or file class depends on real child nodes, not on the item's
                    // child attribute.
                    if (node.HasChildNodes)
                    {
                        sbr.Append("<li>");
                        sbr.AppendFormat("<input class=\"searchTaxonomyPath\" type=\"checkbox\" onclick=\"{0}\" value=\"{1}\" {2}/>", searchHandler, node.Attributes["path"].Value.ToString(), IsChecked(node.Attributes["checked"]));
                        // Only '&' in the label is escaped before the markup is parsed again.
                        sbr.AppendFormat("<span class=\"folder\">{0}</span>", node.Attributes["text"].Value.ToString().Replace("&", "&amp;"));
                        sbr.Append("<ul>");
                        ulTagLocallyOpened = true;
                    }
                    else
                    {
                        sbr.Append("<li>");
                        sbr.AppendFormat("<input class=\"searchTaxonomyPath\" type=\"checkbox\" onclick=\"{0}\" value=\"{1}\" {2}/>", searchHandler, node.Attributes["path"].Value.ToString(), IsChecked(node.Attributes["checked"]));
                        sbr.AppendFormat("<span class=\"file\">{0}</span>", node.Attributes["text"].Value.ToString().Replace("&", "&amp;"));
                    }
                }
                foreach (XmlNode cNode in node.ChildNodes)
                {
                    TraverseAllNodes(cNode, searchHandler, sbr);
                }
                // The closing check repeats the opening check, so every li and nested ul opened
                // above is closed in the same call.
                if (null != node.Attributes["text"] && node.Attributes["text"].Value.ToString().Length > 0
                   && null != node.Attributes["path"] && node.Attributes["path"].Value.ToString().Length > 0)
                {
                    if (ulTagLocallyOpened)
                    {
                        sbr.Append("</ul>");
                    }
                    sbr.Append("</li>");
                }
            }
        }

        /// <summary>
        /// 'true' in any letter case yields the checked attribute. A missing attribute or any other
        /// value yields an empty string.
        /// </summary>
        private string IsChecked(XmlAttribute attrChecked)
        {
            string returnText = "";
            if (null != attrChecked && attrChecked.Value.ToLower() == "true")
                returnText = "checked=\"checked\"";
            return returnText;
        }

        /// <summary>
        /// Adds appropraite stylesheets directly to the page HEAD (not possible on fill, yet)
        /// </summary>
        protected void AddCssLink()
        {
            try
            {
                // An empty Stylesheet registers no control sheet. The tooltip sheet is registered
                // regardless.
                if (this.Stylesheet != string.Empty)
                {
                    // A value matching the managed sheet's name, ignoring case and surrounding
                    // spaces, registers the managed sheet. Any other value is treated as a custom
                    // path.
                    if (Jallavik.Cms.API.Css.ManagedStyleSheet.CommunitySearch.ToString().ToLower() == this.Stylesheet.ToLower().Trim())
                    {
                        RegisterStylesheet(Jallavik.Cms.API.Css.ManagedStyleSheet.CommunitySearch);
                    }
                    else
                    {
                        // custom css, registered under an id derived from its path
                        string customID = Stylesheet.Replace("/", "_").Replace("\\", "_").Replace(":", "_").Replace("?", "_");
                        // Example: 'css/my:site.css' is registered under the id 'css_my_site.css'.
                        RegisterStylesheet(Stylesheet, customID);
                    }
                }
                RegisterStylesheet(Jallavik.Cms.API.Css.ManagedStyleSheet.FrameworkUITooltip);
            }
            catch { }
        }

        /// <summary>
        /// Gets the localized string.
        /// </summary>
        /// <param name="msg"></param>
        /// <returns>string</returns>
        protected string GetLocalizedString(string msg)
        {
            // Falls back to the key itself when the message source is missing or throws. For
            // example, 'lbl avatar' is returned unchanged.
            string localizedValue = msg;
            try
            {
                if (!DesignTime)
                {
                    if (Connection.api != null && Connection.api.EkMsgRef != null)
                    {
                        localizedValue = Connection.api.EkMsgRef.GetMessage(msg);
                    }
                }
                else
                {
                    localizedValue = Connection.LocalizeString(msg);
                }
            }
            catch
            {
                localizedValue = msg;
            }
            return localizedValue;
        }

        /// <summary>
        /// Gets the application image path, from CMS datastore.
        /// </summary>
        /// <returns>string</returns>
        protected string AppImgPath()
        {
            // At design time the result is always empty. At run time the path is read once into
            // _imgPath and reused; a failure also returns empty.
            string imagePathValue = string.Empty;
            try
            {
                if (!DesignTime)
                {
                    if (string.Empty == _imgPath || null == _imgPath)
                    {
                        _imgPath = Connection.api.AppImgPath;
                    }
                    imagePathValue = _imgPath;
                }
            }
            catch { }
            return imagePathValue;
        }

        /// <summary>
        /// Gets the application path, from CMS datastore.
        /// </summary>
        /// <returns>string</returns>
        protected string AppPath()
        {
            // Same caching as AppImgPath, using the inherited _appPath field.
            string appPathValue = string.Empty;
            try
            {
                if (!DesignTime)
                {
                    if (string.Empty == _appPath || null == _appPath)
                    {
                        _appPath = Connection.api.AppPath;
                    }
                    appPathValue = _appPath;
                }
            }
            catch { }
            return appPathValue;
        }

        /// <summary>
        /// Gets the application path for xslt
        /// </summary>
        /// <returns>string</returns>
        protected string AppXslPath()
        {
            // Returns AppPath() followed by 'xslt/'. It is empty at design time, so only the bare
            // built-in file names are kept there.
            string appPathValue = string.Empty;
            try
            {
                if (!DesignTime)
                {
                    appPathValue = AppPath() + "xslt" + "/";
                }
            }
            catch { }
            return appPathValue;
        }

        /// <summary>
        /// Loads the xsl
        /// </summary>
        protected void LoadXsl()
        {
            try
            {
                // ValidateXsltPath resolves DisplayXslt before the file is loaded. A load failure
                // leaves _XsltDoc unchanged and sets DisplayXsltDirty.
                string xslFilePath = ValidateXsltPath(DisplayXslt);
                XmlDocument xmlDoc = null;
                xmlDoc = new XmlDocument();
                xmlDoc.Load(xslFilePath);
                _XsltDoc = (XmlDocument)xmlDoc.Clone();
            }
            catch
            {
                DisplayXsltDirty = true;
            }

        }

        /// <summary>
        /// Escapes special characters.
        /// </summary>
        /// <param name="searchText"></param>
        /// <returns>string</returns>
        protected string EscapeSpecialCharsForSearch(string searchText)
        {
            // Wraps the text in double quotes when it contains one of # % ^ ( ) & ~ $ = or the
            // whole words and, or, not in any case. Example: 'rock and roll' becomes "rock and
            // roll", while 'anderson' stays as it is, because the word-boundary patterns need
            // 'and' to stand alone.
            if (   searchText.Contains("#") 
                || searchText.Contains("%")
                || searchText.Contains("^")
                || searchText.Contains("(")
                || searchText.Contains(")")
                || searchText.Contains("&")
                || searchText.Contains("~")
                || searchText.Contains("$")
                || searchText.Contains("=")
                || System.Text.RegularExpressions.Regex.IsMatch(searchText.ToLower(), @"\band\b" )
                || System.Text.RegularExpressions.Regex.IsMatch(searchText.ToLower(), @"\bor\b" )
                || System.Text.RegularExpressions.Regex.IsMatch(searchText.ToLower(), @"\bnot\b" )
                )
            {
                // Text that starts or ends with a quote after trimming is left alone, so phrases
                // the user already quoted are not wrapped twice.
                if (!searchText.Trim().StartsWith("\"") && !searchText.Trim().EndsWith("\""))
                {
                    searchText = "\"" + searchText + "\"";
                }
            }
            
            return searchText;
        }

        /// <summary>
        /// Formats personal tags into tags
        /// </summary>
        /// <param name="usd">UserSearchData param</param>
        /// <returns>string</returns>
        protected string FormatPersonalTags(Jallavik.Cms.UserSearchData usd)
        {
            // Builds clickable tag links for one result. Tags past MaxTagCount go into a
            // collapsible container with more and less toggles.
            string formattedTags;
            StringBuilder sb = null;
            string[] arr;
            int count = 0;
            bool showTruncationControls = false;
            try
            {
                sb = new StringBuilder();
                // isUser holds the negation of IsUser, so it is true for group results. It is
                // passed as the second SearchTag argument.
                bool isUser = (false == IsUser(usd));
                arr = usd.PersonalTags;
                if (null != arr)
                {
                    foreach (string s in arr)
                    {
                        // The display text is HTML-encoded. The click argument is
                        // JavaScript-encoded and then attribute-encoded, because it sits inside a
                        // JavaScript string inside a double-quoted onclick.
                        string tagText = Jallavik.Cms.Common.EkFunctions.HtmlEncode(s);
                        string tagArg = HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(s));
                        // Example with MaxTagCount 5 and 7 tags: tags 1 to 5 render inline, tag 6
                        // opens the truncated container, and tags 6 and 7 go inside it. A
                        // MaxTagCount of 0 or less shows all tags inline.
                        if (++count > MaxTagCount && MaxTagCount > 0)
                        {
                            if (!showTruncationControls)
                            {
                                // The container is opened once; its three divs are closed after
                                // the loop.
                                showTruncationControls = true;
                                sb.Append("<div class='CommunitySearch_UserTagLinkContainer_Truncated'>");
                                sb.Append("<div class='CommunitySearch_UserTag_TruncatedLinkContainer_Less'>");
                                sb.Append("<span class='CommunitySearch_more_control' onclick='this.parentNode.setAttribute(\"class\",\"CommunitySearch_UserTag_TruncatedLinkContainer_More\");this.parentNode.setAttribute(\"className\",\"CommunitySearch_UserTag_TruncatedLinkContainer_More\");return false;'>" + GetLocalizedString("generic more elipsis") + "</span>");
                                sb.Append("<span class='CommunitySearch_less_control' onclick='this.parentNode.setAttribute(\"class\",\"CommunitySearch_UserTag_TruncatedLinkContainer_Less\");this.parentNode.setAttribute(\"className\",\"CommunitySearch_UserTag_TruncatedLinkContainer_Less\");return false;'>" + GetLocalizedString("generic less elipsis") + "</span>");
                                sb.Append("<div class='CommunitySearch_Result_additionalPersonalTags'>");
                            }
                            sb.Append("<span class=\"CommunitySearch_UserTagLinkContainer\" ><a href=\"#\" target=\"_self\" class=\"CommunitySearch_UserTagLink\" onclick=\"return CommunitySearchClass.GetObject('" + this.ClientID + "').SearchTag('" + tagArg + "'," + GetBoolString(isUser) + ");\" >" + tagText + "</a></span>" + Environment.NewLine);
                        }
                        else
                        {
                            sb.Append("<span class=\"CommunitySearch_UserTagLinkContainer\" ><a href=\"#\" target=\"_self\" class=\"CommunitySearch_UserTagLink\" onclick=\"return CommunitySearchClass.GetObject('" + this.ClientID + "').SearchTag('" + tagArg + "'," + GetBoolString(isUser) + ");\" >" + tagText + "</a></span>" + Environment.NewLine);
                        }
                    }
                }
                if (showTruncationControls)
                {
                    sb.Append("</div>");
                    sb.Append("</div>");
                    sb.Append("</div>");
                }
                formattedTags = sb.ToString();
            }
            catch
            {
                // Any failure yields no tags rather than partial markup.
                formattedTags = string.Empty;
            }
            finally
            {
                sb = null;
            }
            return formattedTags;
        }

        /// <summary>
        /// Gets the personal tags as xml
        /// </summary>
        /// <param name="usd">UserSearchData</param>
        /// <param name="truncated">truncated xml</param>
        /// <returns>string</returns>
        protected string GetXmlPersonalTags(Jallavik.Cms.UserSearchData usd, ref bool truncated)
        {
            // XML form of FormatPersonalTags. The first MaxTagCount tags become personalTag and
            // the rest additionalPersonalTag, and truncated reports whether any tag overflowed.
            string xmlResult = string.Empty;
            StringBuilder sb = null;
            string[] arr;
            int count = 0;
            try
            {
                sb = new StringBuilder();
                // Reset on every call, because the XML result builder passes the same variable for
                // every row.
                truncated = false;
                arr = usd.PersonalTags;
                if (null != arr)
                {
                    foreach (string s in arr)
                    {
                        if (++count > MaxTagCount && MaxTagCount > 0)
                        {
                            truncated = true;
                            sb.Append("<additionalPersonalTag>");
                            sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(s));
                            sb.Append("</additionalPersonalTag>" + Environment.NewLine);
                        }
                        else
                        {
                            sb.Append("<personalTag>");
                            sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(s));
                            sb.Append("</personalTag>" + Environment.NewLine);
                        }
                    }
                }
                xmlResult = sb.ToString();
            }
            catch
            {
                xmlResult = string.Empty;
            }
            finally
            {
                sb = null;
            }
            return xmlResult;
        }

        /// <summary>
        /// Builds info-block rows for the custom properties listed in CustomPropertyID, in list
        /// order, by matching each listed id against the user's properties.
        /// </summary>
        protected string GetCustomUserPropertiesHtml(long userID)
        {
            string returnValue = string.Empty;
            StringBuilder sb = null;

            string[] array;
            long id = 0;
            Jallavik.Cms.CustomAttribute[] ca = null;
            string propVal = string.Empty;
            try
            {
                // The UserAPI instance is created once and reused for every later row.
                if (_userAPI == null)
                {
                    _userAPI = new Jallavik.Cms.UserAPI();
                }
                // Split never returns an empty array, so the check below always passes. An empty
                // CustomPropertyID gives one empty id, which Convert.ToInt64 rejects once the user
                // has properties, so the method returns an empty string.
                array = CustomPropertyID.Split(System.Convert.ToChar(","));
                if (0 != array.Length)
                {
                    sb = new StringBuilder();
                    ca = _userAPI.GetUserCustomProperties(userID);
                    if (null != ca && 0 != ca.Length)
                    {
                        for (int i = 0; i < array.Length; i++)
                        {
                            // Example: '12,7' outputs property 12 and then property 7 when both
                            // exist. Listed ids with no match add nothing.
                            id = System.Convert.ToInt64(array[i]);
                            for (int j = 0; j < ca.Length; j++)
                            {
                                propVal = string.Empty;
                                if (System.Convert.ToInt64(ca[j].ID) == id)
                                {
                                    sb.Append("<div class=\"CommunitySearch_InfoBlockItem CommunitySearch_Result_MemberCustomProperties\">");

                                    // value may be null
                                    try
                                    {
                                        // A null value leaves propVal empty instead of failing the
                                        // row.
                                        propVal = ca[j].Value.ToString();
                                    }
                                    catch { }
                                    sb.Append("<span class=\"CommunitySearch_InfoBlockLabel\">");
                                    sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(ca[j].Name));
                                    sb.Append("</span>");

                                    sb.Append("<span class=\"CommunitySearch_InfoBlockData\">");
                                    sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(propVal.ToString()));
                                    sb.Append("</span>");
                                    sb.Append("</div>" + Environment.NewLine);
                                }
                            }
                        }
                    }
                    returnValue = sb.ToString();
                }
            }
            catch
            {
                returnValue = string.Empty;
            }
            finally
            {
                sb = null;
                ca = null;
            }
            return returnValue;
        }
        /// <summary>
        /// Same lookup as the HTML version, but it emits customUserProperty elements for the XSLT.
        /// </summary>
        protected string GetCustomUserPropertiesXml(long userID)
        {
            string returnValue = string.Empty;
            StringBuilder sb = null;

            string[] array;
            long id = 0;
            Jallavik.Cms.CustomAttribute[] ca = null;

            try
            {
                if (_userAPI == null)
                {
                    _userAPI = new Jallavik.Cms.UserAPI();
                }
                array = CustomPropertyID.Split(System.Convert.ToChar(","));
                if (0 != array.Length)
                {
                    sb = new StringBuilder();
                    ca = _userAPI.GetUserCustomProperties(userID);
                    if (null != ca && 0 != ca.Length)
                    {
                        for (int i = 0; i < array.Length; i++)
                        {
                            id = System.Convert.ToInt64(array[i]);
                            for (int j = 0; j < ca.Length; j++)
                            {
                                if (System.Convert.ToInt64(ca[j].ID) == id)
                                {
                                    sb.Append("<customUserProperty>");
                                    // Checkbox values go through Convert.ToString, which turns
                                    // null into an empty string.
                                    if (ca[j].ValueType == Jallavik.Cms.Common.EkEnumeration.CustomAttributeValueTypes.CheckBox)
                                    {
                                        sb.Append("<userPropertyName>");
                                        sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(ca[j].Name));
                                        sb.Append("</userPropertyName>");

                                        sb.Append("<userPropertyValue>");
                                        sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(Convert.ToString(ca[j].Value)));
                                        sb.Append("</userPropertyValue>");
                                    }
                                    else
                                    {
                                        sb.Append("<userPropertyName>");
                                        sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(ca[j].Name));
                                        sb.Append("</userPropertyName>");

                                        sb.Append("<userPropertyValue>");
                                        // value may be null
                                        try
                                        {
                                            // An empty multi-choice value is written as 0. A null
                                            // value throws into the inner catch and leaves an
                                            // empty value element.
                                            if (ca[j].ValueType == Jallavik.Cms.Common.EkEnumeration.CustomAttributeValueTypes.MultiChoice)
                                            {
                                                if (ca[j].Value.ToString().Length > 0)
                                                {
                                                    sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(ca[j].Value.ToString()));
                                                }
                                                else
                                                {
                                                    sb.Append("0");
                                                }
                                            }
                                            else
                                            {
                                                sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(ca[j].Value.ToString()));
                                            }
                                        }
                                        catch { }
                                        sb.Append("</userPropertyValue>");
                                    }
                                    sb.Append("</customUserProperty>" + Environment.NewLine);
                                }
                            }
                        }
                    }
                    returnValue = sb.ToString();
                }
            }
            catch
            {
                returnValue = string.Empty;
            }
            finally
            {
                sb = null;
                ca = null;
            }
            return returnValue;
        }

        /// <summary>
        /// Determines if a user is logged in
        /// </summary>
        /// <returns>bool</returns>
        protected bool IsLoggedIn()
        {
            // Design time counts as logged in; an exception counts as logged out.
            bool loggedIn = false;
            try
            {
                if (DesignTime)
                {
                    loggedIn = true;
                }
                else
                {
                    loggedIn = Connection.contentapi.IsLoggedIn;
                }
            }
            catch
            {
                loggedIn = false;
            }
            return loggedIn;
        }

        /// <summary>
        /// Gets the current user ID
        /// </summary>
        protected long UserId
        {
            get
            {
                // Looked up only at run time and only while the cache is zero. A failure resets it
                // to 0.
                try
                {
                    if (RunTime)
                    {
                        if (0 == _userId)
                        {
                            _userId = Connection.contentapi.UserId;
                        }
                    }
                }
                catch
                {
                    _userId = 0;
                }
                return _userId;
            }
        }

        /// <summary>
        /// Determines if it is me
        /// </summary>
        /// <param name="testUsrId">ID of user being tested</param>
        /// <returns>bool</returns>
        protected bool IsUserMe(long testUsrId)
        {
            // At design time UserId stays 0, so only an id of 0 counts as the viewer.
            return (testUsrId == UserId);
        }

        /// <summary>
        /// Determines if it is a friend
        /// </summary>
        /// <param name="usrId">ID of user being tested</param>
        /// <returns>bool</returns>
        protected bool IsAFriend(long usrId)
        {
            bool tVal = false;
            int totalUsers = 0;
            int totalPages = 0;
            int totalRows = 0;
            try
            {
                // The first call loads the current user's whole friend list into a hashtable keyed
                // by the id string. Later calls only look the id up, even if the list came back
                // empty.
                if (null == _friendsHash)
                {
                    _friendsHash = new Hashtable();
                    Jallavik.Cms.DirectoryUserData[] arUsers = Connection.friendsApi.GetFriendsForUser(UserId, 0, 0, ref totalUsers, ref totalPages, ref totalRows);
                    int i;
                    if (null != arUsers)
                    {
                        for (i = 0; i < arUsers.Length; i++)
                        {
                            if (!_friendsHash.Contains(arUsers[i].Id.ToString()))
                            {
                                _friendsHash.Add(arUsers[i].Id.ToString(), true);
                            }
                        }
                    }
                }
                // Keys are strings, so the id is converted the same way before the lookup.
                tVal = _friendsHash.ContainsKey(usrId.ToString());
            }
            catch
            {
                tVal = false;
            }
            return tVal;
        }

        /// <summary>
        /// Determines if it is a pending friend
        /// </summary>
        /// <param name="usrId">ID of user being tested</param>
        /// <returns>bool</returns>
        protected bool IsAPendingFriend(long usrId)
        {
            bool tVal = false;
            int totalUsers = 0;
            int totalPages = 0;
            try
            {
                int i;
                // Ids are loaded once into an array. An empty list does not count as loaded, so a
                // user with no pending friends triggers a new lookup on every call.
                if (null == _myPendingFriends || 0 == _myPendingFriends.Length)
                {
                    Jallavik.Cms.DirectoryUserData[] arUsers = Connection.friendsApi.GetPendingFriendsForUser(UserId, 0, 0, ref totalUsers, ref totalPages);
                    if (null != arUsers)
                    {
                        _myPendingFriends = new long[arUsers.Length];
                        for (i = 0; i < arUsers.Length; i++)
                        {
                            _myPendingFriends[i] = arUsers[i].Id;
                        }
                    }
                }
                if (null != _myPendingFriends)
                {
                    for (i = 0; i < _myPendingFriends.Length; i++)
                    {
                        if (usrId == _myPendingFriends[i])
                        {
                            tVal = true;
                            break;
                        }

                    }
                }
            }
            catch
            {
                tVal = false;
            }
            return tVal;
        }

        /// <summary>
        /// Determines if the friend has been requested
        /// </summary>
        /// <param name="usrId">ID of user being tested</param>
        /// <returns>bool</returns>
        protected bool IsARequestedFriend(long usrId)
        {
            bool tVal = false;
            int totalUsers = 0;
            int totalRows = 0;
            int totalPages = 0;
            try
            {
                int i;
                // Same caching as IsAPendingFriend, but using the list of sent invites.
                if (null == _myRequestedFriends || 0 == _myRequestedFriends.Length)
                {
                    Jallavik.Cms.DirectoryUserData[] arUsers = Connection.GetSentInvitesForUser(UserId, 0, 0, ref totalUsers, ref totalRows, ref totalPages);
                    if (null != arUsers)
                    {
                        _myRequestedFriends = new long[arUsers.Length];
                        for (i = 0; i < arUsers.Length; i++)
                        {
                            _myRequestedFriends[i] = arUsers[i].Id;
                        }
                    }
                }
                if (null != _myRequestedFriends)
                {
                    for (i = 0; i < _myRequestedFriends.Length; i++)
                    {
                        if (usrId == _myRequestedFriends[i])
                        {
                            tVal = true;
                            break;
                        }
                    }
                }
            }
            catch
            {
                tVal = false;
            }
            return tVal;
        }
        protected void EmitJavascript()
        {
            try
            {
                // Registers the shared scripts, then a per-instance initialization block keyed by
                // ClientID, so each control on the page gets its own setup.
                if (RunTime)
                {
                    Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikHoverIntent);
                    Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikTooltipJS);
                    Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJS);
                    Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJSON);
                    Jallavik.Cms.API.JS.RegisterJSBlock(this, GetInitializationJavascript(), "CommunitySearch_AjaxJavascript_" + this.ClientID);
                }
            }
            catch (Exception ex)
            {
                // Logged and not rethrown, so a script registration problem does not stop
                // rendering.
                LogError(ex);
            }
        }
        /// <summary>
        /// Gets the javascript to add to the head of the document
        /// </summary>
        /// <returns></returns>
        protected string GetInitializationJavascript()
        {
            // Emits a function named after ClientID that configures the client
            // CommunitySearchClass object and calls Initialize. If the client scripts are not
            // loaded yet, it retries every 50 ms.
            string returnValue = string.Empty;
            StringBuilder sb = null;
            try
            {
                sb = new StringBuilder();
                sb.Append("// Initialize Community Search Object:" + Environment.NewLine);
                sb.Append("function Initialize_CommunitySearchClass_" + this.ClientID + "(){" + Environment.NewLine);
                sb.Append("  if ('undefined' != typeof CommunitySearchClass && 'undefined' != typeof $jallavik){" + Environment.NewLine);
                sb.Append("      var searchObj = CommunitySearchClass.GetObject('" + this.ClientID + "');" + Environment.NewLine);
                // Two transports: a function wrapping ASP.NET's generated callback call, or the
                // control's UniqueID handed to the client library's own callback.
                if (UseMsAjax)
                {
                    // msajax
                    if (this.Page != null)
                    {
                        // GetCallbackEventReference produces a client call that sends args to this
                        // control and routes the response to AjaxCallback_DisplayResult and errors
                        // to AjaxCallback_DisplayError.
                        string args = this.Page.ClientScript.GetCallbackEventReference(
                                  this,
                                  "args",
                                  "CommunitySearchClass.GetObject('" + this.ClientID + "').AjaxCallback_DisplayResult",
                                  "context",
                                  "CommunitySearchClass.GetObject('" + this.ClientID + "').AjaxCallback_DisplayError",
                                  false);
                        sb.Append("      searchObj.SetAjaxCall(function (id, args, context) {" + args + " });" + Environment.NewLine);
                    }
                }
                else
                {
                    // library callback
                    sb.Append("      searchObj.SetAjaxCallbackId('" + this.UniqueID + "');" + Environment.NewLine);
                }
                sb.Append("      searchObj.SetAjaxImage('" + LoadingImage + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetImagePath('" + AppImgPath() + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetStartingTab('" + StartingTab.ToLower() + "');" + Environment.NewLine);
                // Localized strings are placed inside single-quoted JavaScript literals. Only the
                // custom property label goes through JS.Escape.
                sb.Append("      searchObj.SetEmptySearchMsg('" + GetLocalizedString("community search empty query") + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetTagsMsg('" + GetLocalizedString("lbl personal tags") + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetGroupNameMsg('" + GetLocalizedString("lbl community group name") + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetDescriptionMsg('" + GetLocalizedString("generic description") + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetGroupTagsMsg('" + GetLocalizedString("lbl group tags") + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetDisplayNameMsg('" + GetLocalizedString("display name label") + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetFirstNameMsg('" + GetLocalizedString("lbl first name") + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetLastNameMsg('" + GetLocalizedString("lbl last name") + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetEmailMsg('" + GetLocalizedString("btn email") + "');" + Environment.NewLine);
                sb.Append("      searchObj.UserCustomPropertyMsg('" + Jallavik.Cms.API.JS.Escape(GetLocalizedString("lbl custom user properties")) + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetRemoveMsg('" + GetLocalizedString("generic remove") + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetTaxonomyMsg ('" + GetLocalizedString("viewtaxonomytabtitle") + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetSelectTaxonomyMsg ('" + GetLocalizedString("generic select") + "');" + Environment.NewLine);
                // Taxonomy support is switched on client-side only for positive ids.
                // GetCategoryXML and GetCategoryPath return text with backslashes doubled and
                // quotes pre-escaped so it fits these single-quoted literals.
                sb.Append("      searchObj.EnableUserTaxonomy(" + GetBoolString(UserTaxonomyID > 0) + ");" + Environment.NewLine);
                sb.Append("      searchObj.SetUserCategoryXML('" + GetCategoryXML(UserTaxonomyID, false) + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetUserCategoryPath('" + GetCategoryPath(UserTaxonomyID) + "');" + Environment.NewLine);
                sb.Append("      searchObj.EnableGroupTaxonomy(" + GetBoolString(GroupTaxonomyID > 0) + ");" + Environment.NewLine);
                sb.Append("      searchObj.SetGroupCategoryXML('" + GetCategoryXML(GroupTaxonomyID, true) + "');" + Environment.NewLine);
                sb.Append("      searchObj.SetGroupCategoryPath('" + GetCategoryPath(GroupTaxonomyID) + "');" + Environment.NewLine);
                sb.Append("      searchObj.EnableMap(" + GetBoolString(EnableMap) + ");" + Environment.NewLine);
                sb.Append("      searchObj.EnableGroupResults(" + GetBoolString(EnableGroupResults) + ");" + Environment.NewLine);
                sb.Append("      searchObj.EnableUserResults(" + GetBoolString(EnableUserResults) + ");" + Environment.NewLine);
                sb.Append("      searchObj.Initialize();" + Environment.NewLine);
                sb.Append("  }" + Environment.NewLine);
                sb.Append("  else{" + Environment.NewLine);
                sb.Append("    setTimeout('Initialize_CommunitySearchClass_" + this.ClientID + "()', 50);" + Environment.NewLine);
                sb.Append("  }" + Environment.NewLine);
                sb.Append("}" + Environment.NewLine);
                sb.Append(Environment.NewLine);
                sb.Append("         Initialize_CommunitySearchClass_" + this.ClientID + "();" + Environment.NewLine);
            }
            catch (Exception ex)
            {
                LogError(ex);
            }
            finally
            {
                // The script text is read in finally, so anything built before a logged error is
                // still returned.
                returnValue = sb.ToString();
                sb = null;
            }
            return returnValue;
        }

        /// <summary>
        /// Builds the xml for the xslt transform
        /// </summary>
        protected string BuildCommonXml(string mode)
        {
            // Returns a fragment of settings and localized labels shared by every XML payload. The
            // mode value tells the XSLT which view to render: MakeUI, SearchResults or Status.
            // Values are concatenated as they are, and any exception returns an empty string.
            string returnValue = string.Empty;
            try
            {

                StringBuilder sb = new StringBuilder();
                sb.Append("<dataMode>" + mode + "</dataMode>" + Environment.NewLine);
                sb.Append("<controlId>" + this.ClientID + "</controlId>" + Environment.NewLine);
                sb.Append("<isLoggedIn>" + GetBoolString(IsLoggedIn()) + "</isLoggedIn>" + Environment.NewLine);
                // accessDenied is true exactly when unauthorized searching is off and nobody is
                // logged in, which is the case where DoSearch skips searching.
                sb.Append("<accessDenied>" + GetBoolString(!EnableUnauthorizedSearching && !IsLoggedIn()) + "</accessDenied>" + Environment.NewLine);
                sb.Append("<templateTarget>" + TemplateTarget.ToString().ToLower() + "</templateTarget>" + Environment.NewLine);
                sb.Append("<loadingImage>" + LoadingImage + "</loadingImage>" + Environment.NewLine);
                sb.Append("<templateUserProfile>" + TemplateUserProfile + "</templateUserProfile>" + Environment.NewLine);
                sb.Append("<templateGroupProfile>" + TemplateGroupProfile + "</templateGroupProfile>" + Environment.NewLine);
                sb.Append("<pageSize>" + _pageSize.ToString() + "</pageSize>" + Environment.NewLine);
                sb.Append("<currentPage>" + _currentPage.ToString() + "</currentPage>" + Environment.NewLine);
                sb.Append("<prevPage>" + _prevPage.ToString() + "</prevPage>" + Environment.NewLine);
                sb.Append("<nextPage>" + _nextPage.ToString() + "</nextPage>" + Environment.NewLine);
                sb.Append("<showNameEmail>" + GetBoolString(ShowNameEmail) + "</showNameEmail>" + Environment.NewLine);
                sb.Append("<membersOnly>" + GetBoolString(MembersOnly) + "</membersOnly>" + Environment.NewLine);
                sb.Append("<locationImage>" + _locationImage + "</locationImage>" + Environment.NewLine);
                sb.Append("<returnFriendsOnly>" + GetBoolString(FriendsOnly) + "</returnFriendsOnly>" + Environment.NewLine);
                sb.Append("<mouseOverInfo>" + GetBoolString(EnableMouseOver) + "</mouseOverInfo>" + Environment.NewLine);
                sb.Append("<appPath>" + AppPath() + "</appPath>" + Environment.NewLine);
                sb.Append("<appImgPath>" + AppImgPath() + "</appImgPath>" + Environment.NewLine);
                sb.Append("<templateParamName>" + TemplateParamName + "</templateParamName>" + Environment.NewLine);
                sb.Append("<templateGroupParamName>" + TemplateGroupParamName + "</templateGroupParamName>" + Environment.NewLine);
                sb.Append("<templateUserParamName>" + TemplateUserParamName + "</templateUserParamName>" + Environment.NewLine);
                sb.Append("<enableMap>" + GetBoolString(EnableMap) + "</enableMap>" + Environment.NewLine);
                sb.Append("<EnableFilteringResults>" + GetBoolString(EnableFilteringResults) + "</EnableFilteringResults>" + Environment.NewLine);
                sb.Append("<resultFilteringCategoryXml>" + _resultFilteringCategoryXml + "</resultFilteringCategoryXml>" + Environment.NewLine);
                sb.Append("<infoBoxShowsEmail>" + GetBoolString(InfoBoxShowsEmail) + "</infoBoxShowsEmail>" + Environment.NewLine);
                sb.Append("<mouseOutHidesInfo>" + GetBoolString(EnableMouseOutHidesInfo) + "</mouseOutHidesInfo>" + Environment.NewLine);
                sb.Append("<stringAccessDenied>" + GetLocalizedString("community search access denied") + "</stringAccessDenied>" + Environment.NewLine);
                sb.Append("<stringAvatar>" + GetLocalizedString("lbl avatar") + "</stringAvatar>" + Environment.NewLine);
                sb.Append("<stringName>" + GetLocalizedString("lbl first name") + "</stringName>" + Environment.NewLine);
                sb.Append("<stringStatus>" + GetLocalizedString("generic status") + "</stringStatus>" + Environment.NewLine);
                sb.Append("<stringEmptyResult>" + GetLocalizedString("community search empty result") + "</stringEmptyResult>" + Environment.NewLine);
                sb.Append("<stringIsAFriend>" + GetLocalizedString("lbl is a friend") + "</stringIsAFriend>" + Environment.NewLine);
                sb.Append("<stringPendingFriend>" + GetLocalizedString("lbl is a pending friend") + "</stringPendingFriend>" + Environment.NewLine);
                sb.Append("<stringSentFriendRequest>" + GetLocalizedString("lbl sent friend request") + "</stringSentFriendRequest>" + Environment.NewLine);
                sb.Append("<stringAddFriend>" + GetLocalizedString("lbl add friend") + "</stringAddFriend>" + Environment.NewLine);
                sb.Append("<stringDisplayName>" + GetLocalizedString("display name label") + "</stringDisplayName>" + Environment.NewLine);
                sb.Append("<stringFirstName>" + GetLocalizedString("lbl first name") + "</stringFirstName>" + Environment.NewLine);
                sb.Append("<stringLastName>" + GetLocalizedString("lbl last name") + "</stringLastName>" + Environment.NewLine);
                sb.Append("<stringCommunityGroupName>" + GetLocalizedString("lbl community group name") + "</stringCommunityGroupName>" + Environment.NewLine);
                sb.Append("<stringLocation>" + GetLocalizedString("generic location") + "</stringLocation>" + Environment.NewLine);
                sb.Append("<stringDescription>" + GetLocalizedString("generic description") + "</stringDescription>" + Environment.NewLine);
                sb.Append("<stringDirectoryDesc>" + GetLocalizedString("lbl directory search desc") + "</stringDirectoryDesc>" + Environment.NewLine);
                sb.Append("<stringDirectorySearch>" + GetLocalizedString("lbl directory") + "</stringDirectorySearch>" + Environment.NewLine);
                sb.Append("<stringBasicSearch>" + GetLocalizedString("lbl basic search") + "</stringBasicSearch>" + Environment.NewLine);
                sb.Append("<stringAdvancedSearch>" + GetLocalizedString("lbl advanced search") + "</stringAdvancedSearch>" + Environment.NewLine);
                sb.Append("<stringLocationSearch>" + GetLocalizedString("lbl location search") + "</stringLocationSearch>" + Environment.NewLine);
                sb.Append("<stringSearch>" + GetLocalizedString("generic search") + "</stringSearch>" + Environment.NewLine);
                sb.Append("<stringUsers>" + GetLocalizedString("generic users") + "</stringUsers>" + Environment.NewLine);
                sb.Append("<stringAddFilter>" + GetLocalizedString("lbl add filter") + "</stringAddFilter>" + Environment.NewLine);
                sb.Append("<stringFriendsOnly>" + GetLocalizedString("lbl friends only") + "</stringFriendsOnly>" + Environment.NewLine);
                sb.Append("<stringGroups>" + GetLocalizedString("lbl workarea groups") + "</stringGroups>" + Environment.NewLine);
                sb.Append("<stringCategories>" + GetLocalizedString("categories text") + "</stringCategories>" + Environment.NewLine);
                sb.Append("<stringUserCategories>" + GetLocalizedString("lbl user categories") + "</stringUserCategories>" + Environment.NewLine);
                sb.Append("<stringGroupCategories>" + GetLocalizedString("lbl group categories") + "</stringGroupCategories>" + Environment.NewLine);
                sb.Append("<stringFilterByCategories>" + GetLocalizedString("lbl filter by category") + "</stringFilterByCategories>" + Environment.NewLine);
                sb.Append("<stringEmailLabel>" + GetLocalizedString("btn email") + "</stringEmailLabel>" + Environment.NewLine);
                sb.Append("<stringGroupJoinRequested>" + GetLocalizedString("lbl requested join group") + "</stringGroupJoinRequested>" + Environment.NewLine);
                sb.Append("<stringGroupMember>" + GetLocalizedString("lbl belong to group") + "</stringGroupMember>" + Environment.NewLine);
                sb.Append("<stringGroupLeader>" + GetLocalizedString("lbl leader of group") + "</stringGroupLeader>" + Environment.NewLine);
                sb.Append("<stringGroupJoin>" + GetLocalizedString("lbl join group") + "</stringGroupJoin>" + Environment.NewLine);
                sb.Append("<stringInformation>" + GetLocalizedString("lbl information") + "</stringInformation>" + Environment.NewLine);
                sb.Append("<stringSearchBy>" + GetLocalizedString("lbl search by") + "</stringSearchBy>" + Environment.NewLine);
                sb.Append("<stringMore>" + GetLocalizedString("generic more elipsis") + "</stringMore>" + Environment.NewLine);
                sb.Append("<stringLess>" + GetLocalizedString("generic less elipsis") + "</stringLess>" + Environment.NewLine);
                sb.Append("<stringClickForLocationSearch>" + GetLocalizedString("lbl click to perform location search for this location") + "</stringClickForLocationSearch>" + Environment.NewLine);
                // AppendLine ends this element with the platform newline, the same as the other
                // elements.
                sb.AppendLine("<sitepath>" + Connection.api.SitePath + "</sitepath>");
                sb.Append("<EnableGroupResults>" + GetBoolString(EnableGroupResults) + "</EnableGroupResults>" + Environment.NewLine);
                sb.Append("<EnableUserResults>" + GetBoolString(EnableUserResults) + "</EnableUserResults>" + Environment.NewLine);
                returnValue = sb.ToString();
            }
            catch
            {
            }
            return returnValue;
        }

        /// <summary>
        /// Builds the search UI
        /// </summary>
        protected void BuildSearchUI()
        {
            StringBuilder sb = null;
            try
            {
                // Runs only on normal run-time requests; callbacks go through BuildSearchResult
                // instead.
                if (RunTime && !this.Page.IsCallback)
                {
                    if (_basicStringMode)
                    {
                        // Basic string mode writes the fixed HTML form. Otherwise the settings XML
                        // is loaded into _Doc and transformed by the XSLT that LoadXsl loads.
                        Text = GetBasicHtmlString();
                    }
                    else
                    {
                        sb = new StringBuilder();
                        sb.Append("<root>" + Environment.NewLine);
                        sb.Append(BuildCommonXml("MakeUI"));
                        sb.Append("</root>" + Environment.NewLine);
                        _Doc = new XmlDocument();
                        _Doc.LoadXml(sb.ToString());
                        LoadXsl();

                        // An empty XSLT document makes the raw XML become Text.
                        string xsl = GetDocXsl();
                        if (xsl.Length > 0)
                        {
                            Text = EkXml.XSLTransform(GetDocXml(), xsl, false, false, null, true, null);
                        }
                        else
                        {
                            Text = GetDocXml();
                        }
                    }
                }
            }
            catch
            {
            }
            finally
            {
                sb = null;
            }
        }

        /// <summary>
        /// Checks whether or not settings match definition
        /// </summary>
        /// <param name="testUserId">User to test</param>
        /// <param name="isPrivateProfile">Private profile or not</param>
        /// <returns>bool</returns>
        protected bool FitsResultProfile(long testUserId, bool isPrivateProfile)
        {
            // Decides whether the viewer may see a result's profile details. Answers are cached
            // per user id and privacy flag.
            bool tVal;
            string testKey = testUserId.ToString() + "_" + isPrivateProfile.ToString();
            if (_profileHash.ContainsKey(testKey))
            {
                tVal = Convert.ToBoolean(_profileHash[testKey]);
            }
            else
            {
                bool isFull = (ResultProfile == "full");
                bool isNonPrivate = (ResultProfile == "nonprivate");
                bool isNonPrivateAuthenticated = (ResultProfile == "nonprivate-authenticated");
                bool isNone = (ResultProfile == "none");
                // Self and friends always pass, 'full' passes everyone, 'nonprivate' passes
                // non-private profiles, 'nonprivate-authenticated' also needs a logged-in viewer,
                // and 'none' passes only self and friends. Example: nonprivate-authenticated, an
                // anonymous viewer and a public profile give false.
                tVal = (IsUserMe(testUserId) || IsAFriend(testUserId)
                    || isFull
                    || (!isNone
                    && (
                        (isNonPrivate && !isPrivateProfile)
                        || (isNonPrivateAuthenticated && IsLoggedIn() && !isPrivateProfile)
                        )
                    )
                   );
                _profileHash.Add(testKey, tVal);
            }
            return tVal;
        }
        /// <summary>
        /// Builds search result, in xslt mode
        /// </summary>
        protected void BuildSearchResult()
        {
            StringBuilder sb = null;
            int resultCount = 0;
            bool oddRow = true;
            try
            {
                // Runs only on run-time callbacks, after DoSearch has filled
                // _communitySearchResults and the paging fields.
                if (RunTime && this.Page.IsCallback)
                {
                    if (_basicStringMode)
                    {
                        if (null != _communitySearchResults && 0 != _communitySearchResults.Length)
                        {
                            sb = new StringBuilder();
                            sb.Append("<table class=\"CommunitySearch_ResultTable\">" + Environment.NewLine);
                            sb.Append("<thead class=\"CommunitySearch_ResultTableHead\"><tr>" + Environment.NewLine);
                            sb.Append("<th class=\"CommunitySearch_ResultTableHeadAvatar\">" + Environment.NewLine);
                            sb.Append(GetLocalizedString("lbl avatar") + Environment.NewLine);
                            sb.Append("</th>" + Environment.NewLine);
                            // Without a login the status column is left out, so the name header
                            // spans two columns, keeping three columns in total for the
                            // three-column footer.
                            sb.Append("<th class=\"CommunitySearch_ResultTableHeadMember\" " + (IsLoggedIn() ? "" : " colspan=\"2\" ") + " >" + Environment.NewLine);
                            sb.Append(GetLocalizedString("lbl name") + Environment.NewLine);
                            sb.Append("</th>" + Environment.NewLine);
                            if (IsLoggedIn())
                            {
                                sb.Append("<th class=\"CommunitySearch_ResultTableHeadStatus\">" + Environment.NewLine);
                                sb.Append(GetLocalizedString("generic status") + Environment.NewLine);
                                sb.Append("</th>" + Environment.NewLine);
                            }
                            sb.Append("</tr></thead><tbody>" + Environment.NewLine);
                            string templateProfile;
                            foreach (Jallavik.Cms.UserSearchData usd in _communitySearchResults)
                            {
                                try
                                {
                                    // Null text fields become empty strings so the concatenation,
                                    // HtmlEncode calls and Length checks below don't throw on
                                    // null. The result objects themselves are changed.
                                    if (null == usd.Address)
                                    {
                                        usd.Address = "";
                                    }
                                    if (null == usd.Avatar)
                                    {
                                        usd.Avatar = "";
                                    }
                                    if (null == usd.City)
                                    {
                                        usd.City = "";
                                    }
                                    if (null == usd.Country)
                                    {
                                        usd.Country = "";
                                    }
                                    if (null == usd.DisplayName)
                                    {
                                        usd.DisplayName = "";
                                    }
                                    if (null == usd.EmailAddress)
                                    {
                                        usd.EmailAddress = "";
                                    }
                                    if (null == usd.FirstName)
                                    {
                                        usd.FirstName = "";
                                    }
                                    if (null == usd.LastName)
                                    {
                                        usd.LastName = "";
                                    }
                                    if (null == usd.State)
                                    {
                                        usd.State = "";
                                    }
                                    if (null == usd.UserName)
                                    {
                                        usd.UserName = "";
                                    }
                                    if (null == usd.Zipcode)
                                    {
                                        usd.Zipcode = "";
                                    }
                                    // For group results the display name is taken from FirstName
                                    // with backslashes removed, and UserName is cleared.
                                    if (!IsUser(usd))
                                    {
                                        string tempFirstChar = string.Empty;
                                        tempFirstChar = usd.FirstName != null ? usd.FirstName : "";                                        
                                        usd.DisplayName = tempFirstChar.Replace("\\", "");
                                        usd.UserName = "";
                                    }
                                    sb.Append("<tr" + (oddRow ? " class=\"CommunitySearch_ResultTableOddRow\" " : " class=\"CommunitySearch_ResultTableEvenRow\" ") + ">" + Environment.NewLine);
                                    oddRow = !oddRow;
                                    sb.Append("<td class=\"CommunitySearch_ResultTableDataAvatar\"><div class=\"CommunitySearch_ResultTableDataAvatarContainer\">" + Environment.NewLine);
                                    templateProfile = string.Empty;
                                    parameterName = string.Empty;
                                    if (IsUser(usd))
                                    {
                                        templateProfile = TemplateUserProfile;
                                        aliasUrl = GetUserAlias(usd.UserID);
                                        // Parameter fallback: the user-specific name if it isn't
                                        // 'id', else the shared TemplateParamName if it isn't
                                        // 'id', else 'id'. Example: TemplateUserParamName 'id' and
                                        // TemplateParamName 'uid' give 'uid'.
                                        parameterName = (TemplateUserParamName != "id" ? TemplateUserParamName : (TemplateParamName != "id" ? TemplateParamName : "id"));
                                    }
                                    else
                                    {
                                        templateProfile = TemplateGroupProfile;
                                        aliasUrl = GetGroupAlias(usd.UserID);
                                        parameterName = (TemplateGroupParamName != "id" ? TemplateGroupParamName : (TemplateParamName != "id" ? TemplateParamName : "id"));
                                    }
                                    // The avatar link prefers the template page, then the URL
                                    // alias, and is added only when FitsResultProfile passes. The
                                    // closing tag below checks the same conditions.
                                    if (templateProfile.Length > 0 && FitsResultProfile(usd.UserID, usd.PrivateProfile))
                                    {
                                        // Example: SitePath '/site/', template 'profile.aspx',
                                        // parameter 'uid' and id 42 give the link
                                        // '/site/profile.aspx?uid=42'.
                                        sb.Append((templateProfile.Length > 0 ? "<a href=\"" + Connection.api.SitePath + templateProfile + this.GetTemplateParamName(templateProfile, parameterName) + "=" + usd.UserID.ToString() + "\" target=\"" + TemplateTarget.ToString().ToLower() + "\" >" : ""));
                                    }
                                    else if (aliasUrl.Length > 0 && FitsResultProfile(usd.UserID, usd.PrivateProfile))
                                    {
                                        sb.Append((aliasUrl.Length > 0 ? "<a href=\"" + Connection.api.SitePath + aliasUrl + "\" target=\"" + TemplateTarget.ToString().ToLower() + "\" >" : ""));
                                    }
                                    sb.Append("<img alt=\"" + HttpUtility.HtmlAttributeEncode(this.GetDisplayName(usd.DisplayName, usd.FirstName, FitsResultProfile(usd.UserID, usd.PrivateProfile))) + "\" src=\"" + HttpUtility.HtmlAttributeEncode(GetAvatar(usd)) + "\" />" + Environment.NewLine);
                                    if ((templateProfile.Length > 0 || aliasUrl.Length > 0) && FitsResultProfile(usd.UserID, usd.PrivateProfile))
                                    {
                                        sb.Append("</a>" + Environment.NewLine);
                                    }
                                    sb.Append("</div></td>" + Environment.NewLine);
                                    sb.Append("<td class=\"CommunitySearch_ResultTableDataMember\" " + (IsLoggedIn() ? "" : " colspan=\"2\" ") + " >" + Environment.NewLine);
                                    sb.Append("<div class=\"CommunitySearch_Result_MemberName\">" + Environment.NewLine);
                                    // Only visible profiles get a name link with hover handlers;
                                    // other results show plain encoded text.
                                    if (FitsResultProfile(usd.UserID, usd.PrivateProfile))
                                    {
                                        string overHandlerStr = string.Empty;
                                        string outHandlerStr = string.Empty;
                                        if (EnableMouseOver)
                                        {
                                            // The handler ids match the hidden info block id built
                                            // by BuildInfoBlock,
                                            // EkCommunitySearchInfo_{ClientID}_{UserID}.
                                            overHandlerStr = " onmouseover=\"CommunitySearchClass.GetObject('" + this.ClientID + "').ShowInfo('EkCommunitySearchInfo_" + this.ClientID + "_" + usd.UserID.ToString() + "', this);\" ";
                                        }
                                        if (EnableMouseOutHidesInfo)
                                        {
                                            outHandlerStr = " onmouseout=\"CommunitySearchClass.GetObject('" + this.ClientID + "').DelayedHideInfo('EkCommunitySearchInfo_" + this.ClientID + "_" + usd.UserID.ToString() + "', this);\" ";
                                        }
                                        if (templateProfile.Length > 0)
                                        {
                                            sb.Append("<a href=\"" + Connection.api.SitePath + templateProfile + this.GetTemplateParamName(templateProfile, parameterName) + "=" + usd.UserID.ToString() + "\" target=\"" + TemplateTarget.ToString().ToLower() + "\" " + overHandlerStr + outHandlerStr + " >");
                                        }
                                        else if(aliasUrl.Length>0)
                                        {
                                                sb.Append("<a href=\"" + Connection.api.SitePath + aliasUrl + "\" target=\"" + TemplateTarget.ToString().ToLower() + "\" " + overHandlerStr + outHandlerStr + " >");
                                        }
                                        else
                                        {
                                            sb.Append("<a href=\"#\" target=\"_self\" " + overHandlerStr + outHandlerStr + " );\" >");
                                        }
                                        sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.GetDisplayName(usd.DisplayName, usd.FirstName, FitsResultProfile(usd.UserID, usd.PrivateProfile))));
                                        sb.Append("</a>" + Environment.NewLine);
                                    }
                                    else
                                    {
                                        sb.Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.GetDisplayName(usd.DisplayName, usd.FirstName, FitsResultProfile(usd.UserID, usd.PrivateProfile))));
                                    }
                                    sb.Append("</div>" + Environment.NewLine);
                                    sb.Append("<div class=\"CommunitySearch_Result_InfoBlockContainer\">" + Environment.NewLine);
                                    // BuildInfoBlock returns an empty string when mouseover is off
                                    // or the profile isn't visible.
                                    sb.Append(BuildInfoBlock(usd));
                                    sb.Append("</div>" + Environment.NewLine);
                                    sb.Append("<div class=\"CommunitySearch_Result_MemberPTags\">" + Environment.NewLine);
                                    sb.Append(FormatPersonalTags(usd).ToString() + Environment.NewLine);
                                    sb.Append("</div>" + Environment.NewLine);
                                    // The location link needs a logged-in viewer, the map switched
                                    // on, a visible profile, and both coordinates non-zero.
                                    if (IsLoggedIn() && EnableMap && FitsResultProfile(usd.UserID, usd.PrivateProfile) && 0 != usd.Latitude && 0 != usd.Longitude)
                                    {
                                        sb.Append("<div class=\"CommunitySearch_Result_MemberLocationLink\"><span class=\"CommunitySearch_UserLocationSearch\">" + Environment.NewLine);
                                        // JsonFormatUserData turns double quotes into single
                                        // quotes, so the JSON can sit inside this double-quoted
                                        // onclick.
                                        sb.Append("<a href=\"#\" onclick=\"return CommunitySearchClass.GetObject('" + this.ClientID + "').ShowLocationForUser(" + JsonFormatUserData(usd) + ")\" ");
                                        sb.Append("title=\"" + GetLocalizedString("lbl click to perform location search for this location") + "\" >");
                                        sb.Append("<img class=\"CommunitySearch_ItemLocationSearchImage\" src=\"" + _locationImage + "\" /></a></span></div>" + Environment.NewLine);
                                    }
                                    sb.Append("</td>" + Environment.NewLine);
                                    if (IsLoggedIn())
                                    {
                                        // The cell id matches the target marker that
                                        // GetStatusMarkup prepends in callbacks, so the client can
                                        // replace just this cell after an add-friend or join-group
                                        // request.
                                        sb.Append("<td id=\"EkUSR_Status_" + this.ClientID + "_" + usd.UserID.ToString() + "\" class=\"CommunitySearch_ResultTableDataStatus\">" + Environment.NewLine);
                                        sb.Append(this.GetStatusMarkup(usd.UserID, IsUser(usd), false));
                                        sb.Append("</td>" + Environment.NewLine);
                                    }
                                    sb.Append("</tr>" + Environment.NewLine);
                                    resultCount++;
                                }
                                catch
                                {
                                }
                            }
                            sb.Append("<tr><td colspan=\"3\" class=\"CommunitySearch_footer\" >" + Environment.NewLine);
                            sb.Append("<span class=\"CommunitySearch_TargetsPagePreviousBtn\" >" + Environment.NewLine);
                            // Previous is active once _prevPage is below the current page, that is
                            // from page 2 on. Next is active when DoSearch found more results than
                            // the pages shown so far.
                            if (_prevPage < _currentPage)
                            {
                                sb.Append("\t\t<input type=\"image\" src=\"" + AppImgPath() + "but_prev.gif\" onclick=\"return CommunitySearchClass.GetObject('" + this.ClientID + "').TriggerSearch('', '', '" + _prevPage.ToString() + "')\" ondblclick=\"return CommunitySearchClass.GetObject('" + this.ClientID + "').TriggerSearch('', '', '" + _prevPage.ToString() + "')\" />" + Environment.NewLine);
                            }
                            else
                            {
                                sb.Append("\t\t<img src=\"" + AppImgPath() + "but_prev_d.gif\" />" + Environment.NewLine);
                            }
                            sb.Append("</span>" + Environment.NewLine);
                            sb.Append("<span class=\"CommunitySearch_TargetsPageNextBtn\" >" + Environment.NewLine);
                            if (_nextPage > _currentPage)
                            {
                                sb.Append("\t\t<input type=\"image\" src=\"" + AppImgPath() + "but_next.gif\" onclick=\"return CommunitySearchClass.GetObject('" + this.ClientID + "').TriggerSearch('', '', '" + _nextPage.ToString() + "')\" ondblclick=\"return CommunitySearchClass.GetObject('" + this.ClientID + "').TriggerSearch('', '', '" + _nextPage.ToString() + "')\" />" + Environment.NewLine);
                            }
                            else
                            {
                                sb.Append("\t\t<img src=\"" + AppImgPath() + "but_next_d.gif\" />" + Environment.NewLine);
                            }
                            sb.Append("</span>" + Environment.NewLine);
                            sb.Append("</td></tr>" + Environment.NewLine);
                            sb.Append("</tbody></table>" + Environment.NewLine);
                            // The filter-category markup is sent in a wrapper element after the
                            // table.
                            sb.Append("<wrapper_resultFilteringCategoryXml>" + _resultFilteringCategoryXml + "</wrapper_resultFilteringCategoryXml>" + Environment.NewLine);
                            Text = sb.ToString();
                        }
                        // When no rows were rendered, including when results are null, the
                        // empty-result message is appended to Text, which the callback cleared
                        // beforehand.
                        if (0 == resultCount)
                        {
                            Text = Text + "<div class=\"CommunitySearch_ResultNoResults\" >" + GetLocalizedString("community search empty result") + "</div>";
                        }
                    }
                    else
                    {
                        // Build xml search results
                        sb = new StringBuilder();
                        // Shared by all rows; GetXmlPersonalTags resets it for each row.
                        bool truncatedTagsResult = false;
                        sb.Append("<root>" + Environment.NewLine);
                        sb.Append(BuildCommonXml("SearchResults"));
                        sb.Append("<items>" + Environment.NewLine);
                        if (null != _communitySearchResults && 0 != _communitySearchResults.Length)
                        {
                            foreach (Jallavik.Cms.UserSearchData usd in _communitySearchResults)
                            {
                                try
                                {

                                    if (null == usd.Address)
                                    {
                                        usd.Address = "";
                                    }
                                    if (null == usd.Avatar)
                                    {
                                        usd.Avatar = "";
                                    }
                                    if (null == usd.City)
                                    {
                                        usd.City = "";
                                    }
                                    if (null == usd.Country)
                                    {
                                        usd.Country = "";
                                    }
                                    if (null == usd.DisplayName)
                                    {
                                        usd.DisplayName = "";
                                    }
                                    if (null == usd.EmailAddress)
                                    {
                                        usd.EmailAddress = "";
                                    }
                                    if (null == usd.FirstName)
                                    {
                                        usd.FirstName = "";
                                    }
                                    if (null == usd.LastName)
                                    {
                                        usd.LastName = "";
                                    }
                                    if (null == usd.State)
                                    {
                                        usd.State = "";
                                    }
                                    if (null == usd.UserName)
                                    {
                                        usd.UserName = "";
                                    }
                                    if (null == usd.Zipcode)
                                    {
                                        usd.Zipcode = "";
                                    }
                                    if (!IsUser(usd))
                                    {
                                        string tempFirstChar = string.Empty;
                                        tempFirstChar = usd.FirstName != null ? usd.FirstName : "";                                        
                                        usd.DisplayName = tempFirstChar.Replace("\\", "");
                                        usd.UserName = "";
                                    }
                                    string templateProfile = string.Empty;
                                    parameterName = string.Empty;

                                    if (IsUser(usd))
                                    {
                                        templateProfile = TemplateUserProfile;
                                        aliasUrl = GetUserAlias(usd.UserID);
                                        parameterName = (TemplateUserParamName != "id" ? TemplateUserParamName : (TemplateParamName != "id" ? TemplateParamName : "id"));
                                    }
                                    else
                                    {
                                        templateProfile = TemplateGroupProfile;
                                        aliasUrl = GetGroupAlias(usd.UserID);
                                        parameterName = (TemplateGroupParamName != "id" ? TemplateGroupParamName : (TemplateParamName != "id" ? TemplateParamName : "id"));
                                    }
                                    sb.Append("<item>" + Environment.NewLine);
                                    // oddRow flips only after an item is fully appended, so a row
                                    // that throws does not change the striping.
                                    sb.Append("<oddrow>" + (oddRow ? "true" : "false") + "</oddrow>" + Environment.NewLine);
                                    sb.Append("<avatar>" + GetAvatar(usd) + "</avatar>" + Environment.NewLine);
                                    sb.Append("<userId>" + usd.UserID.ToString() + "</userId>" + Environment.NewLine);
                                    sb.Append("<displayName>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(GetDisplayName(usd.DisplayName, usd.FirstName, FitsResultProfile(usd.UserID, usd.PrivateProfile))) + "</displayName>" + Environment.NewLine);
                                    sb.Append("<personalTags>" + GetXmlPersonalTags(usd, ref truncatedTagsResult) + "</personalTags>" + Environment.NewLine);
                                    sb.Append("<personalTagsTruncated>" + GetBoolString(truncatedTagsResult) + "</personalTagsTruncated>" + Environment.NewLine);
                                    // IsAFriend uses its cache after the first row. The pending
                                    // and requested checks query again while their lists are
                                    // empty.
                                    sb.Append("<isAFriend>" + GetBoolString(IsAFriend(usd.UserID)) + "</isAFriend>" + Environment.NewLine);
                                    sb.Append("<isAPendingFriend>" + GetBoolString(IsAPendingFriend(usd.UserID)) + "</isAPendingFriend>" + Environment.NewLine);
                                    sb.Append("<isARequestedFriend>" + GetBoolString(IsARequestedFriend(usd.UserID)) + "</isARequestedFriend>" + Environment.NewLine);
                                    sb.Append("<isSelf>" + GetBoolString(IsUserMe(usd.UserID)) + "</isSelf>" + Environment.NewLine);
                                    sb.Append("<templateProfile>" + templateProfile + "</templateProfile>" + Environment.NewLine);
                                    sb.Append("<templateParameter>" + parameterName + "</templateParameter>" + Environment.NewLine);
                                    sb.AppendLine("<aliasProfile>" + aliasUrl + "</aliasProfile>");
                                    sb.Append("<fitsResultProfile>" + GetBoolString(FitsResultProfile(usd.UserID, usd.PrivateProfile)) + "</fitsResultProfile>" + Environment.NewLine);
                                    sb.Append("<firstName>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.FirstName.ToString()) + "</firstName>" + Environment.NewLine);
                                    sb.Append("<lastName>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.LastName.ToString()) + "</lastName>" + Environment.NewLine);
                                    sb.Append("<address>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.Address) + "</address>" + Environment.NewLine);
                                    sb.Append("<city>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.City) + "</city>" + Environment.NewLine);
                                    sb.Append("<state>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.State) + "</state>" + Environment.NewLine);
                                    sb.Append("<country>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.Country) + "</country>" + Environment.NewLine);
                                    sb.Append("<zipcode>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.Zipcode) + "</zipcode>" + Environment.NewLine);
                                    sb.Append("<email>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.EmailAddress) + "</email>" + Environment.NewLine);
                                    sb.Append("<customUserProperties>" + GetCustomUserPropertiesXml(usd.UserID) + "</customUserProperties>" + Environment.NewLine);
                                    sb.Append("<isUser>" + GetBoolString(IsUser(usd)) + "</isUser>" + Environment.NewLine);
                                    sb.Append(GetGroupStatusXml(usd.UserID, IsUser(usd)));
                                    sb.Append("<enableMapForUser>" + GetBoolString(IsLoggedIn() && EnableMap && FitsResultProfile(usd.UserID, usd.PrivateProfile) && 0 != usd.Latitude && 0 != usd.Longitude) + "</enableMapForUser>" + Environment.NewLine);
                                    // CDATA keeps the JSON text out of XML parsing.
                                    sb.Append("<userJsonData><![CDATA[" + JsonFormatUserData(usd) + "]]></userJsonData>" + Environment.NewLine);
                                    sb.Append("</item>" + Environment.NewLine);
                                    resultCount++;
                                    oddRow = !oddRow;
                                }
                                catch
                                {
                                }
                            }
                        }
                        sb.Append("</items>" + Environment.NewLine);
                        sb.Append("</root>" + Environment.NewLine);

                        // The inherited document is reloaded in place. A malformed fragment
                        // throws, and the outer catch leaves Text empty from the callback's reset.
                        _Doc.LoadXml(sb.ToString());
                        LoadXsl();

                        string xsl = GetDocXsl();
                        if (xsl.Length > 0)
                        {
                            Text = EkXml.XSLTransform(GetDocXml(), xsl, false, false, null, true, null);
                        }
                        else
                        {
                            Text = GetDocXml();
                        }
                    }
                }
            }
            catch
            {
            }
            finally
            {
                sb = null;
            }
        }

        /// <summary>
        /// Gets markup for an Ajax status update
        /// </summary>
        /// <param name="uId">id to get status of</param>
        /// <param name="isUser">true, if a user, false if it is a group</param>
        /// <param name="addTargInfo">true to get the markup with the prepended targeting info</param>
        /// <returns>string</returns>
        protected string GetStatusMarkup(long uId, bool isUser, bool addTargInfo)
        {
            // Returns the status cell content for one user or group result. It is empty for the
            // viewer's own id, for a viewer whose UserId is not positive, and on any error.
            string statusHtml = string.Empty;
            StringBuilder sb = null;
            try
            {
                if (uId != UserId && UserId > 0)
                {
                    sb = new StringBuilder();
                    // With addTargInfo, a [targ_info_begin]...[targ_info_end] prefix carries the
                    // id of the status cell to update, matching the cell id written in
                    // BuildSearchResult.
                    if (addTargInfo)
                    {
                        sb.Append("[targ_info_begin]EkUSR_Status_" + this.ClientID + "_" + uId.ToString() + "[targ_info_end]" + Environment.NewLine);
                    }
                    if (isUser)
                    {
                        // Checks run in order: friend, then pending, then requested. An add-friend
                        // link is offered only when none of them applies.
                        if (IsAFriend(uId))
                        {
                            sb.Append(GetLocalizedString("lbl is a friend") + Environment.NewLine);
                        }
                        else if (IsAPendingFriend(uId))
                        {
                            sb.Append(GetLocalizedString("lbl is a pending friend") + Environment.NewLine);
                        }
                        else if (IsARequestedFriend(uId))
                        {
                            sb.Append(GetLocalizedString("lbl sent friend request") + Environment.NewLine);
                        }
                        else
                        {
                            // The link starts a callback with __addfid, which RaiseCallbackEvent
                            // handles by adding a pending friend and returning fresh status for
                            // this cell.
                            sb.Append("<a href=\"#\" target=\"_self\" onclick=\"return CommunitySearchClass.GetObject('" + this.ClientID + "').DoAjaxSearch('__addfid=" + uId.ToString() + "', '" + uId.ToString() + "', '" + _currentPage.ToString() + "')\" >" + GetLocalizedString("lbl add friend") + "</a>" + Environment.NewLine);
                        }
                    }
                    else
                    {
                        // Group status comes from the viewer's member status. Non-members get a
                        // join link that sends __joingid.
                        Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus memberStatus = Connection.communityGroupApi.GetGroupMemberStatus(uId, UserId);
                        if((Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus.Pending == memberStatus))
                        {
                            sb.Append(GetLocalizedString("lbl requested join group") + Environment.NewLine);
                        }
                        else if ((Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus.Member == memberStatus))
                        {
                            sb.Append(GetLocalizedString("lbl belong to group") + Environment.NewLine);
                        }
                        else if ((Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus.Leader == memberStatus))
                        {
                            sb.Append(GetLocalizedString("lbl leader of group") + Environment.NewLine);
                        }
                        else
                        {
                            sb.Append("<a href=\"#\" target=\"_self\" onclick=\"return CommunitySearchClass.GetObject('" + this.ClientID + "').DoAjaxSearch('__joingid=" + uId.ToString() + "', '" + uId.ToString() + "', '" + _currentPage.ToString() + "')\" >" + GetLocalizedString("lbl join group") + "</a>" + Environment.NewLine);
                        }
                    }
                    statusHtml = sb.ToString();
                }
            }
            catch
            {
                sb = new StringBuilder();
                if (addTargInfo)
                {
                    sb.Append("[targ_info_begin]EkUSR_Status_" + this.ClientID + "_" + uId.ToString() + "[targ_info_end]" + Environment.NewLine);
                }
            }
            finally
            {
                sb = null;
            }
            return statusHtml;
        }
        /// <summary>
        /// Gets the status xml for an Ajax status update
        /// </summary>
        /// <param name="uId">id to get status of</param>
        /// <param name="isUser">true, if a user, false if it is a group</param>
        /// <param name="addTargInfo">true to get the markup with the prepended targeting info</param>
        protected void GetStatusXml(long uId, bool isUser, bool addTargInfo)
        {
            // XSLT counterpart of GetStatusMarkup. It builds a Status-mode XML document with the
            // friend and group flags and writes the transformed result to Text instead of
            // returning it.
            StringBuilder sb = null;
            try
            {
                sb = new StringBuilder();
                sb.Append("<root>" + Environment.NewLine);
                sb.Append(this.BuildCommonXml("Status"));
                sb.Append("<isUser>" + GetBoolString(isUser) + "</isUser>" + Environment.NewLine);
                sb.Append("<userId>" + uId.ToString() + "</userId>" + Environment.NewLine);
                sb.Append("<isAFriend>" + GetBoolString(IsAFriend(uId)) + "</isAFriend>" + Environment.NewLine);
                sb.Append("<isAPendingFriend>" + GetBoolString(IsAPendingFriend(uId)) + "</isAPendingFriend>" + Environment.NewLine);
                sb.Append("<isARequestedFriend>" + GetBoolString(IsARequestedFriend(uId)) + "</isARequestedFriend>" + Environment.NewLine);
                sb.Append("<isSelf>" + GetBoolString(uId == UserId) + "</isSelf>" + Environment.NewLine);
                sb.Append("<addTargInfo>" + GetBoolString(addTargInfo) + "</addTargInfo>" + Environment.NewLine);
                sb.Append(GetGroupStatusXml(uId, isUser));
                sb.Append("</root>" + Environment.NewLine);
                _Doc.LoadXml(sb.ToString());
                LoadXsl();

                string xsl = GetDocXsl();
                if (xsl.Length > 0)
                {
                    Text = EkXml.XSLTransform(GetDocXml(), xsl, false, false, null, true, null);
                }
                else
                {
                    Text = GetDocXml();
                }
            }
            catch
            {
            }
            finally
            {
                sb = null;
            }
        }
        /// <summary>
        /// Gets the xml for the group status
        /// </summary>
        /// <param name="uId">user id of the user</param>
        /// <param name="isUser">wether its a user </param>
        protected string GetGroupStatusXml(long uId, bool isUser)
        {
            string returnValue = string.Empty;
            try
            {
                // Users always report none. Groups map Pending, Member and Leader to request,
                // member and leader, and anything else to none. Errors yield an empty string.
                if (isUser)
                {
                    returnValue = "<groupStatus>none</groupStatus>";
                }
                else
                {
                    Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus memberStatus = Connection.communityGroupApi.GetGroupMemberStatus(uId, UserId);
                    if ((Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus.Pending == memberStatus))
                    {
                        returnValue = "<groupStatus>request</groupStatus>";
                    }
                    else if ((Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus.Member == memberStatus))
                    {
                        returnValue = "<groupStatus>member</groupStatus>";
                    }
                    else if ((Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus.Leader == memberStatus))
                    {
                        returnValue = "<groupStatus>leader</groupStatus>";
                    }
                    else
                    {
                        returnValue = "<groupStatus>none</groupStatus>";
                    }
                }
            }
            catch
            {
                returnValue = string.Empty;
            }
            return returnValue;
        }
        /// <summary>
        /// Checks if the current URL supplied equals a target url
        /// </summary>
        /// <param name="targUrl">url of target</param>
        /// <returns>bool</returns>
        protected bool CurrentUrlEqualsTarg(string targUrl)
        {
            bool tVal = false;
            try
            {
                // The comparison ignores case. When the target has no slash, only the last path
                // segment is compared. Example: path '/site/Profile.aspx' with target
                // 'profile.aspx' gives true.
                string currUrl = HttpContext.Current.Request.Path.ToLower();
                if (currUrl.Contains("/") && !targUrl.Contains("/"))
                {
                    currUrl = currUrl.Substring(currUrl.LastIndexOf("/") + 1);
                }
                if (currUrl == targUrl.ToLower())
                {
                    tVal = true;
                }
            }
            catch { }
            return tVal;
        }

        /// <summary>
        /// Builds the info (pop up) div block
        /// </summary>
        /// <param name="usd">UserSearchData param</param>
        /// <returns>string</returns>
        protected string BuildInfoBlock(Jallavik.Cms.UserSearchData usd)
        {
            string buildValue = string.Empty;
            StringBuilder sb = null;
            try
            {
                // Built only when mouseover is on and the profile is visible. The block starts
                // hidden, and its id is what the client ShowInfo call targets.
                if (EnableMouseOver && FitsResultProfile(usd.UserID, usd.PrivateProfile))
                {
                    sb = new StringBuilder();

                    sb.Append("<div class=\"" + (IsUser(usd) ? "CommunitySearch_InfoBlock" : "CommunitySearch_GroupInfoBlock") + "\" style=\"display: none;\" id=\"EkCommunitySearchInfo_" + this.ClientID + "_" + usd.UserID.ToString() + "\" >" + Environment.NewLine);

                    sb.Append("<div class=\"CommunitySearch_InfoBlockHeader\" >" + Environment.NewLine);
                    sb.Append("<div class=\"CommunitySearch_InfoBlockCloser\" onclick=\"return CommunitySearchClass.GetObject('" + this.ClientID + "').HideInfo(this.parentNode.parentNode);\" >" + Environment.NewLine);
                    sb.Append("<img src=\"" + AppImgPath() + "close_red_sm.jpg\" />" + Environment.NewLine);
                    sb.Append("</div>" + Environment.NewLine);
                    sb.Append("</div>" + Environment.NewLine);
                    // Users show display name, first and last name, the optional email and custom
                    // properties. Groups show the name, then FirstName under the location label
                    // and LastName under the description label.
                    if (IsUser(usd))
                    {
                        sb.Append("<div class=\"CommunitySearch_InfoBlockBody\" >" + Environment.NewLine);
                        sb.Append("<div class=\"CommunitySearch_InfoBlockItem CommunitySearch_Result_DisplayName\" ><span class=\"CommunitySearch_InfoBlockLabel\" >" + GetLocalizedString("display name label") + "</span><span class=\"CommunitySearch_InfoBlockData\" >" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.GetDisplayName(usd.DisplayName, usd.FirstName, FitsResultProfile(usd.UserID, usd.PrivateProfile))) + "</span></div>" + Environment.NewLine);
                        sb.Append("<div class=\"CommunitySearch_InfoBlockItem CommunitySearch_Result_FirstName\" ><span class=\"CommunitySearch_InfoBlockLabel\" >" + GetLocalizedString("lbl first name") + "</span><span class=\"CommunitySearch_InfoBlockData\" >" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.FirstName) + "</span></div>" + Environment.NewLine);
                        sb.Append("<div class=\"CommunitySearch_InfoBlockItem CommunitySearch_Result_LastName\" ><span class=\"CommunitySearch_InfoBlockLabel\" >" + GetLocalizedString("lbl last name") + "</span><span class=\"CommunitySearch_InfoBlockData\" >" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.LastName) + "</span></div>" + Environment.NewLine);
                        if (InfoBoxShowsEmail)
                        {
                            sb.Append("<div class=\"CommunitySearch_InfoBlockItem CommunitySearch_Result_MemberEmail\" ><span class=\"CommunitySearch_InfoBlockLabel\" >" + GetLocalizedString("btn email") + "</span><span class=\"CommunitySearch_InfoBlockData\" >" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.EmailAddress) + "</span></div>" + Environment.NewLine);
                        }
                        sb.Append(GetCustomUserPropertiesHtml(usd.UserID));
                        sb.Append("</div>" + Environment.NewLine);
                    }
                    else
                    {
                        sb.Append("<div class=\"CommunitySearch_GroupInfoBlockBody\" >" + Environment.NewLine);
                        sb.Append("<div class=\"CommunitySearch_GroupInfoBlockItem\" ><span class=\"CommunitySearch_GroupInfoBlockLabel\" >" + GetLocalizedString("lbl community group name") + "</span><span class=\"CommunitySearch_GroupInfoBlockData\" >" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.GetDisplayName(usd.DisplayName, usd.FirstName, FitsResultProfile(usd.UserID, usd.PrivateProfile))) + "</span></div>" + Environment.NewLine);
                        sb.Append("<div class=\"CommunitySearch_GroupInfoBlockItem\" ><span class=\"CommunitySearch_GroupInfoBlockLabel\" >" + GetLocalizedString("generic location") + "</span><span class=\"CommunitySearch_GroupInfoBlockData\" >" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.FirstName) + "</span></div>" + Environment.NewLine);
                        sb.Append("<div class=\"CommunitySearch_GroupDescriptionInfoBlockItem\" ><span class=\"CommunitySearch_GroupInfoBlockLabel\" >" + GetLocalizedString("generic description") + "</span><span class=\"CommunitySearch_GroupInfoBlockData\" >" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(usd.LastName) + "</span></div>" + Environment.NewLine);
                        sb.Append("</div>" + Environment.NewLine);
                    }
                    sb.Append("</div>" + Environment.NewLine);

                    buildValue = sb.ToString();
                }
            }
            catch
            {
            }
            finally
            {
                sb = null;
            }
            return buildValue;
        }

        /// <summary>
        /// Gets xml content
        /// </summary>
        /// <returns>string</returns>
        protected string GetDocXml()
        {
            string xmlOut = string.Empty;
            try
            {
                // Returns an empty string on failure, which callers pass on as empty output.
                xmlOut = _Doc.InnerXml.ToString();
            }
            catch
            {
            }
            return xmlOut;
        }
        /// <summary>
        /// Gets xsl content
        /// </summary>
        /// <returns>string</returns>
        protected string GetDocXsl()
        {
            string xmlOut = string.Empty;
            try
            {
                // An empty result tells callers to skip the transform and emit the raw XML.
                xmlOut = _XsltDoc.InnerXml.ToString();
            }
            catch
            {
            }
            return xmlOut;
        }

        /// <summary>
        /// Gets the UI for a basic string search.
        /// </summary>
        /// <returns>string</returns>
        protected string GetBasicHtmlString()
        {
            string searchbox = string.Empty;
            StringBuilder sb = null;
            try
            {
                sb = new StringBuilder();
                // Element ids end with ClientID so this instance's client object can find its own
                // tabs, inputs and containers. The filter and result containers start empty.
                sb.Append("        <div id=\"CommunitySearchCtl_" + this.ClientID + "\" class=\"CommunitySearchCtl\">" + Environment.NewLine);
                sb.Append("            <div id=\"CommunitySearch_BasicSearchTab_" + this.ClientID + "\" class=\"CommunitySearch_BasicSearchTab CommunitySearch_TabSelected\" onclick=\"CommunitySearchClass.GetObject('" + this.ClientID + "').SelectTabReset('basic');\" >" + Environment.NewLine);
                sb.Append("                " + GetLocalizedString("lbl basic search") + Environment.NewLine);
                sb.Append("            </div>" + Environment.NewLine);
                sb.Append("            <div id=\"CommunitySearch_AdvancedSearchTab_" + this.ClientID + "\" class=\"CommunitySearch_AdvancedSearchTab\" onclick=\"CommunitySearchClass.GetObject('" + this.ClientID + "').SelectTabReset('advanced');\">" + Environment.NewLine);
                sb.Append("                " + GetLocalizedString("lbl advanced search") + Environment.NewLine);
                sb.Append("            </div>" + Environment.NewLine);
                // The location tab is always rendered, but hidden when the map is disabled.
                sb.Append("            <div id=\"CommunitySearch_LocationSearchTab_" + this.ClientID + "\" class=\"CommunitySearch_LocationSearchTab\" onclick=\"CommunitySearchClass.GetObject('" + this.ClientID + "').SelectTabReset('location');\" " + (EnableMap ? "" : " style=\"display: none;\" ") + ">" + Environment.NewLine);
                sb.Append("                " + GetLocalizedString("lbl location search") + Environment.NewLine);
                sb.Append("            </div>" + Environment.NewLine);

                sb.Append("            <div id=\"CommunitySearch_BasicContainer_" + this.ClientID + "\" class=\"CommunitySearch_BasicContainer\">" + Environment.NewLine);
                sb.Append("                <span class=\"CommunitySearch_BasicTextboxContainer\">" + Environment.NewLine);
                sb.Append("                    <input id=\"CommunitySearch_BasicTextbox_" + this.ClientID + "\" type=\"text\" onkeypress=\"return CommunitySearchClass.GetObject('" + this.ClientID + "').CheckKey(event); \" />" + Environment.NewLine);
                sb.Append("                </span>" + Environment.NewLine);
                sb.Append("                <span class=\"CommunitySearch_BasicSearchButtonContainer\">" + Environment.NewLine);
                sb.Append("                    <input type=\"button\" value=\"" + GetLocalizedString("generic search") + "\" onclick=\"CommunitySearchClass.GetObject('" + this.ClientID + "').DoBasicSearch();\" />" + Environment.NewLine);
                sb.Append("                </span>" + Environment.NewLine);
                sb.Append("            </div>" + Environment.NewLine);

                sb.Append("            <div id=\"CommunitySearch_AdvancedContainer_" + this.ClientID + "\" class=\"CommunitySearch_AdvancedContainer\">" + Environment.NewLine);
                sb.Append("                <fieldset class=\"CommunitySearch_UserFilterFieldset\">" + Environment.NewLine);
                sb.Append("                    <legend>" + GetLocalizedString("generic users") + "</legend>" + Environment.NewLine);
                sb.Append("                    <div id=\"userFilterContainer_" + this.ClientID + "\" class=\"CommunitySearch_UserFilterContainer\">" + Environment.NewLine);
                sb.Append("                    </div>" + Environment.NewLine);
                sb.Append("                    <div class=\"CommunitySearch_UserAddFilterButtonContainer\">" + Environment.NewLine);
                sb.Append("                        <input type=\"button\" value=\"" + GetLocalizedString("lbl add filter") + "\" onclick=\"CommunitySearchClass.GetObject('" + this.ClientID + "').AddFilter(false, false, false);\" class=\"UserAddFilterButton\" />" + Environment.NewLine);
                // The friends-only box is pre-checked from the FriendsOnly property.
                sb.Append("                        <input type=\"checkbox\" value=\"Friends Only\" id=\"CommunitySearch_Advanced_FriendsOnlyButton_" + this.ClientID + "\" class=\"FriendsOnlyButton\" " + (FriendsOnly ? " checked=\"checked\" " : "") + " />" + Environment.NewLine);
                // Unlike the other labels, this one calls the message source directly. If that
                // throws, the catch below leaves the form empty.
                sb.Append("                        <label for=\"CommunitySearch_Advanced_FriendsOnlyButton_" + this.ClientID + "\" class=\"FriendsOnlyButtonLabel\" >" + Connection.api.EkMsgRef.GetMessage("lbl friends only") + "</label>" + Environment.NewLine);
                sb.Append("                    </div>" + Environment.NewLine);
                sb.Append("                </fieldset>" + Environment.NewLine);
                sb.Append(Environment.NewLine);
                sb.Append("                <fieldset class=\"CommunitySearch_GroupFilterFieldset\">" + Environment.NewLine);
                sb.Append("                    <legend>" + GetLocalizedString("lbl workarea groups") + "</legend>" + Environment.NewLine);
                sb.Append("                    <div id=\"groupFilterContainer_" + this.ClientID + "\" class=\"CommunitySearch_GroupFilterContainer\">" + Environment.NewLine);
                sb.Append("                    </div>" + Environment.NewLine);
                sb.Append("                    <div class=\"CommunitySearch_GroupAddFilterButtonContainer\">" + Environment.NewLine);
                sb.Append("                        <input type=\"button\" value=\"" + GetLocalizedString("lbl add filter") + "\" onclick=\"CommunitySearchClass.GetObject('" + this.ClientID + "').AddFilter(true, false, false);\" />" + Environment.NewLine);
                sb.Append("                    </div>" + Environment.NewLine);
                sb.Append("                </fieldset>" + Environment.NewLine);
                sb.Append("                <div class=\"CommunitySearch_SearchButtonContainer\">" + Environment.NewLine);
                sb.Append("                    <input type=\"button\" value=\"" + GetLocalizedString("generic search") + "\" onclick=\"CommunitySearchClass.GetObject('" + this.ClientID + "').DoAdvancedSearch();\" />" + Environment.NewLine);
                sb.Append("                </div>" + Environment.NewLine);
                sb.Append("                <div class=\"CommunitySearch_CategoryContainer\" >" + Environment.NewLine);
                sb.Append("                    <div id=\"CommunitySearch_UserCategoryContainer" + this.ClientID + "\" class=\"CommunitySearch_InnerCategoryContainer\" style=\"display: none;\">" + Environment.NewLine);
                sb.Append("                        <div class=\"CommunitySearch_CategoryContainerHeader\" >" + GetLocalizedString("lbl user categories") + Environment.NewLine);
                sb.Append("                            <div class=\"CommunitySearch_CategoryContainerCloser\"  onclick='CommunitySearchClass.GetObject(\"" + this.ClientID + "\").HideCategories(false); return (false);' >" + Environment.NewLine);
                sb.Append("                                <img src=\"" + AppImgPath() + "close_red_sm.jpg\" />" + Environment.NewLine);
                sb.Append("                            </div>" + Environment.NewLine);
                sb.Append("                        </div>" + Environment.NewLine);
                sb.Append("                        <table width=\"100%\" cellspacing=\"0\" cellpadding=\"4\" class=\"b3\">" + Environment.NewLine);
                sb.Append("                            <tr>" + Environment.NewLine);
                sb.Append("                                <td>" + Environment.NewLine);
                sb.Append("                                    <div id=\"CommunitySearch_UserCategoryTreePane\" class=\"CommunitySearch_UserCategoryTreePane\" style=\"display: block;\">" + Environment.NewLine);
                sb.Append("                                        &#160;" + Environment.NewLine);
                sb.Append("                                    </div>" + Environment.NewLine);
                sb.Append("                                    <br />" + Environment.NewLine);
                sb.Append("                                </td>" + Environment.NewLine);
                sb.Append("                            </tr>" + Environment.NewLine);
                sb.Append("                        </table>" + Environment.NewLine);
                sb.Append("                    </div>" + Environment.NewLine);
                sb.Append("                </div>" + Environment.NewLine);
                sb.Append("                <div class=\"CommunitySearch_CategoryContainer\" >" + Environment.NewLine);
                sb.Append("                    <div id=\"CommunitySearch_GroupCategoryContainer" + this.ClientID + "\" class=\"CommunitySearch_InnerCategoryContainer\" style=\"display: none;\">" + Environment.NewLine);
                sb.Append("                        <div class=\"CommunitySearch_CategoryContainerHeader\" >" + GetLocalizedString("lbl group categories") + Environment.NewLine);
                sb.Append("                            <div class=\"CommunitySearch_CategoryContainerCloser\"  onclick='CommunitySearchClass.GetObject(\"" + this.ClientID + "\").HideCategories(true); return (false);' >" + Environment.NewLine);
                sb.Append("                                <img src=\"" + AppImgPath() + "close_red_sm.jpg\" />" + Environment.NewLine);
                sb.Append("                            </div>" + Environment.NewLine);
                sb.Append("                        </div>" + Environment.NewLine);
                sb.Append("                        <table width=\"100%\" cellspacing=\"0\" cellpadding=\"4\" class=\"b3\">" + Environment.NewLine);
                sb.Append("                            <tr>" + Environment.NewLine);
                sb.Append("                                <td>" + Environment.NewLine);
                sb.Append("                                    <div id=\"CommunitySearch_GroupCategoryTreePane\" class=\"CommunitySearch_GroupCategoryTreePane\" style=\"display: block;\">" + Environment.NewLine);
                sb.Append("                                        &#160;" + Environment.NewLine);
                sb.Append("                                    </div>" + Environment.NewLine);
                sb.Append("                                    <br />" + Environment.NewLine);
                sb.Append("                                </td>" + Environment.NewLine);
                sb.Append("                            </tr>" + Environment.NewLine);
                sb.Append("                        </table>" + Environment.NewLine);
                sb.Append("                    </div>" + Environment.NewLine);
                sb.Append("                </div>" + Environment.NewLine);
                sb.Append("            </div>" + Environment.NewLine);
                sb.Append("            <div id=\"CommunitySearch_LocationContainer_" + this.ClientID + "\" class=\"CommunitySearch_LocationContainer\">" + Environment.NewLine);
                sb.Append("            </div>" + Environment.NewLine);
                // The filter-by-category area is emitted only when EnableFilteringResults is on;
                // its tree pane starts empty.
                if (EnableFilteringResults)
                {
                    sb.Append("\t\t\t\t<div class=\"CommunitySearch_OuterResultFilterCategoryContainer\">" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t<div class=\"CommunitySearch_FilterCategoriesButton\" style=\"display: none;\" id=\"CommunitySearch_FilterCategoriesButton" + this.ClientID + "\" onclick=\"CommunitySearchClass.GetObject('" + this.ClientID + "').ToggleFilterCategories(this);\" >" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t" + GetLocalizedString("lbl filter by category") + Environment.NewLine);
                    sb.Append("\t\t\t\t\t</div>" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t<div class=\"CommunitySearch_InnerResultFilterCategoryContainer\" style=\"display: none;\" id=\"CommunitySearch_ResultFilterCategoryContainer" + this.ClientID + "\" >" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t<fieldset class=\"CommunitySearch_ResultFilterFieldset\">" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t<legend>" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t\t" + GetLocalizedString("categories text") + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t</legend>" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t<table width=\"100%\" cellspacing=\"0\" cellpadding=\"4\" class=\"b3\">" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t\t<tr>" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t\t\t<td>" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t\t\t\t<div style=\"display: block;\" class=\"CommunitySearch_ResultFilterDiv\" id=\"CommunitySearch_ResultFilterCategoryTreePane" + this.ClientID + "\" >" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t\t\t\t</div>" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t\t\t\t<br />" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t\t\t</td>" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t\t</tr>" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t\t</table>" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t\t</fieldset>" + Environment.NewLine);
                    sb.Append("\t\t\t\t\t</div>" + Environment.NewLine);
                    sb.Append("\t\t\t\t</div>\t\t\t\t\t" + Environment.NewLine);
                    sb.Append(Environment.NewLine ?? "");
                }
                sb.Append("            <div id=\"CommunitySearch_ResultsContainer_" + this.ClientID + "\" class=\"CommunitySearch_ResultsContainer\">" + Environment.NewLine);
                sb.Append("            </div>" + Environment.NewLine);
                sb.Append("        </div>" + Environment.NewLine);
                sb.Append(Environment.NewLine ?? "");


                searchbox = sb.ToString();
            }
            catch
            {
            }
            finally
            {
                sb = null;
            }
            return searchbox;
        }

        /// <summary>
        /// Gets xml for a taxonomy category
        /// </summary>
        /// <param name="categoryid"></param>
        /// <param name="groupCategory"></param>
        /// <returns>string</returns>
        private string GetCategoryXML(long categoryid, bool groupCategory)
        {
            // Builds taxonomy tree markup for a user or group category id, going through
            // intermediate item XML and then MakeTreeViewMarkUp.
            Jallavik.Cms.ContentAPI cApi = Connection.contentapi;
            Jallavik.Cms.MapCategoryData[] mapCat = null;
            string xml = "";
            // Placeholders: {0} title, {1} id, {2} 1 when the item has children, {3} extra
            // attributes (always empty here), {4} path. These fields are set here, so
            // CreateSubCategory must run after this point.
            _treeformat = "<item text=\"{0}\" id=\"{1}\" child=\"{2}\" path=\"{4}\"  call=\"true\" {3}/>";
            _treechildformat = "<item text=\"{0}\" id=\"{1}\" child=\"{2}\" path=\"{4}\" call=\"true\" {3}>";
            // Zero or negative ids skip the lookup, leaving empty XML and an empty _categoryPath.
            if (categoryid > 0)
            {
                // Group categories use the Community category type and user ones the Personal
                // type. The root path comes back through _categoryPath.
                mapCat = cApi.EkContentRef.GetMapCategory(categoryid, groupCategory ? (long)Jallavik.Cms.Common.EkEnumeration.CategoryType.Community : (long)Jallavik.Cms.Common.EkEnumeration.CategoryType.Personal, ref _categoryPath);
            }
            if (null != mapCat && 0 != mapCat.Length)
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                sb.Append("<?xml version=\"1.0\" encoding=\"iso-8859-1\"?><tree id=\"0\">");
                foreach (Jallavik.Cms.MapCategoryData d in mapCat)
                {
                    if (d.HasChildren)
                    {
                        // Backslashes in paths are doubled because the result ends up inside a
                        // single-quoted JavaScript literal in the initialization script.
                        sb.Append(string.Format(_treechildformat, Jallavik.Cms.Common.EkFunctions.NormalizeData(d.CategoryTitle), d.CategoryId, (d.HasChildren) ? 1 : 0, "", Jallavik.Cms.Common.EkFunctions.NormalizeData(d.CategoryPath).Replace("\\", "\\\\")));
                        sb.Append(CreateSubCategory(d.Category));
                        sb.Append("</item>");
                    }
                    else
                    {
                        sb.Append(string.Format(_treeformat, Jallavik.Cms.Common.EkFunctions.NormalizeData(d.CategoryTitle), d.CategoryId, (d.HasChildren) ? 1 : 0, "", Jallavik.Cms.Common.EkFunctions.NormalizeData(d.CategoryPath).Replace("\\", "\\\\")));
                    }
                }
                sb.Append("</tree>");
                _categoryPath = _categoryPath.Replace("\\", "\\\\");
                xml = sb.ToString();
            }
            else
            {
                _categoryPath = "";
            }

            if (null != xml && xml.Length > 0)
            {
                if (groupCategory)
                {
                    // Quotes are written as \' so they survive inside that single-quoted literal
                    // and become plain quotes once the script runs.
                    string searchHandler = "CommunitySearchClass.GetObject(\\'" + this.ClientID + "\\').FilterUserGroup(\\'" + this.ClientID + "\\',\\'group\\');";
                    xml = MakeTreeViewMarkUp(xml, searchHandler);

                }
                else
                {
                    string searchHandler = "CommunitySearchClass.GetObject(\\'" + this.ClientID + "\\').FilterUserGroup(\\'" + this.ClientID + "\\',\\'user\\');";
                    xml = MakeTreeViewMarkUp(xml, searchHandler);
                }
            }

            return xml;
        }

        /// <summary>
        /// Gets the path of a category
        /// </summary>
        /// <param name="categoryid"></param>
        /// <returns>string</returns>
        private string GetCategoryPath(long categoryid)
        {
            Jallavik.Cms.ContentAPI cApi = Connection.contentapi;
            string path = "";
            // Same guard and backslash doubling as GetCategoryXML. A non-positive id gives an
            // empty path.
            if (categoryid > 0)
            {
                path = cApi.EkContentRef.GetPathByCatId(categoryid);
                if (path.Length > 0)
                {
                    path = path.Replace("\\", "\\\\");
                }
            }
            return path;
        }
        /// <summary>
        /// Gets the correct qs delimiter for subsequently appended parameter name
        /// </summary>
        /// <param name="profileUrl">profileUrl param</param>
        /// <param name="paramName">paramName param</param>
        /// <returns>string</returns>
        private string GetTemplateParamName(string profileUrl, string paramName)
        {
            string tPn = string.Empty;
            // The separator depends on whether the URL already has a query: 'profile.aspx' with
            // 'uid' gives '?uid', and 'profile.aspx?x=1' gives '&uid'. The caller appends '=' and
            // the id.
            if (profileUrl.Contains("?"))
            {
                tPn = "&" + paramName;
            }
            else
            {
                tPn = "?" + paramName;
            }
            return tPn;
        }
        private string CreateSubCategory(Jallavik.Cms.MapCategoryData[] data)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            // Recurses through child categories with the same formats. A null or empty array
            // yields an empty string.
            if (null != data && 0 != data.Length)
            {
                for (int i = 0; i < data.Length; i++)
                {
                    if (data[i].HasChildren)
                    {
                        sb.Append(string.Format(_treechildformat, Jallavik.Cms.Common.EkFunctions.NormalizeData(data[i].CategoryTitle), data[i].CategoryId, (data[i].HasChildren) ? 1 : 0, "", Jallavik.Cms.Common.EkFunctions.NormalizeData(data[i].CategoryPath).Replace("\\", "\\\\")));
                        sb.Append(CreateSubCategory(data[i].Category));
                        sb.Append("</item>");
                    }
                    else
                    {
                        sb.Append(string.Format(_treeformat, Jallavik.Cms.Common.EkFunctions.NormalizeData(data[i].CategoryTitle), data[i].CategoryId, (data[i].HasChildren) ? 1 : 0, "", Jallavik.Cms.Common.EkFunctions.NormalizeData(data[i].CategoryPath).Replace("\\", "\\\\")));
                    }
                }
            }
            return sb.ToString();
        }
        private string GetDisplayName(string name, string fname, bool fitsResultProfile)
        {
            string returnValue = string.Empty;
            // Fallback when the display name is missing: the first name for visible profiles,
            // otherwise a localized placeholder. A non-empty display name is used whatever the
            // visibility.
            if (null == name || 0 == name.Length)
            {
                if (fitsResultProfile)
                {
                    returnValue = fname;
                }
                else
                {
                    returnValue = GetLocalizedString("lbl no display name");
                }
            }
            else
            {
                returnValue = name;
            }
            return returnValue;
        }

        /// <summary>
        /// Creates the child controls for required sub-controls (map control)
        /// </summary>
        protected override void CreateChildControls()
        {
            // Adds the map container when the map is enabled, before the base processing.
            AddMapControl();
            base.CreateChildControls();
        }

        private void CreateMapControl()
        {
            // Creates the map once with a fixed 520-pixel size and zoom level 12. The settings
            // after this block are applied again on every call, so they follow the current
            // property values.
            if (null == _map)
            {
                _map = new Map();
                _map.ID = this.ClientID + "_map";
                _map.WrapTag = "div";
                _map.StartZoomLevel = 12;
                _map.SearchData = Map.MapData.User;
                _map.Width = System.Web.UI.WebControls.Unit.Pixel(520);
                _map.Height = System.Web.UI.WebControls.Unit.Pixel(520);
                _map.SearchData = Map.MapData.User;
                _map.MapProvider = Map.Provider.VirtualEarth;
            }
            _map.MapCategory = UserTaxonomyID;
            _map.MembersOnly = MembersOnly;
            // Map links use TemplateParamName, or 'id' when it is empty, and the user template or
            // _mapUserProfileUrl.
            _map.TemplateParamName = TemplateParamName.Length > 0 ? TemplateParamName : "id";
            _map.TemplateUserProfile = TemplateUserProfile.Length > 0 ? TemplateUserProfile : _mapUserProfileUrl;
        }

        private void AddMapControl()
        {
            // Wraps the map in a one-cell table whose id comes from ClientID and appends it to
            // Controls. Each call appends another table.
            if (EnableMap)
            {
                CreateMapControl();
                System.Web.UI.HtmlControls.HtmlTableCell c = new HtmlTableCell();
                c.Controls.Add(_map);
                System.Web.UI.HtmlControls.HtmlTableRow r = new HtmlTableRow();
                r.Controls.Add(c);
                System.Web.UI.HtmlControls.HtmlTable t = new HtmlTable();
                t.Attributes.Add("class", "CommunitySearchCtl_MapContainer");
                t.Attributes.Add("id", "CommunitySearchCtl_MapContainer_" + this.ClientID);
                t.Controls.Add(r);
                this.Controls.Add(t);
            }
        }

        /// <summary>
        /// Returns the user data formatted as json for the map control, with suitable text to seperate and escape the content.
        /// </summary>
        /// <param name="usd"></param>
        /// <returns></returns>
        private string JsonFormatUserData(Jallavik.Cms.UserSearchData usd)
        {
            string returnValue = string.Empty;
            string templateProfile = string.Empty;
            // Shares the parameterName field with the row builders and overwrites it.
            parameterName = string.Empty;
            if (IsUser(usd))
            {
                // Unlike the row links, an empty template here falls back to _mapUserProfileUrl.
                templateProfile = TemplateUserProfile.Length > 0 ? TemplateUserProfile : _mapUserProfileUrl;
                parameterName = (TemplateUserParamName != "id" ? TemplateUserParamName : (TemplateParamName != "id" ? TemplateParamName : "id"));
            }
            else
            {
                templateProfile = TemplateGroupProfile.Length > 0 ? TemplateGroupProfile : _mapUserProfileUrl;
                parameterName = (TemplateGroupParamName != "id" ? TemplateGroupParamName : (TemplateParamName != "id" ? TemplateParamName : "id"));
            }
            if (templateProfile.Length > 0)
            {
                templateProfile = templateProfile + this.GetTemplateParamName(templateProfile, parameterName) + "=" + usd.UserID.ToString();
            }

            // Builds a one-item payload: Id, Title, QLink, coordinates, Distance 0, Address,
            // Summary (first and last name), Description (the avatar URL) and Count '0'.
            string formatStr = "\"Title\":\"{0}\",\"QLink\":\"{1}\",\"Latitude\":\"{2}\",\"Longitude\":\"{3}\",\"Distance\":\"{4}\",\"Address\":\"{5}\",\"Summary\":\"{6}\",\"Description\":\"{7}\"";
            returnValue = "{\"items\":[{\"Id\":\"" + usd.UserID.ToString() + "\"," +
                string.Format(
                    formatStr,
                    Jallavik.Cms.Common.EkFunctions.NormalizeData(usd.DisplayName),
                     templateProfile,
                    usd.Latitude.ToString(),
                    usd.Longitude.ToString(),
                    0,
                    Jallavik.Cms.Common.EkFunctions.NormalizeData(usd.Address),
                    Jallavik.Cms.Common.EkFunctions.NormalizeData(usd.FirstName + " " + usd.LastName),
                    this.GetAvatar(usd)
                ) + "}],\"Count\":\"" + (0).ToString() + "\"}";

            // Newlines become <br/> and every double quote becomes a single quote, so the result
            // can be embedded in a double-quoted HTML attribute or in CDATA.
            return returnValue.Replace("\r\n", "<br/>").Replace("\n", "<br/>").Replace("\"", "'");
        }

        /// <summary>
        /// Checks if is a user
        /// </summary>
        /// <param name="usd">usd to check</param>
        /// <returns>bool</returns>
        private bool IsUser(Jallavik.Cms.UserSearchData usd)
        {
            // An IsUserOrGroup value of 1 marks a user; any other value is treated as a group.
            return (1 == usd.IsUserOrGroup);
        }
        /// <summary>
        /// Gets the avatar based on whether its a user or a group
        /// </summary>
        /// <param name="usd">avatar</param>
        private string GetAvatar(Jallavik.Cms.UserSearchData usd)
        {
            string avatar;
            if (IsUser(usd))
            {
                avatar = GetAvatarForUser(usd);
            }
            else
            {
                avatar = GetAvatarForGroup(usd);
            }
            return avatar;
        }

        /// <summary>
        /// Gets the avatar for a user
        /// </summary>
        /// <param name="usd">avatar</param>
        private string GetAvatarForUser(Jallavik.Cms.UserSearchData usd)
        {
            // Absolute 'http' URLs and paths already containing SitePath are returned trimmed;
            // other values get SitePath in front. With SitePath '/site/', 'uploads/a.jpg' becomes
            // '/site/uploads/a.jpg', and 'site/a.jpg' stays as it is because '/site/a.jpg'
            // contains '/site/'. Blank avatars use who.jpg.
            if (null != usd.Avatar && usd.Avatar.Trim().Length > 0)
            {
                if (usd.Avatar.StartsWith("http"))
                {
                    return usd.Avatar.Trim();
                }
                else if (usd.Avatar.Trim().IndexOf(Connection.api.SitePath) >= 0 || ("/" + usd.Avatar).Trim().IndexOf(Connection.api.SitePath) >= 0)
                {
                    return usd.Avatar.Trim();
                }
                else
                {
                    return Connection.api.SitePath + usd.Avatar.Trim();
                }
            }
            return AppImgPath() + "who.jpg";
        }
        private string GetAvatarForGroup(Jallavik.Cms.UserSearchData usd)
        {
            // Group avatars are used as they are, untrimmed and without a prefix. Empty ones fall
            // back to blank_group.jpg.
            if (null != usd.Avatar && usd.Avatar.Length > 0)
            {
                return usd.Avatar;
            }
            else
            {
                return AppImgPath() + "blank_group.jpg";
            }
        }

        private string GetUserAlias(long userId)
        {
            string alias = "";
            // The settings and the alias are read fresh on every call, that is for every result
            // row. An alias is returned only when aliasing and user aliasing are both on and an
            // alias exists; otherwise the result is an empty string.
            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasSettings manager = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasSettingsManager().Get();
            if (manager.IsAliasingEnabled && manager.IsUserAliasingEnabled)
            {
                Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData item = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasManager().GetAlias(userId, 0, Jallavik.Cms.Common.EkEnumeration.TargetType.User);
                if (item != null && !String.IsNullOrEmpty(item.Alias))
                {
                    alias = item.Alias;
                }
            }
            return alias;
        }

        private string GetGroupAlias(long groupId)
        {
            string alias = "";
            // Same as GetUserAlias, but it checks the group aliasing switch and looks up a group
            // alias.
            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasSettings manager = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasSettingsManager().Get();
            if (manager.IsAliasingEnabled && manager.IsGroupAliasingEnabled)
            {
                Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData item = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasManager().GetAlias(groupId, 0, Jallavik.Cms.Common.EkEnumeration.TargetType.Group);
                if (item != null && !String.IsNullOrEmpty(item.Alias))
                {
                    alias = item.Alias;
                }
            }
            return alias;
        }
        #endregion

        /// <summary>
        /// Returns this controls javascript callback result
        /// </summary>
        /// <returns></returns>
        public string GetCallbackResult()
        {
            // ASP.NET calls this after RaiseCallbackEvent in the same request, so it returns what
            // that call stored.
            return _callbackresult;
        }

        /// <summary>
        /// Responds to a javascript callback search, for records that match the search criteria
        /// </summary>
        /// <param name="eventArgs"></param>
        public void RaiseCallbackEvent(string eventArgs)
        {
            try
            {
                // eventArgs is query-string text, for example
                // '__searchmode=basic&__searchtext=smith&__targpage=2'.
                NameValueCollection qs = new NameValueCollection();
                qs = HttpUtility.ParseQueryString(eventArgs);
                _callbackresult = "";
                
                // There are three kinds of callback: __addfid adds a friend, __joingid joins a
                // group, and anything else runs a search.
                if (null == qs["__addfid"]) // FRIEND:
                {
                    if (null != qs["__joingid"]) // GROUP:
                    {
                        long groupId = 0;
                        Text = string.Empty;
                        try
                        {
                            // Status is returned even when the join fails.
                            groupId = Convert.ToInt64(qs["__joingid"]);
                            if (!DesignTime && null != Connection && null != Connection.communityGroupApi)
                            {
                                Connection.communityGroupApi.AddUserToCommunityGroup(groupId,UserId);
                            }
                        }
                        catch { } // possible errors as use may already be a member.
                        // Basic mode returns status HTML. Otherwise GetStatusXml sets Text from
                        // the XSLT output.
                        if (_basicStringMode)
                        {
                            Text = GetStatusMarkup(groupId, false, true);
                        }
                        else
                        {
                            GetStatusXml(groupId, false, true);
                        }
                        _callbackresult = Text;
                    }
                    else
                    {
                        if (null != qs["__searchmode"])
                        {
                            // Without __searchmode, the default advanced mode is kept. Any value
                            // other than 'advanced' selects basic mode.
                            _advancedSearchMode = ("advanced" == qs["__searchmode"].ToLower());
                        }
                        if (_advancedSearchMode)
                        {
                            string advcText = "";
                            // Criteria from an earlier callback on this instance are cleared
                            // first.
                            _userSearchTextItems = null;
                            _userSearchTypes = null;
                            _groupSearchTextItems = null;
                            _groupSearchTypes = null;
                            CommunitySearchData[] userSearchItems = null;
                            CommunitySearchData[] groupSearchItems = null;
                            // JSON arrays of searchType and searchText pairs take priority over
                            // the comma-separated __usersearchtext and __usersearchtype pair.
                            if (null != qs["__usersearchItemsJSON"])
                            {
                                userSearchItems = (CommunitySearchData[])Newtonsoft.Json.JsonConvert.DeserializeObject(qs["__usersearchItemsJSON"], typeof(CommunitySearchData[]));
                                if (null != userSearchItems && 0 != userSearchItems.Length)
                                {
                                    _userSearchTextItems = new string[userSearchItems.Length];
                                    _userSearchTypes = new string[userSearchItems.Length];
                                    for (int i = 0; i < userSearchItems.Length; i++)
                                    {
                                        _userSearchTypes[i] = userSearchItems[i].searchType;
                                        _userSearchTextItems[i] = userSearchItems[i].searchText;
                                    }
                                }
                            }
                            else
                            {
                                if (null != qs["__usersearchtext"])
                                {
                                    advcText = qs["__usersearchtext"];
                                    if (advcText.Length > 0)
                                    {
                                        // Text and type lists are split separately. DoSearch uses
                                        // them only if their counts match.
                                        _userSearchTextItems = advcText.Split(Convert.ToChar(","));
                                    }
                                }
                                if (null != qs["__usersearchtype"])
                                {
                                    advcText = qs["__usersearchtype"];
                                    if (advcText.Length > 0)
                                    {
                                        _userSearchTypes = advcText.Split(Convert.ToChar(","));
                                        // Any type string containing all_users turns on get-all
                                        // handling in DoSearch.
                                        _getAll = (advcText.Contains("all_users"));
                                    }
                                }
                                if (null != qs["__userDirectoryMode"])
                                {
                                    advcText = qs["__userDirectoryMode"];
                                    if (advcText.Length > 0)
                                    {
                                        // A directory-mode value containing 'true' turns group
                                        // results off for this control. This line can only turn
                                        // them off, never back on.
                                        EnableGroupResults &= !advcText.Contains("true");
                                    }
                                }
                            }
                            if (null != qs["__groupsearchItemsJSON"])
                            {
                                groupSearchItems = (CommunitySearchData[])Newtonsoft.Json.JsonConvert.DeserializeObject(qs["__groupsearchItemsJSON"], typeof(CommunitySearchData[]));
                                if (null != groupSearchItems && 0 != groupSearchItems.Length)
                                {
                                    _groupSearchTextItems = new string[groupSearchItems.Length];
                                    _groupSearchTypes = new string[groupSearchItems.Length];
                                    for (int i = 0; i < groupSearchItems.Length; i++)
                                    {
                                        _groupSearchTypes[i] = groupSearchItems[i].searchType;
                                        _groupSearchTextItems[i] = groupSearchItems[i].searchText;
                                    }
                                }
                            }
                        }
                        // Used by DoSearch only in basic mode.
                        if (null != qs["__searchtext"])
                        {
                            _searchString = qs["__searchtext"];
                        }
                        if (null != qs["__targpage"])
                        {
                            try
                            {
                                // A non-numeric page falls back to 1.
                                _currentPage = Convert.ToInt32(qs["__targpage"]);
                            }
                            catch
                            {
                                _currentPage = 1;
                            }
                        }
                        if (null != qs["__usercat"])
                        {
                            try
                            {
                                // The token #eksepamp# in category values is turned back into '&'.
                                // A raw '&' would have split the query-string arguments.
                                _userCategories = qs["__usercat"].Replace("#eksepamp#", "&");
                            }
                            catch
                            {
                                _userCategories = string.Empty;
                            }
                        }
                        if (null != qs["__groupcat"])
                        {
                            try
                            {
                                _groupCategories = qs["__groupcat"].Replace("#eksepamp#", "&");
                            }
                            catch
                            {
                                _groupCategories =  string.Empty;
                            }
                        }
                        if (null != qs["__resfiltcats"])
                        {
                            try
                            {
                                _resultFilteringCategories = qs["__resfiltcats"].Replace("#eksepamp#", "&");
                            }
                            catch
                            {
                                _resultFilteringCategories = string.Empty;
                            }
                        }
                        if (null != qs["__friends"])
                        {
                            try
                            {
                                // Set through the property, which marks the control dirty when the
                                // value changes.
                                FriendsOnly = (qs["__friends"].Trim().ToLower() == "true");
                            }
                            catch
                            {
                                FriendsOnly = false;
                            }
                        }
                        // Text is cleared so the output starts empty. DoSearch then fills the
                        // results, and BuildOutput renders them through BuildSearchResult.
                        Text = string.Empty;
                        DoSearch();
                        BuildOutput();
                        _callbackresult = Text;
                    }
                }
                else
                {
                    long friendId = 0;
                    Text = string.Empty;
                    try
                    {
                        // Adds a pending friend request for the id. Errors are ignored, and the
                        // current status is returned either way.
                        friendId = Convert.ToInt64(qs["__addfid"]);
                        if (!DesignTime && null != Connection && null != Connection.friendsApi)
                        {
                            Connection.friendsApi.AddPendingFriend(friendId);
                        }
                    }
                    catch { } // possible errors as user may already be a friend.
                    if (_basicStringMode)
                    {
                        Text = GetStatusMarkup(friendId, true, true);
                    }
                    else
                    {
                        GetStatusXml(friendId, true, true);
                    }
                    _callbackresult = Text;
                }
            }
            catch
            {
            }
        }
    }
}
