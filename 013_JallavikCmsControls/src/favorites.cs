/*
 * Renders a user's favorites as a web part: content items and saved links, optionally grouped in
 * personal folders, shown either through an XSLT applied to XML from CreateXml or as built-in HTML
 * from GetDefaultDisplayString. A normal render runs RenderContents, then Fill, then ReadAll
 * (language switch, application-cache read, database fetch by display mode, cache insert), then
 * BuildOutput; OnInit turns off the base class's early fill so data is read only then. Render
 * writes JavaScript functions that post ASP.NET client callbacks. RaiseCallbackEvent applies the
 * requested folder, link or item change, sets _currentPage, _nodeid and _showdirectory, fills
 * again and hands the encoded HTML to GetCallbackResult.
 */
namespace Jallavik.Cms.Controls
{
	using System;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Xml;
	using System.Xml.Xsl;
	using System.Text;
	using System.IO;
	using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using System.Web.UI.WebControls.WebParts;

	using Jallavik.Cms;
	using Jallavik.Cms.Common;
	using Jallavik.Cms.Controls;
	using Jallavik.Cms.Personalization;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Community;
    using Jallavik.Cms.Content;

    /// <summary>
    /// This class represents a Favorites web server-control.
    /// </summary>
    [
    DefaultProperty("DefaultUserID"),
    ToolboxData("<{0}:Favorites runat=server></{0}:Favorites>")
    ]
    public class Favorites : EkXsltWebPart, ICallbackEventHandler
    {
        /// <summary>
        /// Number of seconds fetched favorites stay in the application cache; ReadAll stores an
        /// entry only when this is above zero.
        /// </summary>
        private double _cachetime;
        /// <summary>
        /// Backing value for the DisplayXslt override. BuildOutput treats "builtin" (in any case)
        /// as the built-in HTML and any other non-empty value as an XSLT to apply to the XML from
        /// CreateXml.
        /// </summary>
        private string _xsltstring = string.Empty;
        #region Declarations

        #region Enumerators

        /// <summary>
        /// this enumerator lists the different display options for  favorites control.
        /// </summary>
        public enum eDisplayMode
        {
            /// <summary>
            /// Directory shows the current folder's subfolders and content favorites, List shows a
            /// flat page of content favorites with no folders, and Link shows the current folder's
            /// subfolders and saved links. Callbacks carry the mode either by name (loaddir links
            /// append _showdirectory, e.g. "Directory") or by number from GetHashCode, which for
            /// this int-backed enum is its value (Directory 0, List 1, Link 2); Enum.Parse in
            /// RaiseCallbackEvent accepts both forms.
            /// </summary>
            Directory, List, Link
        }

        #endregion
			
		/// <summary>
		/// Negated and written into the [[mod]] placeholder by BuildOutput, so the default false
		/// puts "True" there.
		/// </summary>
		private bool _Moderate = false;
		/// <summary>
		/// Stylesheet path handed to RegisterCSS; the constructor sets it to "Use Default".
		/// </summary>
		private string _cssfile = "";
		/// <summary>
		/// Prefix of the placeholder text shown when there is no output or building it fails, e.g.
		/// "Favorites[UserID=42]".
		/// </summary>
		private string _ControlName = "Favorites";
		private bool WrapMe = true;	
		private Jallavik.Cms.CustomAttributeList calCustom = new Jallavik.Cms.CustomAttributeList();
		/// <summary>
		/// Content language saved by SetContentLanguage before switching to LanguageID;
		/// ResetContentLanguage restores it, and 0 means nothing was saved.
		/// </summary>
		private int m_LangIDBak = 0;
		/// <summary>
		/// Written into the [[authreq]] placeholder by BuildOutput as "True" or "False".
		/// </summary>
		private bool _authreq = false;
		/// <summary>
		/// Backing value for DefaultUserID; 0 makes UserID fall back to the logged-in user.
		/// </summary>
		private long _ObjectId = 0;

        /// <summary>
        /// Result of Markup.ReadMarkup, filled by ReadAll when MarkupLanguage is set and the
        /// control is visible.
        /// </summary>
        private MarkupData _markupdata = new MarkupData();
        /// <summary>
        /// Window target written into content favorite anchors; the enum member's name becomes the
        /// target attribute, e.g. "_self".
        /// </summary>
        private EkWebControl.ItemLinkTargets _itemLinkTarget = EkWebControl.ItemLinkTargets._self;

        private NameValueCollection _urlparams = new NameValueCollection();
        /// <summary>
        /// Parameters used when reading markup. RaiseCallbackEvent replaces it with the parsed
        /// callback arguments, and ReadAll falls back to the request's Params only when it is still
        /// null at run time.
        /// </summary>
        private System.Collections.Specialized.NameValueCollection PostBackData;

        /// <summary>
        /// Substituted for [[ekapppath]] in the built output; the next field does the same for
        /// [[ekimgpath]].
        /// </summary>
        private string _applpath = "";
        private string _imgpath = "";

        //used to parse a query string
        private string _ObjectParameter = string.Empty;
        /// <summary>
        /// When true, BuildOutput wraps the output in pager links and keeps a copy as the callback
        /// result, and Render emits the _LoadFavorites script.
        /// </summary>
        private bool _EnablePaging = true;
        /// <summary>
        /// Set by RaiseCallbackEvent so Fill reads and rebuilds even when the control is not marked
        /// dirty.
        /// </summary>
        private bool _ExecuteFillOnCallBack = false;
        /// <summary>
        /// HTML handed back to the browser by GetCallbackResult; RaiseCallbackEvent empties it at
        /// the start and sets it to the URL-encoded output at the end.
        /// </summary>
        private string _callbackresult = "";
        /// <summary>
        /// Either the sentinel "Use QuickLink" (compared without case), meaning each item's own
        /// quick link is used, or a pattern formatted with the item's id, language and title as
        /// {0}, {1} and {2}.
        /// </summary>
        private string _itemlink = "Use QuickLink";
        /// <summary>
        /// One-based page number passed to the data calls; callbacks set it from __ecmcurrentpage,
        /// and GetDefaultDisplayString lifts 0 to 1.
        /// </summary>
        private int _currentPage = 1;
        /// <summary>
        /// Page count written back by reference from the data calls; in Link mode the second call,
        /// the link fetch, overwrites the value from the folder fetch.
        /// </summary>
        private int _totalpages = 0;
        /// <summary>
        /// Page size passed to every favorites fetch and made part of the cache key.
        /// </summary>
        private int _MaxNumber = 10;
        /// <summary>
        /// Total content favorites reported by the data call, shown in the header for Directory and
        /// List modes.
        /// </summary>
        private int _totalfavorites = 0;
        /// <summary>
        /// Content favorites for the current page. StepTo fills it from folder items in Directory
        /// and Link modes, and GetFavoritesForUser fills it in List mode.
        /// </summary>
        private Jallavik.Cms.DirectoryContentData[] _Favorites;
        /// <summary>
        /// Mirrors _currentPage during a callback so the empty-page step back can count down and
        /// the hidden page input can report it.
        /// </summary>
        private int pageindex = 1;
        /// <summary>
        /// Hidden input carrying the page index, appended to the callback result; only the default
        /// callback branch sets it.
        /// </summary>
        private string hdnPageIndex = "";
        /// <summary>
        /// Current folder with its subfolders and items. ReadAll treats null as "not restored from
        /// cache" and then queries the database.
        /// </summary>
        private Jallavik.Cms.TaxonomyData _FavoritesDir;
        /// <summary>
        /// Saved links of the current folder, filled only in Link mode.
        /// </summary>
        private List<UriFavorite> _UriFavorite;
        /// <summary>
        /// Set before CreateXml calls Fill, so that Fill, which reaches CreateXml again through
        /// BuildOutput, does not call Fill a second time.
        /// </summary>
        private bool HasCalledCreateXml = false;

        private System.Drawing.Color _graphBarColor = System.Drawing.Color.LightBlue;
        private string _markupLanguage = "";

        /// <summary>
        /// Current display mode; callbacks may switch it, e.g. to Link after adding, moving or
        /// removing links.
        /// </summary>
        private eDisplayMode _showdirectory = eDisplayMode.Directory;
        /// <summary>
        /// Taxonomy id of the folder being shown; 0 stands for the user's root favorites folder,
        /// and ReadAll resets it to 0 when the fetched folder's path is the root.
        /// </summary>
        private long _nodeid = 0;
        private string _favtitle = "Favorite Content";
        private string _favurititle = "Favorite Links";
        /// <summary>
        /// Marks whether _canedit has been computed; CanEdit works out the permission once per
        /// control instance and reuses it.
        /// </summary>
        private bool _seccache = false;
        private bool _canedit = false;
        /// <summary>
        /// Number of links reported by the link fetch, shown in the Link mode header.
        /// </summary>
        private int _linkCount = 0;

        //Max char count of a favorites folder or link description
        private int _imaxdesclength = 50;
        /// <summary>
        /// Error message set by a refused move in RaiseCallbackEvent and written into the row above
        /// the lists.
        /// </summary>
        private string _ICallerror = "";

        //Used to create a unique identifier for a user and related control's settings
        private string _identifier = string.Empty;

		#endregion

		#region Constructor
		/// <summary>
		/// Assigns "Builtin" through the base class's DisplayXslt setter rather than this class's
		/// override, and sets the stylesheet marker to the default.
		/// </summary>
		public Favorites()
		{
			base.DisplayXslt = "Builtin";
			_cssfile = "Use Default";
		}		
		#endregion
		
		#region Properties
		/// <summary>
		/// Gets or sets the title for direcotry or content
		/// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
        DefaultValue("Favorites"),
        Description("The title to show for the Content at the top of the control.")
		]
		public string FavoritesTitle
		{
			get
			{
                return _favtitle;
			}
			set
			{
				// Each designer-facing setter marks the control dirty so the next Fill rebuilds,
				// then calls DesignTimeFill to refresh the design-surface preview.
				SetDirty();
				_favtitle = value;
				DesignTimeFill();
			}
		}

