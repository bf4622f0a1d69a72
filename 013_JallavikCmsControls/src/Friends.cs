/*
 * Renders one user's colleagues as an ASP.NET web part and lets the viewer manage them through
 * client callbacks. Fill drives each build: ReadAll resolves UserID, then either takes a cached
 * first page or fetches the list, folder directory, pending requests or sent invites for the
 * current mode. BuildOutput turns that data into HTML through a custom XSLT or the default display
 * and adds a pager. Render writes per-instance JavaScript whose functions post actions back.
 * RaiseCallbackEvent applies the action, adjusts mode, folder and page state, refills and hands
 * the URL-encoded HTML to GetCallbackResult. Text doubles as the render cache, because BuildOutput
 * only runs while it is empty.
 */
using System;
using System.ComponentModel;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.WebControls;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Xml;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.IO;
using System.Text;
using System.Web;
using System.Collections.Generic;
using System.Collections.Specialized;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Controls;
using static Jallavik.Cms.Common.EkConstants;
using Jallavik.Cms.API;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.ToolBar;
using System.Drawing;
using Jallavik.Cms.Framework.UI;
namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Displays the colleagues of a user.
    /// </summary>
    [DefaultProperty("DefaultUserID")]
    [ToolboxData("<{0}:Friends runat=server></{0}:Friends>")]
    public class Friends : EkXsltWebPart, ICallbackEventHandler
    {
        /// <summary>
        /// Backing value for the DisplayXslt override. BuildOutput treats an empty value,
        /// "listmemberstable" and "(path to custom xslt)", compared case-insensitively, as a
        /// request for the default display.
        /// </summary>
        private string _displayxslt = string.Empty;
        /// <summary>
        /// Seconds that the first page of results stays in the application cache. ReadAll only
        /// inserts into the cache when this is greater than zero.
        /// </summary>
        private double cacheIntervalValue;

        #region enums
        /// <summary>
        /// The numeric values travel to the browser in the __sort argument of pager links, and
        /// RaiseCallbackEvent turns them back with Enum.Parse. Renumbering them therefore changes
        /// what already rendered links mean. List has no case of its own in ReadAll and loads
        /// through the default branch.
        /// </summary>
        public enum eDisplayMode
        {
            Directory = 0,
            List = 1,
            Pending = 2,
            SentInvites = 3
        }
        #endregion

        #region SafeBase member

        /// <summary>
        /// Content language saved by SetContentLanguage when LanguageID overrides it.
        /// ResetContentLanguage restores it only when it is non-zero.
        /// </summary>
        private int m_LangIDBak;
        
        #endregion SafeBase member

        // Member variables
        private long _ObjectId = 0;
        private string _cssfile = "";
        private MarkupData _markupdata;
        private EkWebControl.ItemLinkTargets _itemLinkTarget;
        private CustomAttributeList calCustom = new CustomAttributeList();
        private string _ControlName = "Friends";
        private bool WrapMe = true;
        private NameValueCollection _urlparams = new NameValueCollection();
        private string _applpath = "";
        private string _imgpath = "";
        /// <summary>
        /// Request values passed to Markup.ReadMarkup. On a normal request these are the page's
        /// Request.Params. Once RaiseCallbackEvent has replaced them, they are the parsed callback
        /// arguments.
        /// </summary>
        private NameValueCollection PostBackData;
        private string _ObjectParameter = string.Empty;
        private bool _EnablePaging = true;
        /// <summary>
        /// Payload returned by GetCallbackResult. It is cleared at the start of each callback and
        /// set to the URL-encoded Text plus hdnPageIndex at its end.
        /// </summary>
        private string _callbackresult = "";
        /// <summary>
        /// Set by RaiseCallbackEvent so that Fill builds even when the control is not dirty, and so
        /// that ReadCacheItem skips the cache and loads current data.
        /// </summary>
        private bool _ExecuteFillOnCallBack = false;
        private string _itemlink = "";
        private bool _authreq = false;
        /// <summary>
        /// 1-based page requested from the data layer. Only page 1 is read from or written to the
        /// cache.
        /// </summary>
        private int _currentPage = 1;
        /// <summary>
        /// _totalpages, _totalusers and _totalpending are filled through ref arguments of the
        /// Connection fetches or from a cache hit. _totalpages drives the pager.
        /// </summary>
        private int _totalpages = 0;
        private int _MaxNumber = 10;
        private int _totalusers = 0;
        /// <summary>
        /// Comma-separated ids from the __selusers callback argument, parsed by GetSelectedUsers.
        /// Reset to empty at the start of every callback.
        /// </summary>
        private string _selectUsers = string.Empty;
        private int _totalpending = 0;
        /// <summary>
        /// Items for the current page. Null means not yet loaded, and ReadAll fetches only in that
        /// case; an empty array means loaded with nothing to show.
        /// </summary>
        private DirectoryUserData[] _Friends = null;
        /// <summary>
        /// Copy of _currentPage used for the hidden page-index input and for the empty-page retry
        /// in RaiseCallbackEvent.
        /// </summary>
        private int pageindex = 1;
        /// <summary>
        /// Hidden input markup appended to the callback result. Only the updatefriends and default
        /// callback actions fill it; it is empty otherwise.
        /// </summary>
        private string hdnPageIndex = "";
        private DirectoryAdvancedUserData _FriendsDir;
        private Color _graphBarColor = Color.LightBlue;
        private string _markupLanguage = "";
        private bool HasCalledCreateXml = false;
        /// <summary>
        /// Active display mode, exposed as DisplayMode. Callback actions overwrite it, and the
        /// folder and move actions force it to Directory.
        /// </summary>
        private eDisplayMode _showdirectory = eDisplayMode.Directory;
        private bool _allowsort = true;
        /// <summary>
        /// Folder shown in Directory mode, with 0 standing for the user's root. Pager links send it
        /// as __ecmid, and callbacks reset it from their arguments.
        /// </summary>
        private long _nodeid = 0;
        private int _avatarwidth = 48;
        private int _avatarheight = 48;
        private string _friendstext = "Colleague";
        private string _pluralfriendstext = "Colleagues";
        /// <summary>
        /// Upper bound on the length of a new folder description in the addfolder action. The count
        /// is taken on the encoded text.
        /// </summary>
        private int _imaxdesclength = 50;
        /// <summary>
        /// Users returned by GetSelectedFriendsForUser when the viewer can edit, checked by
        /// CheckSelectedFriend. Starts as an empty array rather than null.
        /// </summary>
        private DirectoryUserData[] _aSelectedFriends = new DirectoryUserData[0];
        /// <summary>
        /// Message set when a move would put a folder where one of the same name already exists.
        /// </summary>
        private string _ICallerror = "";
        /// <summary>
        /// Marks that _canedit has been computed, so CanEdit evaluates permissions once per
        /// instance.
        /// </summary>
        private bool _seccache = false;
        private bool _canedit = false;
        /// <summary>
        /// Cache key memoized by GetIdentifier.
        /// </summary>
        private string _identifier = string.Empty;
        #region Public Properties

        /// <summary>
        /// Singular label. Only the plural FriendsLabel is formatted into the prompts that Render
        /// writes.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("Colleague")]
        [Description("Gets or Sets the text for a colleague.")]
        public string FriendLabel
        {
            get { return _friendstext; }
            set { SetDirty(); _friendstext = value; DesignTimeFill(); }
        }

        /// <summary>
        /// Plural label formatted into every confirm and alert prompt built in Render, such as
        /// "Move these {0}?".
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("Colleagues")]
        [Description("Gets or Sets the text for colleagues. Similar to FriendLabel, but is plural.")]
        public string FriendsLabel
        {
            get { return _pluralfriendstext; }
            set { SetDirty(); _pluralfriendstext = value; DesignTimeFill(); }
        }

        /// <summary>
        /// AvatarWidth and AvatarHeight are only stored here. Changing either calls SetDirty and
        /// DesignTimeFill, like the other display setters.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(48)]
        [Description("Gets or Sets the avatar width. 0 is unlimited.")]
        public int AvatarWidth
        {
            get { return _avatarwidth; }
            set { SetDirty(); _avatarwidth = value; DesignTimeFill(); }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(48)]
        [Description("Gets or Sets the avatar height. 0 is unlimited.")]
        public int AvatarHeight
        {
            get { return _avatarheight; }
            set { SetDirty(); _avatarheight = value; DesignTimeFill(); }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(true)]
        [Description("Select wether the sorting options should be shown on the control. The following sorting options are available when this property is set to True: 'Colleagues' - a list of current colleagues. 'Pending Colleagues' - a list of colleagues who have sent you colleague requests, but you have yet to accept. 'Invited' - a list of colleagues to whom you have sent colleague requests.")]
        public bool ShowSortingOptions
        {
            get { return (_allowsort); }
            set { SetDirty(); _allowsort = value; DesignTimeFill(); }
        }

        /// <summary>
        /// Callbacks change the mode through _showdirectory directly, so a value set in markup is
        /// only the starting mode.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(eDisplayMode.Directory)]
        [Description("This property enables the user to show their colleagues either in the List, Pending, SentInvite or Directory display mode.")]
        public eDisplayMode DisplayMode
        {
            get { return (_showdirectory); }
            set { SetDirty(); _showdirectory = value; DesignTimeFill(); }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Description("Enter name of a markup file that manages the display of this server control.")]
        public string MarkupLanguage
        {
            get { return _markupLanguage; }
            set { this.SetDirty(); _markupLanguage = value; this.DesignTimeFill(); }
        }

        /// <summary>
        /// Unlike the display setters, this property, LinkTarget and Link store the value without
        /// calling SetDirty or DesignTimeFill. RegisterCssTag passes this value to RegisterCSS
        /// together with a default stylesheet path.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("Use Default")]
        [Description("Sets the Css for the control. Select either 'Use Default', 'None', or enter a path to a custom Css file.")]
        [Personalizable]
        [TypeConverter(typeof(CssTypeConverter))]
        public string Stylesheet
        {
            get { return (_cssfile); }
            set { _cssfile = value; }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(10)]
        [Description("The maximum number of users to fetch per page. If set to zero, there is no limit.")]
        [Personalizable]
        public int MaxResults
        {
            get { return (_MaxNumber); }
            // Negative and unchanged values are ignored. For example, setting -5 keeps the current
            // value (10 by default) and does not mark the control dirty. The page size is also
            // part of the cache key.
            set
            {
                if (_MaxNumber != value && value >= 0)
                {
                    _MaxNumber = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Description("Gets or sets the Querystring parameter to read a user ID dynamically. To use the default user ID, leave blank.")]
        [Personalizable]
        [TypeConverter(typeof(DynamicContentIDTypeConverter))]
        public string DynamicParameter
        {
            get { return (_ObjectParameter); }
            set
            {
                // CheckForSpecialChars vets the name before it is stored. GetUserIDParameter uses
                // it as a query-string key.
                CheckForSpecialChars("DynamicParameter", value);
                _ObjectParameter = value;
            }
        }

        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."), Personalizable]
        public virtual double CacheInterval
        {
            get
            {
                return this.cacheIntervalValue;
            }

            // Only a real change triggers SetDirty and DesignTimeFill. ReadAll passes the value
            // straight to ApplicationCache.Insert as the interval.
            set
            {
                if (this.cacheIntervalValue != value)
                {
                    this.cacheIntervalValue = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(EkWebControl.ItemLinkTargets._self)]
        [Description("The target attribute of the user links.")]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get { return (_itemLinkTarget); }
            set { _itemLinkTarget = value; }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("")]
        [Description("The user link. {0} is the user ID and {1} is the user display name.")]
        [TypeConverter(typeof(FavoriteLinkConverter))]
        public string Link
        {
            get { return (_itemlink); }
            set { _itemlink = value; }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue("(Path To Custom Xslt)")]
        [Description("The Xslt to use to render the control. (optional)")]
        [Personalizable]
        [TypeConverter(typeof(XsltFriendTypeConverter))]
        public override string DisplayXslt
        {
            get
            {
                return _displayxslt;
            }
            set
            {
                // Only a changed path marks the control dirty and refreshes the designer view.
                if (_displayxslt != value)
                {
                    SetDirty();
                    _displayxslt = value; DesignTimeFill();
                }
            }
        }

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(0)]
        [Description("The default user ID for this control to use when there is no matching dynamic parameter value passed.")]
        public long DefaultUserID
        {
            get
            {
                return (_ObjectId);
            }
            // UserID falls back to this id when neither the static nor the dynamic path supplies
            // one. When this is 0, UserID uses the signed-in user instead.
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

        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(0)]
        [Description("The default folder ID.")]
        public long DefaultFolderID
        {
            get { return _nodeid; }
            // Unlike most setters, this calls SetDirty but not DesignTimeFill. ReadAll and
            // callbacks may later replace _nodeid, so this is only the starting folder.
            set
            {
                if (_nodeid != value)
                {
                    SetDirty();
                    _nodeid = value; 
                }
            }
        }

        #endregion
        #region Public Property Helpers

        /// <summary>
        /// Switches the API to LanguageID for the span of ReadAll and saves the previous language
        /// in m_LangIDBak. With LanguageID 0 it keeps the current language and copies it onto
        /// apiSupport so both API objects agree.
        /// </summary>
        protected void SetContentLanguage() 
        {
            if (LanguageID != 0)
            {
                m_LangIDBak = Connection.api.ContentLanguage;
                Connection.api.ContentLanguage = LanguageID;
            }
            else 
            {
                Connection.api.ContentLanguage = Connection.api.ContentLanguage;
                Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
            }
        }

        /// <summary>
        /// Pairs with SetContentLanguage at the end of ReadAll. The check on m_LangIDBak means
        /// nothing is restored when no override happened, for example when LanguageID is 0.
        /// </summary>
        protected void ResetContentLanguage()
        {
            if (m_LangIDBak != 0)
            {
                Connection.api.ContentLanguage = m_LangIDBak;
            }
        }
        
        /// <summary>
        /// Resolved again on each read. At design time it is DefaultUserID. A static control uses
        /// DefaultUserID, or the signed-in user when that is 0. Otherwise the query-string value
        /// wins. Example: with DynamicParameter "id" and ?id=abc, conversion fails and
        /// GetUserIDParameter returns 0; with DefaultUserID 0 the signed-in user's id is used.
        /// </summary>
        protected long UserID
        {
            get
            {
                if (DesignTime)
                {
                    return DefaultUserID;
                }
                else if (Static)
                {
                    if (DefaultUserID == 0)
                        return Connection.UserID();

                    return DefaultUserID;
                }
                else
                {
                    long lngId = GetUserIDParameter();

                    if (lngId == 0)
                    {
                        if (DefaultUserID == 0)
                            return Connection.UserID();

                        return DefaultUserID;
                    }

                    return lngId;
                }
            }
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Loads data for Fill in a fixed order: switch language, try the cache, fetch by mode when
        /// the cache gave nothing, store page 1 back, read markup, then restore the language. Does
        /// nothing at design time.
        /// </summary>
        protected void ReadAll()
        {
            if (!DesignTime)
            {
                SetContentLanguage();
                ReadCacheItem();
                if ((_Friends == null))
                {
                    // Pending and SentInvites are fetched only for viewers for whom CanEdit is
                    // true. Others get an empty array rather than null, so nothing is fetched and
                    // BuildOutput still runs.
                    switch (_showdirectory)
                    {
                        case eDisplayMode.SentInvites:
                            if (CanEdit())
                            {
                                _Friends = Connection.GetSentInvitesForUser(UserID, _currentPage, _MaxNumber, ref _totalpages, ref _totalusers, ref _totalpending);
                            }
                            else
                            {
                                _Friends = new DirectoryUserData[0];
                            }
                            break;
                        case eDisplayMode.Directory:
                            // A UserID of zero or less, meaning no signed-in user and no default,
                            // yields an empty directory without calling the data layer.
                            if (UserID > 0)
                            {
                                _FriendsDir = Connection.GetFriendsDirectoryForUser(UserID, _nodeid, _currentPage, _MaxNumber, ref _totalpages, ref _totalusers, ref _totalpending);
                                // Example: for UserID 42, a returned path of \42\Friends
                                // lowercases to \42\friends, so _nodeid becomes 0 and the pager's
                                // __ecmid refers to the root.
                                if (_FriendsDir != null)
                                {
                                    // Check if we got the root directory by default, if we did then set the _nodeid to 0;
                                    if (_FriendsDir.DirectoryPath.ToLower() == "\\" + UserID.ToString() + "\\friends")
                                        _nodeid = 0;
                                    _Friends = _FriendsDir.DirectoryItems;
                                }
                                else
                                {
                                    _Friends = new DirectoryUserData[0];
                                }
                                // The selected list is loaded only for editors. Otherwise
                                // _aSelectedFriends keeps its previous array, which starts empty.
                                if (CanEdit())
                                {
                                    _aSelectedFriends = Connection.GetSelectedFriendsForUser(UserID);
                                }
                            }
                            else
                            {
                                _FriendsDir = new DirectoryAdvancedUserData();
                                _Friends = new DirectoryUserData[0];
                            }
                            break;
                        case eDisplayMode.Pending:
                            if (CanEdit())
                            {
                                _Friends = Connection.GetPendingFriendsForUser(UserID, _currentPage, _MaxNumber, ref _totalpages, ref _totalusers);
                            }
                            else
                            {
                                _Friends = new DirectoryUserData[0];
                            }
                            // In Pending mode the pending count equals the total from the pending
                            // fetch. For non-editors it copies whatever _totalusers already held.
                            _totalpending = _totalusers;
                            break;
                        // List, and any value outside the named modes, loads the flat colleague
                        // list here.
                        default:
                            _Friends = Connection.GetFriendsForUser(UserID, _currentPage, _MaxNumber, ref _totalpages, ref _totalusers, ref _totalpending);
                            if (CanEdit())
                            {
                                _aSelectedFriends = Connection.GetSelectedFriendsForUser(UserID);
                            }
                            break;
                    }

                    // Only a freshly fetched page 1 is cached, at run time and outside preview,
                    // when Cache.Cacheable allows it and CacheInterval is positive. Pages after
                    // the first and every callback are fetched from the data layer.
                    if (RunTime &&
                        !Preview &&
                        _currentPage == 1 &&
                        _Friends != null &&
                        Cache.Cacheable(false) &&
                        CacheInterval > 0)
                    {
                        // These key strings, including the "this._" prefixes, must match the ones
                        // read back in ReadCacheItem. A missing or renamed key makes that read
                        // throw, which falls back to a fetch.
                        Dictionary<string, object> items = new Dictionary<string, object>();
                        items.Add("_Friends", _Friends);
                        items.Add("_FriendsDir", this._FriendsDir);
                        items.Add("this._totalpages", this._totalpages);
                        items.Add("this._totalpending", this._totalpending);
                        items.Add("this._totalusers", this._totalusers);
                        Jallavik.Cms.Common.Cache.ApplicationCache.Insert(GetIdentifier(),
                            items,
                            CacheInterval);
                    }
                }

                // Remove Markup data processing if it's empty (runs more quickly).
                if ((MarkupLanguage.Length > 0) && !Hide)
                {
                    // During a callback RaiseCallbackEvent has already set PostBackData, so markup
                    // sees the callback arguments. On a normal run-time request it falls back to
                    // Request.Params.
                    if ((PostBackData == null) && RunTime)
                    {

                            PostBackData = HttpContext.Current.Request.Params;

                    }
                    _markupdata = Markup.ReadMarkup(MarkupLanguage, _ControlName, this.Page, PostBackData);
                }

                ResetContentLanguage();
            }
        }

        /// <summary>
        /// Leaves _Friends non-null only on a cache hit, and that is the signal ReadAll uses to
        /// skip fetching. Any failure, such as a missing key or an entry that fails the unboxing
        /// casts, clears _Friends so the data is fetched.
        /// </summary>
        private void ReadCacheItem()
        {
            // A callback's fill reads fresh data rather than the cached page.
            if (!Preview && _currentPage == 1 && !_ExecuteFillOnCallBack)
            {
                try
                {
                    Dictionary<string, object> items = Jallavik.Cms.Common.Cache.ApplicationCache.Get<Dictionary<string, object>>(this.GetIdentifier());
                    if(items != null)
                    {
                        this._Friends = items["_Friends"] as DirectoryUserData[];
                        this._FriendsDir = items["_FriendsDir"] as DirectoryAdvancedUserData;
                        this._totalpages = (int)items["this._totalpages"];
                        this._totalpending = (int)items["this._totalpending"];
                        this._totalusers = (int)items["this._totalusers"];
                    }
                    else
                    {
                        _Friends = null;
                    }
                }
                catch  // any exceptions out of here should make _Friends null
                {
                    _Friends = null;
                }
            }
            else
            {
                _Friends = null;
            }
        }


        /// <summary>
        /// Builds the cache key from display mode, language, preview flag, user, page size, folder
        /// and edit right, so viewers who can and cannot edit never share an entry. The key is
        /// built once per instance and then reused, even if those values change later in the
        /// request.
        /// </summary>
        private string GetIdentifier()
        {
            if (string.IsNullOrEmpty(_identifier))
            {
                _identifier = "Friends_" + DisplayMode + "_" + LanguageID + "_ " + GetIntFromBool(Preview) + "_" + UserID + "_" + _MaxNumber + "_" + _nodeid + "_" + GetIntFromBool(CanEdit());
            }
            return _identifier;

        }

        /// <summary>
        /// Reads the user id from the query-string key named by DynamicParameter. A missing key
        /// gives 0. So does a value Convert.ToInt64 rejects, such as "abc" or one beyond the long
        /// range. UserID treats 0 as not supplied.
        /// </summary>
        private long GetUserIDParameter()
        {
            try
            {
                if (Page.Request.QueryString[DynamicParameter] != null)
                {
                    return (Convert.ToInt64(Page.Request.QueryString[DynamicParameter]));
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
        /// The control is static when DynamicParameter, trimmed, is blank or equals the second
        /// standard value offered by DynamicContentIDTypeConverter. A new converter and collection
        /// are built on every read.
        /// </summary>
        protected bool Static
        {
            get
            {

                DynamicContentIDTypeConverter converter = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection values = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());

                if ((values[1].ToString() == DynamicParameter.Trim()) || (DynamicParameter.Trim() == ""))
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

        // Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="Friends"/> class.
        /// </summary>
        public Friends()
        {
            // Writes the placeholder through the base implementation of DisplayXslt, bypassing
            // this class's override.
            base.DisplayXslt = "(Path To Custom Xslt)";
            _cssfile = "Use Default";
        }

        #region OnInit and Fill
        /// <summary>
        /// OnInit
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            // Clears DoInitFill before base.OnInit runs. The data is filled from RenderContents or
            // RaiseCallbackEvent.
            this.DoInitFill = false;
            if (!(Hide))
            {
                RegisterCssTag();
                // The embedded FriendsFav.js resource is registered on every visible request.
                // ajax.js and personaldirectory.js from the application path are skipped when
                // IsCallback is true, because a callback response is not a page.
                this.Page.ClientScript.RegisterClientScriptResource(this.GetType(), "Jallavik.Cms.Controls.Community.Bookmarking.FriendsFav.js");
                if (RunTime && !this.Page.IsCallback )
                {
                    Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
                    Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/personaldirectory.js", "FunctionScript");
                }
            }
            base.OnInit(e);
        }

        /// <summary>
        /// Fill
        /// </summary>
        public override void Fill()
        {
            // Without the SocialNetworking feature the control shows the locked message: in Text
            // at design time, in _Error at run time. It then clears Dirty and builds nothing.
            if (!Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.SocialNetworking, RunTime))
            {
                if (DesignTime)
                {
                    this.Text = string.Format(Connection.GetMessage("feature locked error"));
                }
                else
                {
                    _Error = string.Format(Connection.GetMessage("feature locked error"));
                }
                Dirty = false;
                return;
            }

            // Builds when Dirty and CallBackCheck both hold, or always while a callback is being
            // handled. That lets RaiseCallbackEvent's retry, after it clears Text, get a second
            // build in the same request.
            if ((Dirty && CallBackCheck()) || _ExecuteFillOnCallBack)
            {
                _FillCount++;
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }
        #endregion
        /// <summary>
        /// Wrap
        /// </summary>
        /// <param name="Html"></param>
        /// <returns></returns>
		public override string Wrap(string Html)
        {
            // At run time the HTML is wrapped in a toolbar menu titled with host, URL, ClientID
            // and ID. If building or rendering the menu throws, the unwrapped HTML is returned so
            // the content still shows.
            if ((RunTime == true) && !(Hide))
            {
                try
                {
                    EkWebMenu Mn;
                    string retrunStr;
                    Mn = (EkWebMenu)Connection.api.CreateToolbarObj();
                    Mn.MenuContent.Append(Html);
                    Mn.ObjectInformation.ObjectTitle = Context.Request.ServerVariables["HTTP_HOST"] + Context.Request.ServerVariables["URL"] + this.ClientID + this.ID;
                    Mn.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                    Mn.DisplayType.DisplayType = Mn.DisplayType.ContentRating;
                    retrunStr = Mn.Render().ToString();
                    return retrunStr;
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

        #region render
        /// <summary>
        /// Render
        /// </summary>
        /// <param name="writer"></param>
        protected override void Render(HtmlTextWriter writer)
        {
            // The script block is written only on full run-time page requests, because during a
            // callback the result goes back through GetCallbackResult. Most function names carry
            // the ClientID, so several instances can share one page.
            if ((RunTime == true) && !Hide && this.Page.IsCallback==false)
            {
                if (_showdirectory == eDisplayMode.Directory || CanEdit() || _EnablePaging == true || MarkupLanguage != "")
                {
                    // strjs is the client call that sends "args" to RaiseCallbackEvent. Each
                    // generated function first rebuilds args from context, "&" and its own values,
                    // so the server receives one query string. Results go to IAjax.DisplayResult
                    // and failures to IAjax.DisplayError.
                    string strjs = this.Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
                    // _LoadFriends is the pager's target. It appends __selusers with the ids kept
                    // in the hidden selection field, so selections survive paging.
                    writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _LoadFriends" + this.ClientID + "(args,context){args=context+\"&\"+args+\"&__selusers=\"+CMS_Friends_CheckboxStateControl_GetSelected" + this.ClientID + "();" + strjs + ";}\n // --> \n  </script>");
                    // Collects checked boxes whose ids start with <ClientID>_f (folders) or
                    // <ClientID>_i (users) into a comma list. It shows the stronger delete warning
                    // when any folder is among them, and an alert when nothing is checked.
                    writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _RemoveDirItems" + this.ClientID + "(args,context) { var sItemList = ''; var folder = false; var e=document.getElementsByTagName(\"input\"); for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_f\") == 0 || e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0)) { if (sItemList == \"\") { sItemList = e[i].id; } else { sItemList = sItemList + \",\" + e[i].id; } folder |= (e[i].id.indexOf(\"" + this.ClientID + "_f\") == 0); } } if(sItemList != \"\") { if (confirm(((folder) ? \"" + this.GetMsg("js delete selected items warning", "Delete selected item(s)? Warning: When deleting a folder, all contents including colleagues and other folders will also be deleted. Are you sure you want to proceed? ") + "\" :  \"" + this.GetMsg("js delete fr", "Delete these items") + "?\")) == true) { args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + strjs + " } } else { alert(\"" + GetMsg("js err please select items remove", "Please select items to remove.") + "\"); return false; } } \n // --> \n  </script>");
                    // In Directory mode, the change-status function takes users from the hidden
                    // state list kept across pages and rejects any checked folder, clearing the
                    // saved state. In other modes it reads only the checkboxes on the page.
                    if (DisplayMode == eDisplayMode.Directory)
                    {
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _ChangeSelectedFriends" + this.ClientID + "(args,context) {var sItemList = ''; var e=document.getElementsByTagName(\"input\");for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_f\") == 0)) { CMS_Friends_CheckboxStateControl_ClearState" + this.ClientID + "();alert(\"" + String.Format(GetMsg("js err please sel only fr", "Please select {0}."), this._pluralfriendstext) + "\"); return false; } if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0 && e[i].id.indexOf(\"" + this.ClientID + "_f\") == -1)) { sItemList = CMS_Friends_CheckboxStateControl_GetSelected" + this.ClientID + "();}}if(sItemList != \"\") { if (confirm(\"" + String.Format(GetMsg("js confirm change fr status", "Change the status of these {0}?"), this._pluralfriendstext) + "\") == true) { CMS_Friends_CheckboxStateControl_ClearState" + this.ClientID + "(); args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + strjs + " } } else { alert(\"" + String.Format(GetMsg("js err please sel fr", "Please select {0}."), this._pluralfriendstext) + "\"); return false; } } \n // --> \n  </script>");
                        // _MoveFriends walks the radios <ClientID>_mvdir_<n> upward from ioffset
                        // until one is missing, and takes the first checked one as the target. The
                        // radio ids must be contiguous from ioffset, or later folders are never
                        // reached.
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _MoveFriends" + this.ClientID + "(ioffset,args,context) { var sItemList = ''; var e=document.getElementsByTagName(\"input\"); var iMoveTo=\"\"; var fi = (0 + ioffset); var oFlderRadio = document.getElementById(\"" + this.ClientID + "_mvdir_\" + fi); while (oFlderRadio != null) { if (oFlderRadio.checked) { iMoveTo = oFlderRadio.value; break; } fi = fi + 1; oFlderRadio = document.getElementById(\"" + this.ClientID + "_mvdir_\" + fi); } if (iMoveTo != \"\") { sItemList = CMS_Friends_CheckboxStateControl_GetSelected" + this.ClientID + "(); if(sItemList != \"\") { if (confirm(\"" + String.Format(GetMsg("js move these fr", "Move these {0}?"), this._pluralfriendstext) + "\") == true) { CMS_Friends_CheckboxStateControl_ClearState" + this.ClientID + "(); args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + strjs + " } } else { alert(\"" + String.Format(GetMsg("js alert please select", "Please select {0}"), this._pluralfriendstext) + " " + String.Format(GetMsg("js alert to move", "to move.")) + "\"); return false; } } else { alert(\"" + String.Format(GetMsg("js alert please select a location to move items to", "Please select a location to move items to.")) + "\"); return false; } } \n // --> \n  </script>");
                    }
                    else
                    {
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _ChangeSelectedFriends" + this.ClientID + "(args,context) { var sItemList = ''; var e=document.getElementsByTagName(\"input\"); for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0)) { if (sItemList == \"\") { sItemList = e[i].id; } else { sItemList = sItemList + \",\" + e[i].id; } } } if(sItemList != \"\") { if (confirm(\"" + String.Format(GetMsg("js confirm change fr status", "Change the status of these {0}?"), this._pluralfriendstext) + "\") == true) { CMS_Friends_CheckboxStateControl_ClearState" + this.ClientID + "(); args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + strjs + " } } else { alert(\"" + String.Format(GetMsg("js err please sel fr", "Please select {0}."), this._pluralfriendstext) + "\"); return false; } } \n // --> \n  </script>");
                        writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _MoveFriends" + this.ClientID + "(ioffset,args,context) { var sItemList = ''; var e=document.getElementsByTagName(\"input\"); var iMoveTo=\"\"; var fi = (0 + ioffset); var oFlderRadio = document.getElementById(\"" + this.ClientID + "_mvdir_\" + fi); while (oFlderRadio != null) { if (oFlderRadio.checked) { iMoveTo = oFlderRadio.value; break; } fi = fi + 1; oFlderRadio = document.getElementById(\"" + this.ClientID + "_mvdir_\" + fi); } if (iMoveTo != \"\") { for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_f\") == 0 || e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0)) { if (sItemList == \"\") { sItemList = e[i].id; } else { sItemList = sItemList + \",\" + e[i].id; } } } if(sItemList != \"\") { if (confirm(\"" + String.Format(GetMsg("js move these fr", "Move these {0}?"), this._pluralfriendstext) + "\") == true) { CMS_Friends_CheckboxStateControl_ClearState" + this.ClientID + "(); args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + strjs + " } } else { alert(\"" + String.Format(GetMsg("js alert please select", "Please select {0}"), this._pluralfriendstext) + " " + String.Format(GetMsg("js alert to move", "to move.")) + "\"); return false; } } else { alert(\"" + String.Format(GetMsg("js alert please select a location to move items to", "Please select a location to move items to.")) + "\"); return false; } } \n // --> \n  </script>");
                    }
                    // Approval sends every checked user or folder box on the page, with no
                    // hidden-state list involved.
                    writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _ApproveFriend" + this.ClientID + "(args,context) { var sItemList = ''; var e=document.getElementsByTagName(\"input\"); for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_f\") == 0 || e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0)) { if (sItemList == \"\") { sItemList = e[i].id; } else { sItemList = sItemList + \",\" + e[i].id; } } } if(sItemList != \"\") { if (confirm(\"" + String.Format(GetMsg("js confirm approve fr", "Approve these {0}?"), this._pluralfriendstext) + "\") == true) { args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + strjs + " } } else { alert(\"" + String.Format(GetMsg("js alert please select", "Please select {0}"), this._pluralfriendstext) + " " + String.Format(GetMsg("js alert to approve", "to approve.")) + "\"); return false; } } \n // --> \n  </script>");
                    writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _LoadFriendsSort" + this.ClientID + "(args,context){args=context+\"&\"+args;" + strjs + "}\n // --> \n  </script>");
                    writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _LoadFriendDir" + this.ClientID + "(args,context){args=context+\"&\"+args;" + strjs + "}\n // --> \n  </script>");
                    writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _AddFriendDir" + this.ClientID + "(args,context) { if(ValidateFolderForm('" + this.ClientID + "','" + this.GetMsg("js alert friendsfav folder name req", "You need to enter in a name for the folder.") + "')) { args=context+\"&\"+args;" + strjs + "} else { return false; }} \n // --> \n  </script>");
                    // _EditFriendDir and _RemoveFriendDir have no ClientID suffix. With several
                    // instances on a page, the one written last defines them, and its strjs is the
                    // call that runs.
                    writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _EditFriendDir(args,context) { args=context+\"&\"+args;" + strjs + "} \n // --> \n  </script>");
                    writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _RemoveFriendDir(args,context) { args=context+\"&\"+args;" + strjs + "} \n // --> \n  </script>");
                    // With toggle true, at least one checked item is required; folder checkboxes
                    // are then disabled and the move panel toggled. With toggle false they are
                    // re-enabled and the panel toggled back.
                    writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _CheckMoveFriends" + this.ClientID + "(toggle) { var e=document.getElementsByTagName(\"input\"); var bChk = false; if (toggle) { for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0 || e[i].id.indexOf(\"" + this.ClientID + "_f\") == 0)) { bChk = true; break; } } } else { bChk = true; } if (toggle && !bChk) { alert('" + String.Format(GetMsg("js alert please select", "Please select {0}"), this._pluralfriendstext) + " " + String.Format(GetMsg("js alert to move", "to move.")) + ".'); } else { for (var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && (e[i].id.indexOf(\"" + this.ClientID + "_f\") == 0)) { e[i].disabled = toggle; } } toggleVisibility('" + this.ClientID + "_movepanel'); } } \n // --> \n  </script>");
                    // When a folder checkbox changes, the first move radio is unchecked if the
                    // folder became checked. The radio whose value is <ClientID>_mv_<folder id> is
                    // unchecked and is disabled while that folder is checked.
                    writer.Write("<script type=\"text/javascript\" language=\"javascript\">  <!-- \n function _FrRestrictMoveFolder" + this.ClientID + "(ioffset,fldrchk, fldrid) { var fi = (0 + ioffset); var oFlderRadio = document.getElementById(\"" + this.ClientID + "_mvdir_\" + fi); var bReset = fldrchk.checked; while (oFlderRadio != null) { if (bReset) { oFlderRadio.checked = false; bReset = false; } if (oFlderRadio.value == \"" + this.ClientID + "_mv_\" + fldrid)  { oFlderRadio.checked = false; oFlderRadio.disabled = fldrchk.checked; break; } fi = fi + 1; oFlderRadio = document.getElementById(\"" + this.ClientID + "_mvdir_\" + fi); } } \n // --> \n  </script>");
                    writer.Write(CheckboxStateControlJavascript());
                }
            }
            base.Render(writer);
        }

        /// <summary>
        /// Emits a hidden input cms_hdn_sel_friends_&lt;ClientID&gt; holding a comma list of
        /// selections, plus three functions: Save updates it, GetSelected turns it back into
        /// checkbox ids, and ClearState empties it. Example: checkbox Fr1_i42_1 splits into Fr1,
        /// i42 and 1, so 42 is stored and returned as Fr1_i42_1. Folder Fr1_f7 has two parts, so
        /// _f7 is stored and returned as Fr1_f7.
        /// </summary>
        protected string CheckboxStateControlJavascript()
        {
            StringBuilder sValue = new StringBuilder();
            sValue.Append("    <input type=\"hidden\" id=\"cms_hdn_sel_friends_" + ClientID + "\" value=\"\" />" + Environment.NewLine);
            sValue.Append("    <script type=\"text/javascript\" language=\"javascript\"><!--//--><![CDATA[//><!--" + Environment.NewLine);
            sValue.Append("        function CMS_Friends_CheckboxStateControl_Save" + ClientID + "(btnObj, ctlId){" + Environment.NewLine);
            sValue.Append("            try{" + Environment.NewLine);//Identifing whether its a friend id or a folderid
            sValue.Append("                var userArr = btnObj.id.split(\"_\");" + Environment.NewLine);
            // An id counts as a user only when it has more than two underscore-separated parts,
            // the second-to-last contains i and the last contains 1. Anything else is read as a
            // folder.
            sValue.Append("                if((userArr.length -  2)!= 0 && userArr[userArr.length - 2].indexOf(\"i\")!=-1 && userArr[userArr.length - 1].indexOf(\"1\")!=-1){" + Environment.NewLine);
            sValue.Append("                  var userId = userArr[userArr.length - 2].replace(\"i\",\"\");}" + Environment.NewLine);
            sValue.Append("                else{" + Environment.NewLine);
            sValue.Append("                var folderId = userArr[userArr.length - 1].replace(\"f\",\"_f\");}" + Environment.NewLine);
            sValue.Append("                var hdnObj = document.getElementById(\"cms_hdn_sel_friends_" + ClientID + "\");" + Environment.NewLine);
            sValue.Append("                if (hdnObj){" + Environment.NewLine);
            sValue.Append("                    var vals = hdnObj.value.split(\",\");" + Environment.NewLine);
            sValue.Append("                    hdnObj.value = \"\";" + Environment.NewLine);
            sValue.Append("                    var newVals = \"\";" + Environment.NewLine);
            // Checking adds the entry only if it is not already listed, and unchecking rebuilds
            // the list without it. Because the field starts empty, the first checked item yields
            // just that id with no leading comma.
            sValue.Append("                    if (btnObj.checked){" + Environment.NewLine);
            sValue.Append("                        var foundVal = false;" + Environment.NewLine);
            sValue.Append("                        for (var idx = 0; idx < vals.length; idx++){" + Environment.NewLine);
            sValue.Append("                            if (newVals.length > 0){" + Environment.NewLine);
            sValue.Append("                                newVals += \",\";" + Environment.NewLine);
            sValue.Append("                            }" + Environment.NewLine);
            sValue.Append("                            newVals += vals[idx];" + Environment.NewLine);
            sValue.Append("                            if (userId == vals[idx] || folderId == vals[idx]){" + Environment.NewLine);
            sValue.Append("                                foundVal = true;" + Environment.NewLine);
            sValue.Append("                            }" + Environment.NewLine);
            sValue.Append("                        }" + Environment.NewLine);
            sValue.Append("                        if (!foundVal){" + Environment.NewLine);
            sValue.Append("                            if (newVals.length > 0){" + Environment.NewLine);
            sValue.Append("                                newVals += \",\";" + Environment.NewLine);
            sValue.Append("                            }" + Environment.NewLine);//Identifing whether its a friend id or a folderid
            sValue.Append("                if((userArr.length -  2)!= 0 && userArr[userArr.length - 2].indexOf(\"i\")!=-1&& userArr[userArr.length - 1].indexOf(\"1\")!=-1){" + Environment.NewLine);
            sValue.Append("                            newVals += userId;}" + Environment.NewLine);
            sValue.Append("                else{" + Environment.NewLine);
            sValue.Append("                            newVals += folderId;}" + Environment.NewLine);
            sValue.Append("                        }" + Environment.NewLine);
            sValue.Append("                    }" + Environment.NewLine);
            sValue.Append("                    else{" + Environment.NewLine);
            sValue.Append("                        for (var idx = 0; idx < vals.length; idx++){" + Environment.NewLine);
            sValue.Append("                            if (userId != vals[idx] && folderId != vals[idx]){" + Environment.NewLine);
            sValue.Append("                                if (newVals.length > 0 ){" + Environment.NewLine);
            sValue.Append("                                    newVals += \",\";" + Environment.NewLine);
            sValue.Append("                                }" + Environment.NewLine);
            sValue.Append("                                newVals += vals[idx];" + Environment.NewLine);
            sValue.Append("                            }" + Environment.NewLine);
            sValue.Append("                        }" + Environment.NewLine);
            sValue.Append("                    }" + Environment.NewLine);
            sValue.Append("                    hdnObj.value = newVals;" + Environment.NewLine);
            sValue.Append("                }" + Environment.NewLine);
            sValue.Append("            }" + Environment.NewLine);
            sValue.Append("            catch(e) " + Environment.NewLine);
            sValue.Append("            {}" + Environment.NewLine);
            sValue.Append("        }" + Environment.NewLine);
            sValue.Append("        " + Environment.NewLine);
            sValue.Append("        function CMS_Friends_CheckboxStateControl_GetSelected" + ClientID + "(){" + Environment.NewLine);
            sValue.Append("            var result = \"\";" + Environment.NewLine);
            sValue.Append("            var hdnObj = document.getElementById(\"cms_hdn_sel_friends_" + ClientID + "\");" + Environment.NewLine);
            // Returns an empty string when the field is missing or empty. An empty entry met while
            // rebuilding resets the result to empty.
            sValue.Append("            if (hdnObj && hdnObj.value && hdnObj.value.length){" + Environment.NewLine);
            sValue.Append("                try{" + Environment.NewLine);
            sValue.Append("                    var vals = hdnObj.value.split(\",\");" + Environment.NewLine);
            sValue.Append("                    for (var idx = 0; idx < vals.length; idx++){" + Environment.NewLine);
            sValue.Append("                        if (result.length > 0){" + Environment.NewLine);
            sValue.Append("                            result += \",\";" + Environment.NewLine);
            sValue.Append("                        }" + Environment.NewLine);
            sValue.Append("                        if(vals[idx].indexOf(\"_f\")!=-1){" + Environment.NewLine);
            sValue.Append("                        result += \"" + ClientID + "\"+ vals[idx];" + Environment.NewLine);
            sValue.Append("                        }" + Environment.NewLine);
            sValue.Append("                        else{" + Environment.NewLine);
            sValue.Append("                           if(vals[idx] == \"\"){" + Environment.NewLine);
            sValue.Append("                                result = \"\";}" + Environment.NewLine);
            sValue.Append("                        else{" + Environment.NewLine);
            sValue.Append("                        result += \"" + ClientID + "_i\" + vals[idx] + \"_1\";}" + Environment.NewLine);
            sValue.Append("                         }" + Environment.NewLine);
            sValue.Append("                    }" + Environment.NewLine);
            sValue.Append("                }" + Environment.NewLine);
            sValue.Append("                catch(e) " + Environment.NewLine);
            sValue.Append("                {" + Environment.NewLine);
            sValue.Append("                    result = \"\";" + Environment.NewLine);
            sValue.Append("                }" + Environment.NewLine);
            sValue.Append("            }" + Environment.NewLine);
            sValue.Append("            return (result);" + Environment.NewLine);
            sValue.Append("        }" + Environment.NewLine);
            sValue.Append(Environment.NewLine);
            // Confirmed actions call this before posting, so the next view starts with no
            // carried-over selection.
            sValue.Append("        function CMS_Friends_CheckboxStateControl_ClearState" + ClientID + "(){" + Environment.NewLine);
            sValue.Append("            var hdnObj = document.getElementById(\"cms_hdn_sel_friends_" + ClientID + "\");" + Environment.NewLine);
            sValue.Append("            if (hdnObj){" + Environment.NewLine);
            sValue.Append("                hdnObj.value = \"\";" + Environment.NewLine);
            sValue.Append("            }" + Environment.NewLine);
            sValue.Append("        }" + Environment.NewLine);
            sValue.Append("    //--><!]]></script>" + Environment.NewLine);
            return (sValue.ToString());
        }
        #endregion

        #region RenderContents
        /// <summary>
        /// RenderContents
        /// </summary>
        /// <param name="writer"></param>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // Remembers whether Text was empty before Fill. If so, Text is cleared again after
                // writing, so the next render or callback rebuilds instead of reusing this output.
                bool blnEmptyText = false;

                if (this.Text.Trim() == string.Empty)
                {
                    blnEmptyText = true;
                }

                Fill();

                if (Hide == false && this.Text.Trim().Length > 0)
                {
                    writer.Write(Text);
                }
                else
                {
                    // When the control is hidden or nothing was built, a placeholder naming the
                    // control and user id is written instead.
                    writer.Write(DesignTimeParse(_ControlName + "[UserID=" + UserID.ToString() + "]"));
                }

                if (blnEmptyText == true)
                {
                    ClearText();
                }

                base.RenderContents(writer);
            }
            catch (Exception e)
            {
                // Any failure shows ErrorNotice in place of the content and keeps the full
                // exception text in _Error.
                writer.Write(ErrorNotice);
                _Error = e.ToString();
            }
        }
        #endregion

        #region BuildOutput
        /// <summary>
        /// Runs only while Text is empty and the control is visible, and appends to Text rather
        /// than replacing it. A named custom XSLT goes through CreateXml and GetDisplayString;
        /// otherwise GetDefaultDisplayString renders.
        /// </summary>
        protected override void BuildOutput()
        {
            if ((Text.Trim() == string.Empty) && (!(Hide)))
            {
                try
                {
                    if (DesignTime)
                    {
                        this.Text = DesignTimeParse("Friends[UserID=" + UserID + "]");
                    }
                    else
                    {
                        // The reserved names are compared in lower case, so "ListMembersTable"
                        // also selects the default display.
                        if (DisplayXslt != "" && DisplayXslt.ToLower() != "listmemberstable" && DisplayXslt.ToLower() != "(path to custom xslt)")
                        {
                            CreateXml();
                            Text = Text + GetDisplayString();
                        }
                        else
                        {
                            Text = Text + GetDefaultDisplayString();
                        }
                        // AddPersistentPageLink only adds links when there is more than one page,
                        // and they call _LoadFriends<ClientID>. The _callbackresult set here is
                        // later replaced by RaiseCallbackEvent with the encoded final Text.
                        if (Text.Length > 0 && _EnablePaging == true)
                        {
                            Text = AddPersistentPageLink(Text, _totalpages, _currentPage, this.ClientID, "_LoadFriends" + this.ClientID, "");
                            _callbackresult = Text;
                        }
                        this.Text = Text.Replace(this.ClientID, this.ClientID);

                        // The [[ekapppath]], [[ekimgpath]] and [[authreq]] tokens are replaced
                        // after paging, so the replacement also covers the pager markup.
                        Text = Text.Replace("[[ekapppath]]", _applpath);
                        Text = Text.Replace("[[ekimgpath]]", _imgpath);
                        Text = Text.Replace("[[authreq]]", _authreq.ToString());
                    }
                }
                catch (WsDneException)
                {
                    // These two exception types fall back to the placeholder without recording
                    // anything. Any other exception also stores its text in _Error.
                    Text = DesignTimeParse(_ControlName + "[UserID=" + UserID + "]");
                }
                catch (NullReferenceException)
                {
                    Text = DesignTimeParse(_ControlName + "[UserID=" + UserID + "]");
                }
                catch (Exception ex)
                {
                   Text=DesignTimeParse(_ControlName + "[UserID=" + UserID + "] - error occured");
                   _Error = ex.ToString();
                }
            }
        }
        #endregion

        public override string ToString()
        {
            // Returns the built HTML as it stands without calling Fill, so it is empty before a
            // build.
            return (Text);
        }

        /// <summary>
        /// XmlDoc
        /// </summary>
        /// <value></value>
        public override XmlDocument XmlDoc
        {
            get
            {

                // At run time CreateXml runs before _Doc is returned. Outside run time _Doc is
                // discarded and null is returned. The setter calls SetDirty before storing a
                // supplied document.
                if (RunTime)
                {
                    CreateXml();
                }
                else
                {
                    this._Doc = null;
                }
                return _Doc;
            }
            set
            {
                SetDirty();
                this._Doc = value;
            }
        }

        protected void RegisterCssTag()
        {
            // Registers the Stylesheet value only at run time, with
            // csslib/communitygroupmembers.css under the application path as the default.
            if (this.RunTime)
            {
                this.RegisterCSS(this.Stylesheet, "communitygroupmembers", Connection.GetApplicationPath() + "csslib/communitygroupmembers.css");
            }
        }

        /// <summary>
        /// Provides for a list of users that were marked to be excluded from displayed items.
        /// </summary>
        /// <returns>StringDictionary, where the key values are the userids of the selected users</returns>
        public StringDictionary GetSelectedUsers()
        {
            // Splits _selectUsers on commas into keys with empty values. StringDictionary keys
            // ignore case and Add throws on a repeat, so "5,5" raises ArgumentException, while
            // "5,,6" adds an empty-string key. A null or empty list gives an empty dictionary.
            StringDictionary sTemp = new StringDictionary();
            string[] _userArray;
            if (_selectUsers != null && _selectUsers.Length > 0)
            {
                _userArray = _selectUsers.Split(',');
                if (_userArray != null && _userArray.Length > 0)
                {
                    for (int i = 0; i < _userArray.Length; i++)
                    {
                        sTemp.Add(_userArray[i], "");
                    }
                }
            }
            return sTemp;
        }

        /// <summary>
        /// Determines whether the current user may manage the colleagues of the displayed user.
        /// </summary>
        /// <returns>True if editing is allowed; the result is cached for the request.</returns>
        public bool CanEdit()
        {
            // Requires a signed-in user with AddColleague who either views their own colleagues or
            // also holds EditColleague. Example: user 7 viewing user 42 needs both permissions,
            // while viewing user 7 needs only AddColleague. The result is kept for the life of the
            // instance.
            if (!_seccache)
            {
                _canedit = (Connection.UserID() > 0)
                    && Connection.IsAllowed(0, 0, EkEnumeration.PermissionedAction.AddColleague, EkEnumeration.PermissionedType.User)
                    && (UserID == Connection.UserID() || Connection.IsAllowed(0, 0, EkEnumeration.PermissionedAction.EditColleague, EkEnumeration.PermissionedType.User));
                _seccache = true;
            }
            return _canedit;
        }

        /// <summary>
        /// Using current information, create a persistent menu of pages which can be included within the display
        /// </summary>
        /// <param name="PageIndex">Current page</param>
        /// <param name="TotalPages">Total count of pages</param>
        /// <param name="Function">Xslt function to call when clicking a page ect.</param>
        /// <param name="CustomParam">custom parameter to pass to function</param>
        /// <returns></returns>
        protected string AddPersistentPageLink(string Text, int TotalPages, int PageIndex, string ControlId, string Function, string CustomParam)
        {
            // Returns Text unchanged for one page or none. Otherwise Text goes in the first table
            // row and the navigation spans in the second. Example: on page 3 of 5 with a function,
            // First goes to 1, Previous to 2, Next to 4 and Last to 5. Each calls the function
            // with control=<ControlId><CustomParam>, __ecmcurrentpage=N, __ecmid=<folder> and
            // __sort=<mode number>.
            string sReturn = Text;
            if (TotalPages > 1)
            {
                StringBuilder sb = new StringBuilder();
                StringBuilder sTemp = new StringBuilder();
                sb.Append("<table>");
                string PathInfo = "";
                // Plain href links are used only when no function name is given. PATH_INFO and
                // CustomParam are read for them only at run time.
                if (RunTime && Function.Length == 0)
                {
                    PathInfo = Page.Request.ServerVariables["PATH_INFO"] + "?" + CustomParam;
                }

                // Page 1 disables First and Previous, and the last page disables Next and Last.
                // With more than one page, both cannot apply at once.
                if (PageIndex == 1)
                {
                    sTemp.Append("<span class=\"but_first_disable\" id=\"ecmFirst\" >[First]</span>");
                    sTemp.Append("	<span class=\"but_previous_disable\" id=\"ecmPrevious\" >[Previous]</span>");
                }
                else if (Function.Length > 0)
                {
                    // The browser decodes the &amp; entities before the onclick script runs, so
                    // the function receives ordinary & separators. The enum's GetHashCode yields
                    // its numeric value, for example 2 for Pending, which Enum.Parse accepts back.
                    sTemp.Append("<span id=\"ecmFirst\" class=\"but_first\"><a href=\"javascript:void(0);\" onclick=\"javascript:"+ Function+"(IAjax.getArguements(),'control="+ControlId+ CustomParam + "&amp;__ecmcurrentpage=1&amp;__ecmid=" + _nodeid + "&amp;__sort=" + _showdirectory.GetHashCode() + "');\">[First]</a></span>");
                    sTemp.Append("	<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=" + (PageIndex-1) + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + _showdirectory.GetHashCode() + "');\">[Previous]</a></span>");
                }
                else
                {
                    sTemp.Append("<span id=\"ecmFirst\" class=\"but_first\"><a href=\"" + PathInfo + "&amp;__ecmcurrentpage=1&amp;__ecmid=" + _nodeid + "&amp;__sort=" + _showdirectory.GetHashCode() + "\">[First]</a></span>");
                    sTemp.Append("	<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"" + PathInfo + "&amp;__ecmcurrentpage=" + (PageIndex - 1) + "&amp;__ecmid=" + _nodeid+ "&amp;__sort=" + _showdirectory.GetHashCode() + "\">[Previous]</a></span>");
                }
                if (PageIndex == TotalPages)
                {
                    sTemp.Append("	<span class=\"but_next_disable\" id=\"ecmNext\" >[Next]</span>");
                    sTemp.Append("	<span class=\"but_last_disable\" id=\"ecmLast\" >[Last]</span>");
                }
                else if (Function.Length > 0)
                {
                    sTemp.Append("	<span id=\"ecmNext\" class=\"but_next\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control="+ControlId + CustomParam + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + _showdirectory.GetHashCode() + "');\">[Next]</a></span>");
                    sTemp.Append("	<span id=\"ecmLast\" class=\"but_last\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control="+ControlId + CustomParam + "&amp;__ecmcurrentpage=" + (TotalPages) + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + _showdirectory.GetHashCode() + "');\">[Last]</a></span>");
                }
                else
                {
                    sTemp.Append("	<span id=\"ecmNext\" class=\"but_next\"><a href=\"" + PathInfo + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + _showdirectory.GetHashCode() + "\">[Next]</a></span>");
                    sTemp.Append("	<span id=\"ecmLast\" class=\"but_last\"><a href=\"" + PathInfo + "&amp;__ecmcurrentpage=" + (TotalPages) + "&amp;__ecmid=" + _nodeid + "&amp;__sort=" + _showdirectory.GetHashCode() + "\">[Last]</a></span>");
                }
                sb.Append("<tr><td>" + sReturn + "</td></tr>");
                sb.Append("<tr><td>");
                sb.Append(sTemp.ToString());
                sb.Append("</td></tr>");
                sb.Append("</table>");
                sReturn = sb.ToString();
                sb = null;
            }
            return sReturn;
        }

        private string GetMsg(string resourcestring, string dfltstring)
        {
            // At design time the built-in English fallback is returned. At run time only the
            // resource text is returned, and the fallback is ignored.
            if (DesignTime)
                return dfltstring;
            else
                return Connection.api.EkMsgRef.GetMessage(resourcestring);
        }

        private bool CheckSelectedFriend(long uid)
        {
            // Scans every entry without stopping early. Returns true if any entry has the id, and
            // false for a null or empty array.
            bool bReturn = false;
            if (_aSelectedFriends != null && _aSelectedFriends.Length > 0)
            {
                for (int i = 0; i < _aSelectedFriends.Length; i++)
                {
                    if (_aSelectedFriends[i].Id == uid)
                    {
                        bReturn = true;
                    }
                }
            }
            return bReturn;
        }

        #region Callback


        public string GetCallbackResult()
        {
            // ASP.NET calls this after RaiseCallbackEvent, so it returns what that method stored.
            return _callbackresult;
        }

        public void RaiseCallbackEvent(string eventArgs)
        {
            // Parses eventArgs as a query string and applies the action named by
            // __ecmmsgaction<ClientID>, so each instance reacts only to its own requests. It then
            // sets mode and folder, refills, and stores the encoded output.
            _callbackresult = "";
            // Reset the _selectUsers while paging or loadfriends happens.
            _selectUsers = string.Empty;
            PostBackData = new NameValueCollection();
            PostBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);
            // A missing __ecmcurrentpage or __ecmid converts to 0. A non-numeric value throws
            // FormatException out of the callback.
            _currentPage = Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
            pageindex = _currentPage;
            long folderid = Convert.ToInt64(PostBackData["__ecmid"]);
            string sAction = PostBackData["__ecmmsgaction" + this.ClientID];
            // Must be set before Fill below. Otherwise Fill would skip the build when the control
            // is not dirty, and the read would use the cache for page 1.
            this._ExecuteFillOnCallBack = true;
            switch (sAction)
            {
                case "movefriends":
                    this._showdirectory = eDisplayMode.Directory;
                    string itemlist = PostBackData["itemlist"];
                    long dirid = Convert.ToInt64(PostBackData["__ecmdirid"]);
                    string duplfolder = "";
                    // If the target already holds a folder of the same name, BookmarkFolderExists
                    // reports that name in duplfolder and nothing moves. The view stays on folder
                    // __ecmid either way.
                    if (!(Connection.BookmarkFolderExists(UserID, folderid, this.ClientID, itemlist, dirid, ref duplfolder)))
                    {
                        if (CanEdit())
                            Connection.MoveItems(UserID, this.ClientID, itemlist, dirid,"friends");
                    }
                    else
                    {
                        this._ICallerror = String.Format(Connection.api.EkMsgRef.GetMessage("err tax folder already exists"), duplfolder);
                    }
                    this._nodeid = folderid;
                    break;
                case "approvefriend":
                    string approveitemlist = PostBackData["itemlist"];
                    // __sort, when present, is the numeric mode from the pager. For example, "3"
                    // parses to SentInvites.
                    if (PostBackData["__sort"] != null)
                    {
                        this._showdirectory = (eDisplayMode)Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString());
                    }
                    if (CanEdit())
                        Connection.ApproveFriends(UserID, this.ClientID, approveitemlist);
                    break;
                case "updatefriends":
                    string itemDirlist = PostBackData["itemlist"];
                    if (PostBackData["__sort"] != null)
                    {
                        this._showdirectory = (eDisplayMode)Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString());
                    }
                    // The hidden page-index input uses the page number from this request.
                    this.hdnPageIndex = "<input type=\"hidden\" id=\"" + this.ClientID + "_pageindex\" value=\"" + pageindex + "\">";
                    if (CanEdit())
                        Connection.RemovePersonalFolderItems(UserID, folderid, this.ClientID, itemDirlist, "updatefriends");
                    this._nodeid = folderid;
                    break;
                case "removeitems":
                    string removeitemlist = PostBackData["itemlist"];
                    if (PostBackData["__sort"] != null)
                    {
                        this._showdirectory = (eDisplayMode)Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString());
                    }
                    // The mode decides which list the items are removed from: pending requests,
                    // sent invites, or the colleague folders.
                    if (CanEdit())
                    switch (_showdirectory)
                    {
                        case eDisplayMode.Pending:
                            Connection.RemovePersonalFolderItems(UserID, folderid, this.ClientID, removeitemlist, "pending");
                            break;
                        case eDisplayMode.SentInvites:
                            Connection.RemovePersonalFolderItems(UserID, folderid, this.ClientID, removeitemlist, "sent");
                            break;
                        default:
                            Connection.RemovePersonalFolderItems(UserID, folderid, this.ClientID, removeitemlist, "friends");
                            break;
                    }
                    this._nodeid = folderid;
                    break;

                case "addfolder":
                    this._showdirectory = eDisplayMode.Directory;
                    string fName = EkFunctions.HtmlEncode(PostBackData[this.ClientID + "_fName"]);
                    // The name is HTML-encoded. The description is URL-encoded and then
                    // HTML-encoded, and the cap counts the encoded text, so a space costs one
                    // character (+) and an é six (%c3%a9).
                    string fDesc = EkFunctions.HtmlEncode(System.Web.HttpUtility.UrlEncode(PostBackData[this.ClientID + "_fDesc"]));
                    if (fDesc != null && fDesc.Length > this._imaxdesclength)
                    {
                        fDesc = fDesc.Substring(0, this._imaxdesclength);
                    }
                    Connection.AddPersonalFolder(folderid, fName, fDesc);
                    this._nodeid = folderid;
                    break;

                case "changesort":
                    // changesort requires __sort to be present, while the other actions read it
                    // only when it is there.
                    this._showdirectory = (eDisplayMode)Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString());
                    break;
                case "loaddir":
                    this._showdirectory = eDisplayMode.Directory;
                    this._nodeid = folderid;
                    break;
                case "editfolder":
                    this._showdirectory = eDisplayMode.Directory;
                    // The folder edited is the one in __ecmid, while the view afterwards opens the
                    // directory id posted as fDirId_<ClientID>.
                    long eFdirId = Convert.ToInt64(PostBackData["fDirId_" + this.ClientID]);
                    string eFName = EkFunctions.HtmlEncode(PostBackData["fName_" + this.ClientID]);
                    string eFDesc = EkFunctions.HtmlEncode(System.Web.HttpUtility.UrlEncode(PostBackData["fDesc_" + this.ClientID]));
                    Connection.EditPersonalFolder(folderid, eFName, eFDesc);
                    this._nodeid = eFdirId;
                    break;
                case "removefolder":
                    // The item list for this action is read from the _itemlist key.
                    string rFolderItemlist = PostBackData["_itemlist"];
                    this._showdirectory = eDisplayMode.Directory;
                    if (CanEdit())
                        Connection.RemovePersonalFolderItems(UserID, folderid, this.ClientID, rFolderItemlist, "friends");
                    this._nodeid = folderid;
                    break;
                default:
                    // Paging and plain loads land here. They keep the requested mode and folder
                    // and carry the selection from __selusers into _selectUsers.
                    if (PostBackData["__sort"] != null)
                    {
                        this._showdirectory = (eDisplayMode)Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString());
                    }
                    this._nodeid = folderid;
                    this.hdnPageIndex = "<input type=\"hidden\" id=\"" + this.ClientID + "_pageindex\" value=\"" + pageindex + "\">";
                    this._selectUsers = (PostBackData["__selusers"] != null) ? PostBackData["__selusers"].ToString() : "";
                    break;
            }

            Fill();
            // Suppose removing the only item on page 3 leaves that page empty. The page number in
            // eventArgs drops to 2 and PostBackData is re-parsed for markup. When a previous page
            // exists, Text is cleared so Fill builds page 2. On page 1 no second build happens,
            // and the empty result is returned.
            if (_Friends != null && _Friends.Length < 1)
            {
                eventArgs = eventArgs.Replace("__ecmcurrentpage=" + Convert.ToString(_currentPage), "__ecmcurrentpage=" + Convert.ToString(_currentPage - 1));
                PostBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);
                if (pageindex > 1)
                {
                    pageindex -= 1;
                    _currentPage -= 1;
                    this.Text = "";
                    Fill();
                }
            }
            // Text and the hidden page-index input are URL-encoded separately and concatenated,
            // and callbackwrap is then cleared.
            _callbackresult = Markup.UrlEncode(Text) + Markup.UrlEncode(hdnPageIndex);
            this.callbackwrap = false;
        }
        #endregion
    }
}
