namespace Jallavik.Cms.Controls
{
	using System;
	using System.Data;
	using System.ComponentModel;
	using System.Web;
	using System.Web.Security;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.WebControls.WebParts;
	using Jallavik.Cms;
	using Jallavik.Cms.Common;
	using Jallavik.Cms.Content;
	using Jallavik.Cms.Controls;
	using Jallavik.Cms.Framework.UI;
	using Jallavik.Cms.Community;
    using System.Text.RegularExpressions;
    using System.Runtime.CompilerServices;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo;

    /// <summary>
    /// Used to add a discussion forum to your site.
    /// </summary>
    [ToolboxData("<{0}:Forum runat=server></{0}:Forum>")]
    [DefaultProperty("BoardID")]
    public partial class Forum : EkWebPart, ICallbackEventHandler
    {
        
        private long _BoardID = 0;
        private Jallavik.Cms.PermissionData security_data = null;
        private DiscussionBoard _Board = null;
        private DiscussionForum[] _Forum = null;
        private DiscussionCategory[] _Category = null;

        private long _boardID;
        private long _forumID;
        private long _topicID;
        private long _messageID;
        private long _userID;
        private int m_langIDBak;
        private int _highlightedRoles;
        private long _folderID;
        private HttpCookie objCookieObject;
        private const string COOKIE_NAME = "ecm";
        EditorBase aEditor;
        private Jallavik.ContentDesigner.ContentDesigner cdEditor;
        private bool _jsehtml;
        private EkTasks m2_Replies;
        private long _objectid;
        private bool bPost;
        private int _ipagesize;
        private int _resultCount = 0;
        private int MaxResults = 500;
        DataTable _table;
        bool _quote;
        private bool _EnableThreadRating;
        private bool _EnableForumQuickSelect;
        private bool CategoryMode;
        Directory tax;
        bool CategoryRequired;
        private bool _topicstarter;
        private EkWebControl.ItemLinkTargets _profileLinkTarget = EkWebControl.ItemLinkTargets._self;

        private bool _showTaxCategory = false;
        string[] _taxCategories;
        private System.Web.UI.WebControls.Literal litScriptBeforeEditor;
        private System.Web.UI.WebControls.Literal litScriptAfterEditor;
        private long _ObjectID = 0;

        private Jallavik.Cms.Community.IForum _forumManager;

        /// <summary>
        /// Created on first access through ObjectFactory and reused for the rest of this control's
        /// lifetime, so every caller shares one forum manager instance.
        /// </summary>
        private Jallavik.Cms.Community.IForum ForumManager
        {
            get
            {
                if (_forumManager == null)
                {
                    _forumManager = ObjectFactory.GetForum();
                }
                return _forumManager;
            }
        }

