/*
 * Builds a bar of social action links for a content item, user or community group, and answers the
 * AJAX callbacks that the client-side bar sends back. Fill checks the feature license and then
 * calls ReadAll, which resolves the target object ID, looks up the viewer's relationship to that
 * object through Connection, and turns the comma-separated Items list into SocialBarItem objects.
 * Those objects are HTML-encoded in place and cached for anonymous visitors. BuildOutput renders
 * them either through a custom XSLT fed by CreateXml or through GetDefaultDisplayString, then
 * substitutes the path placeholders. Much state is shared through instance fields (_Items,
 * _strings, _currentURL, the path strings), so GetStrings must run right before each item is
 * constructed, and ReadAll must run before anything reads _Items. RaiseCallbackEvent serves
 * content previews in markup mode, logs clicks to analytics and raises SocialBarClick, and forces
 * a Fill for any other request.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Design;
    using System.IO;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls.WebParts;
    using System.Xml;
    using Jallavik.Cms;
    using Jallavik.Cms.API;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;
    using Jallavik.Cms.DataIO.LicenseManager;
    using CMSSocialBarTypes = Jallavik.Cms.Common.EkEnumeration.CMSSocialBarTypes;

    /// <summary>
    /// An IIS server control displaying a social bar for a content item, user or group.  
    /// <b> Example: </b>  
    /// <ASPRMSocialBar ID=ServerControl1 RUNAT="SERVER" /> 
    /// </summary>
    [DefaultProperty("DefaultObjectID"), ToolboxData("<{0}:SocialBar runat=server></{0}:SocialBar>")]
    public class SocialBar : Jallavik.Cms.Controls.EkXsltWebPart, ICallbackEventHandler
    {
        /// <summary>
        /// Backing field for DisplayXslt. The constructor seeds it with the placeholder text, which
        /// BuildOutput treats the same as an empty string, meaning "use the built-in HTML".
        /// </summary>
        private string displayxslt = string.Empty;
        /// <summary>
        /// Cache lifetime in seconds. ReadAll passes it to Cache.PutCache for both the item array
        /// and its "_p" companion entry, and RaiseCallbackEvent passes it to GetContentToShow.
        /// </summary>
        private double cacheInterval;
        #region Enumerations

        /// <summary>
        /// Selects how GetMessagingUrl shapes the messaging URL. User and Admin append a pmessage
        /// query with the target id. Group adds nothing beyond the optional return code.
        /// </summary>
        private enum MessagingItemType
        {
            User,
            Admin,
            Group,
        }
        #endregion

        #region Events

        /// <summary>SocialBarClick is raised when the server receives an AJAX callback
        /// because an item on the client-side SocialBar was clicked.</summary>
        public event EventHandler<SocialBarClickEventArgs> SocialBarClick;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the SocialBar class
        /// </summary>
        public SocialBar()
        {
            // BuildOutput compares this placeholder case-insensitively. While DisplayXslt still
            // holds it, the default HTML from GetDefaultDisplayString is used instead of an XSLT
            // transform.
            displayxslt = ("(Path To Custom Xslt)");
            // "Use Default" reaches RegisterCSS through Stylesheet, together with the path of the
            // built-in socialbar.css as the fallback file.
            this._cssfile = "Use Default";
        }

        #endregion

        #region Attributes

        /// <summary>
        /// RenderContents and ToString choose between Wrap(Text) and the raw Text based on this
        /// flag. Wrap in this class returns its input unchanged, so both choices currently write
        /// the same string.
        /// </summary>
        private bool WrapMe = true;

        /// <summary>
        /// the xslt used to draw the item
        /// </summary>
        /// <seealso cref="DefaultData"/>
        [
        Bindable(true), Category("Jallavik"),
        DefaultValue("(Path To Custom Xslt)"),
        TypeConverter(typeof(XsltSocialBarTypeConverter)),
        Description("The Xslt to use to render the control (optional)"),
        Personalizable
        ]
        public override string DisplayXslt
        {
            get { return displayxslt; }
            // Only a real change marks the control dirty and re-runs DesignTimeFill. Assigning the
            // same path again does not trigger a rebuild.
            set { if (displayxslt != value) { SetDirty(); displayxslt = value; DesignTimeFill(); } }
        }

        /// <summary>Gets or sets the path to the css file that the control uses to render itself.
        /// It can be either "Use Default", "None", or a full path to your own Css.</summary>
        /// <value>string</value>
        [
        Bindable(true), 
        Category("Jallavik"), 
        DefaultValue("Use Default"), 
        TypeConverter(typeof(CssTypeConverter)),
        Description("Sets the Css for the control.  Select either 'Use Default', 'None', or enter a path to a custom Css file."),
        Personalizable
        ]
        public string Stylesheet
        {
            // Unlike most setters here, this one does not mark the control dirty. The value is
            // only read by RegisterCssTag, which OnInit calls.
            get { return _cssfile; }
            set { _cssfile = value; }
        }

        /// <summary>
        /// the url to use for invite pm, should include {2} for the object id, {3} for object type
        /// </summary>
        [
        Bindable(true), 
        Category("Jallavik"), 
        DefaultValue(""),
        Description("The URL to use for the Invite item. {2} is the object id and {3} is the object type. If for a group and left blank, will show the group invite window.")
        ]
        public string InviteURL
        {
            get
            {
                // A non-empty value makes ReadAll add an "invite" item that navigates to this URL.
                // An empty string leaves the invite item out, whatever the Items list says.
                return this._InviteURL;
            }
            set
            {
                this._InviteURL = value;
            }
        }

        /// <summary>
        /// Sets the URL to use for private messaging.
        /// </summary>
        /// <example>
        /// <asp:SocialBar runat="server" ObjectType="user" MessagingURL="/Workarea/Defaultservices.aspx" />
        /// </example>
        [
        Bindable(true), 
        Category("Jallavik"), 
        DefaultValue(""),
        Description("The URL where the messaging control is.")
        ]
        public string MessagingURL
        {
            get
            {
                // An empty string suppresses both private-message items in ReadAll. A non-empty
                // value is extended by GetMessagingUrl with the target id.
                return this._messagingURL;
            }
            set
            {
                this._messagingURL = value;
            }
        }

        /// <summary>
        /// the ID for the object that the default is on
        /// </summary>
        [
        Bindable(true), 
        Category("Jallavik"), 
        DefaultValue(0),
        Description("The ID for the object that the social bar will be drawn for.")
        ]
        public long DefaultObjectID
        {
            // ObjectID falls back to this value at design time, when Static is true, or when the
            // query string yields 0.
            get { return _ObjectID; }
            // Changing the id marks the control dirty, so the next Fill rebuilds the items for the
            // new object.
            set { if (_ObjectID != value) { _ObjectID = value; SetDirty(); DesignTimeFill(); } }
        }
        private long _ObjectID = 0;

        /// <summary>
        /// Comma separated list of buttons to draw
        /// </summary>
        [
        Bindable(true), 
        Category("Jallavik"), 
        DefaultValue("Addto, Email, Digg, Delicious, Print, Twitter, FaceBook"),
        Description("Comma separated list of the items for the social bar.")
        ]
        public string Items
        {
            // ReadAll splits this text on commas, then lowercases and trims each entry. For
            // example, "Addto, Email" is matched as "addto" and "email". Names that match no case
            // in ReadAll produce no item.
            get { return _Buttons; }
            set { if (_Buttons != value) { _Buttons = value; SetDirty(); DesignTimeFill(); } }
        }
        /// <summary>
        /// Default button set. Only entries whose conditions hold in ReadAll actually appear. For
        /// example, addto needs a logged-in viewer and a resolvable object.
        /// </summary>
        private string _Buttons = "Addto, Email, Digg, Delicious, Print, Twitter, FaceBook";

        /// <summary>Check for dynamic object parameter - if used, the object that the social bar is drawn for is replaced with this</summary>
        /// <seealso cref="Jallavik.Cms.Controls.DynamicContentIDTypeConverter"/><value></value>
        [
            Bindable(true), 
            Category("Jallavik"),
            DefaultValue(""), 
            TypeConverter(typeof(DynamicContentIDTypeConverter)), 
            Description("Checks the QueryString for this value and uses that value when specified. Leave blank to always use the default object ID."), 
            Personalizable
        ]
        public string DynamicObjectParameter
        {
            get { return _ObjectParameter; }
            set
            {
                // The name is validated with CheckForSpecialChars before it is stored. The setter
                // does not mark the control dirty.
                this.CheckForSpecialChars("DynamicObjectParameter", value);
                _ObjectParameter = value;
            }
        }
        /// <summary>
        /// Empty means Static is true, so ObjectID ignores the query string and uses
        /// DefaultObjectID.
        /// </summary>
        private string _ObjectParameter = string.Empty;

        /// <summary>
        /// Gets/Sets the type of object the social bar is for.
        /// </summary>
        [
            Bindable(true),
            Category("Jallavik"),
            DefaultValue(CMSSocialBarTypes.Content),
            Personalizable(),
            WebBrowsable(true),
            WebDisplayName("Order"),
            WebDescription("Order"),
            Description("The type of the object that the social bar will be drawn for.")
        ]
        public CMSSocialBarTypes ObjectType
        {
            get { return _ObjectType; }
            // The object type drives which labels GetStrings picks, which lookups ReadAll
            // performs, and part of the cache key built by GetIdentifier.
            set { if (_ObjectType != value) { _ObjectType = value; SetDirty(); DesignTimeFill(); } }
        }
        private CMSSocialBarTypes _ObjectType = CMSSocialBarTypes.Content;

        /// <summary>
        /// back end code drives caching, set to 0 to have no caching or if you get "count is negative" errors
        /// </summary>
        [
        Bindable(true), 
        Category("Jallavik"), 
        DefaultValue(0), 
        Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
        Personalizable
        ]
        public virtual double CacheInterval
        {
            get { return cacheInterval; }
            // A changed interval marks the control dirty. Entries already cached keep the lifetime
            // they were written with.
            set { if (cacheInterval != value) { cacheInterval = value; SetDirty(); DesignTimeFill(); } }
        }

        /// <summary>
        /// Backing field for IncludeIcons. ReadAll forces it to true in markup mode, and the
        /// showcontent callback does the same, overriding the property value.
        /// </summary>
        private bool _UseIcons = true;
        /// <summary>
        /// Determines whether or not to display an icon for each social bar item.
        /// </summary>
        [
        Browsable(true),
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(true),
        Description("Determines whether or not to display an icon next to your navigation lists."),
        Personalizable
        ]
        public bool IncludeIcons
        {
            get
            {
                return _UseIcons;
            }
            set
            {
                if (_UseIcons != value)
                {
                    _UseIcons = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        private string _markupLanguage = "";
        /// <summary>
        /// Gets/Sets the markup filename.  The filename is set relative to the Workarea directory.
        /// </summary>
        /// <example>ContentListMarkup1.ascx</example>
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
                // Unlike the other setters, this marks the control dirty on every assignment, even
                // when the value does not change. ReadAll and RaiseCallbackEvent use a non-empty
                // value to switch to markup rendering.
                SetDirty();
                _markupLanguage = value;
                this.DesignTimeFill();
            }
        }

        private static object _OnDataSourceChanged = new object();
        private string _cssfile = "";
        /// <summary>
        /// Filled by RaiseCallbackEvent and returned by GetCallbackResult. ASP.NET calls these two
        /// in that order for each client callback.
        /// </summary>
        private string _callbackresult = "";
        /// <summary>
        /// Loaded by LoadTemplate in ReadAll when no markup file is set. Whether it contains "div"
        /// decides between list markup and table markup.
        /// </summary>
        private string _socialbarTemplate = "";
        /// <summary>
        /// Cache key computed by IsCached. ReadAll reads from and writes to the cache under this
        /// key, and also under the key plus "_p".
        /// </summary>
        private string _identifier = "";
        /// <summary>
        /// Set by RaiseCallbackEvent so that Fill rebuilds even when the control is not dirty.
        /// </summary>
        private bool _ExecuteFillOnCallBack;
        /// <summary>
        /// Running index passed as {1} to the markup repeater. It starts at 1 and is incremented
        /// only after an item formats successfully, and it is never reset between fills on the same
        /// instance.
        /// </summary>
        private int CurrentItemIndex = 1;
        private string _Title = string.Empty;
        /// <summary>
        /// Absolute URL shared by all items built in ReadAll. For content that has a quick link,
        /// ReadAll overwrites it with that link.
        /// </summary>
        private string _currentURL = string.Empty;
        private string _appimgpath = string.Empty;
        /// <summary>
        /// Guard used by ValidateItem, so that it calls Fill at most once per instance.
        /// </summary>
        private bool HasCalledValidate = false;
        /// <summary>
        /// Set in the finally block of CreateXml. It stops CreateXml from calling Fill again when
        /// _Items is still null.
        /// </summary>
        private bool HasCalledCreateXml = false;
        private string _InviteURL = "";
        private string _messagingURL = "";
        /// <summary>
        /// Either the full request parameters (set in ReadAll) or the parsed callback arguments
        /// (set in RaiseCallbackEvent). It is handed to Markup.ReadMarkup.
        /// </summary>
        private System.Collections.Specialized.NameValueCollection PostBackData = null;
        private string _applpath = "";
        private string _imgpath = "";
        private MarkupData _markupdata;
        /// <summary>
        /// Scratch array that GetStrings overwrites before each item is built. Its layout depends
        /// on the button: eight entries for addto, four for email, two for most others.
        /// </summary>
        private string[] _strings = new string[0];
        /// <summary>
        /// Null until ReadAll builds the items or takes them from the cache. Cached arrays are
        /// shared by reference with later requests.
        /// </summary>
        private Jallavik.Cms.SocialBarItem[] _Items = null;
        private bool _IsMember = false;
        /// <summary>
        /// Favorite link id found by title and URL when ObjectID is 0. A value above 0 sets
        /// _iMember to 1.
        /// </summary>
        private long _IsFavoriteLinkID = 0;
        /// <summary>
        /// Numeric relationship status handed to AddToLink. It is the friend status or the group
        /// member status as an integer, or 0/1 for content favorites.
        /// </summary>
        private int _iMember = 0;
        private Jallavik.Cms.Common.EkEnumeration.FriendStatus _FriendStatus;
        #endregion
        #region Private Methods

        /// <summary>
        /// Retrieves strings for the given item.
        /// </summary>
        /// <param name="btn">item to get strings for</param>
        private void GetStrings(string btn)
        {
            // Writes its result into _strings instead of returning it. Each case stores the
            // text/tooltip pairs that the matching item constructor in ReadAll expects.
            string _addText = "";
            string _addToolTip = "";
            string _removeText = "";
            string _removeToolTip = "";
            string _requestCancelText = "";
            string _requestCancelToolTip = "";
            string _acceptreqText = "";
            string _acceptreqToolTip = "";
            switch (btn)
            {
                // For addto, the eight entries are ordered as add, remove, cancel-request and
                // accept-request, each as a text then tooltip pair. For content, only the add and
                // remove pairs are filled and the last four stay empty strings.
                case "addto":
                    switch (this.ObjectType)
                    {
                        case CMSSocialBarTypes.Content:
                            _addText = GetMsg("lbl add fav", "Add to Favorites");
                            _addToolTip = _addText;
                            _removeText = GetMsg("lbl remove fav", "Remove favorite");
                            _removeToolTip = _removeText;
                            break;
                        case CMSSocialBarTypes.User:
                            _addText = GetMsg("lbl add friend", "Add as Friend");
                            _addToolTip = _addText;
                            _removeText = GetMsg("lbl remove friend", "Remove From Friends");
                            _removeToolTip = _removeText;
                            _requestCancelText = GetMsg("lbl remove friend req", "Cancel Friend Request");
                            _requestCancelToolTip = _requestCancelText;
                            _acceptreqText = GetMsg("lbl approve friend req", "Accept Friend Request");
                            _acceptreqToolTip = _acceptreqText;
                            break;
                        case CMSSocialBarTypes.CommunityGroup:
                            _addText = GetMsg("lbl join group", "Join Group");
                            _addToolTip = _addText;
                            _removeText = GetMsg("lbl leave group", "Leave Group");
                            _removeToolTip = _removeText;
                            _requestCancelText = GetMsg("lbl cgroup cancel join req", "Cancel Request to Join");
                            _requestCancelToolTip = _requestCancelText;
                            _acceptreqText = GetMsg("lbl accept cgrp inv", "Accept Invitation");
                            _acceptreqToolTip = _acceptreqText;
                            break;
                    }
                    // The array is built after the inner switch, so an ObjectType not handled
                    // there still yields eight empty strings.
                    _strings = new string[] { _addText, _addToolTip, _removeText, _removeToolTip, _requestCancelText, _requestCancelToolTip, _acceptreqText, _acceptreqToolTip };
                    break;

                case "privatemessageuser":
                    _strings = new string[] { GetMsg("lbl social bar pm", "Private Message"), GetMsg("alt social bar pm", "Private Message") };
                    break;

                case "privatemessageadmin":
                    _strings = new string[] { GetMsg("lbl social bar pm group admin", "Private Message Admin"), GetMsg("alt social bar pm group admin", "Private Message Admin") };
                    break;

                case "privatemessagegroup":
                    _strings = new string[] { GetMsg("lbl social bar pm group", "Private Message Group"), GetMsg("alt social bar pm group", "Private Message Group") };
                    break;

                // invite and groupinvite share the same resource key for both the text and the
                // tooltip.
                case "invite":
                    _addText = GetMsg("lbl invite to join", "Invite");
                    _addToolTip = GetMsg("lbl invite to join", "Invite");
                    _strings = new string[] { _addText, _addToolTip };
                    break;

                case "groupinvite":
                    _addText = GetMsg("lbl invite to join", "Invite");
                    _addToolTip = GetMsg("lbl invite to join", "Invite");
                    _strings = new string[] { _addText, _addToolTip };
                    break;

                case "email":
                    _addText = GetMsg("lbl social bar email text", "Email");
                    _addToolTip = GetMsg("lbl social bar email tooltip", "Email This");
                    // The third entry is the literal "{1}", and the fourth is a body template
                    // containing "{0}". Both are kept as format placeholders here rather than
                    // resolved.
                    _removeText = "{1}";
                    _removeToolTip = GetMsg("lbl social bar email body", "Hi, check out this: {0}");
                    _strings = new string[] { _addText, _addToolTip, _removeText, _removeToolTip };
                    break;

                case "digg":
                    _strings = new string[] { GetMsg("lbl social bar digg", "Digg"), GetMsg("alt social bar digg", " Digg") };
                    break;

                // These buttons leave _strings as it was. Their item constructors in ReadAll take
                // no strings argument.
                case "google":
                    break;

                case "furl":
                    break;

                case "redd":
                    break;

                case "delicious":
                    _strings = new string[] { GetMsg("lbl social bar delicious", "Delicious"), GetMsg("alt social bar delicious", " Delicious") };
                    break;

                case "technorati":
                    break;

                case "yahoo":
                    break;

                case "print":
                    _addText = GetMsg("lbl social bar print text", "Print");
                    _addToolTip = GetMsg("lbl social bar print tooltip", "Print This");
                    _strings = new string[] { _addText, _addToolTip };
                    break;

                case "twitter":
                    _strings = new string[] { GetMsg("lbl social bar twitter", "Twitter"), GetMsg("alt social bar twitter", " Twitter") };
                    break;
                case "facebook":
                    _strings = new string[] { GetMsg("lbl social bar facebook", "FaceBook"), GetMsg("alt social bar facebook", "FaceBook") };
                    break;
            }
        }

        private string GetMsg(string resourcestring, string dfltstring)
        {
            // At design time there is no resource API, so the built-in default text is returned.
            // At run time the resource lookup is used and the default is ignored.
            return (DesignTime ? dfltstring : ((Jallavik.Cms.CommonApi)Connection.api).EkMsgRef.GetMessage(resourcestring));
        }

        /// <summary>
        /// makes sure the items have been read before doing work with them
        /// </summary>
        private void ValidateItem()
        {
            // HasCalledValidate limits this to one Fill, even if _Items stays null afterwards (for
            // example, when the feature is locked).
            if ((_Items == null) && (!HasCalledValidate))
            {
                HasCalledValidate = true;
                Fill();
            }
        }

        /// <summary>
        /// Checks the current querystring using the parameter name, and returns the requested item id. Returns 0 if not found
        /// </summary>
        /// <returns>long</returns>
        private long GetObjectParameter()
        {
            try
            {
                // The lowercase name "id" is special: it reads the "ekfrm" query value when that
                // value is present.
                if ("id" == DynamicObjectParameter.ToLowerInvariant() && this.Page.Request.QueryString["ekfrm"] != null)
                {
                    return System.Convert.ToInt64(this.Page.Request.QueryString["ekfrm"]);
                }
                else if (this.Page.Request.QueryString[DynamicObjectParameter] != null)
                {
                    return System.Convert.ToInt64(this.Page.Request.QueryString[DynamicObjectParameter]);
                }
                else
                {
                    return 0;
                }
            }
            catch
            {
                // A non-numeric or out-of-range value makes the conversion throw, so this returns
                // 0. For example, a query value of "abc" gives 0.
                return 0;
            }
        }

        private string GetIdentifier()
        {
            // Key format: prefix, object id, underscore, then the type value and the language id
            // joined with no separator. For example, id 42, a type value of 2 and language 1033
            // give "socialbar_42_21033".
            return "socialbar_" + ObjectID.ToString() + "_" + _ObjectType.GetHashCode().ToString() + this.LanguageID.ToString();
        }

        protected override bool IsCached()
        {
            // Returns true only outside preview, when the item array is cached and either no user
            // id is found in the cookie or the "_p" flag is false. Its side effect of setting
            // _identifier is what ReadAll depends on.
            bool retVal = false;
            try
            {
                bool haspmessages = false;
                long testUser = 0;

                _identifier = GetIdentifier();
                // ReadAll always writes "_p" as true next to the items, so a logged-in visitor
                // fails the test below and gets items rebuilt for them.
                haspmessages = System.Convert.ToBoolean(Cache.GetCache(_identifier + "_p"));

                HttpCookie ecmCookie = CommonApiBase.GetEcmCookie();
                if (null != ecmCookie)
                {
                    // A missing cookie leaves testUser at 0, so the visitor is treated as
                    // anonymous. A non-numeric user_id throws and is caught, which returns false.
                    testUser = System.Convert.ToInt64(ecmCookie["user_id"]);
                }
                if ((!Preview) && (Cache.GetCache(_identifier) != null))
                {
                    if ((testUser == 0) || (((testUser > 0) && (!haspmessages))))
                    {
                        retVal = true;
                    }
                }
            }
            catch
            {
                retVal = false;
            }
            return retVal;
        }

        private void ReadAll()
        {
           
            Jallavik.Cms.Common.TeasersRequest TeasersRequest = new Jallavik.Cms.Common.TeasersRequest();
            
            // In the designer without a web service there is no data to read. _Items stays null,
            // and later steps fall back to placeholder text.
            if (!CmsConnection.WSExists && DesignTime)
            {
                return;
            }
            //For normal operation, it's running online
            if (!DesignTime)
            {
                // Builds scheme plus host. The port is appended only when it is not 80 and the
                // request authority actually shows a colon, so a default port is left out.
                _currentURL = this.Page.Request.Url.Scheme + Uri.SchemeDelimiter + this.Page.Request.Url.Host;
                if (this.Page.Request.Url.Port.ToString() != "80" && this.Page.Request.Url.Authority.Contains(":"))
                {
                    _currentURL += ":" + this.Page.Request.Url.Port.ToString();
                }
                //if this app is running from a virtual folder…
                if (((CommonApiBase)Connection.api).SitePath != null && ((CommonApiBase)Connection.api).SitePath.Length > 1)
                {
                    _currentURL += ((CommonApiBase)Connection.api).SitePath;
                }
                _currentURL += this.Page.Request.RawUrl.ToString();
                _appimgpath = ((CommonApi)Connection.api).AppImgPath;
                _applpath = ((CommonApi)Connection.api).ApplicationPath;
            }
            else
            {
                //design time uses content folders
                _applpath = Connection.GetApplicationPath();
                _appimgpath = _applpath + "images/application/";
            }

            bool itemsFromCache = false;
            // The cache is consulted only at run time. Calling IsCached first also fills
            // _identifier, which the PutCache calls below need. itemsFromCache tells the encoding
            // loop to skip items that were already encoded.
            if (RunTime && IsCached() && Cache.Cacheable(false))
            {
                _Items = (Jallavik.Cms.SocialBarItem[])Cache.GetCache(_identifier);
                itemsFromCache = (_Items != null);
            }
            // Items are rebuilt when nothing was cached, and in the designer whenever a property
            // change made the control dirty.
            if (_Items == null || (DesignTime && Dirty))
            {
                string _objTitle = "";
                // The meaning of itemsFound differs per type, but it always requires a logged-in
                // viewer at run time. It gates the addto and user private-message items.
                bool itemsFound = false;
                bool isGroupAdmin = false;
                long adminID = 0;
                switch (_ObjectType)
                {
                    // For a user, the friend status sets _IsMember (true only when Approved) and
                    // the numeric _iMember. Items are offered only when the viewer is logged in,
                    // is not the profile owner, and the user record has an id.
                    case CMSSocialBarTypes.User:
                        Jallavik.Cms.UserData userData = new Jallavik.Cms.UserData();
                        if (ObjectID > 0)
                        {
                            userData = Connection.GetUserData(ObjectID);
                        }
                        _Title = (userData != null) ? userData.DisplayName : " ";

                        _FriendStatus = Connection.GetFriendStatus(ObjectID);
                        _IsMember = (_FriendStatus == Jallavik.Cms.Common.EkEnumeration.FriendStatus.Approved) ? true : false;
                        // GetHashCode on an enum returns its underlying integer value. That
                        // integer is the status AddToLink receives.
                        _iMember = _FriendStatus.GetHashCode();

                        if (!DesignTime && Connection.UserID() > 0 && (Connection.UserID() != ObjectID) && (userData != null && userData.Id > 0))
                        {
                            itemsFound = true;
                        }
                        break;
                    // A group the viewer has not joined sets itemsFound. A member or admin sets
                    // isGroupAdmin instead, which is what enables groupinvite.
                    case CMSSocialBarTypes.CommunityGroup:
                        Jallavik.Cms.CommunityGroupData groupData = new Jallavik.Cms.CommunityGroupData();
                        Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus status = EkEnumeration.GroupMemberStatus.None;

                        if (ObjectID > 0)
                        {
                            groupData = Connection.GetCommunityGroupData(ObjectID);
                        }

                        if (groupData != null)
                        {
                            _Title = groupData.Name;
                            // The admin's id is kept so that privatemessageadmin can target the
                            // admin rather than the group.
                            adminID = groupData.GroupAdmin.Id;
                            
                            status = Connection.GetGroupMemberStatus(ObjectID);
                            _iMember = status.GetHashCode();
                            // An Admin status also passes this test, because only Member is
                            // excluded. An admin therefore gets both itemsFound and isGroupAdmin.
                            if (!DesignTime && Connection.UserID() > 0 && groupData != null
                                && groupData.GroupId > 0 && (status != EkEnumeration.GroupMemberStatus.Member))
                            {
                                itemsFound = true;
                            }
                            if (
                                (!DesignTime && Connection.UserID() > 0 && groupData != null
                                    && groupData.GroupId > 0
                                    && ((status == EkEnumeration.GroupMemberStatus.Member) || (status == EkEnumeration.GroupMemberStatus.Admin))
                                )
                            )
                            {
                                // This member is already a member or admin - show them the admin links
                                isGroupAdmin = true;
                            }
                        }
                        break;
                    case CMSSocialBarTypes.Content:
                        _Title = " ";
                        // Favorite status is looked up for any ObjectID, including 0. _iMember
                        // becomes 1 for a favorite and 0 otherwise.
                        _IsMember = Connection.IsContentFavorite(ObjectID);
                        _iMember = _IsMember ? 1 : 0;
                        string _pagetitle = string.Empty;
                        if (ObjectID > 0)
                        {
                            // When ObjectID is positive, a missing content item leaves the title
                            // empty.
                            ContentBase cdata = Connection.GetContentByID(ObjectID);
                            _pagetitle = (cdata != null) ? cdata.Title : string.Empty;
                            // A quick link replaces the shared URL with scheme, host and quick
                            // link only. The port and site path added earlier are dropped for this
                            // object.
                            if (cdata != null && !String.IsNullOrEmpty(cdata.QuickLink))
                            {
                                _currentURL = HttpContext.Current.Request.Url.Scheme + Uri.SchemeDelimiter + HttpContext.Current.Request.Url.Host + cdata.QuickLink;
                            }
                            // The stored title is HTML-decoded here because every item text is
                            // HTML-encoded again later in ReadAll.
                            if (_pagetitle.Length > 0)
                            {
                                _pagetitle = Jallavik.Cms.Common.EkFunctions.HtmlDecode(_pagetitle);
                                _Title = _pagetitle;
                            }
                            else if (cdata != null)
                            {
                                _pagetitle = Connection.GetContentTitle(ObjectID);
                                if (_pagetitle.Length > 0)
                                {
                                    _pagetitle = Jallavik.Cms.Common.EkFunctions.HtmlDecode(_pagetitle);
                                    _Title = _pagetitle;
                                }
                            }
                        }
                        // Content items are offered only to a logged-in viewer and only when a
                        // title was found.
                        if (!DesignTime && Connection.UserID() > 0 && _pagetitle.Length > 0)
                        {
                            itemsFound = true;
                        }
                        // An ObjectID of 0 at run time means the current page itself. The page
                        // title and current URL are used to find an existing favorite link for
                        // logged-in viewers.
                        if (ObjectID == 0 && !DesignTime)
                        {
                            _Title = this.Page.Title;
                            //try to find the id by content path
                            if (Connection.UserID() > 0)
                            {
                                _IsFavoriteLinkID = Connection.GetFavoriteId(_Title, _currentURL);
                                _iMember = (_IsFavoriteLinkID > 0) ? 1 : 0;
                                itemsFound = true;
                            }
                        }
                        break;
                }

                string[] items = { };
                char[] trimchars = { ',' };
                int idx = 0;
                System.Collections.Generic.List<Jallavik.Cms.SocialBarItem> rtn = new System.Collections.Generic.List<Jallavik.Cms.SocialBarItem>();
                // Items are added in the order of the Items text. Duplicated names produce
                // duplicated items.
                foreach (string _btn in this._Buttons.Split(trimchars))
                {
                    string mybtn = _btn.ToLowerInvariant().Trim();
                    Jallavik.Cms.SocialBarItem item = null;

                    // GetStrings must run before the switch so that _strings matches this button
                    // when the constructor reads it.
                    GetStrings(mybtn);
                    switch (mybtn)
                    {
                        case "addto":
                            // The two conditions cover ObjectID greater than 0 and equal to 0 with
                            // identical constructors. A negative ObjectID gives no addto item.
                            if ((itemsFound) && (ObjectID > 0))
                            {
                                item = new Jallavik.Cms.Common.SocialBarItems.AddToLink(_currentURL, _Title, _appimgpath + "bookmarks/", _iMember, ObjectID, ObjectType, this.ClientID, idx, _strings, LanguageID);
                            }
                            if ((itemsFound) && (ObjectID == 0))
                            {
                                item = new Jallavik.Cms.Common.SocialBarItems.AddToLink(_currentURL, _Title, _appimgpath + "bookmarks/", _iMember, ObjectID, ObjectType, this.ClientID, idx, _strings, LanguageID);
                            }
                            break;
                        case "privatemessageuser":
                            // Needs a messaging URL, a User object type and itemsFound, so a
                            // viewer never gets a private-message link to their own profile.
                            if ((_messagingURL != "") && (_ObjectType == CMSSocialBarTypes.User) && (itemsFound))
                            {
                                item = new Jallavik.Cms.Common.SocialBarItems.PMLink(_currentURL, _Title, this.GetMessagingUrl(MessagingItemType.User, ObjectID), "", _appimgpath + "bookmarks/", ObjectID, ObjectType, _strings);
                            }
                            break;
                        case "privatemessageadmin":
                            // Admin messaging needs a known group admin and any logged-in viewer.
                            // It does not depend on itemsFound.
                            if ((_messagingURL != "") && (_ObjectType == CMSSocialBarTypes.CommunityGroup) && (adminID > 0) && (Connection.UserID() > 0))
                            {
                                item = new Jallavik.Cms.Common.SocialBarItems.PMLink(_currentURL, _Title, this.GetMessagingUrl(MessagingItemType.Admin, adminID), "", _appimgpath + "bookmarks/", ObjectID, ObjectType, _strings);
                            }
                            break;
                        case "invite":
                            if (_InviteURL != "")
                            {
                                item = new Jallavik.Cms.Common.SocialBarItems.InviteLink(_currentURL, _Title, _InviteURL, "", _appimgpath + "bookmarks/", ObjectID, ObjectType, _strings);
                            }
                            break;
                        case "groupinvite":
                            // Only members and admins of the group get the invite dialog link. Its
                            // URL asks for the thickbox iframe at 500 by 500.
                            if ((_ObjectType == CMSSocialBarTypes.CommunityGroup) && (isGroupAdmin))
                            {
                                // The querystring uses plain ampersands; the HtmlEncode pass
                                // below encodes NavURL before it is inserted into HTML.
                                item = new Jallavik.Cms.Common.SocialBarItems.InviteLink(_currentURL, _Title, _appPath + "Community/GroupInvite.aspx?groupid=" + ObjectID.ToString() + "&EkTB_iframe=true&height=500&width=500&modal=true", "ek_thickbox", _appimgpath + "bookmarks/", ObjectID, ObjectType, _strings);
                            }
                            break;
                        // The email and sharing links below are created without any login or
                        // object check.
                        case "email":
                            item = new Jallavik.Cms.Common.SocialBarItems.EmailLink(_currentURL, _Title, _appimgpath + "bookmarks/", _strings);
                            break;
                        case "digg":
                            item = new Jallavik.Cms.Common.SocialBarItems.DiggLink(_currentURL, _Title, _appimgpath + "bookmarks/", _strings);
                            break;
                        case "google":
                            item = new Jallavik.Cms.Common.SocialBarItems.GoogleLink(_currentURL, _Title, _appimgpath + "bookmarks/");
                            break;
                        case "furl":
                            item = new Jallavik.Cms.Common.SocialBarItems.FurlLink(_currentURL, _Title, _appimgpath + "bookmarks/");
                            break;
                        case "redd":
                            item = new Jallavik.Cms.Common.SocialBarItems.ReddLink(_currentURL, _Title, _appimgpath + "bookmarks/");
                            break;
                        case "delicious":
                            item = new Jallavik.Cms.Common.SocialBarItems.DeliciousLink(_currentURL, _Title, _appimgpath + "bookmarks/", _strings);
                            break;
                        case "technorati":
                            item = new Jallavik.Cms.Common.SocialBarItems.TechnoratiLink(_currentURL, _Title, _appimgpath + "bookmarks/");
                            break;
                        case "yahoo":
                            item = new Jallavik.Cms.Common.SocialBarItems.YahooLink(_currentURL, _Title, _appimgpath + "bookmarks/");
                            break;
                        case "print":
                            item = new Jallavik.Cms.Common.SocialBarItems.PrintLink(_currentURL, _Title, _appimgpath + "bookmarks/", _strings);
                            break;
                        case "twitter":
                            item = new Jallavik.Cms.Common.SocialBarItems.TwitterLink(_currentURL, _Title, _appimgpath + "bookmarks/", _strings);
                            break;
                        case "facebook":
                            item = new Jallavik.Cms.Common.SocialBarItems.FaceBookLink(_currentURL, _Title, _appimgpath + "bookmarks/", _strings);
                            break;
                    }
                    // idx counts only kept items, so the index given to AddToLink equals its
                    // position in the final array. For example, with "Email, Addto" and both kept,
                    // email is 0 and addto is 1.
                    if (item != null)
                    {
                        item.ObjectID = ObjectID;
                        item.ObjectType = this.ObjectType;
                        rtn.Add(item);
                        idx++;
                    }
                }
                //make an array
                this._Items = rtn.ToArray();
                // Only items built for anonymous visitors are cached. The "_p" value is stored as
                // true so logged-in visitors never reuse them.
                if (RunTime && _Items != null && Cache.Cacheable(false) && !Preview)
                {
                    if (Connection.UserID() == 0)
                    {
                        // The "_p" entry shares the same lifetime as the items, so both expire
                        // together.
                        Cache.PutCache(_identifier, _Items, CacheInterval);
                        Cache.PutCache(_identifier + "_p", true, CacheInterval);
                    }
                }
            }
            // When no item survived, nothing is assembled here. BuildOutput still runs after
            // ReadAll.
            if (_Items == null || _Items.Length == 0)
            {
                return;
            }

            // Markup mode reads the "ListSummary" view from the markup file. Otherwise a template
            // from LoadTemplate frames the list.
            _DisplayText = new StringBuilder();
            if (MarkupLanguage.Length > 0)
            {
                _UseIcons = true;
                // PostBackData set by a callback is kept. Only a normal request falls back to the
                // full request parameters.
                if (PostBackData == null && RunTime)
                {
                    PostBackData = HttpContext.Current.Request.Params;
                }
                _markupdata = Markup.ReadMarkup(MarkupLanguage, "ListSummary", this.Page, PostBackData);
            }
            else
            {
                _socialbarTemplate = LoadTemplate();
                if (_socialbarTemplate.Length > 0)
                {
                    // A template containing "div" produces a ul list, and any other template
                    // produces a table. The same test is repeated for every item and for the
                    // closing tag, so the tags stay paired.
                    if (_socialbarTemplate.IndexOf("div") != -1)
                    {
                        _DisplayText.Append("<ul id=\"" + this.ID + "_ul \">");
                    }
                    else
                    {
                        _DisplayText.Append("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width=\"100%\">");
                    }
                }
            }
            #region HtmlEncode
            // Items are encoded in place. Cached arrays hold the same objects, so items read
            // from the cache are not encoded again.
            try
            {
                // The !itemsFromCache condition skips encoding entirely for cached items, because
                // they were encoded when they were built. Any exception ends the encoding loop
                // silently, leaving later items unencoded.
                for (int i = 0; !itemsFromCache && i < _Items.Length; i++)
                {
                    SocialBarItem si = _Items[i];
                    si.Text = Jallavik.Cms.Common.EkFunctions.HtmlEncode(si.Text);
                    si.ToolTip = Jallavik.Cms.Common.EkFunctions.HtmlEncode(si.ToolTip);
                    si.ImageURL = Jallavik.Cms.Common.EkFunctions.HtmlEncode(si.ImageURL);
                    si.NavOnClick = Jallavik.Cms.Common.EkFunctions.HtmlEncode(si.NavOnClick);
                    si.NavURL = Jallavik.Cms.Common.EkFunctions.HtmlEncode(si.NavURL);
                    si.PageLink = Jallavik.Cms.Common.EkFunctions.HtmlEncode(si.PageLink);
                    si.PageTitle = Jallavik.Cms.Common.EkFunctions.HtmlEncode(si.PageTitle);
                }
            }
            catch { }
            #endregion

            // Each item is formatted separately. A failure records _Error and continues with the
            // next item without advancing CurrentItemIndex.
            for (int i = 0, Length = _Items.Length; i < Length; i++)
            {
                try
                {
                    if (MarkupLanguage.Length > 0)
                    {
                        // Repeater placeholders are {0} server name, {1} running index, {2} text
                        // and {3} tooltip.
                        _DisplayText.Append(string.Format(_markupdata.View[0].Repeater, ServerName, CurrentItemIndex, _Items[i].Text, _Items[i].ToolTip));
                    }
                    else
                    {
                        if (_socialbarTemplate.Length > 0)
                        {
                            if (_socialbarTemplate.IndexOf("div") != -1)
                            {
                                _DisplayText.Append("<li>");
                                // The div template is formatted twice per item, once with the
                                // label "Text" and once with "ToolTip", each followed by the
                                // matching value.
                                _DisplayText.Append(string.Format(_socialbarTemplate, "Text", _Items[i].Text));
                                _DisplayText.Append(string.Format(_socialbarTemplate, "ToolTip", _Items[i].ToolTip));
                                _DisplayText.Append("</li>");
                            }
                            else
                            {
                                _DisplayText.Append(string.Format(_socialbarTemplate, _Items[i].Text, "", ""));
                            }
                        }
                    }
                    CurrentItemIndex++;
                }
                catch (Exception e)
                {
                    _Error = e.ToString();
                }
            }
            if (MarkupLanguage.Length > 0)
            {
                // The repeated list replaces [$ekrepeat] in the outer HTML. Braces in the list are
                // doubled so that string.Format keeps them literal. For example, "{x}" becomes
                // "{{x}}" and then prints as "{x}". ObjectID lands at {16}, and {0} is the server
                // name.
                string List = _DisplayText.ToString();
                _DisplayText.Length = 0;
                _DisplayText.Append(string.Format(_markupdata.View[0].OuterHtml.Replace("[$ekrepeat]", List.Replace("{", "{{").Replace("}", "}}")), ServerName, "", "", "", "", "", ""
                                    , "", "", "", "", "", "", "", "", "", ObjectID, "", "", "", "", "", "", ""));


            }
            else
            {
                if (_socialbarTemplate.Length > 0)
                {
                    // Closes whichever element the same "div" test opened before the items.
                    if (_socialbarTemplate.IndexOf("div") != -1)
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

        #endregion
        #region Properties


        #region ObjectID

        protected long ObjectID
        {
            get
            {
                // Resolution order: the designer uses DefaultObjectID. Otherwise the query value
                // is used when not Static. A result of 0 for a User type falls back to the
                // logged-in user. For example, a User bar with no query value and a default of 0
                // shows the viewer's own profile.
                if (DesignTime)
                {
                    return DefaultObjectID;
                }
                else
                {
                    if (Static)
                    {
                        if (_ObjectType == CMSSocialBarTypes.User && DefaultObjectID == 0)
                        {
                            return Connection.UserID();
                        }
                        else
                        {
                            return DefaultObjectID;
                        }
                    }
                    else
                    {
                        // A missing or invalid query value returns 0, which falls back to the same
                        // rules as the static case.
                        long _tmpId = this.GetObjectIdParameter();
                        if (_tmpId == 0)
                        {
                            if (_ObjectType == CMSSocialBarTypes.User && DefaultObjectID == 0)
                            {
                                return Connection.UserID();
                            }
                            else
                            {
                                return DefaultObjectID;
                            }
                        }
                        else
                        {
                            return _tmpId;
                        }
                    }
                }
            }
        }

        private long GetObjectIdParameter()
        {
            try
            {
                // Reads the query value named by DynamicObjectParameter. Non-numeric or
                // overflowing values are caught and give 0.
                if (this.Page.Request.QueryString[DynamicObjectParameter] != null)
                {
                    return System.Convert.ToInt64(this.Page.Request.QueryString[DynamicObjectParameter]);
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

        #endregion
        /// <summary>
        /// Checks if this is the common type.
        /// </summary>
        protected bool Static
        {
            get
            {
                DynamicContentIDTypeConverter _commonIdConverter = new DynamicContentIDTypeConverter();
                System.ComponentModel.TypeConverter.StandardValuesCollection _values =
                    new System.ComponentModel.TypeConverter.StandardValuesCollection(_commonIdConverter.GetStandardValues());

                // Returns true when the parameter is blank or equals the type converter's second
                // standard value. In either case ObjectID ignores the query string.
                if (_values[1].ToString() == DynamicObjectParameter.Trim() || (DynamicObjectParameter.Trim() == string.Empty))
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

        #region CreateXml

        /// <summary>Populates the Doc class variable (an xml document object model)</summary>
        /// <returns>void, Doc</returns>
        protected override void CreateXml()
        {
            // Fill is attempted only once through this path. The XML is built only while _Doc is
            // still empty, so later calls reuse the same document.
            if (_Items == null && !HasCalledCreateXml)
            {
                Fill();
            }
            try
            {
                if (_Items != null && _Items.Length > 0 && _Doc.InnerXml == "")
                {
                    System.Text.StringBuilder XmlData = new System.Text.StringBuilder();
                    XmlData.Append("<Collection>").AppendLine();
                    XmlData.Append(" <displaymode>").Append(_ObjectType.ToString().ToLower()).Append("</displaymode>").AppendLine();
                    XmlData.Append(" <clientId>").Append(this.ClientID).Append("</clientId>");
                    XmlData.Append(" <appPath>").Append(_applpath).Append("</appPath>");
                    XmlData.Append(" <imgPath>").Append(_appimgpath).Append("</imgPath>");

                    // Item values are appended without XML escaping here. They arrive already
                    // passed through HtmlEncode in ReadAll. The Index element is the zero-based
                    // position in _Items.
                    for (int i = 0; i < _Items.Length; i++)
                    {
                        XmlData.Append("<SocialBarItem>").AppendLine();
                        XmlData.Append(" <Index>" + i.ToString() + "</Index>").AppendLine();
                        XmlData.Append(" <Text>" + _Items[i].Text + "</Text>").AppendLine();
                        XmlData.Append(" <ToolTip>" + _Items[i].ToolTip + "</ToolTip>").AppendLine();
                        XmlData.Append(" <ImageURL>" + _Items[i].ImageURL + "</ImageURL>").AppendLine();
                        XmlData.Append(" <NavOnClick>" + _Items[i].NavOnClick + "</NavOnClick>").AppendLine();
                        XmlData.Append(" <NavURL>" + _Items[i].NavURL + "</NavURL>").AppendLine();
                        XmlData.Append(" <PageLink>" + _Items[i].PageLink + "</PageLink>").AppendLine();
                        XmlData.Append(" <PageTitle>" + _Items[i].PageTitle + "</PageTitle>").AppendLine();
                        XmlData.Append("</SocialBarItem>").AppendLine();
                    }
                    XmlData.Append("</Collection>").AppendLine();
                    _Doc.LoadXml(XmlData.ToString());
                }
                else if (_Items == null || _Items.Length == 0)
                {
                    _Doc.LoadXml("<Collection><displaymode>" + _ObjectType.ToString().ToLower() + "</displaymode></Collection>");
                }
            }
            catch (Exception e)
            {
                _Error = e.ToString();
            }
            finally
            {
                // Set even when building or parsing fails, which prevents CreateXml from
                // re-entering Fill on later calls.
                HasCalledCreateXml = true;
            }
        }

        /// <summary>the xmldoc of the results</summary>
        /// <value>XmlDocument</value>
        public override XmlDocument XmlDoc
        {
            get
            {
                if (DesignTime)
                {
                    // The designer loads a stored empty document once and keeps it, instead of
                    // querying data.
                    if (_Doc.InnerXml.Trim().Length == 0)
                    {
                        _Doc.Load(Connection.GetApplicationPath() + "/empty.xml");
                    }
                }
                else
                {
                    // At run time, reading XmlDoc triggers CreateXml, which may call Fill when no
                    // items exist yet.
                    CreateXml();
                }
                return _Doc;
            }
            set
            {
                // Assigning a document marks the control dirty. CreateXml then leaves a non-empty
                // document untouched.
                SetDirty();
                _Doc = value;
            }
        }

        #endregion

        #region Fill

        /// <summary>
        /// Reads data using the DataFunctions object, converts it to xml, then displays it.
        /// </summary>
        /// <returns>void</returns>
        public override void Fill()
        {

            // The feature license is checked before anything else. A locked feature shows the
            // message as Text in the designer and records it in _Error at run time.
            bool socialBarFeatureEnabled = Connection.IsFeatureEnable(Feature.SocialBar, RunTime);

            if (!socialBarFeatureEnabled)
            {
                if (DesignTime)
                {
                    this.Text = string.Format(Connection.GetMessage("feature locked error"));
                }
                else
                {
                    this._Error = string.Format(Connection.GetMessage("feature locked error"));
                }
                // Clearing Dirty stops every later Fill call from repeating the license message.
                this.Dirty = false;
                return;
            }

            // A rebuild happens when the control is dirty and CallBackCheck allows it, or whenever
            // a callback forced it. ReadAll must run before BuildOutput, because BuildOutput reads
            // _Items and the path fields.
            if ((Dirty && CallBackCheck()) || _ExecuteFillOnCallBack)
            {
                _FillCount++;
                // Title is reset to a single space before each rebuild.
                Title = " ";
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }

        #endregion

        #region Wrap

        /// <summary>
        /// adds wrapping html to the text
        /// </summary>
        /// <param name="Html">html to wrap</param>
        /// <returns>string, wrapped text</returns>
        public override string Wrap(string Html)
        {
            // No wrapper markup is added, so Wrap and the raw Text produce the same output.
            return Html;
        }

        #endregion

		protected override void Render(HtmlTextWriter writer)
		{
			// In markup mode the callback reference is requested only for its side effect of
			// wiring the page's callback script. The returned string is not used.
			if (this.RunTime && !this.Page.IsCallback && this.MarkupLanguage != "")
			{
				this.Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
			}

			base.Render(writer);
		}

        #region OnInit
        protected override void OnInit(System.EventArgs e)
        {
            // The base class is told not to fill during init. Data is read later, in
            // RenderContents, CreateXml or EkItems.
            DoInitFill = false;
            if (!DesignTime)
            {
                // The paths are captured early so that they are available even when ReadAll is not
                // reached.
                _applpath = ((CommonApi)Connection.api).ApplicationPath;
                _imgpath = ((CommonApi)Connection.api).AppImgPath;
            }
            // jQuery, thickbox and the CSS are registered on every request. The groupinvite item
            // uses the thickbox class to open its dialog.
            RegisterJQueryScript();
            RegisterThickBoxScript();
            RegisterThickBoxCSS();
            RegisterCssTag();
            // Callbacks return only a string, not a page, so script includes are registered only
            // on full page requests.
            if (RunTime && !this.Page.IsCallback && MarkupLanguage != "")
            {
                JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
            }
            if (RunTime && !this.Page.IsCallback)
            {
                this.Page.ClientScript.RegisterClientScriptInclude("SocialBarScript", ((CommonApi)Connection.api).ApplicationPath + "java/socialbar.js");
            }
            base.OnInit(e);
        }
        #endregion

        #region RenderContents

        /// <summary>
        /// Generates content
        /// </summary>
        /// <param name="writer">overrides this</param>
        /// <returns>void, writes HTML to the page</returns>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // Text generated only for this render is cleared afterwards. Text that was already
                // set before rendering is kept.
                bool _clearText = false;
                if (this.Text.Trim() == string.Empty)
                {
                    _clearText = true;
                }
                Fill();
                // A hidden control writes the design-time placeholder naming its ObjectID instead
                // of the bar.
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
                    writer.Write(DesignTimeParse("SocialBar[ObjectID = " + ObjectID + "]"));
                }
                if (_clearText)
                {
                    ClearText();
                }

                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                writer.Write(ErrorNotice);
                _Error = ex.ToString();
            }
        }

        #endregion

        #region BuildOutput

        /// <summary>
        /// Populates the Text class variable
        /// </summary>
        protected override void BuildOutput()
        {
            // Output is built only when Text is empty, so text assigned earlier is never
            // overwritten.
            if (Text.Trim() == string.Empty)
            {
                try
                {
                    // Any value other than empty or the placeholder, compared case-insensitively,
                    // is treated as an XSLT path and rendered from the XML built by CreateXml.
                    if (DisplayXslt != "" && DisplayXslt.ToLower() != "(path to custom xslt)")
                    {
                        CreateXml();
                        Text = Text + GetDisplayString();
                    }
                    else
                    {
                        Text = Text + GetDefaultDisplayString();
                    }

                    // The placeholders are replaced after Markup.UrlEncode runs: [[ekkey]] becomes
                    // the ClientID, [[ekapppath]] the application path and [[ekimgpath]] the image
                    // path.
                    Text = Markup.UrlEncode(Text);

                    Text = Text.Replace("[[ekkey]]", this.ClientID);
                    Text = Text.Replace("[[ekapppath]]", _applpath);
                    Text = Text.Replace("[[ekimgpath]]", _appimgpath);
                    // At design time, empty output is replaced by a placeholder naming the
                    // ObjectID.
                    if (!RunTime && Text.Trim() == string.Empty)
                    {
                        Text = DesignTimeParse("SocialBar[ObjectID = " + ObjectID.ToString() + "]");
                    }
                }
                catch (WsDneException)
                {
                    Text = DesignTimeParse("SocialBar[ObjectID = " + ObjectID.ToString() + "]");
                }
                catch (NullReferenceException)
                {
                    Text = DesignTimeParse("SocialBar[ObjectID = " + ObjectID.ToString() + "]");
                }
                catch (Exception e)
                {
                    Text = DesignTimeParse("SocialBar[ObjectID = " + ObjectID.ToString() + "] - Error");
                    _Error = e.ToString();
                }
            }
        }

        #endregion
        #region ToString

        /// <summary>
        /// Viewable string representation of the server control.
        /// </summary>
        /// <returns>string</returns>
        public override string ToString()
        {
            if (this.WrapMe)
            {
                // Same choice as in RenderContents. Wrap here returns Text unchanged.
                return Wrap(this.Text);
            }
            else
            {
                return this.Text;
            }
        }

        #endregion

        #region SuppressWrapperTags
        /// <summary>
        /// Backing field for SuppressWrapperTags. It is only changed through the property setter,
        /// which marks the control dirty when the value changes.
        /// </summary>
        private bool _suppressWrapperTags = false;

        /// <summary> Use this flag when we want to suppress wrapper tags for the control. </summary>
        public override bool SuppressWrapperTags
        {
            get { return _suppressWrapperTags; }
            set
            {
                if (_suppressWrapperTags != value)
                {
                    _suppressWrapperTags = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }
        #endregion

        #region RegisterCssTag
        protected void RegisterCssTag()
        {
            if (RunTime)
            {
                // Registration happens only at run time. Stylesheet selects the default file, no
                // file, or a custom path.
                RegisterCSS(this.Stylesheet, "socialbar", Connection.GetApplicationPath() + "csslib/socialbar.css");
            }
        }
        #endregion

        /// <summary>
        /// get the default html formatting. This should be the only code that needs to change when doing a custom display xslt
        /// </summary>
        /// <returns>formatted display</returns>
        private string GetDefaultDisplayString()
        {
            // The output is hidden inputs holding both paths, a script that registers this
            // instance with the client-side bar, and then a ul whose id matches the script's id so
            // the client code can find it.
            System.Text.StringBuilder sbReturnValue = new System.Text.StringBuilder(100);
            sbReturnValue.Append("<input type=\"hidden\" name=\"ekapppath\" id=\"ekapppath\" value=\"" + _applpath + "\"/>").AppendLine();
            sbReturnValue.Append("<input type=\"hidden\" name=\"ekimgpath\" id=\"ekimgpath\" value=\"" + _appimgpath + "\"/>").AppendLine();
            string _jsInstance = this.ClientID + "socialbar";
            sbReturnValue.AppendLine("<script type=\"text/javascript\">");
            sbReturnValue.AppendLine("<!--");
            sbReturnValue.AppendLine("try {");
            sbReturnValue.Append("\tJallavik.SocialBar.add(")
                        .AppendLine();
            sbReturnValue.Append("\t{\tid: \"").Append(_jsInstance).AppendLine("\"");
            sbReturnValue.Append("\t,\tuniqueCallbackId: \"").Append(this.UniqueID).AppendLine("\"");
            // The callback id, language, object id and object type are the values the client sends
            // back with a click.
            sbReturnValue.Append("\t,\tlanguageId: ").Append(this.LanguageID).AppendLine();
            sbReturnValue.Append("\t,\tobjectId: \"").Append(this.ObjectID).AppendLine("\"");
            sbReturnValue.Append("\t,\tobjectType: \"").Append(this.ObjectType).AppendLine("\"");
            sbReturnValue.Append("\t});").AppendLine();
            sbReturnValue.AppendLine("} catch (ex) { }");
            sbReturnValue.AppendLine("// -->");
            sbReturnValue.AppendLine("</script>");
            sbReturnValue.Append("<ul class=\"ekSocialBar\" id=\"").Append(_jsInstance).Append("\">").AppendLine();

            for (int i = 0; i < _Items.Length; i++)
            {
                // The button name is the item's runtime type name without the namespace prefix and
                // without "Link". For example, AddToLink becomes "AddTo", giving the li class
                // "ekSocialBarAddTo". This assumes every item type lives in that namespace and
                // ends in Link.
                string buttonName = _Items[i].GetType().ToString().Substring("Jallavik.Cms.Common.SocialBarItems.".Length);
                // The class name is XLink, strip the "Link" from the name.
                buttonName = buttonName.Substring(0, buttonName.Length - "Link".Length);
                sbReturnValue.Append("\t<li class=\"ekSocialBar" + buttonName)
                        .Append("\" id=\"").Append(this.ClientID + "_sbli_" + i.ToString())
                        .Append("\"> ").AppendLine();
                // For AddTo the icon sits before the anchor, while other items put it inside. The
                // _sbli_, _sbimg_ and _sbh_ ids carry the item index, so client script can address
                // each part.
                if (("AddTo" == buttonName) && _UseIcons)
                {
                    sbReturnValue.Append("<img alt=\"").Append(_Items[i].ToolTip).Append("\" title=\"").Append(_Items[i].ToolTip)
                        .Append("\" src=\"").Append(_Items[i].ImageURL)
                        .Append("\" id=\"" + this.ClientID + "_sbimg_" + i.ToString() + "\" /> ")
                        .AppendLine();
                }
                sbReturnValue.Append("\t\t<a");

                if (_Items[i].NavTarget != "")
                {
                    sbReturnValue.Append(" target=\"").Append(_Items[i].NavTarget).Append("\"");
                }
                if (_Items[i].NavClass != "")
                {
                    sbReturnValue.Append(" class=\"").Append(_Items[i].NavClass).Append("\"");
                }
                sbReturnValue.Append(" title=\"").Append(_Items[i].ToolTip).Append("\"")
                    .Append(" id=\"" + this.ClientID + "_sbh_" + i.ToString() + "\"");
                // An item without a URL gets "#", so the anchor stays clickable for its onclick
                // handler.
                if (_Items[i].NavURL == "")
                {
                    sbReturnValue.Append(" href=\"#\"");
                }
                else
                {
                    sbReturnValue.Append(" href=\"").Append(_Items[i].NavURL).Append("\"");
                }
                // Click handlers are written only at run time, so the designer preview carries no
                // script.
                if (_Items[i].NavOnClick != "" && RunTime)
                {
                    sbReturnValue.Append(" onclick=\"").Append(_Items[i].NavOnClick).Append("\"");
                }
                sbReturnValue.Append(">");
                if (_UseIcons && (buttonName != "AddTo"))
                {
                    sbReturnValue.Append("<img alt=\"").Append(_Items[i].ToolTip).Append("\" title=\"").Append(_Items[i].ToolTip)
                        .Append("\" src=\"").Append(_Items[i].ImageURL)
                        .Append("\" id=\"" + this.ClientID + "_sbimg_" + i.ToString() + "\" /> ")
                        .AppendLine();
                }
                sbReturnValue.Append("<span>");
                sbReturnValue.Append(_Items[i].Text);
                sbReturnValue.Append("</span>");
                sbReturnValue.Append("</a>").AppendLine();
                sbReturnValue.Append("\t</li>").AppendLine();
            }
            sbReturnValue.Append("</ul>").AppendLine();
            return sbReturnValue.ToString();
        }
        #region private messaging url
        private string GetMessagingUrl(MessagingItemType itemType, long itemId)
        {
            // For example, "/msg.aspx" for user 7 becomes "/msg.aspx?g=pmessage&uid=7". A URL that
            // already has "?" gets "&g=pmessage&uid=7" instead. An empty messaging URL is returned
            // as-is.
            string _url = this._messagingURL;
            if (_url != "")
            {
                if (((itemType == MessagingItemType.User) || (itemType == MessagingItemType.Admin)))
                {
                    if (_url.IndexOf("?") > -1)
                    {
                        _url = _url + "&g=pmessage&uid=" + itemId.ToString();
                    }
                    else
                    {
                        _url = _url + "?g=pmessage&uid=" + itemId.ToString();
                    }
                }
                // When a redirect is available, AddReturnCode extends the URL.
                if ((_url != "") && (RedirectAvailable()))
                {
                    _url = AddReturnCode(_url);
                }
            }
            return _url;
        }
        #endregion

        /// <summary>
        /// Gets the items to the socialbar.
        /// </summary>
        [
        Bindable(true), Category("Jallavik"),
        Description("A collection of the buttons on the Social Bar."),
        Browsable(false)
        ]
        public SocialBarItem[] EkItems
        {
            get
            {
                // Fill runs on first access, but it can leave _Items null, for example when the
                // feature is locked or the control is not dirty.
                if (_Items == null)
                {
                    this.Fill();
                }
                return _Items;
            }
        }
        /// <summary>
        /// supports ajax callbacks. Do not call directly.
        /// </summary>
        /// <returns></returns>
        public string GetCallbackResult()
        {
            // The showcontent branch turns wrapping off, so its encoded content is returned
            // unwrapped.
            if (this.callbackwrap == true)
            {
                _callbackresult = Wrap(_callbackresult);
            }
            return _callbackresult;
        }

        /// <summary>
        /// Supports ajax callbacks. Do not call this directly.
        /// </summary>
        /// <param name="eventArgs">query string</param>
        public virtual void RaiseCallbackEvent(string eventArgs)
        {
            // The callback argument is parsed as a query string. A missing __ecmid converts to 0,
            // because Convert.ToInt64 of a null string returns 0.
            _callbackresult = "";
            PostBackData = System.Web.HttpUtility.ParseQueryString(eventArgs);
            long _selectedid = Convert.ToInt64(PostBackData["__ecmid"]);
            string _request = PostBackData["pagerequest"];
            // Setting this flag makes any Fill during this callback rebuild, regardless of Dirty.
            _ExecuteFillOnCallBack = true;
            switch (_request)
            {
                case "bubble":
                case "showcontent":
                    // bubble and showcontent both return a preview of the selected content
                    // formatted with the markup file's ContentFormat.
                    Jallavik.Cms.Common.ContentBase cdata = GetContentToShow(_selectedid, this.LanguageID, this.CacheInterval);
                    if (cdata != null)
                    {
                        this._UseIcons = true;
                        MarkupData markupdata = Markup.ReadMarkup(MarkupLanguage, "ListSummary", this.Page, PostBackData);
                        // The markup path is made relative by removing the physical application
                        // root from the mapped file path.
                        string markuppath = HttpContext.Current.Server.MapPath(MarkupLanguage).Replace(HttpContext.Current.Request.PhysicalApplicationPath, "");
                        // Backslashes in the markup path are doubled for the client script, and
                        // the parameters are pre-encoded as "&amp;".
                        string CtlScages = "&amp;ctlupdateid=" + PostBackData["__ecmdiv"] + "&amp;ctlmarkup=" + markuppath.Replace(@"\", @"\\") + "&amp;cltid=" + this.ClientID + "&amp;ctltype=ListSummary";
                        // Positional arguments: {0} server name, {5} id, {6} language, {7} title,
                        // {9} teaser, {10} html, {11} quick link, {13} content image, {14} status
                        // and {15} folder id, followed by editor names, dates, comment and images
                        // up to {22}.
                        _callbackresult = string.Format(markupdata.ContentFormat, ServerName, "", "", "", "", cdata.Id, cdata.Language, cdata.Title, "", cdata.Teaser, cdata.Html, cdata.QuickLink,
                             cdata.HyperLink, GetContentImage(cdata), Jallavik.Cms.Common.EkFunctions.GetItemStatusEnum(cdata.ContentStatus), cdata.FolderId,
                             cdata.LastEditorLname, cdata.LastEditorFname, cdata.DisplayDateCreated,
                             cdata.DisplayDateModified, cdata.Comment, cdata.Image, cdata.ImageThumbnail);
                        _callbackresult = WrapAjaxToolBar(_callbackresult, cdata, CtlScages);
                        // The result is HTML-decoded and then passed through Markup.UrlEncode
                        // before being returned to the client.
                        _callbackresult = Markup.UrlEncode(HttpUtility.HtmlDecode(_callbackresult));
                        this.callbackwrap = false;
                    }
                    break;
				case "RaiseEvent.SocialBarClick":
					string sSocialBarItem = PostBackData["item"];
					int iLanguageId = Convert.ToInt32(PostBackData["languageId"]);
					long lObjectId = Convert.ToInt64(PostBackData["objectId"]);
					string sObjectType = PostBackData["objectType"];

					// Define the eventName
					string sEventName = string.Format("{0}SocialBar.{1}", sObjectType.ToLower(), sSocialBarItem.ToLower());

					// Log the event for analytics:
					Framework.Analytics.BusinessAnalytics.IAnalyticsEventData eData = Framework.Analytics.BusinessAnalytics.EventLogger.CreateAnalyticsEventData();
					// The click is logged for analytics whether or not anything subscribes to
					// SocialBarClick.
					eData.EventName = sEventName;
					eData.LanguageId = iLanguageId;
					eData.ObjectId = lObjectId;
					Framework.Analytics.BusinessAnalytics.EventLogger.Log(eData);

					// Invoke user event for SocialBarClick:
					if (SocialBarClick != null)
					{
						SocialBarClickEventArgs e = new SocialBarClickEventArgs(lObjectId, ((CommonApiBase)Connection.api).RequestInformationRef);
						e.EventName = sEventName;
						e.ItemClicked = sSocialBarItem;
						// The match against enum names is exact, including letter case. Any other
						// type name falls back to Content.
						if (Enum.IsDefined(typeof(Cms.Common.EkEnumeration.CMSSocialBarTypes), sObjectType))
						{
							e.ObjectType = (Cms.Common.EkEnumeration.CMSSocialBarTypes)Enum.Parse(typeof(Cms.Common.EkEnumeration.CMSSocialBarTypes), sObjectType);
						}
						else
						{
							e.ObjectType = Cms.Common.EkEnumeration.CMSSocialBarTypes.Content;
						}
						e.LanguageId = iLanguageId;
						SocialBarClick(this, e);
					}
					break;

                default:
                    // Any other request rebuilds the bar through Fill, which the flag set above
                    // forces to run. _callbackresult stays empty for these requests.
                    Fill();
                    break;
            }
        }
    }
}
