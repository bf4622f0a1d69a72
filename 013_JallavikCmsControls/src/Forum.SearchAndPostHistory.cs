/*
 * Runs forum keyword searches and builds client script for one part of the Forum control, and
 * defines the PostHistory control that renders a list of a user's threads. In the Forum part,
 * DoSearch first rewrites the typed text according to the chosen search type. It then fills a
 * provider request from the control's settings, converts it into keyword criteria and runs it
 * through the search manager. The rows land in _table and the total in _resultCount, and that
 * total is cached for five minutes. PostHistory follows a dirty-flag cycle: property setters mark
 * it dirty, Fill calls ReadAll to fetch the history HTML and then BuildOutput to supply
 * placeholder text, and RenderContents writes the result.
 */
using System.ComponentModel;
using System;
using System.Web.UI;
using System.Collections.Specialized;
using System.Text;
using System.Web;
using System.Security.Policy;
using Jallavik.Cms.Content;
using Jallavik.Cms.User;
using Jallavik.Cms.Framework.Settings.UrlAliasing;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Controls
{
    #region Constants
    #endregion

    #region Enumerations
    #endregion

    #region Datasources
    #endregion

    #region EventArgs
    #endregion

    #region Delegates
    #endregion

    #region Jallavik

    #region Jallavik.Forum
    /// <summary>
    /// Represents the Jallavik Forum server control.
    /// </summary>
    public partial class Forum : EkWebPart, ICallbackEventHandler
    {
        #region Constructor
        #endregion

        #region Member Variables
        private bool WrapMe = true;
        private string _displaymode = "board";
        private StringBuilder _DisplayText = new StringBuilder();
        private int _showposts = 10;
        private int _currentpage = 1;
        private string _dynamicForumParam = "f";
        private string _dynamicGroupParam = "g";
        private string _dynamicThreadParam = "t";
        private string _excludelist = "";
        private string _filterXslt = "";
        private string _urlpath = "";
        private string _jsetoolbar = "ParagraphMenu,FontFacesMenu,FontSizesMenu,FontForeColorsMenu|Bold,Italic,Underline,Strikethrough;Superscript,Subscript,RemoveFormat|JustifyLeft,JustifyCenter,JustifyRight,JustifyFull;BulletedList,NumberedList,Indent,Outdent;CreateLink,Unlink,InsertRule|Cut,Copy,Paste;Undo,Redo,Print|EmoticonSelect,InsertWMV";
        private string _editortoolbar = "StyleMenu,FontMenu,ParagraphMenu,TextFormatMenu,LinkMenu,ClipBoardMenu,SymbolsMenu,EmoticonSelect,WMV,Table";
        private int _jseheight = 400;
        private int _jsewidth = 625;
        private string _sortby = "";
        private NameValueCollection _urlparams = new NameValueCollection();
        private EkEnumeration.CMSObjectTypes _objecttype = EkEnumeration.CMSObjectTypes.DiscussionForum;
        private string _theme = "";
        private string _stylesheet = string.Empty;
        private string _ObjectParameter = "boardid";
        private bool _hideUserProfile = true;

        // Search vars
        private string SearchText = "";
        private Jallavik.Cms.WebSearch.SearchData.WebSearchOrder _orderBy = Jallavik.Cms.WebSearch.SearchData.WebSearchOrder.DateCreated;
        private string _CustomOrderBy = "";
        private string _orderDirection = "Descending";
        /// <summary>
        /// Overwritten by every DoSearch call that has search text, with the positive _ipagesize or
        /// else 10, so the value set here matters only before the first search.
        /// </summary>
        private int ResultsPageSize = 10;
        /// <summary>
        /// DoSearch sets this back to discussionForum before each query, so any other value
        /// assigned earlier never reaches the search request.
        /// </summary>
        private Jallavik.Cms.WebSearch.SearchDocumentType _desSearchFor = Jallavik.Cms.WebSearch.SearchDocumentType.discussionForum;
        private string _markupLanguage = "";
        private int _taxonomycols = 1;
        /// <summary>
        /// UseDefaultProfileString returns true when this holds "Use Default" in any letter case or
        /// is blank.
        /// </summary>
        private string _profilelink = "Use Default";

        //callbacks
        private string _callbackresult = "";
        /// <summary>
        /// Category filter given both to the category search and to the taxonomy tree builder in
        /// DoSearch.
        /// </summary>
        private string _searchCategories = "";
        /// <summary>
        /// Holds the category tree markup built by DoSearch while ShowCategories is on; otherwise
        /// it keeps its previous value.
        /// </summary>
        private string _categoryXml = "";
        /// <summary>
        /// Client script statement passed to MakeTreeViewMarkUp as the handler for nodes of the
        /// category tree.
        /// </summary>
        private string _taxonomySrchHandler = "EkTaxonomySearch.DoTaxonomySearch();";
		private bool _AllowAnonymousPost = true;
        #endregion

        // Category/Search
        #region Properties
        #endregion

        #region Events
        #endregion

        #region Methods
        #endregion

        #region Constructor
        #endregion
        private EkEnumeration.CMSForumTypes _BoardType = EkEnumeration.CMSForumTypes.Regular;
        private string _EditorCSS = string.Empty;
        #region Search
        /// <summary>
        /// Returns the total hit count. searchType 1 means any of the words, 2 means an exact
        /// phrase, and any other number sends the text unchanged. SearchIn becomes the folder id.
        /// On empty text, or when any exception is thrown, it returns whatever _resultCount already
        /// held, and an exception's text is left in _Error.
        /// </summary>
        private int DoSearch(int currentPage, string searchText, int searchType, long SearchIn)
        {
            try
            {
                long userid;
                string CacheKey;
                string[] arSplittedString;
                NameValueCollection myform = this.Context.Request.Form;

                Jallavik.Cms.Search.Compatibility.SearchConverter convertedSearch = new Jallavik.Cms.Search.Compatibility.SearchConverter();
                Jallavik.Cms.Search.KeywordSearchCriteria searchCriteria;

                // Keeps the text as typed, before the any-word or phrase rewriting below changes
                // the local copy.
                SearchText = searchText;

                // Empty text skips the whole search, leaving _table and _resultCount untouched.
                if (searchText.Length > 0)
                {
                    switch (searchType)
                    {
                        case 1:
                            //Perform an "Any of the words" search
                            arSplittedString = Jallavik.Cms.Search.Compatibility.SearchConverter.Escape(searchText).Split(new char[1] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                            // Splitting drops empty entries, so several spaces in a row add no
                            // blank terms; three escaped words a, b and c become "a OR b OR c".
                            searchText = String.Join(" OR ", arSplittedString);
                            break;
                        // Wraps the text in double quotes and doubles any quote inside it, so the
                        // input say "hi" becomes "say ""hi""" and is sent as one phrase.
                        case 2:
                            //Perform an "Exact phrase search" search
                            searchText = "\"" + searchText.Replace("\"", "\"\"") + "\"";
                            break;
                        default:
                            break;
                    }
                    // The key is the rewritten query alone, so searches with the same text but a
                    // different page, folder or language share one cached count.
                    CacheKey = searchText;

                    // A cached count lasts only until the real search below replaces _resultCount;
                    // if the search throws, the cached value is the one returned.
                    if (this.Context.Cache[CacheKey] != null)
                    {
                        _resultCount = (int)this.Context.Cache[CacheKey];
                    }

                    // Visitors without the ECM cookie search as user 0.
                    userid = 0;

                    if (CommonApiBase.GetEcmCookie() != null)
                    {
                        // A user_id cookie value that is not a number makes long.Parse throw; the
                        // catch below records it and the search is abandoned.
                        userid = long.Parse(Connection.api.GetCookieValue("user_id"));
                    }

                    Jallavik.Cms.WebSearch.SearchData.ProviderSearchData providerSearchData = new Jallavik.Cms.WebSearch.SearchData.ProviderSearchData();

                    providerSearchData.CurrentPage = currentPage;
                    providerSearchData.FolderId = SearchIn;
                    // A LanguageID of -1 is replaced just below by the site's default content
                    // language.
                    providerSearchData.LanguageId = LanguageID;
                    providerSearchData.SearchText = searchText;
                    providerSearchData.UserId = userid;
                    //set search criteria
                    if (providerSearchData.LanguageId == -1)
                        providerSearchData.LanguageId = Connection.api.RequestInformationRef.DefaultContentLanguage;

                    // Searches the SearchIn folder recursively and outside the work area.
                    providerSearchData.Recursive = true;
                    providerSearchData.IsInWorkarea = false;

                    // A non-empty CustomOrderBy takes the place of the OrderBy value; only one of
                    // the two is set on the request.
                    if (CustomOrderBy == "")
                        providerSearchData.OrderBy = OrderBy;
                    else
                        providerSearchData.CustomOrderBy = CustomOrderBy;

                    // Only the exact name of the Ascending enum value gives ascending order. Any other
                    // text, including "Descending" or a lowercase "ascending", sorts descending.
                    if (OrderDirection == Jallavik.Cms.WebSearch.SearchData.WebSearchOrderByDirection.Ascending.ToString())
                    {
                        providerSearchData.OrderDirection = "ASC";
                    }
                    else
                    {
                        providerSearchData.OrderDirection = "DESC";
                    }

                    // A zero or negative _ipagesize falls back to 10 rows per page; for example
                    // _ipagesize 25 gives a page size of 25 and MaxResults 25.
                    if (_ipagesize > 0)
                    {
                        ResultsPageSize = _ipagesize;
                    }
                    else
                    {
                        ResultsPageSize = 10;
                    }
                    providerSearchData.PageSize = ResultsPageSize;
                    MaxResults = providerSearchData.PageSize;
                    _desSearchFor = Jallavik.Cms.WebSearch.SearchDocumentType.discussionForum;
                    providerSearchData.SearchFor = _desSearchFor;

                    // With ShowCategories on, categories are fetched using the same request before
                    // paging and grouping are set, then turned into tree markup whose nodes call
                    // _taxonomySrchHandler.
                    if (ShowCategories)
                    {
                        providerSearchData.Category = _searchCategories;                        
                        TaxCategories = Jallavik.Cms.WebSearch.Manager.Provider.SearchForCategories(providerSearchData, HttpContext.Current);
                        _categoryXml = Jallavik.Cms.WebSearch.Utils.GetTaxonomyTreeXml(TaxCategories, _searchCategories);
                        _categoryXml = MakeTreeViewMarkUp(_categoryXml, _taxonomySrchHandler, false);
                    }

                    providerSearchData.EnablePaging = true;
                    providerSearchData.GroupBy = "";

                    // Text, sort field and direction are set again with the same values as above
                    // before the request is converted.
                    providerSearchData.SearchText = searchText;
                    
                    if (CustomOrderBy == "")
                        providerSearchData.OrderBy = OrderBy;
                    else
                        providerSearchData.CustomOrderBy = CustomOrderBy;

                    if (OrderDirection == Jallavik.Cms.WebSearch.SearchData.WebSearchOrderByDirection.Ascending.ToString())
                    {
                        providerSearchData.OrderDirection = "ASC";
                    }
                    else
                    {
                        providerSearchData.OrderDirection = "DESC";
                    }

                    // The provider request is translated into keyword criteria and run through the
                    // search manager, and the response is turned back into a DataTable of content
                    // rows held in _table.
                    searchCriteria = convertedSearch.Convert(providerSearchData);

                    Jallavik.Cms.Search.SearchResponseData searchResults = ObjectFactory.GetSearchManager().Search(searchCriteria);

                    _table = convertedSearch.ConvertDataTable(searchResults, Jallavik.Cms.WebSearch.SearchData.SearchForType.Content);

                    // _resultCount takes the total reported in the response's paging information.
                    _resultCount = searchResults.PagingInfo.TotalRecords;

                    // The count is stored for five minutes of absolute time and only when no entry
                    // exists yet, so a newer count for the same key does not replace it until the
                    // old entry expires.
                    if (this.Context.Cache[CacheKey] == null)
                        this.Context.Cache.Add(CacheKey, _resultCount, null, DateTime.UtcNow.AddMinutes(5), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.Normal, null);
                }
            }
            catch (Exception ex)
            {
                // Any failure, including cookie parsing and search errors, is kept as text in
                // _Error instead of reaching the page.
                _Error = ex.ToString();
            }
            return _resultCount;
        }

        #endregion


        #region Display
        /// <summary>
        /// Builds client script as a string. CloseCategorySelect switches between the editor
        /// element and the category frame, and ek_ShowPane switches the tab classes and saves
        /// categories when going back to content. Without a current request, editorSetting stays
        /// empty and the generic display-based lines are emitted.
        /// </summary>
        private static string GetCategorySelectJS()
        {
            StringBuilder sb = new StringBuilder();
            String editorSetting;

            // Each step of the chain is checked for null, so a missing context, cookie or
            // editoroptions value leaves editorSetting empty and the generic branches below are
            // used.
            if ((System.Web.HttpContext.Current != null) && (System.Web.HttpContext.Current.Request.Cookies[COOKIE_NAME] != null) && (System.Web.HttpContext.Current.Request.Cookies[COOKIE_NAME].Values["editoroptions"] != null))
            {
                editorSetting = System.Web.HttpContext.Current.Request.Cookies[COOKIE_NAME].Values["editoroptions"].ToLower();
            }
            else
            {
                editorSetting = "";
            }

            sb.Append("function CloseCategorySelect(ShowCategory, call_number)").Append(Environment.NewLine);

            sb.Append("{").Append(Environment.NewLine);
            sb.Append("var editor = document.getElementById('ek_forum_editor');").Append(Environment.NewLine);

            sb.Append("var category  = document.getElementById('ek_category');").Append(Environment.NewLine);
            // Callers may omit call_number; it then counts as 0.
            sb.Append("if( call_number == null ) { call_number = 0; }").Append(Environment.NewLine);

            sb.Append("if( ShowCategory ) {").Append(Environment.NewLine);
            // For the ewebeditpro editor on a browser whose name lacks "IE", the editor is hidden
            // with visibility rather than display. This branch is reached only when the cookie was
            // read, so HttpContext.Current is not null here.
            if ((editorSetting == "ewebeditpro") && (System.Web.HttpContext.Current.Request.Browser.Browser.IndexOf("IE") == -1))
            {
                sb.Append("    editor.style.visibility = 'hidden';").Append(Environment.NewLine);
            }
            else
            {
                sb.Append("    editor.style.display = 'none'; ").Append(Environment.NewLine);
            }
            sb.Append("    category.style.display = 'inline';").Append(Environment.NewLine);
            sb.Append("    category.style.width = '570px';").Append(Environment.NewLine);
            sb.Append("    category.style.height = '410px';").Append(Environment.NewLine);
            sb.Append("}").Append(Environment.NewLine);

            sb.Append("else {").Append(Environment.NewLine);
            // On closing, that editor is made visible again only when call_number is 0, so a call
            // with a non-zero number closes the category frame but leaves the editor hidden.
            if ((editorSetting == "ewebeditpro") && (System.Web.HttpContext.Current.Request.Browser.Browser.IndexOf("IE") == -1))
            {
                sb.Append("   if( call_number == 0 ) { editor.style.visibility = 'visible'; }").Append(Environment.NewLine);
            }
            else
            {
                sb.Append("   editor.style.display = 'inline';").Append(Environment.NewLine);
            }
            sb.Append("   category.style.display = 'none';").Append(Environment.NewLine);
            sb.Append("}").Append(Environment.NewLine);

            sb.Append("}").Append(Environment.NewLine);

            // ek_ShowPane does nothing unless both tab elements exist. Choosing 'content' asks the
            // category frame's window to SaveCategory, and any other pane opens the category view
            // through CloseCategorySelect(true).
            sb.Append("    function ek_ShowPane(pane) {").Append(Environment.NewLine);
            sb.Append("        var dvContent = document.getElementById('ek_dvContent');").Append(Environment.NewLine);
            sb.Append("        var dvCategory = document.getElementById('ek_dvCategory');").Append(Environment.NewLine);

            sb.Append("        if( dvContent == null || dvCategory == null ) { return; }").Append(Environment.NewLine);
            sb.Append("        if( pane == 'content' ) { dvContent.className = 'ek_tab_activated'; dvCategory.className = 'ek_tab_disabled'; }").Append(Environment.NewLine);
            sb.Append("        else { dvContent.className = 'ek_tab_disabled'; dvCategory.className = 'ek_tab_activated'; }").Append(Environment.NewLine);
            sb.Append("if( pane == 'content')").Append(Environment.NewLine);
            sb.Append("{").Append(Environment.NewLine);
            sb.Append("if( document.getElementById('ek_category') ) {").Append(Environment.NewLine);
            sb.Append("    document.getElementById('ek_category').contentWindow.SaveCategory();").Append(Environment.NewLine);
            sb.Append("}").Append(Environment.NewLine);
            sb.Append("}").Append(Environment.NewLine);
            sb.Append("else {").Append(Environment.NewLine);
            sb.Append("CloseCategorySelect(true);").Append(Environment.NewLine);
            sb.Append("}").Append(Environment.NewLine);
            sb.Append("}").Append(Environment.NewLine);

            return (sb.ToString());
        }

        /// <summary>
        /// True for "use default" in any letter case or for blank or whitespace text, so both "USE
        /// DEFAULT" and " " count.
        /// </summary>
        private bool UseDefaultProfileString()
        {
            return _profilelink.ToLower() == "use default" || _profilelink.Trim() == "";
        }

        /// <summary>
        /// Registers the shared toolbar stylesheet under a fixed key only at run time, so nothing
        /// is added in the designer.
        /// </summary>
        private void GetToolbarCss()
        {
            if (RunTime == true)
            {
                this.RegisterStylesheet(Connection.api.ApplicationPath + "threadeddisc/themes/forum-toolbars.css", "JallavikForumToolbarCSS");
            }
        }

        #endregion


        /// <summary>
        /// Returns the user's URL alias, or an empty string when aliasing or user aliasing is off,
        /// no alias record is found, or its alias is empty. Settings are fetched through a new
        /// AliasSettingsManager on each call.
        /// </summary>
        private string GetUserAlias(long userId)
        {
            string alias = "";
            AliasSettings settings = new AliasSettingsManager().Get();

            if (settings.IsAliasingEnabled && settings.IsUserAliasingEnabled)
            {
                AliasData aliasData = new Cms.Framework.Settings.UrlAliasing.AliasManager().GetAlias(userId, 0, EkEnumeration.TargetType.User);

                if (aliasData != null && !string.IsNullOrEmpty(aliasData.Alias))
                {
                    alias = aliasData.Alias;
                }
            }

            return alias;
        }
    }
    #endregion

    #region Jallavik.PostHistory
    /// <summary>
    /// Represents the Jallavik PostHistory server control. This allows a listing of
    /// thread links that represent all of the threads that were started by a specific
    /// user (poster).
    /// </summary>
    [ToolboxData("<{0}:PostHistory runat=server></{0}:PostHistory>")]
    [DefaultProperty("BoardID")]
    public class PostHistory : EkWebControl
    {
        #region Constructor

        #endregion

        #region Member Variables
        /// <summary>
        /// Board to read from, 0 until set. Each setter below marks the control dirty only on an
        /// actual change, so Fill re-reads once after any number of changes.
        /// </summary>
        private long _BoardID = 0;
        private long _userid = 0;
        private int _MaxNumber = 10;
        /// <summary>
        /// Stays null until ReadAll first gets past its design-time early return; BuildOutput
        /// catches the NullReferenceException this causes.
        /// </summary>
        private StringBuilder _DisplayText;
        /// <summary>
        /// Wrap returns its input unchanged, so true and false give the same output.
        /// </summary>
        private bool WrapMe = true;
        private string _urlpath = "";
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the discussion board ID.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(0)]
        [Description("The ID of the discussion board from which to get a user's posts.")]
        [Editor(typeof(DefaultForumUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public long BoardID
        {
            get
            {
                return _BoardID;
            }
            set
            {
                // Same-value assignments are ignored; a change marks the control dirty and
                // refreshes the designer view through DesignTimeFill.
                if (_BoardID != value)
                {
                    _BoardID = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the user ID.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(0)]
        [Description("The ID of the user for whom to get the post history.")]
        public long UserID
        {
            get
            {
                return _userid;
            }
            set
            {
                if (_userid != value)
                {
                    // The test looks at the stored id, not the new one, so a negative value is
                    // accepted while the stored id is 0 or more. When the stored id is -1 or less,
                    // the else branch assigns the stored value back to itself, and the inequality
                    // check makes that change nothing.
                    if (_userid > -1)
                    {
                        _userid = value;
                        SetDirty();
                        DesignTimeFill();
                    }
                    else { UserID = _userid; }
                }
            }
        }

        /// <summary>
        /// Gets or sets the URL path to the page on which the Forum server control is located.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Description("The URL path to the page the where the Forum server control is located.")]
        public string URLPath
        {
            get
            {
                return _urlpath;
            }
            set
            {
                // An empty path makes ReadAll use the current request's URL at run time.
                if (_urlpath != value)
                {
                    _urlpath = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the maximum number of posts to display.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(10)]
        [Description("The maximum number of posts to display.")]
        public int MaxNumber
        {
            get
            {
                return _MaxNumber;
            }
            set
            {
                if (_MaxNumber != value)
                {
                    // Negative counts are ignored and 0 is accepted: setting -5 leaves the
                    // previous value, setting 0 stores 0.
                    if (value > -1)
                    {
                        _MaxNumber = value;
                        SetDirty();
                        DesignTimeFill();
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the time, in seconds, the control's data is cached.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("Sets the amount of time, in seconds, the server control’s data is cached. The default is 0 (zero). For example, if you want to cache the data for five minutes, you set this property to 300.")]
        [DefaultValue(0)]
        public virtual double CacheInterval
        {
            get
            {
                return _cacheIntervalValue;
            }
            set
            {
                // Stores the interval only; unlike the other setters it does not mark the control
                // dirty, so this change alone does not trigger a re-read.
                if (_cacheIntervalValue != value)
                {
                    _cacheIntervalValue = value;
                }
            }
        }
        #endregion

        #region Events
        #endregion

        #region Methods
        /// <summary>
        /// Fetches the history HTML from the connection into _DisplayText and copies it to Text.
        /// </summary>
        private void ReadAll()
        {
            // In the designer without a web service, it returns before creating _DisplayText and
            // leaves Text as it was.
            if ((CmsConnection.WSExists == false) & (DesignTime == true))
                return;
            _DisplayText = new StringBuilder();
            string pHistory = "";

            // At run time a blank path is replaced by the URL server variable of the current
            // request, and that value then stays in _urlpath for later reads.
            if ((DesignTime == false) & (_urlpath.Trim().Length == 0))
            {
                _urlpath = this.Context.Request.ServerVariables["URL"];
            }
            try
            {
                // Any exception from the connection is swallowed and treated as no history.
                pHistory = Connection.GetPostHistoryString(_BoardID, _userid, _MaxNumber, _urlpath);
            }
            catch
            {
                pHistory = "";
            }
            // At run time an empty history leaves Text empty; only the designer gets the fixed
            // label.
            if (pHistory.Length > 0)
            {
                _DisplayText.Append(pHistory);
            }
            else if (DesignTime == true)
            {
                _DisplayText.Append("Jallavik Post History Control").Append(Environment.NewLine);
            }
            Text = _DisplayText.ToString();
        }

        /// <summary>
        /// Fill method.
        /// </summary>        
        public override void Fill()
        {
            // Work happens only when the control is dirty and CallBackCheck passes. ReadAll must
            // run before BuildOutput, which reads _DisplayText, and SetClean afterwards stops a
            // second call in the same cycle from fetching again.
            if ((Dirty == true) && CallBackCheck())
            {
                _FillCount += 1;
                ReadAll();
                BuildOutput();
                SetClean();
            } //Load Text Only if refresh has been called. (from property set, or SetDirty)
        }

        /// <summary>
        /// Not used for this control.
        /// </summary>
        public override string Wrap(string Html)
        {
            return Html;
        }
        #endregion

        #region Constructor

        #endregion

        #region rendering methods

        /// <summary>
        /// Render contents for this control.  This is the method you override if you derive from this class.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // Remembers whether Text was blank before Fill, so ClearText runs after writing
                // only when the text was filled during this render.
                bool ClearDesignText = false;
                if (Text.Trim() == string.Empty)
                {
                    ClearDesignText = true;
                }
                Fill(); //loads the DBText into variable Text
                // With Hide set, the history is replaced by the board placeholder label from
                // DesignTimeParse.
                if (Hide == false)
                {
                    if (WrapMe == true)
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
                    writer.Write(DesignTimeParse("Post History[BoardID = " + _BoardID.ToString() + "]"));
                }
                if (ClearDesignText == true)
                {
                    ClearText();
                }
                base.RenderContents(writer);
            }
            catch (Exception e)
            {
                // A failure during fill or write shows ErrorNotice instead and keeps the exception
                // text in _Error.
                writer.Write(ErrorNotice);
                _Error = e.ToString();
            }
        }

        /// <summary>
        /// Built each time they page is called.
        /// </summary>
        protected override void BuildOutput()
        {
            // Fills Text only when it is still blank after ReadAll. At run time a blank
            // _DisplayText leaves Text blank; in the designer it becomes the board placeholder.
            string FormattedHistory;

            if (Text.Trim() == string.Empty)
            {
                try
                {
                    // If ReadAll returned early before _DisplayText was ever created, this throws
                    // NullReferenceException, which is caught below and also yields the
                    // placeholder.
                    FormattedHistory = _DisplayText.ToString();
                    if (FormattedHistory.Trim() != string.Empty)
                    {
                        Text = FormattedHistory;
                    }
                    if (RunTime == false)
                    {
                        if (FormattedHistory.Trim() != string.Empty)
                        {
                            Text = FormattedHistory;
                        }
                        else
                        {
                            Text = DesignTimeParse("Post History[BoardID = " + _BoardID.ToString() + "]");
                        }
                    }
                }
                catch (WsDneException)
                {
                    Text = DesignTimeParse("Post History[BoardID = " + _BoardID.ToString() + "]");
                }
                catch (NullReferenceException)
                {
                    Text = DesignTimeParse("Post History[BoardID = " + _BoardID.ToString() + "]");
                }
                catch (Exception ex)
                {
                    // Any other failure appends " - Error" to the placeholder and keeps the
                    // details in _Error.
                    Text = DesignTimeParse("Post History[BoardID = " + _BoardID.ToString() + "] - Error");
                    _Error = ex.ToString();
                }
            }
        }

        /// <summary>
        /// Just like the Text property write out the text.
        /// </summary>
        
        public override string ToString()
        {
            // Returns the same markup RenderContents writes when Hide is off, but without running
            // Fill first.
            if (WrapMe == true)
            {
                return Wrap(Text);
            }
            else
            {
                return Text;
            }
        }
        #endregion
    }
    #endregion
    #endregion
}