        /// <summary>
        /// The parent ID used to display the forums in and child forums.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("The ID for the object that the board will be drawn for.")]
        public long DefaultObjectID
        {
            get { return (_ObjectID); }
            set
            {
                // Only a real change marks the control dirty and refills the design-time view, so
                // assigning the same ID again does no extra work.
                if (_ObjectID != value)
                {
                    _ObjectID = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// The name or query string (request) parameter used to process this control. If it's a request parameter and the value is missing, it will use the static ObjectID for all further processing.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(""), TypeConverter(typeof(DynamicContentIDTypeConverter))]
        [Description("Checks the QueryString for this value and uses that value when specified. Leave blank to always use the default object ID.")]
        [Personalizable()]
        public string DynamicObjectParameter
        {
            // Shares _ObjectParameter with DynamicParameter, so setting either property changes
            // what both return, and the last assignment wins.
            get { return _ObjectParameter; }
            set
            {
                // The value is checked before it is stored, so a name that CheckForSpecialChars
                // rejects is never kept as the query string key.
                CheckForSpecialChars("DynamicObjectParameter", value);
                _ObjectParameter = value;
            }
        }

        /// <summary>
        /// The type this control is associated with. (i.e. ekconstants.cms_forums_folders)
        /// </summary>
        [Bindable(true)]
        [DefaultValue(EkEnumeration.CMSForumTypes.ContentPage)]
        [Description("The type of the object that the board will be drawn for.")]
        [Category("Jallavik")]
        [Personalizable()]
        [WebBrowsable(true)]
        [WebDisplayName("Order")]
        [WebDescription("Order")]
        public EkEnumeration.CMSForumTypes ObjectType
        {
            // Stored in _BoardType and cast back to the enum on every read.
            get { return ((EkEnumeration.CMSForumTypes)_BoardType); }
            set
            {
                // Only a real change marks the control dirty and refills the design-time view.
                if (_BoardType != value)
                {
                    _BoardType = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Shows/hides the profile table.
        /// </summary>
        [Bindable(false), Category("Jallavik"), DefaultValue(true)]
        [Description("Hide users' profile")]
        public bool HideUserProfile
        {
            get { return _hideUserProfile; }
            set { _hideUserProfile = value; }
        }

        /// <summary>
        /// The stylesheet applied to the editor.
        /// </summary>
        [Bindable(false), Category("Jallavik"), DefaultValue("")]
        [Description("Set stylesheet to the editor")]
        public string EditorCSS
        {
            get { return _EditorCSS; }
            set { _EditorCSS = value; }
        }

        /// <summary>
        /// The user roles that are highlighted.
        /// </summary>
        [Bindable(false), Category("Jallavik"), DefaultValue(0)]
        [Description("Set which user roles are highlighted.")]
        public int HighlightedUserRole
        {
            get { return _highlightedRoles; }
            set { _highlightedRoles = value; }
        }

        /// <summary>
        /// The target attribute of the profile links.  Targets the link open on a new page, same page, parent page, etc.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(EkWebControl.ItemLinkTargets._self)]
        [Description("The target attribute of the user profile links.")]
        public EkWebControl.ItemLinkTargets ProfileLinkTarget
        {
            get { return _profileLinkTarget; }
            set { _profileLinkTarget = value; }
        }

        /// <summary>
        /// The user profile link. {0} is the user ID.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("Use Default")]
        [TypeConverter(typeof(ForumLinkConverter))]
        [Description("The user profile link. {0} is the user ID.")]
        public string ProfileLink
        {
            get { return _profilelink; }
            set { _profilelink = value; }
        }

        string GetEditorFieldName()
        {
            string editorType = GetEditorType();

            // The ContentDesigner check comes first, so its field name wins even when aEditor is
            // also set. Posted content is then read under this control's UniqueID, e.g.
            // "ctl00$Forum1" gives "ctl00$Forum1$content_html".
            if (("contentdesigner" == editorType))
            {
                return this.UniqueID + "$content_html";
            }

            // Any other editor type uses the hosted editor's own naming container, e.g.
            // "ctl00$Forum1$ed" gives "ctl00$Forum1$ed$textValue".
            if (aEditor != null)
            {
                return aEditor.UniqueID + "$textValue";
            }

            // Used when no editor instance has been created yet, so callers always get a non-empty
            // field name.
            return "content_html";
        }
		
		/// <summary>
		/// Reads the editor choice from the ecm cookie on every call, so a change to the cookie
		/// takes effect on the next request without touching control state.
		/// </summary>
		private string GetEditorType()
		{
			string editoroptions = "";
			// The cookie is stored in objCookieObject as a side effect, so other members see the
			// cookie from the most recent lookup.
			this.objCookieObject = CommonApiBase.GetEcmCookie();
			if ((this.objCookieObject != null))
			{
				if ((this.objCookieObject.Values["editoroptions"] != null))
				{
					// Lowered and trimmed so that " ContentDesigner " in the cookie matches the
					// lowercase comparison in GetEditorFieldName.
					editoroptions = this.objCookieObject.Values["editoroptions"].ToLower().Trim();
				}
			}

            // A missing cookie, a missing "editoroptions" key and a blank value all give "aloha",
            // so this method never returns null or an empty string.
            if (string.IsNullOrEmpty(editoroptions))
            {
                editoroptions = "aloha";
            }

			return editoroptions;
		}

        /// <summary>
        /// The querystring parameter used to lookup a board id.
        /// </summary>
        [Bindable(true), Category("Jallavik")]
        [Description("Gets or Sets the QueryString parameter to read a Forum ID dynamically. Set to \"Use Default\" if you wish to always display the default Forum (static.)")]
        [TypeConverter(typeof(DynamicBoardIDTypeConverter)), DefaultValue("boardid")]
        public string DynamicParameter
        {
            // Shares _ObjectParameter with DynamicObjectParameter, so setting either property
            // changes what both return, and the last assignment wins.
            get { return (_ObjectParameter); }
            set
            {
                // The value is checked before it is stored, so a name that CheckForSpecialChars
                // rejects is never kept as the query string key.
                CheckForSpecialChars("DynamicParameter", value);
                _ObjectParameter = value;
            }
        }

        /// <summary>
        /// The querystring parameter used for a forum ID.
        /// </summary>
        [Bindable(true), Category("Jallavik"), Description("Gets or Sets the QueryString parameter to read a Forum ID dynamically.")]
        [DefaultValue("f")]
        public string DynamicForumParameter
        {
            get { return (_dynamicForumParam); }
            set {
                // The value is checked before it is stored, as with the other dynamic parameter
                // names.
                CheckForSpecialChars("DynamicForumParameter", value);
                _dynamicForumParam = value;
            }
        }

        /// <summary>
        /// The querystring parameter used for a thread ID.
        /// </summary>
        [Bindable(true), Category("Jallavik"), Description("Gets or Sets the QueryString parameter to read a Thread ID dynamically.")]
        [DefaultValue("t")]
        public string DynamicThreadParameter
        {
            get { return (_dynamicThreadParam); }
            set {
                // The value is checked before it is stored, as with the other dynamic parameter
                // names.
                CheckForSpecialChars("DynamicThreadParameter", value);
                _dynamicThreadParam = value;
            }
        }

        /// <summary>
        /// The querystring parameter used for a group ID.
        /// </summary>
        [Bindable(true), Category("Jallavik"), Description("Gets or Sets the QueryString parameter to read a Group ID dynamically.")]
        [DefaultValue("g")]
        public string DynamicGroupParameter
        {
            get { return (_dynamicGroupParam); }
            set {
                // The value is checked before it is stored, as with the other dynamic parameter
                // names.
                CheckForSpecialChars("DynamicGroupParameter", value);
                _dynamicGroupParam = value;
            }
        }

        /// <summary>
        /// The ID of the board to display this objects forums in if the query string parameter exists and contains no ID or the query string parameter doesn't exist.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(0)]
        [Description("The ID of the Discussion Board to display on this page if one is not defined in a query string parameter.")]
        [Editor(typeof(DefaultForumUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [Personalizable(), WebBrowsable()]
        public long BoardID
        {
            get { return (_BoardID); }
            set
            {
                // Only a real change marks the control dirty and refills the design-time view, so
                // assigning the current board ID again does no extra work.
                if (_BoardID != value)
                {
                    _BoardID = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Comma-separated list of custom user properties excluded from the profile page.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("")]
        [Description("Enter a comma-separated list of custom user properties to exclude from the Forum’s profile page. For example, to suppress the Subscriptions field value, enter \"subscriptions\".")]
        public string ExcludeList
        {
            get { return (_excludelist); }
            set { _excludelist = value; }
        }

        /// <summary>
        /// JavaScriptEditor has been deprecated. Instead use EditorToolbar property to Add/Remove buttons in CMS400WebEditor.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("ParagraphMenu,FontFacesMenu,FontSizesMenu,FontForeColorsMenu|Bold,Italic,Underline,Strikethrough;Superscript,Subscript,RemoveFormat|JustifyLeft,JustifyCenter,JustifyRight,JustifyFull;BulletedList,NumberedList,Indent,Outdent;CreateLink,Unlink,InsertRule|Cut,Copy,Paste;Undo,Redo,Print")]
        [Description("JavaScriptEditor has been deprecated. Instead use EditorToolbar property to Add/Remove buttons in CMS400WebEditor.")]
        [Obsolete("JavaScriptEditor has been deprecated. Instead use EditorToolbar property to Add/Remove buttons in CMS400WebEditor.")]
        [Personalizable(), WebBrowsable()]
        public string JavascriptEditorToolbar
        {
            get { return (_jsetoolbar); }
            set { _jsetoolbar = value; }
        }

        /// <summary>
        /// Allows users to submit HTML posts on Javascript Editor.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false)]
        [Description("Set to True to allow users to edit their posts and replies in HTML. The default is False. See the CMS400.NET Developer Manual section \"Discussion Board Server Controls\" > \"Allowing HTML Editing in the Javascript Editor\"")]
        [Obsolete("JavaScript Editor has been deprecated. Instead control is using CMS400WebEditor.")]
        [Personalizable(), WebBrowsable()]
        public bool JavascriptEditorHTMLMode
        {
            get { return (_jsehtml); }
            set { _jsehtml = value; }
        }

        /// <summary>
        /// If the default forum style sheet is being used, this property can be used to modify the default behavior.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("")]
        [Description("Enter the custom theme’s folder name. The theme can be relative to the site root or located in the current folder. If you do not specify a theme, the property uses the location defined by the Discussion Board’s CSS theme property in the Workarea.")]
        [Personalizable(), WebBrowsable()]
        public string Theme
        {
            get { return (_theme); }
            set { _theme = value; }
        }

        /// <summary>
        /// If the default forum style sheet is being used, this property can be used to modify the default behavior.
        /// </summary>
        [Bindable(true), Category("Jallavik"), Description("Specify the path to a style sheet for use with this sever control. The location can be relative or absolute. Leave blank to use the default style sheet.")]
        [Personalizable(), WebBrowsable()]
        public string Stylesheet
        {
            get { return (_stylesheet); }
            set { _stylesheet = value; }
        }

        /// <summary>
        /// The height of the text area in the editor.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(400)]
        [Description("The pixel height for the Javascript Editor.")]
        [Obsolete("JavaScriptEditor has been deprecated. Instead control is using CMS400WebEditor.")]
        [Personalizable(), WebBrowsable()]
        public int JavascriptEditorHeight
        {
            get { return (_jseheight); }
            set { _jseheight = value; }
        }

        /// <summary>
        /// The width of the text area in the editor.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(625)]
        [Description("The pixel width for the Javascript Editor.")]
        [Obsolete("JavaScriptEditor has been deprecated. Instead control is using CMS400WebEditor.")]
        [Personalizable(), WebBrowsable()]
        public int JavascriptEditorWidth
        {
            get { return (_jsewidth); }
            set { _jsewidth = value; }
        }

        /// <summary>
        /// Gets or sets the length of time, in seconds, that the output of a web user control is cached in server memory.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(0)]
        [Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred).")]
        [Personalizable(), WebBrowsable()]
        public override double CacheInterval
        {
            get
            {
                return (base.CacheInterval);
            }
            set
            {
                // Passes the value to the base class only when it differs, so assigning the
                // current interval leaves the base state untouched.
                if (base.CacheInterval != value)
                {
                    base.CacheInterval = value;
                }
            }
        }



        /// <summary>
        /// A 5-star rating system for this thread
        /// </summary>
        [Bindable(true), Category("Jallavik"), Description("If set to true, will display a 5 star rating system for users to rate a specific thread in a forum."), DefaultValue(false)]
        [Personalizable(), WebBrowsable()]
        public bool EnableThreadRating
        {
            get { return _EnableThreadRating; }
            set
            {
                // Marks the control dirty only when the flag actually changes.
                if (value != _EnableThreadRating)
                {
                    SetDirty();
                    _EnableThreadRating = value;
                }
            }
        }

        /// <summary>
        /// Display forums drop down
        /// </summary>
        [Bindable(true), Category("Jallavik"), Description("If set to true, will display a drop down list of all forums in the current board. Defaults to false."), DefaultValue(false)]
        [Personalizable(), WebBrowsable()]
        public bool EnableForumQuickSelect
        {
            get { return _EnableForumQuickSelect; }
            set
            {
                // Marks the control dirty only when the flag actually changes.
                if (value != _EnableForumQuickSelect)
                {
                    _EnableForumQuickSelect = value;
                    SetDirty();
                }
            }
        }

        /// <summary>
        /// Allow anonymous post 
        /// </summary>  
        [Bindable(true), Category("Jallavik"), Description("If set to false, will not allow anonymous post on the forum. Defaults to true."), DefaultValue(true)]
        [Personalizable(), WebBrowsable()]
        public bool AllowAnonymousPost
        {
            get { return _AllowAnonymousPost; }
            set
            {
                // Unlike the other rating and display flags, this setter does not call SetDirty,
                // so a change here does not mark the control dirty.
                if (value != _AllowAnonymousPost)
                {
                    _AllowAnonymousPost = value;
                }
            }
        }
        /// <summary>
        /// Display toolbar
        /// </summary> 
        [Bindable(true), Category("Jallavik"), DefaultValue("StyleMenu, FontMenu, ParagraphMenu, TextFormatMenu, LinkMenu, ClipBoardMenu, SymbolsMenu, EmoticonSelect, WMV, Table")]
        [Description("Decide which buttons are available in the Forum Editor. StyleMenu|Styles; FontMenu|FontSize,FontName,FontColor;ParagraphMenu|JustifyLeft,JustifyCenter,JustifyRight,JustifyFull,BulletedList,NumberedList,Indent,Outdent; TextFormatMenu|Bold,Italic,Underline,Strikethrough;Superscript,Subscript; LinkMenu|CreateLink,Unlink;ClipBoardMenu|Cut,Copy,Paste;Undo,Redo,Print; SymbolsMenu; EmoticonSelect; WMV; Table")]
        [Personalizable(), WebBrowsable()]
        public string EditorToolbar
        {
            get { return (_editortoolbar); }
            set { _editortoolbar = value; }
        }
        /// <summary>
        /// The markup file that contains the layout for the taxonomy.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("")]
        [Description("Enter name of a markup file that manages the display of the directory server control.")]
        public string TaxonomyMarkupLanguage
        {
            get { return (_markupLanguage); }
            set
            {
                // A new markup file marks the control dirty and refills the design-time view;
                // assigning the same name again does nothing.
                if (_markupLanguage != value)
                {
                    SetDirty();
                    _markupLanguage = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// The number of columns needed to display the taxonomy categories. If set to any value other than zero, it will over-ride the value of the markup file.
        /// </summary>
        [Bindable(true), Category("Jallavik"), Browsable(true), DefaultValue("1")]
        [Description("This aligns the taxonomy categories in number of columns.")]
        public int TaxonomyCols
        {
            get { return _taxonomycols; }
            set
            {
                // A column count of zero leaves the markup file's own layout in charge; any other
                // value overrides it. Only a change triggers a refill.
                if (_taxonomycols != value)
                {
                    _taxonomycols = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets a the value that determines whether to retrieve the taxonomy categories and search for the search text.
        /// </summary>
        [Bindable(true), Category("Jallavik"), Browsable(true), DefaultValue(false)]
        [Description("If this property is set to true, taxonomy categories will also be searched for the search text specified.")]
        public bool ShowCategories
        {
            get { return _showTaxCategory; }
            set
            {
                // Marks the control dirty only when the flag actually changes.
                if (value != _showTaxCategory)
                {
                    SetDirty();
                    _showTaxCategory = value;
                }
            }
        }

        /// <summary>
        /// Specifies the direction in which to order the search results. Choices are: ASC, DESC. Default: descending
        /// </summary>
        [Category("Jallavik"), Browsable(true), Description("Specify the order direction of the results."), Personalizable(), WebBrowsable()]
        [TypeConverter(typeof(SortOrderTypeConverter))]
        public string OrderDirection
        {
            get { return (_orderDirection); }
            set
            {
                // Compared as plain strings, so "asc" and "ASC" count as different values and both
                // mark the control dirty.
                if (value != _orderDirection)
                {
                    SetDirty();
                    _orderDirection = value;
                }
            }
        }

        /// <summary>
        /// Specifies the order of the result. Choices are: Rank, Title, User, DateCreated, DateModified. Default: Rank
        /// </summary>
        [Category("Jallavik"), DefaultValue(Jallavik.Cms.WebSearch.SearchData.WebSearchOrder.Rank), Description("Specify the order of the results. Choices are: Rank, Title, User, DateCreated, DateModified. Default: Rank")]
        [Personalizable(), WebBrowsable()]
        [Browsable(true)]
        public Jallavik.Cms.WebSearch.SearchData.WebSearchOrder OrderBy
        {
            get { return _orderBy; }
            set { _orderBy = value; }
        }

        /// <summary>
        /// CustomOrderBy
        /// </summary>
        [Category("Jallavik"), DefaultValue(""), Description("Order search results by a custom property. Set this property to the friendly name of the property.")]
        public string CustomOrderBy
        {
            get { return _CustomOrderBy; }
            set { _CustomOrderBy = value; }
        }

        /// <summary>
        ///The taxonomy ids of the categories to be displayed.
        /// </summary>
        [Browsable(false)]
        public string[] TaxCategories
        {
            // The array itself is returned and stored as is, with no copy made.
            get { return _taxCategories; }
            set { _taxCategories = value; }
        }


        #region Helper Functions

        /// <summary>
        /// Every stylesheet registered through this helper is keyed by its path with slashes and
        /// dots removed, e.g. "/css/forum.css" gives "cssforumcss". Two paths that differ only in
        /// those characters therefore map to the same key.
        /// </summary>
        private void AddCssLink(string filename)
        {
            // An empty filename registers nothing. A null filename throws here instead, because
            // Length is read before anything else is checked.
            if (filename.Length > 0)
                RegisterStylesheet(filename, filename.Replace("/", "").Replace(".", "").Replace("http://", ""));
        }
        #endregion

    }
}