        /// <summary>
        /// Gets or sets the default folder node id to display.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue("0"),
        Description("The folder id to show - default is zero (root)")
        ]
        public long DefaultFolderId
        {
            get
            {
                return _nodeid;
            }
            set
            {
                // Changing the starting folder only marks the control dirty; no design-time
                // refresh is made here.
                SetDirty();
                _nodeid = value;
            }
        }

		/// <summary>
		/// Gets or sets the title for Uri or link.
		/// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
        DefaultValue("Favorites"),
        Description("The title to show for the Links at the top of the control.")
		]
		public string FavoritesUriTitle
		{
			get
			{
                return _favurititle;
			}
			set
			{
				SetDirty();
				_favurititle = value;
				DesignTimeFill();
			}
		}

		/// <summary>
		/// it sets the display mode for the control ie. by directory
		/// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
        DefaultValue(eDisplayMode.Directory),
        Description("This property enables the user to show the favorites either in the List or Directory display mode")
		]
		public eDisplayMode DisplayMode
		{
			get
			{
                return this._showdirectory;
			}
			set
			{
				// The mode decides which fetch ReadAll makes, which header GetDefaultDisplayString
				// shows and which pager function BuildOutput uses.
				SetDirty();
				this._showdirectory = value;
				DesignTimeFill();
			}
		}

		/// <summary>
		/// Gets or sets the property for Markupfile
		/// </summary>
		/// <value></value>
		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(""),
        Description("Enter name of a markup file that manages the display of this server control.")
		]
		public string MarkupLanguage
		{
			get
			{
				return _markupLanguage;
			}
			set
			{
				// A non-empty markup name makes ReadAll read markup and also makes Render emit its
				// callback scripts.
				SetDirty();
				_markupLanguage = value;
				DesignTimeFill();
			}
		}

		/// <summary>
		/// Gets or sets the property for CSS File
		/// </summary>
		/// <value></value>
		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue("Use Default"),
		TypeConverter(typeof(Jallavik.Cms.Controls.CssTypeConverter)),
		Description("Specify the path to a style sheet for use with the sever control. The location can be relative or absolute. Leave blank to use the default style sheet."),
		Personalizable()
		]
		public string Stylesheet
		{
			get
			{
				return _cssfile;
			}
			set
			{
				// Unlike the other setters, this one neither marks the control dirty nor refreshes
				// the designer.
				_cssfile = value;
			}
		}

		/// <summary>
		/// Gets or sets the property for MaxNumber
		/// </summary>
		/// <value></value>
		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(10),
        Description("The maximum number of users to fetch per page. If set to zero, there is no limit."),
		Personalizable()
		]
		public int MaxResults
		{
			get
			{
				return _MaxNumber;
			}
			set
			{
				// Negative and unchanged values are ignored, so the stored page size is never
				// below zero and assigning the same value again does not force a rebuild.
				if (_MaxNumber != value && value >= 0)
				{
					_MaxNumber = value;
					SetDirty();
					DesignTimeFill();
				}
			}
		}

        /// <summary>
        /// Gets or sets a user ID that determines how information is displayed on the page. 
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        TypeConverter(typeof(DynamicContentIDTypeConverter)),
        Description("Determines how information is displayed on the page. Enter the path to the XSL file. It can be relative or absolute. Leave blank to always use the default ID."),
		Personalizable()
        ]
        public string DynamicParameter
        {
            get
            {
                return _ObjectParameter;
            }
            set
            {
                // CheckForSpecialChars checks the value before it is stored; the value is later
                // used as the query string key in GetUserIDParameter.
                CheckForSpecialChars("DynamicParameter", value);
                _ObjectParameter = value;
            }
        }

		/// <summary>
		/// Gets or sets the property for Caching Interval
		/// </summary>
		/// <value></value>
		[
		Bindable(true),
		Category("Jallavik"),
		Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
		DefaultValue(0),
		Personalizable()
		]
		public virtual double CacheInterval
		{
			get
			{
				return _cachetime;
			}
			set
			{
				// Only a changed interval marks the control dirty and refreshes the designer.
				if (_cachetime != value )
				{
					_cachetime = value;
					SetDirty();
					DesignTimeFill();
				}
			}
		}

        /// <summary>
        /// Gets or sets the property for LinkTarget
        /// </summary>
        /// <value></value>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(EkWebControl.ItemLinkTargets._self),
        Description("Determines the type of window that appears on this Web form when a user clicks an item in the Favorites control. The default is _self.")
        ]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get
            {
                return _itemLinkTarget;
            }
            set
            {
                _itemLinkTarget = value;
            }
        }

        /// <summary>
        /// Gets or sets the property for Link
        /// </summary>
        /// <value></value>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue("Use QuickLink"),
        Description("The favorite link. {0} is the favorite ID, {1} is the favorite language, and {2} is the favorite title.")
        ]
        public string Link
        {
            get
            {
                return _itemlink;
            }
            set
            {
                // Read in GetDefaultDisplayString for each content favorite; a pattern such as
                // "page.aspx?id={0}&lang={1}" becomes "page.aspx?id=25&lang=1033" for item 25 in
                // language 1033.
                _itemlink = value;
            }
        }

		/// <summary>
		/// Gets or sets the property for Xslt to use. Overrides Defult (Builtin), can be relative path to an Xslt or the name of a ContentId
		/// </summary>
		/// <value></value>
		[
		Bindable(true),
		Category("Jallavik"),
		Description("The Xslt to use to render the control (optional)"),
		TypeConverter(typeof(XsltFavoriteTypeConverter)),
		DefaultValue("Builtin"),
		Personalizable()
		]
		public override string DisplayXslt
		{
			get
			{
				return _xsltstring;
			}
			set
			{
				// Only a changed value triggers a rebuild, so assigning the same XSLT again does
				// nothing.
				if (_xsltstring != value )
				{
					SetDirty();
					_xsltstring = value;
					DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Gets or sets the property for Users ID to get
		/// </summary>
		/// <value></value>
		[
		Bindable(true),
		Category("Jallavik"),
        DefaultValue(0),
        Description("The ID for the user that the control will use.")
		]
		public long DefaultUserID
		{
			get
			{
				return _ObjectId;
			}
			set
			{
				// Only a changed id marks the control dirty; UserID consults this value.
				if (_ObjectId != value )
				{
					SetDirty();
					_ObjectId = value;
					DesignTimeFill();
				}
			}
		}
		#endregion
		
		#region Private Functions
		
		/// <summary>
		/// sets the language for the target content display
		/// </summary>
		/// <value></value>
		protected void SetContentLanguage()
		{
			//set the language
            if (LanguageID != 0)
            {
                // Saves the current language so ResetContentLanguage can put it back once ReadAll
                // has finished its data calls.
                m_LangIDBak = Connection.api.ContentLanguage;
                Connection.api.ContentLanguage = LanguageID;
            }
            else
            {
                // With no LanguageID set, the api's current language is kept and copied to
                // apiSupport so both objects read in the same language.
                Connection.api.ContentLanguage = Connection.api.ContentLanguage;
                Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
            }
		}

        /// <summary>
        /// Gets the favorites from the page's cache and assigns them to the member variables.
        /// </summary>
        private void ReadCacheItem()
        {
            // Cached entries exist only for page 1 outside preview, so other pages and preview
            // always fall through to the database.
            if (!this.Preview && (_currentPage == 1))
            {
                try
                {
                    // The key comes from GetIdentifier, so it matches the one ReadAll inserts
                    // under when the same user, folder, mode, language, page size, page and
                    // preview state are in effect.
                    Dictionary<string, object> sourceData = Jallavik.Cms.Common.Cache.ApplicationCache.Get<Dictionary<string, object>>(GetIdentifier());

                    if (sourceData != null)
                    {
                        _FavoritesDir = sourceData["_FavoritesDir"] as Jallavik.Cms.TaxonomyData;
                        _Favorites = sourceData["_Favorites"] as Jallavik.Cms.DirectoryContentData[];
                        _UriFavorite = sourceData["_UriFavorite"] as List<UriFavorite>;
                        // Keys must match those written in ReadAll; a missing key or a value of
                        // another type throws, and the catch below treats that as a miss.
                        _totalpages = (int)sourceData["this._totalpages"];
                        _totalfavorites = (int)sourceData["this._totalfavorites"];
                        _linkCount = (int)sourceData["this._linkCount"];
                    }
                    else
                    {
                        _FavoritesDir = null;
                    }
                }
                catch
                {
                    // Setting _FavoritesDir to null is how ReadAll learns the cache gave nothing
                    // and it has to query.
                    _FavoritesDir = null;
                }
            }
            else
            {
                _FavoritesDir = null;
            }
        }

        /// <summary>
        /// Gets and/or sets a unique identifier for a user and related settings
        /// </summary>
        /// <returns>Returns an identifer for a specific user and its related settings.</returns>
        private string GetIdentifier() 
        {
            // Built on first call and reused afterwards, so it reflects the fields at that moment.
            // For user 42, folder 0, Directory mode, language 1033, page size 10 and page 1 it
            // starts "Favorites_42_0_Directory_1033_10_1_ " followed by the preview value from
            // GetIntFromBool.
            if (string.IsNullOrEmpty(_identifier))
            {
                _identifier = "Favorites_"
                                + UserID + "_"
                                + _nodeid + "_"
                                + this.DisplayMode + "_"
                                + this.LanguageID + "_"
                                + _MaxNumber.ToString() + "_"
                                + _currentPage.ToString() + "_ "
                                + GetIntFromBool(this.Preview);
            }

            return _identifier;
        }

		/// <summary>
        /// Resets the content back
		/// </summary>
		protected void ResetContentLanguage()
		{
			//set the language
			if (m_LangIDBak != 0)
			{
				// Restores only when SetContentLanguage saved a language, which happens when
				// LanguageID was non-zero.
				Connection.api.ContentLanguage = m_LangIDBak;
			}
		}

		/// <summary>
		/// Gets the user id that the control should use.
		/// This logic allows the control to use the querystring or a default value or the current user.
		/// </summary>
		/// <value></value>
		protected long UserID
		{
			get
			{
				// Order of choice: in the designer the configured id; with no usable dynamic
				// parameter the configured id or, if that is 0, the logged-in user; otherwise the
				// query string value, then the configured id, then the logged-in user.
				if(this.DesignTime)
				{
					return this.DefaultUserID;
				}
				else if (this.Static)	//they chose to not use querystring
				{
					if (DefaultUserID == 0)
						return Connection.UserID();
					else
						return DefaultUserID;
				}
				else
				{
					// Example: with DynamicParameter "uid" and a query string value of 42, user 42
					// is shown; a missing or non-numeric value yields 0 and the fallback applies.
					long l = GetUserIDParameter(); //try querystring
					if (l == 0)
					{
						//return the specified or the current.
						if (DefaultUserID == 0)
							return Connection.UserID();
						else
							return DefaultUserID;
					}
					else
						return l;
				}
			}
		}

		/// <summary>
		/// Reads the information from the Jallavik.Cms.API.Personalization
		/// </summary>
		/// <value></value>
		protected void ReadAll()
		{
			// Nothing is read in the designer; at run time the language is switched for the data
			// calls and restored at the end, after the optional markup read.
			if (!this.DesignTime)
			{
                SetContentLanguage();
                // A cache hit fills the fields and leaves _FavoritesDir non-null, which skips
                // every database read below.
                ReadCacheItem();
                
                // since we didn't get anything from cache, read from db:
                if (_FavoritesDir == null)
                {
                    if (_showdirectory == eDisplayMode.Directory)
                    {
                        if (UserID > 0)
                        {
                            // Fetches folder _nodeid for the user at page _currentPage and writes
                            // the page count and content total back through the ref arguments.
                            _FavoritesDir = Connection.GetFavoritesDirectoryForUser(UserID, _nodeid, _currentPage, _MaxNumber, ref _totalpages, ref _totalfavorites);
                            if (_FavoritesDir != null)
                            {
                                // Comparing the lowercased path with "\<user id>\favorites" (e.g.
                                // "\42\favorites") detects the user's root folder; _nodeid then
                                // becomes 0, so Up One Level and Go Back are not offered.
                                if (_FavoritesDir.Path.ToLower() == "\\" + UserID.ToString() + "\\favorites")
                                {
                                    //if we are the root node, set it to zero
                                    _nodeid = 0;
                                }
                            }
                            if (_FavoritesDir != null)
                            {
                                // Converts the folder's items into the content array that both
                                // renderers loop over.
                                _Favorites = StepTo(_FavoritesDir.TaxonomyItems);
                            }
                            else
                            {
                                // With no folder found, an empty folder and an empty array stand
                                // in so rendering has something to loop over.
                                _FavoritesDir = new Jallavik.Cms.TaxonomyData();
                                _Favorites = (Jallavik.Cms.DirectoryContentData[])Array.CreateInstance(typeof(Jallavik.Cms.DirectoryContentData), 0);
                            }
                        }
                        else
                        {
                            // Users with an id of 0 or less get an empty folder and no items
                            // without a query.
                            _FavoritesDir = new Jallavik.Cms.TaxonomyData();
                            _Favorites = (Jallavik.Cms.DirectoryContentData[])Array.CreateInstance(typeof(Jallavik.Cms.DirectoryContentData), 0);
                        }
                    }
                    else if (_showdirectory == eDisplayMode.Link)
                    {
                        if (UserID > 0)
                        {
                            _FavoritesDir = Connection.GetFavoritesDirectoryForUser(UserID, _nodeid, _currentPage, _MaxNumber, ref _totalpages, ref _totalfavorites);
                            if (_FavoritesDir != null)
                            {
                                // Links are read for the fetched folder's own TaxonomyId; this
                                // call also overwrites _totalpages and sets _linkCount.
                                _UriFavorite = Connection.GetUriFavoritesForUser(UserID, _FavoritesDir.TaxonomyId, _currentPage, _MaxNumber, ref _totalpages, ref _linkCount);
                                if (_FavoritesDir.Path.ToLower() == "\\" + UserID.ToString() + "\\favorites")
                                {
                                    //if we are the root node, set it to zero
                                    _nodeid = 0;
                                }
                            }
                            else
                            {
                                _UriFavorite = new List<UriFavorite>();
                                _FavoritesDir = new Jallavik.Cms.TaxonomyData();
                            }
                            // Folder items are converted in Link mode as well, so the XML and the
                            // Move and Remove conditions see them.
                            _Favorites = StepTo(_FavoritesDir.TaxonomyItems);
                        }
                    }
                    else
                    {
                        // List mode reads a flat page of content favorites; it does not set
                        // _FavoritesDir, so the caching condition below does not store this mode's
                        // results.
                        _Favorites = Connection.GetFavoritesForUser(UserID, _currentPage, _MaxNumber, ref _totalpages, ref _totalfavorites);
                    }

                    // Stores only on page 1, at run time, outside preview, when a folder was read,
                    // when the cache layer allows it and when CacheInterval is positive; all six
                    // values go into one dictionary so ReadCacheItem restores them together.
                    if (this.RunTime && !this.Preview && (_currentPage == 1) && (_FavoritesDir != null) && Cache.Cacheable(false) && (this.CacheInterval > 0))
                    {
                        Dictionary<string, object> sourceData = new Dictionary<string,object>();

                        sourceData.Add("_FavoritesDir", _FavoritesDir);
                        sourceData.Add("_Favorites", _Favorites);
                        sourceData.Add("_UriFavorite", _UriFavorite);
                        sourceData.Add("this._totalpages", _totalpages);
                        sourceData.Add("this._totalfavorites", _totalfavorites);
                        sourceData.Add("this._linkCount", _linkCount);

                        Jallavik.Cms.Common.Cache.ApplicationCache.Insert(GetIdentifier(), sourceData, this.CacheInterval);
                    }
                }
                // else {nothing to do if it was fetched from cache}
				
				if (MarkupLanguage.Length > 0 && !Hide)
				{
					//Read the markup for files. -- Resource by Page
					if (PostBackData == null && this.RunTime)
						PostBackData = HttpContext.Current.Request.Params;
					// Reads the named markup for this control; on a callback PostBackData already
					// holds the parsed callback arguments, otherwise it holds the request's
					// Params.
					_markupdata = Markup.ReadMarkup(MarkupLanguage, "Favorites", Page, PostBackData);
				}
				
				// Runs after both the database and markup reads so both use the switched language.
				ResetContentLanguage();
			}
		}
		
		/// <summary>
		/// Gets the users ID to get from the Querystring or whatever was set for the Dynamic Parameter.
		/// </summary>
		/// <returns></returns>
		private long GetUserIDParameter()
		{
			// Any conversion failure, such as a non-numeric or out-of-range value, is caught and
			// reported as 0, which UserID treats as "no parameter".
			try
			{
				if (Page.Request.QueryString[DynamicParameter] != null)
				{
					return Convert.ToInt64(Page.Request.QueryString[DynamicParameter]);
				}
				return 0;
			}
			catch
			{
				return 0;
			}
		}
		
		#endregion
		
		#region Protected Functions
		
		/// <summary>
		/// Whether the DynamicParameter is being used or not
		/// </summary>
		/// <returns></returns>
		protected bool Static
		{
			get
			{
				// The parameter counts as unused when it is blank or equals the second standard
				// value offered by DynamicContentIDTypeConverter.
				DynamicContentIDTypeConverter c = new DynamicContentIDTypeConverter();
				TypeConverter.StandardValuesCollection a = new TypeConverter.StandardValuesCollection(c.GetStandardValues());
				if (a[1].ToString() == DynamicParameter.Trim() || DynamicParameter.Trim() == string.Empty)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
		}
		
		#endregion
		
		#region Events
		/// <summary>
		/// Handles the web part's initialization event.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnInit(EventArgs e)
		{
			// Skipping the base class's init-time fill means data is read only when RenderContents
			// or a callback calls Fill.
			DoInitFill = false;	//ignore the base calling fill - faster this way, only call fill onprerender

			if(!Hide)
			{
				// Nothing is registered for a hidden control.
				RegisterThickBoxScript();
				RegisterThickBoxCSS();

				RegisterCssTag();
                // Registers the script embedded in this control's assembly under the given
                // resource name.
                Page.ClientScript.RegisterClientScriptResource(this.GetType(), "Jallavik.Cms.Controls.Community.Bookmarking.FriendsFav.js");
                RegisterAllDmsMenuCssAndScripts();
                // The ajax.js and personaldirectory.js includes are skipped during callbacks
                // because the page is not rendered again then.
                if (this.RunTime && !this.Page.IsCallback)
                {
                    Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
                    Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/personaldirectory.js", "FunctionScript");
                }
                
			}
			// Base initialization runs last, after DoInitFill has already been cleared.
			base.OnInit (e);
		}
		
		/// <summary>
		/// Handles the web part's filling of data item.
		/// </summary>
		public override void Fill()
		{
			// Without the CommunityGroups license feature nothing is read; the locked message goes
			// to Text in the designer and to _Error at run time, and the control is marked clean.
			if (!(Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.CommunityGroups, RunTime)))
			{
				if (DesignTime)
				{
					this.Text = string.Format(Connection.GetMessage("feature locked error"));
				}
				else
				{
					_Error = string.Format(Connection.GetMessage("feature locked error"));
				}
				this.Dirty = false;
				return;
			}
			else
			{
                // Rebuilds when the control is dirty and CallBackCheck allows it, or on any
                // callback where RaiseCallbackEvent set _ExecuteFillOnCallBack.
                if ((Dirty && CallBackCheck()) || _ExecuteFillOnCallBack)
                {
                    _FillCount++;

                    // ReadAll has to come before BuildOutput because the builders read the fields
                    // it sets.
                    ReadAll();
                    BuildOutput();
                    SetClean();
                }
			}
        }//end Fill
		
		/// <summary>
		/// Wraps Uri with quicklink information.
		/// </summary>
		/// <param name="Html"></param>
		/// <returns></returns>
		public override string Wrap(string Html)
		{
			// At run time on a visible control the HTML is placed inside a toolbar menu object; on
			// any exception, and always in the designer or when hidden, the HTML comes back
			// unchanged.
			Jallavik.Cms.ToolBar.EkWebMenu _contentMenu;
			string _html;
			if (this.RunTime && !this.Hide)
			{
				try
				{
					_contentMenu = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
					_contentMenu.MenuContent.Append(Html);
					// The menu object's title is built from the host, the page URL, ClientID and
					// ID.
					_contentMenu.ObjectInformation.ObjectTitle = (Context.Request.ServerVariables["HTTP_HOST"] + Context.Request.ServerVariables["URL"] + ClientID + ID);
					_contentMenu.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
					_contentMenu.DisplayType.DisplayType = _contentMenu.DisplayType.ContentRating;
					_html = _contentMenu.Render().ToString();
				}
				catch
				{
					//if any errors, just put the original Html out.
					_html = Html;
				}
			}
			else
			{
				return Html;
			}
			return _html;
		}
		
		/// <summary>
		/// Output Function
		/// </summary>
		/// <param name="e"></param>
		protected override void Render(HtmlTextWriter writer)
		{
            // Scripts are written only on a normal run-time request; during a callback only the
            // callback result goes back.
            if (RunTime && !this.Page.IsCallback)
            {
                if (_showdirectory == eDisplayMode.Directory || CanEdit() || _EnablePaging || MarkupLanguage != "")
                {
                    // Each script function joins its context and args strings with "&" and passes
                    // the result to this callback reference; the server receives that string as
                    // eventArgs in RaiseCallbackEvent, and the response goes to
                    // IAjax.DisplayResult or, on error, IAjax.DisplayError.
                    string isCallback = this.Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
                    if (_EnablePaging)
                    {
                        // Function names end in ClientID so several instances on one page keep
                        // separate handlers; the pager links from AddPersistentPageLink call this
                        // one outside Link mode.
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _LoadFavorites" + this.ClientID + "(args,context){args=context+\"&\"+args;" + isCallback + "}\n // --> \n  </script>");
                    }
                    if (CanEdit())
                    {
                        // Collects every checked checkbox whose id starts with ClientID followed
                        // by "_f" (folders), "_l" (links) or "_i" (content items) into a
                        // comma-separated itemlist, asks for confirmation and sends it with the
                        // remove action; with nothing selected it alerts instead.
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _RemoveDirItems" + this.ClientID + "(args,context) { var sItemList = ''; var e=document.getElementsByTagName(\"input\"); for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_f\") == 0 || e[i].id.indexOf(\"" + this.ClientID + "_l\") == 0 || e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0)) { if (sItemList == \"\") { sItemList = e[i].id; } else { sItemList = sItemList + \",\" + e[i].id; } } } if(sItemList != \"\") { if (confirm(\"" + string.Format(GetMsg("js delete fr", "Delete these items ")) + "?\") == true) { args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + isCallback + " } } else { alert(\"" + GetMsg("js err please select items remove", "Please select items to remove.") + "\"); return false; } } \n // --> \n  </script>");
                    }

                    if (_showdirectory == eDisplayMode.Directory || _showdirectory == eDisplayMode.Link)
                    {
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _LoadFriendDir" + this.ClientID + "(args,context){args=context+\"&\"+args;" + isCallback + "}\n // --> \n  </script>");

                        // ValidateFolderForm checks the new folder name on the client before the
                        // add-folder callback is sent; a failed check sends nothing.
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _AddFriendDir" + this.ClientID + "(args,context) { if(ValidateFolderForm('" + this.ClientID + "','" + GetMsg("js alert friendsfav folder name req", "You need to enter in a name for the folder.") + "')) { args=context+\"&\"+args;" + isCallback + "} else { return false; }} \n // --> \n  </script>");

                        // Finds the chosen target by walking radio ids ClientID_mvdir_n upward
                        // from the given offset (-1 when an Up One Level radio exists, else 0)
                        // until an id is missing, then sends the checked items with the move
                        // action; it alerts when no target or no item is chosen.
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _MoveFavorites" + this.ClientID + "(ioffset,args,context) { var sItemList = ''; var e=document.getElementsByTagName(\"input\"); var iMoveTo=\"\"; var fi = (0 + ioffset); var oFlderRadio = document.getElementById(\"" + this.ClientID + "_mvdir_\" + fi); while (oFlderRadio != null) { if (oFlderRadio.checked) { iMoveTo = oFlderRadio.value; break; } fi = fi + 1; oFlderRadio = document.getElementById(\"" + this.ClientID + "_mvdir_\" + fi); } if (iMoveTo != \"\") { for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_f\") == 0 || e[i].id.indexOf(\"" + this.ClientID + "_l\") == 0 || e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0)) { if (sItemList == \"\") { sItemList = e[i].id; } else { sItemList = sItemList + \",\" + e[i].id; } } } if(sItemList != \"\") { if (confirm(\"" + string.Format(GetMsg("js move these favs", "Move these Favorites?")) + "\") == true) { args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + isCallback + " } } else { alert(\"" + string.Format(GetMsg("js alert please select favs", "Please select Favorites")) + " " + string.Format(GetMsg("js alert to move", "to move.")) + "\"); return false; } } else { alert(\"" + string.Format(GetMsg("js alert please select a location to move items to", "Please select a location to move items to.")) + "\"); return false; } } \n // --> \n  </script>");

                        // With toggle true it requires at least one checked item, then disables
                        // the folder checkboxes and toggles the move panel; with toggle false it
                        // re-enables them and toggles the panel again.
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _CheckMoveFavorites" + this.ClientID + "(toggle) { var e=document.getElementsByTagName(\"input\"); var bChk = false; if (toggle) { for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_f\") == 0 || e[i].id.indexOf(\"" + this.ClientID + "_l\") == 0 || e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0)) { bChk = true; break; } } } else { bChk = true; } if (toggle && !bChk) { alert(\"" + GetMsg("js alert please select favs", "Please select Favorites.") + " " + string.Format(GetMsg("js alert to move", "to move.")) + "\"); } else { for (var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && (e[i].id.indexOf(\"" + this.ClientID + "_f\") == 0)) { e[i].disabled = toggle; } } toggleVisibility('" + this.ClientID + "_movepanel'); } } \n // --> \n  </script>");
                        // When a folder checkbox changes, clears the first target radio once if
                        // the folder was checked, and disables the radio whose value names that
                        // folder, so a folder cannot be picked as its own destination.
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _FaRestrictMoveFolder" + this.ClientID + "(ioffset,fldrchk, fldrid) { var fi = (0 + ioffset); var oFlderRadio = document.getElementById(\"" + this.ClientID + "_mvdir_\" + fi); var bReset = fldrchk.checked; while (oFlderRadio != null) { if (bReset) { oFlderRadio.checked = false; bReset = false; } if (oFlderRadio.value == \"" + this.ClientID + "_mv_\" + fldrid)  { oFlderRadio.checked = false; oFlderRadio.disabled = fldrchk.checked; break; } fi = fi + 1; oFlderRadio = document.getElementById(\"" + this.ClientID + "_mvdir_\" + fi); } } \n // --> \n  </script>");

                        // These edit and remove functions, and the one for single items below,
                        // carry no ClientID suffix, so every instance on the page writes the same
                        // global names.
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _EditFavoritesDir(args,context) { args=context+\"&\"+args;" + isCallback + "} \n // --> \n  </script>");
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _RemoveFavoritesDir(args,context) { args=context+\"&\"+args;" + isCallback + "} \n // --> \n  </script>");

                        // ValidateLinkForm checks the name and link fields on the client before
                        // the add-link callback is sent.
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function  _AddFavoriteLink" + this.ClientID + "(args,context) { if(ValidateLinkForm('" + this.ClientID + "','" + GetMsg("js alert favs link name", " You need to enter in a name for the Link") + "','" + GetMsg("js alert favs url req", "You need to enter in a Link") + "')) { args=context+\"&\"+args;" + isCallback + "} else { return false; }} \n // --> \n  </script>");
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _RemoveFavoritesItem(args,context) { args=context+\"&\"+args;" + isCallback + "} \n // --> \n  </script>");
                    }
                }
            }
			// The base render runs in every case, after any scripts.
			base.Render (writer);
        }//end Render
		
		/// <summary>
		/// Button Function
		/// </summary>
		/// <param name="e"></param>
		protected override void RenderContents(HtmlTextWriter writer)
		{
			try
			{
				// Remembers whether Text was empty before this render so the text built here can
				// be cleared afterwards and built again next time.
				bool renewtext = false;
				if (Text.Trim() == string.Empty)
				{
					renewtext = true;
				}
                // Fill may build Text here; with nothing to show, the placeholder, e.g.
                // "Favorites[UserID=42]", is written through DesignTimeParse instead.
                this.Fill();
				if (!Hide && (Text.Trim().Length > 0 ) )
				{
					writer.Write(Text);
				}
				else
				{
					writer.Write(DesignTimeParse(_ControlName +"[UserID=" + UserID.ToString() +"]"));
				}
				if (renewtext)
				{
					// Clearing the text built during this render keeps it from carrying over to
					// the next render.
					ClearText();
				}
                
                base.RenderContents(writer);
			}
			catch (Exception exc)
			{
                // Any failure writes the base class's error notice and keeps the exception text in
                // _Error.
                writer.Write(ErrorNotice);
                _Error = exc.ToString();
			}
        }//end RenderContents
		
		/// <summary>
		/// Overwrites the base.BuildOutput method.  If no Text is there, it will deal with requesting the XML from CreateXml().
		/// </summary>
		/// <param name="xsltFile"></param>
		protected override void BuildOutput()
		{
			// Output is built only when there is no text yet and the control is not hidden.
			if (Text.Trim() == string.Empty && !Hide)
			{
				try 
				{
					// Any value other than empty or "builtin" goes to GetDisplayString after
					// CreateXml has filled _Doc; an empty value matches neither branch.
					if (DisplayXslt != "" && DisplayXslt.ToLower() != "builtin".ToLower())
					{
						CreateXml();
                        Text = Text + GetDisplayString();
					}
					else if (DisplayXslt.ToLower() == "builtin".ToLower())
					{
                        Text = Text + GetDefaultDisplayString();
					}

                    //callbacks
                    if (this.Text.Length > 0)
                    {
                        if (_EnablePaging)
                        {
                            // Link mode pages through _LoadFriendDir and the other modes through
                            // _LoadFavorites, so the pager callbacks reach the handler written for
                            // that mode.
                            if (_showdirectory == eDisplayMode.Link)
                                Text = AddPersistentPageLink(Text, this._totalpages, _currentPage, ClientID, "_LoadFriendDir" + this.ClientID, "");
                            else
                                Text = AddPersistentPageLink(Text, this._totalpages, _currentPage, ClientID, "_LoadFavorites" + this.ClientID, "");

                            // The paged HTML is kept as a callback result, though
                            // RaiseCallbackEvent replaces it with the encoded Text at the end of a
                            // callback.
                            _callbackresult = Text;
                        }
                    }

					//Replaces the ClientID
					Text = Text.Replace(ClientID ?? "", ClientID);

					//Replace AppPath and ImgPath (for 2.9 Markup)
					Text = Text.Replace("[[ekapppath]]", _applpath);
					// Placeholders are filled after paging so the wrapped pager HTML is covered
					// too.
					Text = Text.Replace("[[ekimgpath]]", _imgpath);

					//for 2.9 replacements
					Text = Text.Replace("[[authreq]]", _authreq.ToString());
					// The placeholder receives the opposite of _Moderate.
					Text = Text.Replace("[[mod]]", (!_Moderate).ToString());
				}
				catch (WsDneException)
				{
                    // A WsDneException or NullReferenceException while building leaves only the
                    // placeholder; any other exception appends "- error occured" and keeps the
                    // details in _Error.
                    Text = DesignTimeParse(_ControlName +"[UserID=" + UserID.ToString() +"]");
                }
				catch(NullReferenceException)
				{
                    Text = DesignTimeParse(_ControlName +"[UserID=" + UserID.ToString() +"]");
				}
				catch(Exception excbase)
				{
					Text = DesignTimeParse(_ControlName + "[UserID=" + UserID.ToString() +"] - error occured");
					_Error = excbase.ToString();
				}
			}
		}
		
		/// <summary>
		/// Renders a string objet based on wrapMe.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			if (WrapMe)
				return Text;
			return Text;
		}

		#endregion
		
		#region XmlConfigration
		
		/// <summary>
		/// See base Class
		/// </summary>
		protected override void CreateXml()
		{
			// At run time with nothing loaded yet, Fill is called once to load data; the flag is
			// set first because Fill reaches CreateXml again through BuildOutput.
			if(!this.DesignTime)
			{
				if (_Favorites == null && _UriFavorite == null && !HasCalledCreateXml)
				{
					HasCalledCreateXml = true;
					Fill();
				}
			}
			try
			{
				// The document is built only once; a non-empty _Doc is reused as it is.
				if (_Doc.InnerXml == "")
				{
					StringBuilder builder = new StringBuilder();
					builder.Append("<favoritedata>");

					if (_FavoritesDir != null)
					{
                        // Creation dates are converted from UTC to the current user's time zone,
                        // then written whole and as separate day, month and year elements for XSLT
                        // use.
                        DateTime dateCreated = EkFunctions.ConvertDateTimeUtcToClient(_FavoritesDir.CreateDate, CommonApi.Current.RequestInformationRef.UserTimeZone);

						builder.Append("<FolderId>" + _FavoritesDir.FolderId + "</FolderId>");
						builder.Append("<TaxonomyCreatedDate>" + dateCreated + "</TaxonomyCreatedDate>");
						builder.Append("<TaxonomyCreatedDateDay>" + dateCreated.Day + "</TaxonomyCreatedDateDay>");
						builder.Append("<TaxonomyCreatedDateMonth>" + dateCreated.Month + "</TaxonomyCreatedDateMonth>");
						builder.Append("<TaxonomyCreatedDateYear>" + dateCreated.Year + "</TaxonomyCreatedDateYear>");
						builder.Append("<TaxonomyDescription>" + _FavoritesDir.Description + "</TaxonomyDescription>");
						builder.Append("<TaxonomyHasChildren>" + _FavoritesDir.HasChildren.ToString() + "</TaxonomyHasChildren>");
						builder.Append("<TaxonomyId>" + _FavoritesDir.TaxonomyId.ToString() + "</TaxonomyId>");
						builder.Append("<TaxonomyItemCount>" + _FavoritesDir.ItemCount.ToString() + "</TaxonomyItemCount>");
						builder.Append("<TaxonomyLanguage>" + _FavoritesDir.LanguageId.ToString() + "</TaxonomyLanguage>");
						builder.Append("<TaxonomyLanguageName>" + _FavoritesDir.LanguageName + "</TaxonomyLanguageName>");
						builder.Append("<TaxonomyLevel>" + _FavoritesDir.Level.ToString() + "</TaxonomyLevel>");
						builder.Append("<TaxonomyName>" + _FavoritesDir.Name + "</TaxonomyName>");
						builder.Append("<TaxonomyParentId>" + _FavoritesDir.ParentId.ToString() + "</TaxonomyParentId>");
						builder.Append("<TaxonomyPath>" + _FavoritesDir.Path + "</TaxonomyPath>");
						builder.Append("<TaxonomyType>" + _FavoritesDir.TaxonomyType.ToString() + "</TaxonomyType>");

						// Each direct subfolder of the current folder becomes a folder element
						// with the same fields as the parent.
						foreach (Jallavik.Cms.TaxonomyData taxonomy in _FavoritesDir.Taxonomy)
						{
                            DateTime dateCreated2 = EkFunctions.ConvertDateTimeUtcToClient(taxonomy.CreateDate, CommonApi.Current.RequestInformationRef.UserTimeZone);
							builder.Append("<folder>");
							builder.Append("<FolderId>" + taxonomy.FolderId + "</FolderId>");
							builder.Append("<TaxonomyCreatedDate>" + dateCreated2 + "</TaxonomyCreatedDate>");
							builder.Append("<TaxonomyCreatedDateDay>" + dateCreated2.Day + "</TaxonomyCreatedDateDay>");
							builder.Append("<TaxonomyCreatedDateMonth>" + dateCreated2.Month + "</TaxonomyCreatedDateMonth>");
							builder.Append("<TaxonomyCreatedDateYear>" + dateCreated2.Year + "</TaxonomyCreatedDateYear>");
							builder.Append("<TaxonomyDescription>" + taxonomy.Description + "</TaxonomyDescription>");
							builder.Append("<TaxonomyHasChildren>" + taxonomy.HasChildren.ToString() + "</TaxonomyHasChildren>");
							builder.Append("<TaxonomyId>" + taxonomy.TaxonomyId.ToString() + "</TaxonomyId>");
							builder.Append("<TaxonomyItemCount>" + taxonomy.ItemCount.ToString() + "</TaxonomyItemCount>");
							builder.Append("<TaxonomyLanguage>" + taxonomy.LanguageId.ToString() + "</TaxonomyLanguage>");
							builder.Append("<TaxonomyLanguageName>" + taxonomy.LanguageName + "</TaxonomyLanguageName>");
							builder.Append("<TaxonomyLevel>" + taxonomy.Level.ToString() + "</TaxonomyLevel>");
							builder.Append("<TaxonomyName>" + taxonomy.Name + "</TaxonomyName>");
							builder.Append("<TaxonomyParentId>" + taxonomy.ParentId.ToString() + "</TaxonomyParentId>");
							builder.Append("<TaxonomyPath>" + taxonomy.Path + "</TaxonomyPath>");
							builder.Append("<TaxonomyType>" + taxonomy.TaxonomyType.ToString() + "</TaxonomyType>");
							builder.Append("</folder>");
						}
						
					}
					if ((_Favorites != null) && (_Favorites.Length > 0) && _Doc.InnerXml == "")
					{
						foreach (Jallavik.Cms.DirectoryContentData fav in _Favorites)
						{
							builder.Append("<favorite>");
							// Html, Quicklink and Teaser go through SecurityElement.Escape so
							// markup characters and ampersands inside them stay text; the other
							// fields are inserted as they are.
							builder.Append("<Html>" + System.Security.SecurityElement.Escape(fav.Html) + "</Html>");
							builder.Append("<Id>" + fav.Id.ToString() + "</Id>");
							builder.Append("<Image>" + fav.Image + "</Image>");
							builder.Append("<ImageThumbnail>" + fav.ImageThumbnail + "</ImageThumbnail>");
							builder.Append("<IsPrivate>" + fav.IsPrivate.ToString() + "</IsPrivate>");
							builder.Append("<LanguageId>" + fav.LanguageId.ToString() + "</LanguageId>");
							builder.Append("<Quicklink>" + System.Security.SecurityElement.Escape(fav.Quicklink) + "</Quicklink>");
							builder.Append("<Teaser>" + System.Security.SecurityElement.Escape(fav.Teaser) + "</Teaser>");
							builder.Append("<Title>" + fav.Title + "</Title>");
							builder.Append("<Type>" + fav.Type.ToString() + "</Type>");
							builder.Append("</favorite>");
						}
					}
					if ((_UriFavorite != null) && (_UriFavorite.Count > 0) && _Doc.InnerXml == "")
					{
						// Saved links become favoritelink elements; the list is filled only in
						// Link mode.
						foreach (UriFavorite fav in _UriFavorite)
						{
							builder.Append("<favoritelink>");
							builder.Append("<FavoriteLinkName>" + fav.FavoriteName + "</FavoriteLinkName>");
							builder.Append("<FavoriteLinkId>" + fav.FavoriteId.ToString() + "</FavoriteLinkId>");
							builder.Append("<FavoriteLink>" + fav.FavoriteUri + "</FavoriteLink>");
							builder.Append("<FavoriteLinkDesc>" + fav.FavoriteDesc + "</FavoriteLinkDesc>");
							builder.Append("</favoritelink>");
						}
					}
					builder.Append("</favoritedata>");
					// Parsing the built string into _Doc throws when it is not well-formed XML;
					// the catch keeps the message in _Error.
					_Doc.InnerXml = builder.ToString();
				}
				return;                
			}
            catch (Exception ex)
            {
                _Error = ex.Message;
            }
            finally
            {
                // Set whether building succeeded or not, so a later CreateXml call does not start
                // another Fill.
                HasCalledCreateXml = true;
            }
		}
		#endregion
		
		#region Xml DataBinding
		/// <summary>
		/// The XmlDoc that is used for the Binding
		/// </summary>
		/// <value></value>
		[
		 Browsable(false),
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override System.Xml.XmlDocument XmlDoc
		{
			get
			{
				// At run time reading the property builds the XML on demand; in the designer the
				// document is cleared and null is returned.
				if(this.RunTime)
				{
					CreateXml();
				} 
				else 
				{
					_Doc = null;
				}
				return _Doc;
			}
			set
			{
				// Assigning a document marks the control dirty so the next Fill rebuilds.
				SetDirty();
				_Doc = value;
			}
		}

        #endregion

        #region Private Methods

        /// <summary>
        /// Registers a CSS tag to the tag collection.
        /// </summary>
        protected void RegisterCssTag() 
        {
            if (this.RunTime) 
            {
                // Passes the configured stylesheet together with communitygroupmembers.css under
                // the application path as the default.
                this.RegisterCSS(Stylesheet, "communitygroupmembers", Connection.GetApplicationPath() + "csslib/communitygroupmembers.css");
            }
        }

        /// <summary>
        /// Gets a default display string.
        /// </summary>
        /// <returns>Returns the default display string.</returns>
        private string GetDefaultDisplayString()
        {
            // Builds the whole built-in view in order: header with count, edit forms and controls,
            // error row, folder rows, content rows, link rows, a page footer and a hidden edit
            // panel for the thickbox dialog.
            StringBuilder tempbuilder = new StringBuilder();

            string editPanelId = ClientID + "_EditNewCategoryPanel";

            if ((_showdirectory == eDisplayMode.Directory) || (_showdirectory == eDisplayMode.Link))
            {
                // The current folder id goes into a hidden input for the client scripts in both
                // folder modes.
                tempbuilder.Append("<input type=\"hidden\" name=\"" + ClientID + "_inode\" id=\"" + ClientID + "_inode\" value=\"" + _FavoritesDir.TaxonomyId + "\"/>").Append(Environment.NewLine);
            }

            tempbuilder.Append("<table border=\"0\" class=\"ekFavoritesOuterTable\"> ").Append(Environment.NewLine);
            tempbuilder.Append("	<tr> ").Append(Environment.NewLine);
            // Directory and List show the content title with the content total, Link shows the
            // link title with the link count, e.g. "Favorite Links (3) ".
            if ((_showdirectory == eDisplayMode.Directory) || (_showdirectory == eDisplayMode.List))
            {
                tempbuilder.Append("		<td valign=\"middle\" class=\"ekFavoritesHeaderSpan\"> ").Append(Environment.NewLine);
                tempbuilder.Append("			" + _favtitle + " (").Append(_totalfavorites.ToString()).Append(") ").Append(Environment.NewLine);
                tempbuilder.Append("		</td> ").Append(Environment.NewLine);
            }
            else
            {
                tempbuilder.Append("		<td valign=\"middle\" class=\"ekFavoritesHeaderSpan\"> ").Append(Environment.NewLine);
                tempbuilder.Append("			" + _favurititle + " (").Append(_linkCount.ToString()).Append(") ").Append(Environment.NewLine);
                tempbuilder.Append("		</td> ").Append(Environment.NewLine);
            }            
            tempbuilder.Append("		</tr> ").Append(Environment.NewLine);
            tempbuilder.Append("		<tr> ").Append(Environment.NewLine);
            tempbuilder.Append("		<td align=\"center\" valign=\"middle\" bgcolor=\"white\"> ").Append(Environment.NewLine);
            tempbuilder.Append("		<table border=\"0\" class=\"ekFavoritesInnerTable\"> ").Append(Environment.NewLine);

            // The controls row appears for editors, and in folder modes also for viewers, who
            // still get the mode switcher and Go Back.
            if (CanEdit() || _showdirectory == eDisplayMode.Directory || _showdirectory == eDisplayMode.Link)
            {
                //Edit Controls
                tempbuilder.Append("    <tr> ").Append(Environment.NewLine);
                tempbuilder.Append("      <td colspan=\"3\" align=\"left\"> ").Append(Environment.NewLine);
                if (this._showdirectory == eDisplayMode.Directory || _showdirectory == eDisplayMode.Link)
                {
                    if (CanEdit())
                    {

                        // Add-folder form, hidden until Add Folder toggles it; its OK link sends
                        // action addfolder with the current folder id as __ecmid and the typed
                        // name as fname.
                        tempbuilder.Append("    <table id=\"" + ClientID + "_addfolderpanel\" class=\"ekfavaddfolderpanel\" style=\"display:none;\"> ").Append(Environment.NewLine);
                        tempbuilder.Append("      <tbody> ").Append(Environment.NewLine);
                        tempbuilder.Append("        <tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td>" + GetMsg("name label", "Name:") + "</td> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td> ").Append(Environment.NewLine);
                        tempbuilder.Append("            <input type=\"text\" id=\"" + ClientID + "_fName\" name=\"" + ClientID + "_fName\"/> ").Append(Environment.NewLine);
                        tempbuilder.Append("          </td> ").Append(Environment.NewLine);
                        tempbuilder.Append("        </tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("        <tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td>" + GetMsg("description label", "Description:") + "</td> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td> ").Append(Environment.NewLine);
                        // The counter span and ismaxlength handlers limit the description in the
                        // browser; RaiseCallbackEvent truncates it again on the server.
                        tempbuilder.Append("            <textarea name=\"" + ClientID + "_fDesc\" id=\"" + ClientID + "_fDesc\" cols=\"25\" rows=\"4\" onkeyup=\"ismaxlength(this, '" + ClientID + "_fDesc', 'up', '" + _imaxdesclength.ToString() + "');\" onkeydown=\"ismaxlength(this, '" + ClientID + "_fDesc', 'down', '" + _imaxdesclength.ToString() + "');\" ></textarea><br/><span id=\"ek_fcharspan" + ClientID + "_fDesc\" class=\"ekfcharspan\">0/" + _imaxdesclength.ToString() + "</span> ").Append(Environment.NewLine);
                        tempbuilder.Append("          </td> ").Append(Environment.NewLine);
                        tempbuilder.Append("        </tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("        <tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td>&#160;</td> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td> ").Append(Environment.NewLine);
                        tempbuilder.Append("            " +
                                            "<div class=\"ekFavoritesFormLinks\"><a id=\"" + ClientID + "_AddFolder\" href=\"#\" onclick=\"_AddFriendDir" + ClientID + "(IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=addfolder&amp;__ecmid=" + _FavoritesDir.TaxonomyId + "&amp;fname=' + document.getElementById('" + ClientID + "' + '_fName').value);return false;\" >" + GetMsg("lbl ok", "Ok") + "</a>");
                        tempbuilder.Append("&#160;|&#160;");                        
                        tempbuilder.Append("<a title=\"Close\" href=\"#\" onclick=\"toggleVisibility('" + ClientID + "_ekFavoritesControls');toggleVisibility('" + ClientID + "_addfolderpanel');return false;\">" + GetMsg("close title", "Close") + "</a></div>");
                        tempbuilder.Append("").Append(Environment.NewLine);
                        tempbuilder.Append("          </td> ").Append(Environment.NewLine);
                        tempbuilder.Append("        </tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("      </tbody> ").Append(Environment.NewLine);
                        tempbuilder.Append("    </table> ").Append(Environment.NewLine);

                        // Add-link form; its OK link sends action addlink with the current folder
                        // id and that folder's language as __ecmdirlang, which RaiseCallbackEvent
                        // passes to AddFavoriteLink.
                        tempbuilder.Append("    <table id=\"" + ClientID + "_addlinkpanel\" class=\"ekfavaddlinkpanel\" style=\"display:none;\"> ").Append(Environment.NewLine);
                        tempbuilder.Append("      <tbody> ").Append(Environment.NewLine);
                        tempbuilder.Append("        <tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td>" + GetMsg("name label", "Name:") + "</td> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td> ").Append(Environment.NewLine);
                        tempbuilder.Append("            <input type=\"text\" id=\"" + ClientID + "_LName\" name=\"" + ClientID + "_LName\"/> ").Append(Environment.NewLine);
                        tempbuilder.Append("          </td> ").Append(Environment.NewLine);
                        tempbuilder.Append("        </tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("        <tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td>" + GetMsg("lbl link", "Link") + ":</td> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td> ").Append(Environment.NewLine);
                        tempbuilder.Append("            <input type=\"text\" id=\"" + ClientID + "_Link\" name=\"" + ClientID + "_Link\"/> ").Append(Environment.NewLine);
                        tempbuilder.Append("          </td> ").Append(Environment.NewLine);
                        tempbuilder.Append("        </tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("        <tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td>" + GetMsg("description label", "Description:") + "</td> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td> ").Append(Environment.NewLine);
                        tempbuilder.Append("            <textarea name=\"" + ClientID + "_LDesc\" id=\"" + ClientID + "_LDesc\" cols=\"25\" rows=\"4\" onkeyup=\"ismaxlength(this, '" + ClientID + "_LDesc', 'up', '" + _imaxdesclength.ToString() + "');\" onkeydown=\"ismaxlength(this, '" + ClientID + "_LDesc', 'down', '" + _imaxdesclength.ToString() + "');\" ></textarea><br/><span id=\"ek_fcharspan" + ClientID + "_LDesc\" class=\"ekfcharspan\">0/" + _imaxdesclength.ToString() + "</span> ").Append(Environment.NewLine);
                        tempbuilder.Append("          </td> ").Append(Environment.NewLine);
                        tempbuilder.Append("        </tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("        <tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td>&#160;</td> ").Append(Environment.NewLine);
                        tempbuilder.Append("          <td> ").Append(Environment.NewLine);
                        tempbuilder.Append("            " +
                                            "<div class=\"ekFavoritesFormLinks\"><a id=\"" + ClientID + "_AddLink\" href=\"#\" onclick=\"_AddFavoriteLink" + ClientID + "(IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=addlink&amp;__ecmid=" + _FavoritesDir.TaxonomyId + "&amp;__ecmdirlang=" + this._FavoritesDir.LanguageId + "&amp;fname=' + document.getElementById('" + ClientID + "' + '_LName').value);return false;\" >" + GetMsg("lbl ok", "Ok") + "</a>");
                        tempbuilder.Append("&#160;|&#160;");                        
                        tempbuilder.Append("<a title=\"Close\" href=\"#\" onclick=\"toggleVisibility('" + ClientID + "_ekFavoritesControls');toggleVisibility('" + ClientID + "_addlinkpanel');return false;\">" + GetMsg("close title", "Close") + "</a></div>");
                        tempbuilder.Append("").Append(Environment.NewLine);
                        tempbuilder.Append("          </td> ").Append(Environment.NewLine);
                        tempbuilder.Append("        </tr> ").Append(Environment.NewLine);
                        tempbuilder.Append("      </tbody> ").Append(Environment.NewLine);
                        tempbuilder.Append("    </table> ").Append(Environment.NewLine);

                        // The move panel exists when there are subfolders to move into or when
                        // below the root, where moving up one level is offered.
                        if (_FavoritesDir != null && _FavoritesDir.Taxonomy != null && _FavoritesDir.Taxonomy.Length > 0 || _nodeid > 0)
                        {
                            tempbuilder.Append("    <table id=\"" + ClientID + "_movepanel\" class=\"ekfavmovepanel\" style=\"display:none;\"> ").Append(Environment.NewLine);
                            tempbuilder.Append("      <tbody> ").Append(Environment.NewLine);
                            if (_nodeid > 0)
                            {
                                tempbuilder.Append("        <tr> ").Append(Environment.NewLine);
                                // The Up One Level target gets index -1 and the parent's id; it
                                // starts checked only when there are no subfolders to preselect.
                                tempbuilder.Append("          <td><input type=\"radio\" name=\"" + ClientID + "_mvdir\" id=\"" + ClientID + "_mvdir_-1\" value=\"" + ClientID + "_mv_" + _FavoritesDir.ParentId + "\" " + ((_FavoritesDir.Taxonomy.Length == 0) ? "checked " : "") + "/></td> ").Append(Environment.NewLine);
                                tempbuilder.Append("          <td> ").Append(Environment.NewLine);
                                tempbuilder.Append("            " + GetMsg("lbl up one level", "Up One Level") + " ").Append(Environment.NewLine);
                                tempbuilder.Append("          </td> ").Append(Environment.NewLine);
                                tempbuilder.Append("        </tr> ").Append(Environment.NewLine);
                            }
                            for (int i = 0; i < _FavoritesDir.Taxonomy.Length; i++)
                            {
                                if (_FavoritesDir.Taxonomy[i] != null)
                                {
                                    tempbuilder.Append("        <tr> ").Append(Environment.NewLine);
                                    // Radios are numbered from 0 in subfolder order and the first
                                    // one starts checked; _MoveFavorites stops at the first
                                    // missing index when searching for the checked one.
                                    tempbuilder.Append("          <td><input type=\"radio\" name=\"" + ClientID + "_mvdir\" id=\"" + ClientID + "_mvdir_" + i + "\" value=\"" + ClientID + "_mv_" + _FavoritesDir.Taxonomy[i].TaxonomyId + "\" " + ((i == 0) ? "checked=\"checked\" " : "") + "/></td> ").Append(Environment.NewLine);
                                    tempbuilder.Append("          <td> ").Append(Environment.NewLine);
                                    tempbuilder.Append("            " + _FavoritesDir.Taxonomy[i].Name + " ").Append(Environment.NewLine);
                                    tempbuilder.Append("          </td> ").Append(Environment.NewLine);
                                    tempbuilder.Append("        </tr> ").Append(Environment.NewLine);
                                }
                            }

                            tempbuilder.Append("        <tr> ").Append(Environment.NewLine);
                            tempbuilder.Append("          <td>&#160;</td> ").Append(Environment.NewLine);
                            tempbuilder.Append("          <td> ").Append(Environment.NewLine);
                            tempbuilder.Append("            " +
                                "<a id=\"MoveItems\" href=\"#\" onclick=\"_MoveFavorites" + ClientID + "(" + ((_nodeid > 0) ? -1 : 0) + ", IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=movefavs&amp;__ecmid=" + _FavoritesDir.TaxonomyId + "&amp;__ecmdirid=' + ReturnMoveDir('" + ClientID + "'));return false;\" >Ok</a>");
                            tempbuilder.Append("&#160;|&#160;");
                            tempbuilder.Append("<a title=\"Close\" href=\"javascript:_CheckMoveFavorites" + ClientID + "(false);\">Close</a>");
                            tempbuilder.Append("").Append(Environment.NewLine);
                            tempbuilder.Append("          </td> ").Append(Environment.NewLine);
                            tempbuilder.Append("        </tr> ").Append(Environment.NewLine);
                            tempbuilder.Append("      </tbody> ").Append(Environment.NewLine);
                            tempbuilder.Append("    </table> ").Append(Environment.NewLine);
                        }
                    }
                }
                if (UserID > 0)
                {
                    if (_showdirectory == eDisplayMode.Directory)
                    {
                        // Mode switcher: both links send changesort with __sort as the numeric
                        // mode value (Link 2, Directory 0), restart at page 1, and the active mode
                        // carries the ekFavSelected class.
                        tempbuilder.Append("<div class=\"ekFavoritesControls\"><span id=\"ekFavLink\"><a id=\"GetLink\" href=\"#\" onclick=\"_LoadFriendDir" + ClientID + "(IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=changesort&amp;__sort=" + eDisplayMode.Link.GetHashCode() + "&amp;__ecmcurrentpage=1&amp;__ecmid=" + _FavoritesDir.TaxonomyId + "');return false;\">" + GetMsg("lbl link", "Link") + "</a></span>");
                        tempbuilder.Append("&#160;|&#160;");
                        tempbuilder.Append("<span  id=\"ekFavContent\" class=\"ekFavSelected\"><a id=\"Getcontent\" href=\"#\" onclick=\"_LoadFriendDir" + ClientID + "(IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=changesort&amp;__sort=" + eDisplayMode.Directory.GetHashCode() + "&amp;__ecmcurrentpage=1&amp;__ecmid=" + _FavoritesDir.TaxonomyId + "');return false;\">" + GetMsg("lbl content", "Content") + "</a></span>");
                    }
                    else if (_showdirectory == eDisplayMode.Link)
                    {
                        tempbuilder.Append("<div class=\"ekFavoritesControls\" id=\"" + ClientID + "_ekFavoritesControls\"><span id=\"ekFavLink\" class=\"ekFavSelected\"><a id=\"GetLink\" href=\"#\" onclick=\"_LoadFriendDir" + ClientID + "(IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=changesort&amp;__sort=" + eDisplayMode.Link.GetHashCode() + "&amp;__ecmcurrentpage=1&amp;__ecmid=" + _FavoritesDir.TaxonomyId + "');return false;\">" + GetMsg("lbl link", "Link") + "</a></span>");
                        tempbuilder.Append("&#160;|&#160;");
                        tempbuilder.Append("<span  id=\"ekFavContent\" ><a id=\"Getcontent\" href=\"#\" onclick=\"_LoadFriendDir" + ClientID + "(IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=changesort&amp;__sort=" + eDisplayMode.Directory.GetHashCode() + "&amp;__ecmcurrentpage=1&amp;__ecmid=" + _FavoritesDir.TaxonomyId + "');return false;\">" + GetMsg("lbl content", "Content") + "</a></span>");
                    }
                }
                if (CanEdit())
                {
                    if (_showdirectory == eDisplayMode.Directory || _showdirectory == eDisplayMode.Link)
                    {
                        // Add Link and Add Folder hide this control strip and show the matching
                        // form; the forms' Close links reverse that.
                        tempbuilder.Append("<div class=\"ekFavoritesControls\" id=\"" + ClientID + "_ekFavoritesControls\"><a id=\"AddLink\" href=\"#\" onclick=\"toggleVisibility('" + ClientID + "_addlinkpanel');toggleVisibility('" + ClientID + "_ekFavoritesControls');return false;\" title=\"" + GetMsg("lbl add link", "Add Link") + "\"> " + GetMsg("lbl add link", "Add Link") + "</a>");
                        tempbuilder.Append("&#160;|&#160;");
                        tempbuilder.Append("<a id=\"AddFolder\" href=\"#\" onclick=\"toggleVisibility('" + ClientID + "_addfolderpanel');toggleVisibility('" + ClientID + "_ekFavoritesControls');return false;\" title=\"" + GetMsg("btn addfolder my favs", "Add Folder") + "\">" + GetMsg("btn addfolder my favs", "Add Folder") + "</a></div>");

                        // Move is offered when there is a subfolder plus content or links to move,
                        // more than one subfolder, or when below the root.
                        if (_FavoritesDir != null && _FavoritesDir.Taxonomy != null && ((_Favorites != null || _UriFavorite != null) && (_FavoritesDir.Taxonomy.Length > 0 && _Favorites.Length > 0 || _FavoritesDir.Taxonomy.Length > 0 && _UriFavorite != null && _UriFavorite.Count > 0 || _FavoritesDir.Taxonomy.Length > 1)) || _nodeid > 0)
                        {
                            tempbuilder.Append("&#160;|&#160;");
                            tempbuilder.Append("<a id=\"MoveItems\" href=\"javascript:_CheckMoveFavorites" + ClientID + "(true);\" title=\"" + GetMsg("btn move my favs", "Move Items") + "\">" + GetMsg("lbl move", "Move") + "</a>");
                        }
                    }
                    if ((_Favorites != null && _Favorites.Length > 0) || ((_UriFavorite != null && _UriFavorite.Count > 0) || (((_showdirectory == eDisplayMode.Directory || _showdirectory == eDisplayMode.Link) && _FavoritesDir != null && _FavoritesDir.Taxonomy.Length > 0) || (_UriFavorite != null && _UriFavorite.Count > 0))))
                    {
                        tempbuilder.Append("&#160;|&#160;");
                        // In folder modes the remove action carries the current folder's id,
                        // otherwise _nodeid.
                        tempbuilder.Append("<a id=\"remove\" href=\"#\" onclick=\"_RemoveDirItems" + ClientID + "(IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=removeitems&amp;__ecmid=" + ((_showdirectory != eDisplayMode.Directory) && _showdirectory != eDisplayMode.Link ? _nodeid.ToString() : _FavoritesDir.TaxonomyId.ToString()) + "');return false;\">" + GetMsg("generic remove", "Remove") + "</a>");
                    }
                }
                if (_showdirectory == eDisplayMode.Directory || _showdirectory == eDisplayMode.Link)
                {
                    if (this._nodeid > 0)
                    {
                        tempbuilder.Append("&#160;|&#160;");
                        // Go Back loads the parent folder and keeps the current mode by name in
                        // __sort.
                        tempbuilder.Append("<a href=\"#\" onclick=\"_LoadFriendDir" + ClientID + "(IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=loaddir&amp;__ecmid=" + _FavoritesDir.ParentId + "&amp;__sort=" + _showdirectory + "');return false;\" >" + GetMsg("lbl goback", "Go Back") + "</a></div>");
                    }
                }
                tempbuilder.Append(" ").Append(Environment.NewLine);
                tempbuilder.Append("      </div></td> ").Append(Environment.NewLine);
                tempbuilder.Append("    </tr> ").Append(Environment.NewLine);
            }

            tempbuilder.Append("			<tr>                 ").Append(Environment.NewLine);
            tempbuilder.Append("				<td class=\"ekFriendsListCheck\" colspan=\"3\">").Append(Environment.NewLine);
            // Shows any error left by a callback, such as a refused move.
            tempbuilder.Append(@"                    " + this._ICallerror).Append(Environment.NewLine);
            tempbuilder.Append("		      	</td>             ").Append(Environment.NewLine);
            tempbuilder.Append("			</tr> ").Append(Environment.NewLine);
            //Directory
            if (_showdirectory == eDisplayMode.Directory || _showdirectory == eDisplayMode.Link)
            {
                // Subfolder rows appear in both folder modes, before the content or link rows.
                if (_FavoritesDir != null && _FavoritesDir.Taxonomy != null && _FavoritesDir.Taxonomy.Length > 0)
                {
                    foreach (Jallavik.Cms.TaxonomyData dir in _FavoritesDir.Taxonomy)
                    {
                        if (dir != null)
                        {
                            tempbuilder.Append("			<tr>                 ").Append(Environment.NewLine);
                            tempbuilder.Append("				<td class=\"ekFavoritesListCheck\">");
                            if (CanEdit())
                            {
                                // Folder checkboxes use ids ClientID_f<id>, the prefix the remove
                                // and move scripts look for; clicking one also runs
                                // _FaRestrictMoveFolder with the same offset as the move panel.
                                tempbuilder.Append("<input type=\"checkbox\" title=\"").Append(GetMsg("lbl sel move remove", "Select to Move or Remove")).Append("\" id=\"" + ClientID).Append("_f").Append(dir.TaxonomyId).Append("\" onclick=\"_FaRestrictMoveFolder" + this.ClientID + "(" + ((_nodeid > 0) ? -1 : 0) + ", this, ");
                                tempbuilder.Append(dir.TaxonomyId).Append(", '").Append(this.ClientID).Append("');\" />");
                                tempbuilder.Append("</td>             ").Append(Environment.NewLine);
                                tempbuilder.Append("				<td class=\"ekFavoritesListImage\"> ").Append(Environment.NewLine);

                                // The edit icon opens the hidden edit panel in a thickbox;
                                // apostrophes in the name and description are escaped so they do
                                // not end the JavaScript string literals.
                                tempbuilder.Append("					<a href=\"#EkTB_inline?height=150&width=300&inlineId=" + ClientID + "_EditNewCategoryPanel&modal=true&caption=false\" class=\"ek_thickbox\" onclick=\"FriendsFavShowEditPanel(this, '" + this.ClientID + "', true, '" + dir.Name.Replace("'","\\'") + "',  '" + dir.TaxonomyId + "'  , '" + dir.Description.Replace("'", "\\'") + "','" + _FavoritesDir.TaxonomyId + "','" + "Delete" + "');return false;\"><span class=\"WorkspaceMenu\"><img border=\"0\" src=\"" + Connection.api.AppImgPath + "workspace/folder_edit.gif\" title=\" Edit \" alt=\" Edit \" /></span></a>");
                                tempbuilder.Append("				</td> ").Append(Environment.NewLine);
                            }
                            else
                            {
                                tempbuilder.Append("				<td class=\"ekFavoritesListImage\"> ").Append(Environment.NewLine);
                                tempbuilder.Append("					<img alt=\"Folder\" src=\"" + Connection.GetApplicationPath() + "images/application/icon_favfolder.gif\" /> ").Append(Environment.NewLine);
                                tempbuilder.Append("				</td> ").Append(Environment.NewLine);
                            }
                            tempbuilder.Append("				<td class=\"ekFavoritesListName\"> ").Append(Environment.NewLine);
                            // Clicking a folder name sends loaddir with that folder's id and keeps
                            // the current mode.
                            tempbuilder.Append("                    " + "<a href=\"#\" onclick=\"_LoadFriendDir" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=loaddir&amp;__ecmid=" + dir.TaxonomyId + "&amp;__sort=" + _showdirectory + "');return false;\" >").Append(dir.Name).Append("</a>");
                            // Descriptions are stored URL-encoded by the add and edit callbacks,
                            // so they are decoded here and then HTML-encoded for display.
                            tempbuilder.Append("                    <br/>" + HttpUtility.HtmlEncode(HttpUtility.UrlDecode(dir.Description))).Append(Environment.NewLine);
                            tempbuilder.Append("		      	</td>             ").Append(Environment.NewLine);
                            tempbuilder.Append("			</tr> ").Append(Environment.NewLine);
                        }
                    }
                }
            }
            if (_showdirectory == eDisplayMode.Directory || _showdirectory == eDisplayMode.List)
            {
                foreach (Jallavik.Cms.DirectoryContentData fav in _Favorites)
                {
                    if (fav != null)
                    {
                        // The local copy shadows the field so each item formats the pattern
                        // afresh; with "Use QuickLink" formatting leaves the text unchanged.
                        string _itemlink = this._itemlink;
                        _itemlink = string.Format(_itemlink, fav.Id, fav.LanguageId, fav.Title);

                        tempbuilder.Append("			<tr>                 ").Append(Environment.NewLine);
                        tempbuilder.Append("				<td class=\"ekFavoritesListCheck\">");
                        if (CanEdit())
                        {
                            // Content checkboxes use ids ClientID_i<id>_1 so the client scripts
                            // can include them in itemlist.
                            tempbuilder.Append("<input type=\"checkbox\" title=\"").Append(GetMsg("lbl sel move remove", "Select to Move or Remove")).Append("\" id=\"" + ClientID).Append("_i").Append(fav.Id).Append("_1\" />");
                        }
                        tempbuilder.Append("</td> ").Append(Environment.NewLine);
                        tempbuilder.Append("				<td class=\"ekFavoritesListImage\"> ").Append(Environment.NewLine);
                        // Items without an asset file get the generic HTML icon; assets show their
                        // own icon.
                        if ((fav.AssetData == null) || (fav.AssetData.FileName == ""))
                        {
                            tempbuilder.Append("					<img alt=\"avatar\" src=\"" + Connection.GetApplicationPath() + "images/application/HTML.gif\" /> ").Append(Environment.NewLine);
                        }
                        else
                        {
                            tempbuilder.Append("					<img alt=\"avatar\" src=\"" + fav.AssetData.Icon + "\" /> ").Append(Environment.NewLine);
                        }
                        tempbuilder.Append("				</td> ").Append(Environment.NewLine);
                        tempbuilder.Append("				<td class=\"ekFavoritesListName\"> ").Append(Environment.NewLine);
                        // Order of choice: the item's quick link when the sentinel is set and the
                        // item is not an asset, then the DMS menu for assets, then the formatted
                        // custom link, and otherwise the title with no link.
                        if (_itemlink.ToLower() == "use quicklink" && fav.Quicklink != "" && fav.AssetData == null)
                        {
                            tempbuilder.Append("		        	<a href=\"" + fav.Quicklink + "\" target=\"" + Enum.GetName(typeof(EkWebControl.ItemLinkTargets), _itemLinkTarget) + "\"><span class=\"TextBold\">" + fav.Title + "</span></a>&nbsp;<br /> ").Append(Environment.NewLine);
                        }
                        else if (fav.AssetData != null && fav.AssetData.FileName != "")
                        {
                            string wrappedhtml = WrapDmsMenu(fav, fav.Title, false, false, UserID);
                            
                            tempbuilder.Append(wrappedhtml);
                        }
                        else if (_itemlink.ToLower() != "use quicklink")
                        {
                            tempbuilder.Append("		        	<a href=\"" + _itemlink + "\" target=\"" + Enum.GetName(typeof(EkWebControl.ItemLinkTargets), _itemLinkTarget) + "\"><span class=\"TextBold\">" + fav.Title + "</span></a>&nbsp;<br /> ").Append(Environment.NewLine);
                        }
                        else
                        {
                            tempbuilder.Append("		        	<span class=\"TextBold\">" + fav.Title + "</span>&nbsp;<br /> ").Append(Environment.NewLine);
                        }
                        tempbuilder.Append("		      	</td>             ").Append(Environment.NewLine);
                        tempbuilder.Append("			</tr> ").Append(Environment.NewLine);
                    }
                }
            }

            if (_showdirectory == eDisplayMode.Link)
            {                
                // Saved links open in a new window; their checkbox ids use ClientID_l<id>_1, so
                // move and remove can tell links from content by the "_l" in the list.
                foreach (UriFavorite fav in _UriFavorite)
                {
                    if (fav != null)
                    {
                        string _itemlink = fav.FavoriteUri;
                        tempbuilder.Append("			<tr>                 ").Append(Environment.NewLine);
                        tempbuilder.Append("				<td class=\"ekFavoritesListCheck\">");
                        if (CanEdit())
                        {
                            tempbuilder.Append("<input type=\"checkbox\" title=\"").Append(GetMsg("lbl sel move remove", "Select to Move or Remove")).Append("\" id=\"" + ClientID).Append("_l").Append(fav.FavoriteId).Append("_1\" />");
                        }
                        tempbuilder.Append("</td> ").Append(Environment.NewLine);
                        tempbuilder.Append("				<td class=\"ekFavoritesListImage\"> ").Append(Environment.NewLine);
                        tempbuilder.Append("					<img alt=\"avatar\" src=\"" + Connection.GetApplicationPath() + "images/application/HTML.gif\" /> ").Append(Environment.NewLine);
                        tempbuilder.Append("				</td> ").Append(Environment.NewLine);
                        tempbuilder.Append("		      	<td class=\"ekFavoritesListName\">").Append(Environment.NewLine);
                        tempbuilder.Append("		        	<a href=\"" + _itemlink + "\" target=\"_blank\"><span class=\"TextBold\">" + fav.FavoriteName + "</span></a>&nbsp;").Append(Environment.NewLine);
                        tempbuilder.Append("                    <br/>" + fav.FavoriteDesc).Append(Environment.NewLine);
                        tempbuilder.Append("		      	</td>             ").Append(Environment.NewLine);
                        tempbuilder.Append("			</tr> ").Append(Environment.NewLine);
                    }
                }
            }

            // Values of 0 from an empty fetch become 1; the footer text appears only with more
            // than one page, e.g. "Page 2 of 3".
            if (_currentPage == 0)
            {
                _currentPage = 1;
            }
            if (_totalpages == 0)
            {
                _totalpages = 1;
            }


            tempbuilder.Append("			<tr> ").Append(Environment.NewLine);
            tempbuilder.Append("				<td colspan=\"3\" class=\"ekFavoritesFooter\">");
            if (_totalpages > 1)
            {
                tempbuilder.Append(@"Page ");
                tempbuilder.Append(_currentPage.ToString() + " of " + _totalpages.ToString() + " ");
            }
            else
            {
                tempbuilder.Append(@"&#160;");
            }
            tempbuilder.Append("</td> ").Append(Environment.NewLine);
            tempbuilder.Append("			</tr> ").Append(Environment.NewLine);
            tempbuilder.Append("		</table> ").Append(Environment.NewLine);
            tempbuilder.Append("		</td> ").Append(Environment.NewLine);
            tempbuilder.Append("	</tr> ").Append(Environment.NewLine);
            tempbuilder.Append("</table> ").Append(Environment.NewLine);

            #region friends favorites Thick Box edit panel
            // Hidden dialog opened by the folder edit icon; its save, delete and cancel buttons
            // call client handlers with this control's ClientID.
            tempbuilder.Append(@"<div id=""" + editPanelId + @""" style=""display:none;""><div class=""EkTB_dialog""><div class=""EkTB_dialog_header""><span>" + Connection.api.EkMsgRef.GetMessage("btn edit") + "</span><a href=\"" + HttpContext.Current.Request.Url.PathAndQuery + @"#"" onclick=""ektb_remove();""><img border=""0"" src=""" + Connection.api.ApplicationPath + "images/application/workspace/close.gif\" alt=\"" + Connection.api.EkMsgRef.GetMessage("close title") + @""" title=""" + Connection.api.EkMsgRef.GetMessage("close title") + @""" /></a></div>");
            tempbuilder.Append(@"<div><label for=""" + ClientID + "_EkSubCategoryTitleEdit\">" + Connection.api.EkMsgRef.GetMessage("generic name") + @"</label><input type=""text"" id=""" + ClientID + @"_EkSubCategoryTitleEdit"" name=""" + ClientID + @"_EkSubCategoryTitleEdit"" value="""" onkeydown=""FriendsFavClickButton(event, '" + ClientID + @"','update','Favorites','" + GetMsg("js alert friendsfav folder name req", "You need to enter in a name for the folder.") + @"');"" /></div>").Append(Environment.NewLine);
            tempbuilder.Append(@"<div><label for=""" + ClientID + @"_EkSubCategoryDescEdit"">Description</label></div><div>&#160;<textarea name=""" + ClientID + @"_EkSubCategoryDesc"" id=""" + ClientID + @"_EkSubCategoryDescEdit"" rows=""4"" cols=""25"" onkeyup=""ismaxlength(this, '" + this.ClientID + "', 'up', '" + this._imaxdesclength.ToString() + "');\" onkeydown=\"ismaxlength(this, '" + ClientID + "', 'down', '" + this._imaxdesclength.ToString() + "');\" ></textarea><span id=\"ek_fcharspan" + ClientID + "\" class=\"ekfcharspan\">" + this._imaxdesclength.ToString() + " Chars limit</span></div> ").Append(Environment.NewLine);
            tempbuilder.Append(@"<div><input type=""hidden"" id=""" + ClientID + @"_EkSubCategoryIdEdit"" name=""" + ClientID + @"_EkSubCategoryIdEdit"" value="""" /></div>").Append(Environment.NewLine);
            tempbuilder.Append(@"<div><input type=""hidden"" id=""" + ClientID + @"_EkSubCategoryDeleteMsg"" name=""" + ClientID + @"_EkSubCategoryDeleteMsg"" value="""" /></div>").Append(Environment.NewLine);
            tempbuilder.Append(@"<div><input type=""hidden"" id=""" + ClientID + @"_EkSubCategoryDirIdEdit"" name=""" + ClientID + @"_EkSubCategoryDirIdEdit"" value="""" /></div>").Append(Environment.NewLine);
            tempbuilder.Append(@"<div><input type=""hidden"" id=""" + ClientID + @"_EkSubCategoryDirControl"" name=""" + ClientID + @"_EkSubCategoryDirControl"" value="""" /></div>").Append(Environment.NewLine);
            tempbuilder.Append(@"<div><input type=""button"" class=""EkTB_Button"" onclick=""FriendsFavAddCategory('" + ClientID + @"','update','Favorites','" + GetMsg("js alert friendsfav folder name req", "You need to enter in a name for the folder.") + @"');return false;"" alt=""" + Connection.api.EkMsgRef.GetMessage("btn save") + @""" title=""" + Connection.api.EkMsgRef.GetMessage("btn save") + @""" value=""" + Connection.api.EkMsgRef.GetMessage("btn save") + @""" />&#160;").Append(Environment.NewLine);
            tempbuilder.Append(@"<input type=""button"" class=""EkTB_Button"" onclick=""FriendsFavShowDeletePanel(this, '" + ClientID + @"','Favorites','" + GetMsg("js alert delete folder", "Delete this folder.") + @"');return false;"" alt=""" + Connection.api.EkMsgRef.GetMessage("btn delete") + @""" value=""" + Connection.api.EkMsgRef.GetMessage("btn delete") + @""" title=""" + Connection.api.EkMsgRef.GetMessage("btn delete") + @""" />&#160;").Append(Environment.NewLine);
            tempbuilder.Append(@"<input type=""button"" class=""EkTB_Button"" onclick=""ektb_remove();"" alt=""" + Connection.api.EkMsgRef.GetMessage("close title") + @""" title=""" + Connection.api.EkMsgRef.GetMessage("close title") + @""" value=""" + Connection.api.EkMsgRef.GetMessage("btn cancel") + @""" /></div></div></div>").Append(Environment.NewLine);
            #endregion

            return tempbuilder.ToString();
        }

        /// <summary>
        /// Determines if an item can be edited.
        /// </summary>
        /// <returns>Returns a boolean value indicating whether an item can be edited.</returns>
		public bool CanEdit()
		{
			// Computed on first call and reused: the viewer must be logged in with Collaborate
			// permission, and must either be the user whose favorites are shown or hold
			// ManageGroupCollaboration.
			if (!this._seccache)
			{
				this._canedit = ((Connection.UserID() > 0) && (Connection.IsAllowed(0, 0, Jallavik.Cms.PermissionedAction.Collaborate))
					&& ((UserID == Connection.UserID()) || (Connection.IsAllowed(0, 0, Jallavik.Cms.PermissionedAction.ManageGroupCollaboration)))
					);
				this._seccache = true;
			}
			return this._canedit;
        }

        /// <summary>
        /// Creates a directoryContentData array.
        /// </summary>
        /// <param name="taxitems"></param>
        /// <returns>Returns a DirectoryContentData array.</returns>
        private DirectoryContentData[] StepTo(TaxonomyItemData[] taxitems)
        {
            // Copies each folder item's fields into a content record; null or empty input gives an
            // empty array, never null.
            List<Jallavik.Cms.DirectoryContentData> olist = new List<Jallavik.Cms.DirectoryContentData>();
            if (taxitems != null && taxitems.Length > 0)
            {
                for (int i = 0; i < taxitems.Length; i++)
                {
                    Jallavik.Cms.DirectoryContentData odata = new Jallavik.Cms.DirectoryContentData();
                    odata.Id = taxitems[i].ItemId;
                    odata.Title = taxitems[i].Title;
                    odata.Html = taxitems[i].Html;
                    odata.LanguageId = taxitems[i].ItemLanguageId;
                    odata.Image = taxitems[i].Image;
                    odata.ImageThumbnail = taxitems[i].Thumbnail;
                    odata.Teaser = taxitems[i].Teaser;
                    odata.Quicklink = taxitems[i].QuickLink;
                    odata.AssetData = taxitems[i].AssetInfo;
                    olist.Add(odata);
                }
            }
            return olist.ToArray();
        }

        /// <summary>
        /// Gets the specified message.
        /// </summary>
        /// <param name="resourcestring">Specifies the message to get.</param>
        /// <param name="dfltstring">Specifies the default message somes messages (needed for designer view.)</param>
        /// <returns>Returns the specified message</returns>
        private string GetMsg(string resourcestring, string dfltstring)
		{
			// In the designer the supplied default text is returned; at run time the resource key
			// is looked up and the default is not used.
			if (DesignTime)
			{
				return dfltstring;
			}
			else
			{
				return ((Jallavik.Cms.CommonApi)(Connection.api)).EkMsgRef.GetMessage(resourcestring);
			}
        }

        /// <summary>
        /// See base Class. Add Link for asynchronous support.
        /// </summary>
        /// <param name="Text"></param>
        /// <param name="TotalPages"></param>
        /// <param name="PageIndex"></param>
        /// <param name="ControlId"></param>
        /// <param name="Function"></param>
        /// <param name="CustomParam"></param>
        /// <returns></returns>
        protected string AddPersistentPageLink(string Text, int TotalPages, int PageIndex, string ControlId, string Function, string CustomParam)
        {
            // Returns Text unchanged for one page or fewer; otherwise puts it in a table row with
            // a pager row beneath.
            string paded_text = Text;
            if (TotalPages > 1)
            {
                StringBuilder sb = new StringBuilder();
                StringBuilder sb2 = new StringBuilder();

                sb.Append("<table>");

                string Url = "";
                // A plain URL is built only when no script function is given; the calls in
                // BuildOutput always pass one.
                if (this.RunTime && Function.Length == 0)
                {
                    Url = this.Page.Request.ServerVariables["PATH_INFO"] + "?" + CustomParam;
                }

                // Example: page 2 of 3 gives First to page 1, Previous to page 1, Next to page 3
                // and Last to page 3; on page 1 First and Previous are disabled spans, and on page
                // 3 Next and Last are.
                if (PageIndex == 1)
                {
                    sb2.Append("<span class=\"but_first_disable\" id=\"ecmFirst\" >[First]</span>");
                    sb2.Append("	<span class=\"but_previous_disable\" id=\"ecmPrevious\" >[Previous]</span>");
                }
                else if (_showdirectory == eDisplayMode.Link)
                {
                    // Link mode adds the numeric Link value as __sort so the callback stays in
                    // Link mode; the other modes send __sort empty, which the default callback
                    // branch leaves alone.
                    if (Function.Length > 0)
                    {
                        sb2.Append("<span id=\"ecmFirst\" class=\"but_first\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + eDisplayMode.Link.GetHashCode() + "&amp;__ecmcurrentpage=1" + "');\">[First]</a></span>");
                        sb2.Append("	<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + eDisplayMode.Link.GetHashCode() + "&amp;__ecmcurrentpage=" + (PageIndex - 1) + "');\">[Previous]</a></span>");
                    }
                    else
                    {
                        sb2.Append("<span id=\"ecmFirst\" class=\"but_first\"><a href=\"" + Url + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + eDisplayMode.Link.GetHashCode() + "&amp;__ecmcurrentpage=1\">[First]</a></span>");
                        sb2.Append("	<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"" + Url + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + eDisplayMode.Link.GetHashCode() + "&amp;__ecmcurrentpage=" + (PageIndex - 1) + "\">[Previous]</a></span>");
                    }
                }
                else
                {
                    if (Function.Length > 0)
                    {
                        sb2.Append("<span id=\"ecmFirst\" class=\"but_first\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + "&amp;__ecmcurrentpage=1" + "');\">[First]</a></span>");
                        sb2.Append("	<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + "&amp;__ecmcurrentpage=" + (PageIndex - 1) + "');\">[Previous]</a></span>");
                    }
                    else
                    {
                        sb2.Append("<span id=\"ecmFirst\" class=\"but_first\"><a href=\"" + Url + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + "&amp;__ecmcurrentpage=1\">[First]</a></span>");
                        sb2.Append("	<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"" + Url + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + "&amp;__ecmcurrentpage=" + (PageIndex - 1) + "\">[Previous]</a></span>");
                    }
                }
                if (PageIndex == TotalPages)
                {
                    sb2.Append("	<span class=\"but_next_disable\" id=\"ecmNext\" >[Next]</span>");
                    sb2.Append("	<span class=\"but_last_disable\" id=\"ecmLast\" >[Last]</span>");
                }
                else if (_showdirectory == eDisplayMode.Link)
                {
                    if (Function.Length > 0)
                    {
                        sb2.Append("	<span id=\"ecmNext\" class=\"but_next\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + eDisplayMode.Link.GetHashCode() + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "');\">[Next]</a></span>");
                        sb2.Append("	<span id=\"ecmLast\" class=\"but_last\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + eDisplayMode.Link.GetHashCode() + "&amp;__ecmcurrentpage=" + TotalPages + "');\">[Last]</a></span>");
                    }
                    else
                    {
                        sb2.Append("	<span id=\"ecmNext\" class=\"but_next\"><a href=\"" + Url + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + eDisplayMode.Link.GetHashCode() + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "\">[Next]</a></span>");
                        sb2.Append("	<span id=\"ecmLast\" class=\"but_last\"><a href=\"" + Url + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + eDisplayMode.Link.GetHashCode() + "&amp;__ecmcurrentpage=" + TotalPages + "\">[Last]</a></span>");
                    }
                }
                else
                {
                    if (Function.Length > 0)
                    {
                        sb2.Append("	<span id=\"ecmNext\" class=\"but_next\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "');\">[Next]</a></span>");
                        sb2.Append("	<span id=\"ecmLast\" class=\"but_last\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + "&amp;__ecmcurrentpage=" + TotalPages + "');\">[Last]</a></span>");
                    }
                    else
                    {
                        sb2.Append("	<span id=\"ecmNext\" class=\"but_next\"><a href=\"" + Url + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "\">[Next]</a></span>");
                        sb2.Append("	<span id=\"ecmLast\" class=\"but_last\"><a href=\"" + Url + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + "&amp;__ecmcurrentpage=" + TotalPages + "\">[Last]</a></span>");
                    }
                }
                // The original text goes unchanged into the first row, with the pager links in the
                // second.
                sb.Append("<tr><td>" + paded_text + "</td></tr>");
                sb.Append("<tr><td>");
                sb.Append(sb2.ToString());
                sb.Append("</td></tr>");
                sb.Append("</table>");
                paded_text = sb.ToString();
                sb = null;
            }
            return paded_text;
        }

        #endregion

        #region public Methods

        /// <summary>
        /// For AJAX functions
        /// </summary>
        /// <returns></returns>
        public string GetCallbackResult()
        {
            // Called by ASP.NET after RaiseCallbackEvent, so it returns what that method just
            // built.
            return _callbackresult;
        }

        /// <summary>
        /// For AJAX functions
        /// </summary>
        public void RaiseCallbackEvent(string eventArgs)
        {
            _callbackresult = "";

            // The eventArgs string is the context plus args joined by the client script, parsed
            // here as a query string.
            PostBackData = new NameValueCollection();
            PostBackData = HttpUtility.ParseQueryString(eventArgs);
            // A missing page value converts to 0, which GetDefaultDisplayString later lifts to 1.
            _currentPage = Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
            this.pageindex = _currentPage;
            Int64 linkid = Convert.ToInt64(PostBackData["__ecmid"]);
            // The action key includes ClientID so an instance acts only on arguments built for it;
            // a missing key leaves cbaction null, which falls to the default branch.
            string cbaction = (string)(PostBackData["__ecmmsgaction" + this.ClientID]);
            this._ExecuteFillOnCallBack = true;
            // Viewers without edit permission have each changing action turned into a plain view
            // of the requested folder.
            if (!CanEdit() && (cbaction == "movefavs" || cbaction == "removeitems" || cbaction == "addfolder" || cbaction == "editfolder" || cbaction == "removefolder" || cbaction == "addlink" || cbaction == "deleteitem"))
            {
                cbaction = "view";
            }
            
            switch (cbaction)
            {
                case "movefavs":
                    string itemlist = PostBackData["itemlist"];
                    Int64 moveDirId = Convert.ToInt64(PostBackData["__ecmdirid"]);
                    string addTaxDirError = "";

                    // When BookmarkFolderExists returns true nothing is moved and its message
                    // fills the error row; otherwise a list containing "_l" goes through
                    // MoveFavoritelink and switches to Link mode, and any other list goes through
                    // MoveItems.
                    if (!Connection.BookmarkFolderExists(UserID, linkid, this.ClientID, itemlist, moveDirId, ref addTaxDirError))
                    {
                        if (itemlist.IndexOf("_l") != -1)
                        {
                            Connection.MoveFavoritelink(itemlist, this.ClientID, linkid, moveDirId, "favs");
                            _showdirectory = eDisplayMode.Link;
                        }
                        else
                        {
                            Connection.MoveItems(UserID, this.ClientID, itemlist, moveDirId, "favs");
                        }
                    }
                    else
                    {
                        _ICallerror = String.Format(Connection.api.EkMsgRef.GetMessage("err tax folder already exists"), addTaxDirError);
                    }
                    // After a move the view stays on the folder the items came from.
                    _nodeid = linkid;
                    break;
                case "removeitems":
                    string itemlists = PostBackData["itemlist"];
                    // Removes the listed items from folder linkid; a list holding link ids
                    // switches to Link mode so the user sees the link list afterwards.
                    Connection.RemovePersonalFolderItems(UserID, linkid, this.ClientID, itemlists, "favorites");
                    _nodeid = linkid;
                    if (itemlists.IndexOf("_l") != -1)
                    {
                        _showdirectory = eDisplayMode.Link;
                    }
                    break;

                case "addfolder":
                    // The name is HTML-encoded; the description is URL-encoded then HTML-encoded,
                    // matching the decode in GetDefaultDisplayString, and cut to the limit after
                    // encoding, so encoded characters count toward it.
                    string textfname = EkFunctions.HtmlEncode(PostBackData[this.ClientID + "_fName"]);
                    string textfdesc = EkFunctions.HtmlEncode(HttpUtility.UrlEncode(PostBackData[this.ClientID + "_fDesc"]));
                    if (textfdesc != null && textfdesc.Length > _imaxdesclength)
                    {
                        textfdesc = textfdesc.Substring(0, _imaxdesclength);
                    }
                    Connection.AddPersonalFolder(linkid, textfname, textfdesc );
                    _nodeid = linkid;
                    break;

                case "editfolder":
                    // Editing reads its own argument names (fDirId_, fName_ and fDesc_ followed by
                    // ClientID), updates folder linkid, then shows the folder given in fDirId_.
                    _showdirectory = eDisplayMode.Directory;
                    Int64 nevwtaxid = Convert.ToInt64(PostBackData["fDirId_" + this.ClientID]);
                    string cmname = EkFunctions.HtmlEncode(PostBackData["fName_" + this.ClientID]);
                    string cmdesc = EkFunctions.HtmlEncode(HttpUtility.UrlEncode(PostBackData["fDesc_" + this.ClientID]));
                    Connection.EditPersonalFolder(linkid, cmname, cmdesc);
                    _nodeid = nevwtaxid;
                    break;
                case "removefolder":
                    // Folder removal reads its list under "_itemlist" and returns to Directory
                    // mode on the same folder.
                    string dir__itemlists = PostBackData["_itemlist"];
                    _showdirectory = eDisplayMode.Directory;
                    Connection.RemovePersonalFolderItems(UserID, linkid, this.ClientID, dir__itemlists, "friends");
                    _nodeid = linkid;
                    break;

                case "view":
                    this._nodeid = linkid;
                    break;
                case "loaddir":
                    // __sort may be a name or a number; Enum.Parse accepts both.
                    this._showdirectory = (eDisplayMode)(Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString()));
                    this._nodeid = linkid;
                    break;
                case "changesort":
                    this._showdirectory = (eDisplayMode)(Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString()));
                    this._nodeid = linkid;
                    break;
                case "addlink":
                    int Taxlangid = Convert.ToInt32(PostBackData["__ecmdirlang"]);
                    string textlname = EkFunctions.HtmlEncode(PostBackData[this.ClientID + "_LName"]);
                    string textllink = EkFunctions.HtmlEncode(PostBackData[this.ClientID + "_Link"]);
                    string textldesc = EkFunctions.HtmlEncode(PostBackData[this.ClientID + "_LDesc"]);
                    string linkscheme = (textllink.IndexOf("://") == -1) ? "" : textllink.Substring(0, textllink.IndexOf("://")).ToLower();
                    if (!Uri.CheckSchemeName(linkscheme) || linkscheme == "javascript" || linkscheme == "vbscript" || linkscheme == "data") { textllink = "http://" + textllink;}
                    // The description is cut to the limit after HTML encoding; the name and link
                    // are not cut.
                    if (textldesc != null && textldesc.Length > _imaxdesclength)
                    {
                        textldesc = textldesc.Substring(0, _imaxdesclength);
                    }
                    // Adds the link to folder linkid in that folder's language, then shows Link
                    // mode on the same folder.
                    Connection.AddFavoriteLink(UserID, linkid, Taxlangid, textlname, textllink, textldesc);
                    _nodeid = linkid;
                    _showdirectory = eDisplayMode.Link;
                    break;
                case "deleteitem":
                    Int64 contentId = linkid;
                    // Deletes one content favorite by id; the shown folder and mode are left as
                    // they were.
                    Connection.DeleteFavoritesItem(contentId, UserID);
                    break;
                default:
                    // Pager and other calls without an action land here; an empty __sort keeps the
                    // current mode.
                    if (PostBackData["__sort"].ToString() != string.Empty)
                    {
                        this._showdirectory = (eDisplayMode)(Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString()));
                    }
                    // Hidden input recording the page index, appended to the callback result
                    // below.
                    this.hdnPageIndex = "<input type=\"hidden\" id=\"" + this.ClientID + "_pageindex\" value=\"" + this.pageindex + "\">";
                    this._nodeid = linkid;
                    break;
            }
            // Runs the read and build with the state set above; _ExecuteFillOnCallBack lets it run
            // even when the control is clean.
            Fill();

            // If the page is now empty, e.g. the last link on page 3 was removed, the page number
            // steps back once, from 3 to 2, and the output is rebuilt; page 1 stays as it is.
            if (_showdirectory == eDisplayMode.Link && _UriFavorite.Count < 1)
            {
                // The same step back is applied to the argument string and PostBackData so markup
                // read during the refill sees the lower page.
                eventArgs = eventArgs.Replace("__ecmcurrentpage=" + Convert.ToString(_currentPage), "__ecmcurrentpage=" + Convert.ToString(_currentPage - 1));
                PostBackData = HttpUtility.ParseQueryString(eventArgs);
                if (pageindex > 1)
                {
                    pageindex--;
                    _currentPage--;
                    // Text is cleared because BuildOutput only builds into empty text.
                    Text = "";
                    Fill();
                }
            }
            // Directory mode checks only the content array, so a page holding only subfolders also
            // steps back.
            if (_showdirectory == eDisplayMode.Directory && _Favorites.Length < 1)
            {
                eventArgs = eventArgs.Replace("__ecmcurrentpage=" + Convert.ToString(_currentPage), "__ecmcurrentpage=" + Convert.ToString(_currentPage - 1));
                PostBackData = HttpUtility.ParseQueryString(eventArgs);
                if (pageindex > 1)
                {
                    pageindex--;
                    _currentPage--;
                    Text = "";
                    Fill();
                }
            }

            // The result is the URL-encoded HTML followed by the URL-encoded hidden page input,
            // which the client receives through IAjax.DisplayResult.
            _callbackresult = Markup.UrlEncode(this.Text) + Markup.UrlEncode(this.hdnPageIndex);
            callbackwrap = false;
        }
        #endregion
    }
}
