/*
 * Renders a messaging web part that lists a user's messages or shows a compose form, depending on
 * a mode value read from the query string. Fill checks the community license and, when the control
 * is dirty, runs GetMode and then BuildOutput. BuildOutput gathers request values into the
 * _calCustom attribute list and passes it by reference to Connection.GetMessagingString. It then
 * reads the returned XML, XSL and markup back from that list. In compose mode the markup is split
 * around an editor marker, and an editor control is inserted between two literals. Query values
 * come from the QueryString override when set, otherwise from the request. CreateChildControls
 * adds a hidden recipient picker built around CommunitySearch.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml;

using Jallavik.ContentDesigner;
using Jallavik.Cms;
using Jallavik.Cms.Content;
using Jallavik.Cms.Framework.UI;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Controls the display of messages for users and groups.
    /// </summary>
    [ToolboxData("<{0}:Messaging runat=server></{0}:Messaging>")]
    public class Messaging : EkXsltWebPart
    {
        //private vars
        private long _userid;
        /// <summary>
        /// Set by CheckForPostback in compose mode. It is true only when the posted
        /// recipients-validated hidden field equals "1", and it decides whether the subject and
        /// body are sent and whether an editor is built.
        /// </summary>
        private bool _bPost;
        /// <summary>
        /// Parsed from the DynamicMessageIDParameter value in GetMode. It is sent as "messageid",
        /// and it is also the delete list when the mode value is "delmsg".
        /// </summary>
        private long _messageID;
        /// <summary>
        /// Sent as "usermessageid" only when it is greater than zero, so the default 0 means none.
        /// </summary>
        private long _userMessageID;
        /// <summary>
        /// Read from the folder query parameter, then overridden by a posted hiddenFolderId. The
        /// result is also passed to the loaded editor control.
        /// </summary>
        private long _folderID;
        private bool _jsehtml;
        /// <summary>
        /// Passed to DesignTimeParse to produce the design-time text.
        /// </summary>
        protected string _controlname = "Messaging";
        /// <summary>
        /// Created lazily by AddComSearchControl and reused if that method runs again, so its
        /// settings are reapplied to the same instance.
        /// </summary>
        private CommunitySearch _comSearch;
        private bool _enablePreSearch = false;

        /// <summary>
        /// Built only in compose mode when no validated post is present and the messaging markup is
        /// not empty. It is added to Controls only if the user's editor type selects it or the
        /// other editor fails to load.
        /// </summary>
        private Jallavik.ContentDesigner.ContentDesigner cdEditor;
        /// <summary>
        /// Holds the markup before the editor marker. If the markup contains no marker, its Text is
        /// never set and all the markup goes into litScriptAfterEditor.
        /// </summary>
        private Literal litScriptBeforeEditor;
        /// <summary>
        /// Holds the markup after the editor marker, or all of it when there is no marker. It is
        /// added last, so the output order is before-literal, editor, after-literal.
        /// </summary>
        private Literal litScriptAfterEditor;
        /// <summary>
        /// When set through the QueryString property, GetQueryStringValue,
        /// AddExternalQuerystringValues and GetMessagingString read from this collection before
        /// falling back to the request.
        /// </summary>
        protected NameValueCollection _queryStringParms;
        /// <summary>
        /// Set only when OnPreRender triggered the Fill. RenderContents then calls ClearText after
        /// writing the markup.
        /// </summary>
        private bool _clear = false;
        private EditorBase aEditor;

        /// <summary>
        /// Read only in BuildOutput. When it is non-null and EditorCSS resolves to an empty string,
        /// its StyleSheet supplies the editor stylesheet.
        /// </summary>
        private Jallavik.Cms.DiscussionBoard _Board;
        /// <summary>
        /// Reassigned on every GetEditorType call, so it always reflects the cookie read by the
        /// latest call.
        /// </summary>
        private HttpCookie objCookieObject;
        
        //private properties
        Jallavik.Cms.CustomAttributeList _calCustom = new Jallavik.Cms.CustomAttributeList();
        /// <summary>
        /// Either "messages" or "pmessage", chosen by GetMode. Any other mode value falls back to
        /// "messages".
        /// </summary>
        string _displaymode = "messages";
        /// <summary>
        /// Filled from the URL server variable at runtime and passed to GetMessagingString.
        /// </summary>
        string _urlpath = "";
        /// <summary>
        /// Cache for AppImgPath. It is refilled only while it is empty or null.
        /// </summary>
        string _imgPath = "";


        /// <summary>
        /// ToString passes Text through Wrap only while this is true.
        /// </summary>
        private bool _WrapMe = true; //Page appends the "wrapping" divs.
        /// <summary>
        /// Button groups separated by commas, semicolons and pipes. This value is exposed through
        /// JavascriptEditorToolbar.
        /// </summary>
        private string _jsetoolbar = @"ParagraphMenu,FontFacesMenu,FontSizesMenu,FontForeColorsMenu|Bold,Italic,Underline,Strikethrough;Superscript,Subscript,RemoveFormat|JustifyLeft,JustifyCenter,JustifyRight,JustifyFull;BulletedList,NumberedList,Indent,Outdent;CreateLink,Unlink,InsertRule|Cut,Copy,Paste;Undo,Redo,Print";
        /// <summary>
        /// Appended as the toolButtons query value of the ContentDesigner tools file URL in
        /// BuildOutput.
        /// </summary>
        private string _editortoolbar = "StyleMenu,FontMenu,ParagraphMenu,TextFormatMenu,LinkMenu,ClipBoardMenu,SymbolsMenu,Table";        
        /// <summary>
        /// Used as the ContentDesigner pixel height.
        /// </summary>
        private int _jseheight = 400;
        /// <summary>
        /// Used as the ContentDesigner pixel width.
        /// </summary>
        private int _jsewidth = 625;
        /// <summary>
        /// Sent as the "recipients" value ("friendsonly" or "all") and copied to
        /// CommunitySearch.FriendsOnly.
        /// </summary>
        private bool _friendsOnly = true;
        /// <summary>
        /// AddComSearchControl prefixes this with the site path when it does not already start with
        /// it.
        /// </summary>
        private string _profileUrl = "";
        private string _profileParamName = "id";
        private string _recipientParamName = "uid";
        private string _groupParamName = "gid";

        /// <summary>
        /// When the value is "community.css" (ignoring case and surrounding spaces), the Stylesheet
        /// setter prefixes it with AppCssPath.
        /// </summary>
        private string _stylesheet = string.Empty;

        /// <summary>
        /// When the value is "msguserselect.xsl" (ignoring case and surrounding spaces), the setter
        /// prefixes it with AppXslPath. CommunitySearch receives the result.
        /// </summary>
        private string _userSearchDisplayXslt = string.Empty;

        string cssFilesPath = "";

        /// <summary>
        /// Resolved with ResolveUrl when the editor control is configured. An empty result lets the
        /// board stylesheet apply instead.
        /// </summary>
        private string _EditorCSS = string.Empty;

        /// <summary>
        /// Initializes a new instance of the Messaging class.
        /// </summary>
        public Messaging()
        {
            // Goes through the overridden setter. "Basic Messaging" does not match
            // "messaging.xsl", so no path prefix is added, and BuildOutput treats this name as the
            // built-in template.
            base.DisplayXslt = "Basic Messaging";
            // Matches the default name, so at runtime this becomes AppCssPath() + "Community.css".
            // At design time AppCssPath returns "", so the name stays bare.
            Stylesheet = "Community.css";
            UserSearchDisplayXslt = "MsgUserSelect.xsl";

            // The six parameter names must differ from each other ignoring case.
            // AddExternalQuerystringValues inserts each lowercased name with Hashtable.Add, which
            // throws ArgumentException on a duplicate key.
            DynamicModeParameter = "g";
            DynamicMessageIDParameter = "pm";
            DynamicUserIdParameter = "u";
            DynamicFolderIdParameter = "folder";
            DynamicForwardParameter = "forward";
            DynamicUserMessageIDParameter = "umid";

        }

        /// <summary>
        /// Sets stylesheet to the editor.
        /// </summary>
        [Bindable(false), Category("Jallavik"), DefaultValue(""), Description("Set stylesheet to the editor")]
        public string EditorCSS
        {
            get
            {
                return this._EditorCSS;
            }
            set
            {
                this._EditorCSS = value;
            }
        }

        /// <summary>
        /// Enables you to customize the user interface.
        /// Specify the name and path of the XSLT to use to display the information on the page. 
        /// The path can be relative or absolute. If no value is provided, 
        /// the server control uses the XSLT that is defined in the xslt/BasicCollaboration.xslt 
        /// file to display the information.
        /// </summary>
        /// <example>DisplayXslt = "CustomXslt/UserSelect.xsl"</example>
        [Category("Jallavik"), TypeConverter(typeof(XsltMessagingTypeConverter)), DefaultValue("Basic Messaging")]
        [Description("Determines how information is displayed on the page. Enter the path to the XSL file. It can be relative or absolute. (optional)")]
        public override string DisplayXslt
        {
            set
            {
                // Comparing with the current value means that assigning the same name again does
                // not mark the control dirty and does not refresh the design view.
                if (DisplayXslt != value)
                {
                    SetDirty();
                    DisplayXsltDirty = true;
                    _displayXslt = value;
                    
                    // Only the bare default file name gets the application XSLT folder in front.
                    // For example, "messaging.xsl" becomes AppXslPath() + "messaging.xsl", while a
                    // relative path such as "custom/messaging.xsl" is kept as given.
                    if ("messaging.xsl" == _displayXslt.ToLower().Trim())
                    {
                        _displayXslt = AppXslPath() + _displayXslt;
                    }

                    DesignTimeFill();
                }
            }
            get
            {
                return _displayXslt;
            }
        }

        /// <summary>
        /// Only friends will be available as message recipients.  When false, includes all CMS users
        /// </summary>
        [Category("Jallavik"), DefaultValue(true)]
        [Description("When set to false, includes all CMS users when True only friends will be available as message recipients. True is default.")]
        public bool FriendsOnly
        {
            get { return _friendsOnly; }
            set { _friendsOnly = value; }
        }

        /// <summary>
        /// The profile page or template
        /// </summary>
        [Category("Jallavik"), TypeConverter(typeof(string))]
        [Description("The URL of the profile page template. This page is opened when a user clicks a display name in the Browse Users screen. This allows a user to get additional profile information about the potential message recipient. (Optional)")]
        [DefaultValue("")]
        public string ProfileUrl
        {
            get { return _profileUrl; }
            set { _profileUrl = value; }
        }

        /// <summary>
        /// The QueryString parameter name used to pass the user ID when clicking the display name
        /// </summary>
        [Category("Jallavik"), TypeConverter(typeof(string))]
        [Description("This property identifies the QueryString parameter used to pass the ID of a user to a profile page or location template when a user name is clicked in the Browse User screen. The default is ID. The parameter defined in this property is appended to the QueryString of the path defined in the ProfileUrl property. The default is ID.")]
        [DefaultValue("id")]
        public string ProfileParamName
        {
            get { return _profileParamName; }
            // SetDirty here, as in the two setters below, makes the next Fill pass its Dirty check
            // and rebuild the output with the new parameter name.
            set { _profileParamName = value; SetDirty(); }
        }

        /// <summary>
        /// The parameter name to pass on the querystring, that identifies the recipient of the message (used to prepopulate the to=field)  
        /// </summary>
        [Category("Jallavik"), TypeConverter(typeof(string)), DefaultValue("uid")]
        [Description("The parameter name to pass on the querystring, that identifies the recipient of the message (used to prepopulate the to=field)")]
        public string RecipientParamName
        {
            get { return _recipientParamName; }
            set { _recipientParamName = value; SetDirty(); }
        }

        /// <summary>
        /// The parameter name to pass on the query string, that identifies the group for the message (used to pre-populate the to=field)
        /// </summary>
        [Category("Jallavik"), TypeConverter(typeof(string)), DefaultValue("gid")]
        [Description("The parameter name to pass on the query string, that identifies the group for the message (used to pre-populate the to=field)")]
        public string GroupParamName
        {
            get { return _groupParamName; }
            set { _groupParamName = value; SetDirty(); }
        }

        /// <summary>
        /// Enables you to customize the look of the information displayed on the page. Define the path to a style sheet file to use when formatting the search controls. This is an optional property. If you leave it blank, we use the default style sheet.
        /// </summary>
        /// <example>Stylesheet = "../StyleSheetPath/SampleMsg.css"</example>
        [Category("Jallavik"), DefaultValue("Community.css"), TypeConverter(typeof(string))]
        [Description("Specify the path to a style sheet for use with the server control. The location can be relative or absolute. Leave blank to use the default style sheet.")]
        public string Stylesheet
        {
            get
            {
                return _stylesheet;
            }
            set
            {
                _stylesheet = value;
                // The value must not be null, because ToLower is called on it. Unlike the XSLT
                // setters, this setter has no change check, so each assignment re-evaluates the
                // prefix.
                if ("community.css" == _stylesheet.ToLower().Trim())
                {
                    _stylesheet = AppCssPath() + _stylesheet;
                }
            }
        }

        /// <summary>
        /// The toolbar configuration string for the Javascript editor.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(@"ParagraphMenu,FontFacesMenu,FontSizesMenu,FontForeColorsMenu|Bold,Italic,Underline,Strikethrough;Superscript,Subscript,RemoveFormat|JustifyLeft,JustifyCenter,JustifyRight,JustifyFull;BulletedList,NumberedList,Indent,Outdent;CreateLink,Unlink,InsertRule|Cut,Copy,Paste;Undo,Redo,Print")]
        [Description("The toolbar configuration for the Javascript Editor.")]
        [Obsolete("JavaScriptEditor has been deprecated. Instead control is using CMS400WebEditor.")]
        public string JavascriptEditorToolbar
        {
            set
            {
                _jsetoolbar = value;
            }
            get
            {
                return _jsetoolbar;
            }
        }

        /// <summary>
        /// EditorToolbar decide which buttons are available in the Editor
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("StyleMenu, FontMenu, ParagraphMenu, TextFormatMenu, LinkMenu, ClipBoardMenu, SymbolsMenu, Table")]
        [Description("Decide which buttons are available in the Editor. StyleMenu|Styles; FontMenu|FontSize,FontName,FontColor;ParagraphMenu|JustifyLeft,JustifyCenter,JustifyRight,JustifyFull,BulletedList,NumberedList,Indent,Outdent; TextFormatMenu|Bold,Italic,Underline,Strikethrough;Superscript,Subscript; LinkMenu|CreateLink,Unlink;ClipBoardMenu|Cut,Copy,Paste;Undo,Redo,Print; SymbolsMenu; EmoticonSelect; WMV; Table")]
        [Personalizable(), WebBrowsable()]
        public string EditorToolbar
        {
            get
            {
                return _editortoolbar;
            }
            set
            {
                _editortoolbar = value;
            }

        }

        /// <summary>
        /// Determines if HTML mode is allowed for the Javascript Editor.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false)]
        [Description("Determines if HTML mode is allowed for the Javascript Editor.")]
        [Obsolete("JavaScript Editor has been deprecated. Instead control is using CMS400WebEditor.")]
        public bool JavascriptEditorHTMLMode
        {
            set
            {
                _jsehtml = value;
            }
            get
            {
                return _jsehtml;
            }
        }

        /// <summary>
        /// The pixel height for the Javascript Editor.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(400)]
        [Description("The pixel height for the Javascript Editor.")]        
        [Obsolete("JavaScriptEditor has been deprecated. Instead control is using CMS400WebEditor.")]
        public int JavascriptEditorHeight
        {
            get { return _jseheight; }
            set { _jseheight = value; }
        }
        /// <summary>
        /// The pixel width for the Javascript Editor.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(625)]
        [Description("The pixel width for the Javascript Editor.")]        
        [Obsolete("JavaScriptEditor has been deprecated. Instead control is using CMS400WebEditor.")]
        public int JavascriptEditorWidth
        {
            get { return _jsewidth; }
            set { _jsewidth = value; }
        }
        
        /// <summary>
        /// The name and path of the XSLT to use when displaying the information. 
        /// The path can be relative or absolute. 
        /// If you do not specify the name of an XSL file, we use the default XSLT for this server control.
        /// </summary>
        [Category("Jallavik"), DefaultValue("MsgUserSelect.xsl"), TypeConverter(typeof(string))]
        [Description("The XSLT used to display the user search control inside the Messaging server control.")]
        public string UserSearchDisplayXslt
        {
            set
            {
                // Follows the same pattern as DisplayXslt: it acts only on a real change, marks
                // the control dirty, and prefixes only the default file name.
                if (_userSearchDisplayXslt != value)
                {
                    SetDirty();
                    _userSearchDisplayXslt = value;

                    if ("msguserselect.xsl" == _userSearchDisplayXslt.ToLower().Trim())
                    {
                        _userSearchDisplayXslt = AppXslPath() + _userSearchDisplayXslt;
                    }

                    DesignTimeFill();
                }
            }
            get
            {
                return _userSearchDisplayXslt;
            }
        }
        /// <summary>
        /// Whether to prefill search results with user's colleagues.  True = prefill results with all colleagues, False = DO NOT prefill results with colleagues
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(false)]
        [Description("Set this to true to have all users (or colleagues) listed when the search is opened, otherwise setting false will prevent this.")]
        public bool EnablePreSearch
        {
            get
            {
                return _enablePreSearch;
            }
            set
            {
                _enablePreSearch = value;
            }
        }
        /// <summary>
        /// Allows overriding the actual querystring with desired values. For best performance, be sure to set DoInitFill='false' on this controls tag, otherwise the markup may be generated twice.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(""), Description("Allows overriding the actual querystring with desired values. For best performance, be sure to set DoInitFill='false' on this controls tag, otherwise the markup may be generated twice."), 
        Browsable(false)]
        public string QueryString
        {
            set
            {
                // A null or empty value is ignored, so the override cannot be cleared back to the
                // request query string. Parsing "g=pmessage&uid=5", for example, yields compose
                // mode with the recipient list "5".
                if (!string.IsNullOrEmpty(value))
                {
                    _queryStringParms = HttpUtility.ParseQueryString(value);

                    Dirty = true;
                    // Clearing Text is required, because BuildOutput only builds when Text is
                    // blank.
                    Text = String.Empty;
                    // A fresh list drops the "xml", "xsl" and other values left from the previous
                    // build.
                    _calCustom = new CustomAttributeList(); ;
                }
            }
        }

        /// <summary>
        /// Gets or sets the QueryString parameter name for the Mode
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("g"), Description("Gets or sets the QueryString parameter name for the Mode")]
        public string DynamicModeParameter
        {
            // GetMode reads this parameter: "pmessage" selects compose mode and every other value
            // lists messages. In list mode, the value "delmsg" also deletes the message named by
            // DynamicMessageIDParameter.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the QueryString parameter name for the Message ID
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("pm"), Description("Gets or sets the QueryString parameter name for the Message ID")]
        public string DynamicMessageIDParameter
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the QueryString parameter name for the User Id
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("u"), Description("Gets or sets the QueryString parameter name for the User Id")]
        public string DynamicUserIdParameter
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the QueryString parameter name for the Folder Id
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("folder"), Description("Gets or sets the QueryString parameter name for the Folder Id")]
        public string DynamicFolderIdParameter
        {
            get;
            set;
        }
        
        /// <summary>
        /// Gets or sets the QueryString parameter name for the Forward flag
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("folder"), Description("Gets or sets the QueryString parameter name for the Forward flag")]
        public string DynamicForwardParameter
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the QueryString parameter name for the User Message ID
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("umid"), Description("Gets or sets the QueryString parameter name for the User Message ID")]
        public string DynamicUserMessageIDParameter
        {
            get;
            set;
        }
 
        /// <summary>
        /// NO LONGER IN USE.  Determines whether the Message Search link is displayed.
        /// </summary>
        [Category("Jallavik"), DefaultValue(false), Description("This property is obsolete and no longer has any affect"),
        Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShowSearchOptions
        {
            // Always reports false, and the setter discards any value it is given.
            get { return false; }
            set { }
        }
  
        /// <summary>
        /// Reads search and property data.
        /// </summary>
        protected void ReadAll()
        {
        }

        /// <summary>
        /// This function is where the control checks for content, chooses a template, and populates the Text property.
        /// </summary>
        public override void Fill()
        {
            // The license check runs on every call, before the Dirty check, so an unlicensed site
            // never reaches GetMode or BuildOutput.
            if (
                !
                    Connection.IsFeatureEnable(
                        Jallavik.Cms.DataIO.LicenseManager.Feature.Community, RunTime)
                )
            {
                // At design time the locked-feature message becomes the visible Text. At runtime
                // it goes only to _Error.
                if (DesignTime)
                {
                    Text = String.Format(
                        Connection.GetMessage("feature locked error"));
                }
                else
                {
                    _Error = String.Format(
                        Connection.GetMessage("feature locked error"));
                }
                // Clearing Dirty makes the control count as filled even though nothing was built.
                Dirty = false;
                return;
            }
            // GetMode must run before BuildOutput, because BuildOutput reads the mode, user,
            // message and folder IDs that GetMode sets. SetClean afterwards keeps later Fill calls
            // in the same request from rebuilding.
            if (Dirty && CallBackCheck())
            {
                GetMode();
                _FillCount++;
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }

        /// <summary>
        /// This function "wraps" the given Html with control-specific HTML (e.g. format tags)
        /// </summary>
        /// <param name="Html"></param>
        /// <returns></returns>
        public override string Wrap(string Html)
        {
            // Both the runtime and design-time paths return Html unchanged, so no extra markup is
            // added around the control's output.
            string ret_html;
            if (RunTime)
            {
                try
                {
                    ret_html = Html;
                }
                catch
                {
                    ret_html = Html;
                }
            }
            else
            {
                return Html;
            }
            return ret_html;
        }

        //executes just before our control begins rendering its content
        protected override void OnPreRender(System.EventArgs e)
        {
            // A runtime control whose Text is still empty is filled this late, so property values
            // set during the page's events are used. _clear tells RenderContents to drop the
            // markup once it has been written.
            base.OnPreRender(e);

            if (RunTime && Text == string.Empty)
            {
                _clear = true;
                Fill();
            }
        }

        /// <summary>
        /// This method fills the placeholder with the message 
        /// information in "Text" then writes it using the supplied writer.
        /// </summary>
        protected override
            void RenderContents(System.Web.UI.HtmlTextWriter writer)
        {
            try
            {
                // Blank or hidden output falls back to the "Messaging[]" design-time placeholder
                // text.
                if (!this.Hide && Text.Trim().Length > 0)
                {
                    writer.Write(Wrap(Text));
                }
                else
                {
                    writer.Write(DesignTimeParse("Messaging[]"));
                }
                if (_clear == true)
                {
                    ClearText(); // so unused data is gone! we dont need it after sent to client
                }
                // This renders the child controls after Text: the hidden recipient picker and, in
                // compose mode, the before-literal, the editor and the after-literal.
                base.RenderContents(writer);
            }
            catch (System.Exception ex)
            {
                // Any failure while rendering writes ErrorNotice in place of the control and keeps
                // the exception text in _Error.
                writer.Write(ErrorNotice);
                _Error = ex.ToString();
            }
        }
        
        //Builds the markup into 'Text'.  This method is invoked in the Fill method.  *Required
        /// <summary>
        /// This function is invoked in the Fill method. It is required.
        /// It queries the database storing results in the "Text" property.
        /// </summary>
        protected override void BuildOutput()
        {
            if (DesignTime)
            {
                // At design time only the placeholder for _controlname is produced. No data is
                // queried.
                Text = DesignTimeParse(_controlname);
            }
            else
            {
                // An anonymous visitor whose URL names a message is redirected to the same URL
                // without the message ID, the user ID and the compose mode, so the message link is
                // not kept.
                if (!IsLoggedIn)
                {
                    //Remove ID from the URL
                    string rawUrl = Context.Request.RawUrl;
                    string queryStringNameValue = string.Empty;
                    // A match at index 0 is not possible for a raw URL that has a path, so "> 0"
                    // means the parameter is the first one after "?". Otherwise the "&" form is
                    // tried.
                    int indx = rawUrl.IndexOf("?" + DynamicMessageIDParameter + "=");
                    if (indx > 0)
                    {
                        queryStringNameValue = "?" + DynamicMessageIDParameter + "=";
                    }
                    else
                    {
                        indx = rawUrl.IndexOf("&" + DynamicMessageIDParameter + "=");
                        queryStringNameValue = "&" + DynamicMessageIDParameter + "=";
                    }

                    // Example: "/m.aspx?pm=12&u=3&g=pmessage&x=1". Removing "?pm=12" gives
                    // "/m.aspx&u=3&g=pmessage&x=1". Removing "&u=3" and then "&g=pmessage" gives
                    // "/m.aspx&x=1", and the first "&" is then turned into "?" to give
                    // "/m.aspx?x=1".
                    if (indx > 0)
                    {
                        string id = GetQueryStringValue(DynamicMessageIDParameter);
                        queryStringNameValue = queryStringNameValue + id;
                        rawUrl = rawUrl.Replace(queryStringNameValue, "");
                        // The user ID is removed only in its "&" form. That matches the case where
                        // it follows the message ID.
                        if (GetQueryStringValue(DynamicUserIdParameter) != null)
                        {
                            queryStringNameValue = "&" + DynamicUserIdParameter + "=" + GetQueryStringValue(DynamicUserIdParameter);
                            rawUrl = rawUrl.Replace(queryStringNameValue, "");
                        }
                        rawUrl = rawUrl.Replace("?" + DynamicModeParameter + "=pmessage", "");
                        rawUrl = rawUrl.Replace("&" + DynamicModeParameter + "=pmessage", "");
                        if (rawUrl.Contains("&") && !rawUrl.Contains("?"))
                        {
                            indx = rawUrl.IndexOf("&");
                            rawUrl = rawUrl.Substring(0, indx) + ((rawUrl.Length > indx) ? "?" + rawUrl.Substring(indx + 1) : "");
                        }
                        // Passing false does not end the response, so the rest of BuildOutput
                        // still runs during this request.
                        Context.Response.Redirect(rawUrl, false);
                    }
                }

                // A non-blank Text from an earlier build, or from a GetMode error, is kept as is.
                // The QueryString setter clears Text to force a rebuild.
                if (Text.Trim() == "")
                {
                    try
                    {
                        // Callback requests skip the whole build, so Text stays blank for them.
                        if (!Page.IsCallback)
                        {
                            if (!DesignTime)
                            {
                                // Indexing a name that is missing returns an entry whose
                                // DoesAtrributeExist is false. The name is therefore added before
                                // its value is set, which avoids duplicate entries.
                                if (!_calCustom["recipients"].DoesAtrributeExist)
                                {
                                    _calCustom.Add("recipients");
                                }
                                _calCustom["recipients"].Value = (FriendsOnly ? "friendsonly" : "all");

                                string _dpxslt = DisplayXslt.ToLower();
                                // The "xslt" value is sent only for the built-in template name.
                                // Custom templates are applied locally through GetDisplayString
                                // after the data returns.
                                if (_dpxslt == "basic messaging")
                                {
                                    if (!_calCustom["xslt"].DoesAtrributeExist)
                                    {
                                        _calCustom.Add("xslt");
                                    }
                                    _calCustom["xslt"].Value = DisplayXslt;
                                }


                            }
                            else
                            {
                                if (DisplayXslt.ToLower() == "basic messaging")
                                {
                                    if (!_calCustom["xslt"].DoesAtrributeExist)
                                    {
                                        _calCustom.Add("xslt");
                                    }
                                    _calCustom["xslt"].Value = DisplayXslt;
                                }
                            }

                            switch (this._displaymode)
                            {
                                case "pmessage":
                                    // This must be computed before the entries below, because the
                                    // "postback" value and the reading of posted fields both
                                    // depend on it.
                                    _bPost = CheckForPostback();
                                    _calCustom.Add("userid");
                                    _calCustom["userid"].Value = _userid;
                                    _calCustom.Add("emaillist");
                                    _calCustom["emaillist"].Value = "";
                                    _calCustom.Add("postback");
                                    _calCustom["postback"].Value = _bPost;
                                    _calCustom.Add("messageid");
                                    _calCustom["messageid"].Value = _messageID;
                                    _calCustom.Add("enable_pre_search");
                                    _calCustom["enable_pre_search"].Value = GetBoolString(EnablePreSearch);
#region 22905 - replyall
                                    _calCustom.Add("replyall");
                                    // Reply-all is true only when the query value is exactly "1".
                                    // Any other value, or no value, gives false.
                                    _calCustom["replyall"].Value = (GetQueryStringValue("replyall") == "1");
#endregion 22905 - replyall

                                    // The group parameter wins over the recipient parameter
                                    // whenever it is present, even if it does not parse. For
                                    // example, "gid=7" adds grouplist 7, while "gid=abc" adds
                                    // nothing and the uid parameter is not consulted.
                                    if (GroupParamName.Length > 0 && GetQueryStringValue(GroupParamName) != null)
                                    {
                                        long nGroupId = 0;
                                        string s = GetQueryStringValue(GroupParamName);
                                        if (s.Length > 0 && Int64.TryParse(s, out nGroupId))
                                        {
                                            _calCustom.Add("grouplist");
                                            _calCustom["grouplist"].Value = nGroupId;    
                                        }
                                    }
                                    else if (RecipientParamName.Length > 0 && GetQueryStringValue(RecipientParamName) != null)
                                    {
                                        // The recipient value is passed through as the raw string,
                                        // without numeric parsing. An empty value adds no entry.
                                        string _recipientlist = GetQueryStringValue(RecipientParamName);
                                        if (_recipientlist.Length > 0)
                                        {
                                            _calCustom.Add("recipientlist");
                                            _calCustom["recipientlist"].Value = _recipientlist;    
                                        }
                                    }

                                    if (_bPost)
                                    {
                                        // Posted field names end with ClientID so that several
                                        // messaging controls on one page do not collide. The group
                                        // ID is sent only when it is not blank after trimming.
                                        if (null != Page.Request.Form[("ektogroupid" + ClientID)] && Page.Request.Form[("ektogroupid" + ClientID)].ToString().Trim() != String.Empty)
                                        {
                                            _calCustom.Add("groupid");
                                            _calCustom["groupid"].Value = Page.Request.Form[("ektogroupid" + ClientID)];
                                        }
                                        // This replaces the numeric query-string user ID with the
                                        // posted form string, which may be null if the field is
                                        // absent.
                                        _calCustom["userid"].Value = Page.Request.Form[("ektouserid" + ClientID)];
                                        _calCustom.Add("subject");
                                        _calCustom["subject"].Value = Context.Request.Form["ekpmsgsubject" + ClientID];
                                        _calCustom.Add("message");
                                        // The body is decoded twice. In the content-designer
                                        // branch, for example, "%253C" becomes "%3C" after the
                                        // first pass and "<" after the second.
                                        _calCustom["message"].Value = this.DecodePostedHtml(this.DecodePostedHtml(Context.Request.Form[GetEditorFieldName()]));
                                    }
                                    break;
                                case "messages":
                                    _calCustom.Add("folderid");
                                    _calCustom["folderid"].Value = _folderID;
                                    _calCustom.Add("messageid");
                                    _calCustom["messageid"].Value = _messageID;
                                    if (_userMessageID > 0)
                                    {
                                        _calCustom.Add("usermessageid");
                                        _calCustom["usermessageid"].Value = _userMessageID;
                                    }
                                    // Deletion is triggered either by a field named "delmessages"
                                    // or by the "delmessages.x" and "delmessages.y" pair that an
                                    // image input posts when it is clicked.
                                    if ((Context.Request.Form["delmessages"] != null) || ((Context.Request.Form["delmessages.x"] != null) && (Context.Request.Form["delmessages.y"] != null)))
                                    {
                                        string ids = "";

                                        _calCustom.Add("delmessages");
                                        _calCustom["delmessages"].Value = true;
                                        for (int i = 0; i < Context.Request.Form.Count; i++)
                                        {
                                            // IDs are taken from the checkbox names, not their
                                            // values. For example, posted keys
                                            // "forum_message_delcheck_15" and
                                            // "Forum_Message_DelCheck_22" produce "15,22".
                                            // Matching ignores case, because each key is
                                            // lowercased first.
                                            if (Context.Request.Form.Keys[i].ToLower().IndexOf("forum_message_delcheck_") == 0)
                                            {
                                                string k = Context.Request.Form.Keys[i].ToLower();
                                                k = k.Substring("forum_message_delcheck_".Length);
                                                if (ids.Length > 0)
                                                {
                                                    ids = ids + ("," + k);
                                                }
                                                else
                                                {
                                                    ids = k;
                                                }
                                            }
                                        }
                                        _calCustom.Add("delmessagelist");
                                        _calCustom["delmessagelist"].Value = ids;
                                    }
                                    else if ((GetQueryStringValue(DynamicModeParameter) != null) && (GetQueryStringValue(DynamicModeParameter).ToLower() == "delmsg"))
                                    {
                                        _calCustom.Add("delmessages");
                                        _calCustom["delmessages"].Value = true;
                                        _calCustom.Add("delmessagelist");
                                        _calCustom["delmessagelist"].Value = _messageID;
                                    }                                    
                                    break;
                                default:
                                    break;
                            }//switch

                            // The six parameter names are sent along so that the returned markup
                            // can build links using the same names this control reads in GetMode.
                            _calCustom.Add("DynamicModeParameter");
                            _calCustom["DynamicModeParameter"].Value = DynamicModeParameter;
                            _calCustom.Add("DynamicMessageIDParameter");
                            _calCustom["DynamicMessageIDParameter"].Value = DynamicMessageIDParameter;
                            _calCustom.Add("DynamicUserIdParameter");
                            _calCustom["DynamicUserIdParameter"].Value = DynamicUserIdParameter;
                            _calCustom.Add("DynamicFolderIdParameter");
                            _calCustom["DynamicFolderIdParameter"].Value = DynamicFolderIdParameter;
                            _calCustom.Add("DynamicForwardParameter");
                            _calCustom["DynamicForwardParameter"].Value = DynamicForwardParameter;
                            _calCustom.Add("DynamicUserMessageIDParameter");
                            _calCustom["DynamicUserMessageIDParameter"].Value = DynamicUserMessageIDParameter;
                            // This must run before GetMessagingString, so that the pass-through
                            // query values are in the list the back end receives.
                            AddExternalQuerystringValues();

                            // The list goes by reference. The code below reads "xml", "xsl",
                            // "message" and "displaymode" from it after this call, and the
                            // returned string becomes the markup.
                            Text = Connection.GetMessagingString(ClientID, _displaymode, _urlpath, (_queryStringParms != null) ? _queryStringParms : Context.Request.QueryString, ref _calCustom);

                            if (!DesignTime)
                            {
                                //xml doc to apply xslt to
                                try
                                {
                                    string xml = "";

                                    // Parse failures for the XML, and below for the XSL, are
                                    // silently ignored. Text keeps the markup returned by
                                    // GetMessagingString.
                                    if (_calCustom["xml"].DoesAtrributeExist)
                                    {
                                        xml = _calCustom["xml"].Value.ToString();
                                    }
                                    if (xml.Trim().Length > 0)
                                    {
                                        _Doc.LoadXml(xml);
                                    }
                                }
                                catch
                                {
                                }

                                //xslt doc
                                try
                                {
                                    string xsl = "";

                                    if (_calCustom["xsl"].DoesAtrributeExist)
                                    {
                                        xsl = _calCustom["xsl"].Value.ToString();
                                    }
                                    if (xsl.Trim().Length > 0)
                                    {
                                        _XsltDoc.LoadXml(xsl);
                                    }
                                }
                                catch
                                {
                                }

                                // For any template other than the built-in name, Text is replaced
                                // by GetDisplayString's result. That call happens only after _Doc
                                // and _XsltDoc have been loaded above.
                                if (DisplayXslt.ToLower() != "basic messaging")
                                {
                                    Text = GetDisplayString();
                                }

                                if ((this._displaymode == "pmessage") && (_bPost))
                                {
                                    // After a validated send, RedirectFromLoginPage is called only
                                    // if the back end reports the display mode "sentmessage".
                                    if (_calCustom["displaymode"].DoesAtrributeExist && _calCustom["displaymode"].Value.ToString() == "sentmessage")
                                    {
                                        RedirectFromLoginPage();
                                    }

                                }
                                else if ((this._displaymode == "pmessage") && (!_bPost) && Text.Length > 0)
                                {
                                    cdEditor = new Jallavik.ContentDesigner.ContentDesigner();
                                    cdEditor.ID = "content_html";
                                    cdEditor.AllowScripts = false;

                                    //Set to Not Strip https/http portion form the src and href attributes.
                                    cdEditor.StripAbsoluteAnchorPaths = false;
                                    cdEditor.StripAbsoluteImagesPaths = false;

                                    // The editor starts with the body the back end placed in the
                                    // "message" value, for example the quoted text of a reply.
                                    cdEditor.Content = _calCustom["message"].Value.ToString();

                                    //set pixel height and width
                                    cdEditor.Height = new Unit(_jseheight, UnitType.Pixel);
                                    cdEditor.Width = new Unit(_jsewidth, UnitType.Pixel);
                                    SiteAPI siteAPI = new SiteAPI();
                                    SettingsData siteConfig = siteAPI.GetSiteVariables(Connection.api.RequestInformationRef.UserId);
                                    // Paste filtering follows the site settings loaded for the
                                    // current user ID.
                                    cdEditor.StripFormattingOnPaste = this.MSWordFilterOptions(siteConfig);
                                    
                                    // For example, with the default toolbar this URL ends in
                                    // "toolButtons=StyleMenu,FontMenu,ParagraphMenu,TextFormatMenu,LinkMenu,ClipBoardMenu,SymbolsMenu,Table".
                                    cdEditor.ToolsFile = Connection.api.ApplicationPath + "ContentDesigner/configurations/InterfaceBlog.aspx?mode=forum&toolButtons=" + EditorToolbar;
                                    cdEditor.ScriptLocation = Connection.api.ApplicationPath + "ContentDesigner/";
                                    cdEditor.ScriptResourceLocation = Connection.api.ApplicationPath + "java/";

                                    //set skins folder and name
                                    cdEditor.SkinsPath = Connection.api.ApplicationPath + "csslib/";
                                    cdEditor.Skin = "Editor";

                                    cdEditor.ShowSubmitCancelButtons = false;
                                    cdEditor.ShowHtmlMode = false;
                                    cdEditor.ShowPreviewMode = false;
                                    cdEditor.EnableHtmlIndentation = false;
                                    cssFilesPath = cdEditor.SkinsPath.ToString() + "ewebeditprostyles.css";
                                    cdEditor.CssFiles = new string[] { cssFilesPath };

                                    litScriptBeforeEditor = new Literal();

                                    // The offsets 15 and 23 are the lengths of the two markers, so
                                    // each marker itself is dropped. For example, "AB<!-- editor
                                    // -->CD" puts "AB" before the editor and leaves "CD" in Text.
                                    // The first marker form is checked first.
                                    if (Text.IndexOf("<!-- editor -->") > -1)
                                    {
                                        int iPosEditorTxt = Text.IndexOf("<!-- editor -->");
                                        litScriptBeforeEditor.Text = Text.Substring(0, iPosEditorTxt);
                                        Text = Text.Substring(iPosEditorTxt + 15);
                                    }
                                    else if (Text.IndexOf("<msgeditor></msgeditor>") > -1)
                                    {
                                        int iPosEditorTxt = Text.IndexOf("<msgeditor></msgeditor>");
                                        litScriptBeforeEditor.Text = Text.Substring(0, iPosEditorTxt);
                                        Text = Text.Substring(iPosEditorTxt + 23);
                                    }
                                }
                            }
                            else //design time
                            {
                                if (DesignTime && DisplayXslt.ToLower() != "basic messaging")
                                {
                                    Text = GetDisplayString();
                                }
                            }

                            // Tokens are replaced after any custom XSLT has run, so tokens in XSLT
                            // output are substituted too. For example, "[[ekkey]]" becomes this
                            // control's ClientID.
                            Text = Text.Replace("[[ekuserid]]", this._userid.ToString());
                            Text = Text.Replace("[[ekkey]]", this.ClientID);
                            Text = Text.Replace("[[ekapppath]]", AppPath());
                            Text = Text.Replace("[[ekimgpath]]", AppImgPath());

                            if (!DesignTime)
                            {
                                // The markup moves into the two literals and Text is emptied, so
                                // the compose form renders through the child controls around the
                                // editor.
                                if ((this._displaymode == "pmessage") && (!_bPost))
                                {
                                    //Load Editor at correct position in output messaging text.
                                    litScriptAfterEditor = new Literal();
                                    litScriptAfterEditor.Text = Text;
                                    Text = "";
                                    this.Controls.Add(litScriptBeforeEditor);

                                    // The editor choice here comes from the request's
                                    // UserEditorType. GetEditorFieldName and DecodePostedHtml
                                    // decide instead from the editor cookie.
                                    var editorType = Connection.api.RequestInformationRef.UserEditorType.ToString();
                                    if (editorType == "contentdesigner")
                                    {
                                        this.Controls.Add(cdEditor);
                                    }
                                    else
                                    {
                                        // If LoadControl yields null, the ContentDesigner built
                                        // above is added instead, so the form always gets an
                                        // editor.
                                        aEditor = (EditorBase)this.Page.LoadControl(Connection.api.ApplicationPath + "controls\\Editor\\Aloha.ascx");
                                        if (aEditor != null)
                                        {
                                            // Both editors use the ID "content_html".
                                            // GetEditorFieldName relies on this when it rebuilds
                                            // the posted field name from UniqueID.
                                            aEditor.ID = "content_html";
                                            SiteAPI site= new SiteAPI();
                                            aEditor.ToolbarConfig = "PrivateMessages";
                                            aEditor.HtmlEncoded = true;
                                            aEditor.FolderId = _folderID;
                                            int userLangId = Connection.api.RequestInformationRef.UserCulture;
                                            site.GetLanguageById(userLangId);

                                            aEditor.DefaultContentLanguage = Connection.api.RequestInformationRef.DefaultContentLanguage;
                                            aEditor.ContentLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                                            aEditor.UserLanguage = userLangId;

                                            string cssPath = this.ResolveUrl(EditorCSS);
                                            // Stylesheet precedence is: EditorCSS first. When that
                                            // resolves empty and a board is set, the board
                                            // stylesheet is used, replaced by this control's
                                            // Stylesheet when that is non-empty, and it is
                                            // prefixed with the site path.
                                            if (_Board != null && cssPath == "")
                                            {
                                                // spid38716 - consider in the Settings panel
                                                if (!String.IsNullOrEmpty(_stylesheet))
                                                    _Board.StyleSheet = _stylesheet;
                                                cssPath = Connection.api.SitePath + _Board.StyleSheet;
                                            }
                                            if (cssPath.Length > 0)
                                            {
                                                aEditor.Stylesheet = cssPath;
                                            }
                                            // Visibility checking follows DoInitFill.
                                            aEditor.CheckVisibility = DoInitFill;
                                            this.Controls.Add(aEditor);
                                        }
                                        else
                                        {
                                            this.Controls.Add(cdEditor);
                                        }
                               
                                    }

                                    // Added after the editor, so the markup after the marker
                                    // renders below it.
                                    this.Controls.Add(litScriptAfterEditor);
                                }
                            }

                            // Scripts and the stylesheet link are registered on every non-callback
                            // build, in both modes.
                            EmitJavascript();
                            AddCssLink();
                        }
                    }
                    catch (WsDneException)
                    {
                        // This exception type, like the null reference below, only shows the
                        // placeholder and records no error text.
                        Text = DesignTimeParse("Messaging[]");
                    }
                    catch (NullReferenceException)
                    {
                        //For some reason this exception occurs when calling Page.IsCallback.  I don't know why.  We ignore it.  
                        Text = DesignTimeParse("Messaging[]");
                    }
                    catch (System.Exception e)
                    {
                        // Any other failure shows the error placeholder and keeps the details in
                        // _Error.
                        Text = DesignTimeParse("Messaging[] - error occured");
                        _Error = e.ToString();
                    }
                }//not design time.
            }
        }

        //Returns the Text property, which has all our markup *Recommended
        /// <summary>
        /// Returns the Text property, which has all our markup.  This is recommended.
        /// </summary>
        public override string ToString()
        {
            // The result goes through Wrap, which at present returns Text unchanged.
            if (_WrapMe)
            {
                return Wrap(this.Text);
            }
            return this.Text;
        }

        /// <summary>
        /// Loads the XML.
        /// </summary>
        protected override void CreateXml()
        {
            // Builds the XML only while _Doc is empty. It runs Fill and then reloads the "xml"
            // value. If that value is missing, LoadXml("") throws an XmlException, which is
            // recorded in _Error.
            string xml = "";

            if (_Doc.InnerXml == "")
            {
                Fill();
                try
                {
                    if (_calCustom["xml"].DoesAtrributeExist)
                    {
                        xml = _calCustom["xml"].Value.ToString();
                    }
                    _Doc.LoadXml(xml);
                }
                catch (System.Exception e)
                {
                    _Error = e.ToString();
                }
            }
        }

        //Returns the XML data used by the control
        /// <summary>
        /// Sets/Gets the XML.  Returns the XML data used by the control.
        /// </summary>
        public override XmlDocument XmlDoc
        {
            // Reading the property builds the data on demand through CreateXml. Assigning it marks
            // the control dirty so that the next Fill rebuilds the output.
            get
            {
                CreateXml();
                return _Doc;
            }
            set
            {
                SetDirty();
                _Doc = value;
            }
        }

        /// <summary>
        /// Chooses the display mode and the numeric IDs from query values. A non-numeric ID makes
        /// Convert.ToInt64 throw; the catch then puts error text into Text. For example,
        /// "folder=abc" leaves Text non-blank, so BuildOutput's blank-Text check skips the build.
        /// </summary>
        private void GetMode()
        {
            try
            {
                if (!DesignTime)
                {
                    // The request URL is captured for GetMessagingString. At design time _urlpath
                    // stays empty.
                    _urlpath = Context.Request.ServerVariables["URL"];
                }


                if (!DesignTime && GetQueryStringValue(DynamicModeParameter) != null)
                {
                    switch (GetQueryStringValue(DynamicModeParameter).ToString().ToLower())
                    {
                        // Compose mode reads only the user and message IDs. The folder and
                        // user-message IDs keep their previous values.
                        case "pmessage":
                            _displaymode = "pmessage";
                            if (GetQueryStringValue(DynamicUserIdParameter) != null)
                            {
                                _userid = Convert.ToInt64(GetQueryStringValue(DynamicUserIdParameter));
                            }
                            if (GetQueryStringValue(DynamicMessageIDParameter) != null)
                            {
                                _messageID = Convert.ToInt64(GetQueryStringValue(DynamicMessageIDParameter));
                            }
                            break;
                        case "messages":
                        // Any value that is not "pmessage", including "delmsg", falls to list
                        // mode. List mode reads the folder, message and user-message IDs.
                        default:
                            _displaymode = "messages";

                            if (GetQueryStringValue(DynamicFolderIdParameter) != null)
                            {
                                _folderID = Convert.ToInt64(GetQueryStringValue(DynamicFolderIdParameter));
                            }
                            if (GetQueryStringValue(DynamicMessageIDParameter) != null)
                            {
                                _messageID = Convert.ToInt64(GetQueryStringValue(DynamicMessageIDParameter));
                            }
                            if (GetQueryStringValue(DynamicUserMessageIDParameter) != null)
                            {
                                _userMessageID = Convert.ToInt64(GetQueryStringValue(DynamicUserMessageIDParameter));
                            }
                            break;
                    }
                }
                else
                {
                    // With no mode value, or at design time, list mode is used with the same ID
                    // parsing as the default case.
                    _displaymode = "messages";
                        

                    if (GetQueryStringValue(DynamicFolderIdParameter) != null)
                    {
                        _folderID = Convert.ToInt64(GetQueryStringValue(DynamicFolderIdParameter));
                    }
                    if (GetQueryStringValue(DynamicMessageIDParameter) != null)
                    {
                        _messageID = Convert.ToInt64(GetQueryStringValue(DynamicMessageIDParameter));
                    }
                    if (GetQueryStringValue(DynamicUserMessageIDParameter) != null)
                    {
                        _userMessageID = Convert.ToInt64(GetQueryStringValue(DynamicUserMessageIDParameter));
                    }
                }

                //Takes pages directly back here - Don't overwrite css changes!
                if (Context.Request.Form["hiddenFolderId"] != null)
                {
                    // Runs after the query parsing, so a posted hiddenFolderId always replaces the
                    // folder ID from the query string.
                    _folderID = Convert.ToInt64(Context.Request.Form["hiddenFolderId"].Trim());
                }
            }
            catch (System.Exception e)
            {
                Text = DesignTimeParse("Messaging - Error");
                _Error = e.ToString();
            }
        }

        /// <summary>
        /// Returns true only for a postback that has form keys, in compose mode, whose hidden field
        /// (named with ClientID) equals exactly "1". Any exception gives false.
        /// </summary>
        private bool CheckForPostback()
        {
            bool ret_val = false;

            try
            {
                if (this.Page.IsPostBack && this.Page.Request.Form.HasKeys())
                {
                    string currMode = _displaymode;

                    switch (currMode)
                    {
                        case "pmessage":

                            if (null != Page.Request.Form["EkMsg_hdnRecipientsValidated" + ClientID])
                            {
                                if ("1" == Page.Request.Form["EkMsg_hdnRecipientsValidated" + ClientID].ToString())
                                {
                                    ret_val = true;
                                }
                            }
                            break;
                        default:
                            break;
                    }//switch
                }//if(isPostback)
            }
            catch
            {
                ret_val = false;
            }

            return ret_val;
        }

        /// <summary>
        /// Undoes the encoding applied by the posting editor. The form flags are checked first, and
        /// after that the editor type from the cookie decides. An unknown editor type gets only the
        /// marker replacement. The input must not be null.
        /// </summary>
        private string DecodePostedHtml(string stext)
        {
            // turn <my special symbol> into <
            stext = stext.Replace("~~**~~", "<");

            // if it was a content eWebEdit control, do HTML unencode the field, unless it came
            // from this partner js editor, since it does its own encoding
            if ((Context.Request.Form["content_html_Action"] != null) || Context.Request.Form["ekjseditor" + ClientID] != null)
            {
                stext = Context.Server.HtmlDecode(stext);
            }
            else if (GetEditorType() == "contentdesigner")
            {
                stext = HttpUtility.UrlDecode(stext);
            }
            else if(GetEditorType() == "aloha")
            {
                // Only angle-bracket entities are decoded in this branch. For example,
                // "&lt;b&gt;hi&lt;/b&gt;" becomes "<b>hi</b>", while "&amp;" is left as it is.
                stext = stext.Replace("&lt;", "<").Replace("&gt;", ">");
            }
            return (stext);
        }

        /// <summary>
        /// Emits the javascript to the HTML stream if it has not already been emitted.
        /// </summary>
        protected void EmitJavascript()
        {
            // The shared stylesheet and script libraries are registered before the control's own
            // blocks.
            RegisterThickBoxCSS();
            RegisterJQueryScript();
            RegisterThickBoxScript();
            
            if (this.Page != null)
            {
                // The key includes ClientID, so each messaging control on a page registers its own
                // initialization block, and only once per control.
                if (!this.Page.ClientScript.IsClientScriptBlockRegistered("ComMsgAjaxJavascript_" + ClientID))
                    this.Page.ClientScript.RegisterClientScriptBlock(GetType(), "ComMsgAjaxJavascript_" + ClientID, GetAjaxJavascript());
                
                if (!this.Page.ClientScript.IsClientScriptBlockRegistered("CommunityMessaging_Javascript"))
                    this.Page.ClientScript.RegisterClientScriptBlock(GetType(), "CommunitySearch_Javascript", "<script type=\"text/javascript\" language=\"JavaScript\" src=\"" + AppPath() + "java/com.jallavik.community.messaging.js\"></script>");
            }
        }

        /// <summary>
        /// Returns an empty string at design time or during a callback. Otherwise it emits a script
        /// that retries every 50 ms until CommunityMsgClass exists, then initializes this control's
        /// client object on load, followed by the recipients-validated hidden input.
        /// </summary>
        protected string GetAjaxJavascript()
        {
            string gapJavascript = string.Empty;
            StringBuilder codeBlock = new StringBuilder();

            try
            {

                if (RunTime == true && (!Page.IsCallback))
                {
                    codeBlock.Append("<script type=\"text/javascript\" language=\"javascript\">" + Environment.NewLine);
                    codeBlock.Append("<!-- " + Environment.NewLine);


                    codeBlock.Append("// Initialize the messaging object:" + Environment.NewLine);
                    codeBlock.Append("function Initialize_CommunityMessagingClass_" + ClientID + "(){" + Environment.NewLine);
                    codeBlock.Append("  if ('undefined' != typeof CommunityMsgClass){" + Environment.NewLine);
                    codeBlock.Append("    CommunityMsgClass.addLoadEvent(function() {" + Environment.NewLine);
                    codeBlock.Append("      CommunityMsgClass.GetObject('" + ClientID + "'); // this will cause the object to initialize itself" + Environment.NewLine);
                    codeBlock.Append("    });" + Environment.NewLine);
                    codeBlock.Append("  }" + Environment.NewLine);
                    codeBlock.Append("  else{" + Environment.NewLine);
                    codeBlock.Append("    setTimeout(Initialize_CommunityMessagingClass_" + ClientID + ", 50);" + Environment.NewLine);
                    codeBlock.Append("  }" + Environment.NewLine);
                    codeBlock.Append("}" + Environment.NewLine);
                    codeBlock.Append(Environment.NewLine);

                    codeBlock.Append("Initialize_CommunityMessagingClass_" + ClientID + "();" + Environment.NewLine);
                    codeBlock.Append("//-->" + Environment.NewLine);
                    codeBlock.Append("</script>" + Environment.NewLine);
                    // This hidden input is the field CheckForPostback reads. It is emitted with an
                    // empty value.
                    codeBlock.Append("<input type=\"hidden\" id=\"" + "EkMsg_hdnRecipientsValidated" + ClientID + "\" name=\"" + "EkMsg_hdnRecipientsValidated" + ClientID + "\" value=\"\" />");

                }
            }
            catch
            {
                // Swallow these exceptions due to new session object being subject to a lock, user will see an error message saying so.
                // We need this to allow this case to occur.
            }
            finally
            {
                // Whatever was appended before an exception is still returned, because the string
                // is taken in the finally block.
                gapJavascript = codeBlock.ToString();
                codeBlock = null;
            }
            return gapJavascript;
        }
        protected void AddCssLink()
        {
            if (Stylesheet != string.Empty)
            {
                // The key is the resolved URL with "/", "\", ":" and "?" turned into "_". For
                // example, "/site/csslib/Community.css" gives "_site_csslib_Community.css", so the
                // same path always yields the same key.
                string key = ResolveUrl(Stylesheet).Replace("/", "_").Replace("\\", "_").Replace(":", "_").Replace("?", "_");
                RegisterStylesheet(Stylesheet, key);
            }
        }
        
        /// <summary>
        /// At runtime this looks up the message for the current content language. At design time it
        /// uses the connection's localizer. A missing API, or any exception, returns msg unchanged.
        /// </summary>
        protected string GetLocalizedString(string msg)
        {
            string localized = msg;

            try
            {
                if (false == DesignTime)
                {
                    if (null != Connection.api && null != Connection.api.EkMsgRef)
                    {
                        localized = Connection.api.EkMsgRef.GetMessageForLanguage(msg, Connection.api.ContentLanguage);
                    }
                }
                else
                {
                    localized = Connection.LocalizeString(msg);
                }
            }
            catch
            {
                localized = msg;
            }

            return localized;
        }
        
        /// <summary>
        /// Returns "" at design time or on any error. A cached empty value is looked up again on
        /// the next call.
        /// </summary>
        protected string AppImgPath()
        {
            string img_path_value = string.Empty;

            try
            {
                if (DesignTime == false)
                {
                    if (string.Empty == _imgPath || _imgPath == null)//run once
                    {
                        _imgPath = Connection.api.AppImgPath;

                    }
                    img_path_value = _imgPath;
                }
            }
            catch { }

            return img_path_value;
        }
        
        /// <summary>
        /// Caches the application path in _appPath on first use. Design time or an error gives "".
        /// </summary>
        protected string AppPath()
        {
            string app_path = string.Empty;

            try
            {
                if (DesignTime == false)
                {
                    if (string.Empty == _appPath || _appPath == null)//run once
                    {
                        _appPath = Connection.api.AppPath;

                    }
                    app_path = _appPath;
                }
            }
            catch { }

            return app_path;
        }
        
        /// <summary>
        /// Returns AppPath() + "xslt/" at runtime. At design time the result is "", so default XSLT
        /// names stay bare.
        /// </summary>
        protected string AppXslPath()
        {
            string app_path = string.Empty;

            try
            {
                if (DesignTime == false)
                {

                    app_path = AppPath() + "xslt/";
                }
            }
            catch { }

            return app_path;
        }
        
        /// <summary>
        /// Returns AppPath() + "csslib/" at runtime, or "" at design time.
        /// </summary>
        protected string AppCssPath()
        {
            string app_path = string.Empty;

            try
            {
                if (DesignTime == false)
                {

                    app_path = AppPath() + "csslib/";
                }
            }
            catch { }

            return app_path;
        }

        protected override void CreateChildControls()
        {
            // At design time no recipient picker is created.
            if (DesignTime)
                return;

            AddComSearchControl();
            base.CreateChildControls();
        }

        /// <summary>
        /// Builds a hidden picker made of nested divs: a display:none placeholder, a dialog div,
        /// then a user-select div holding the search control and the Done and Cancel buttons. The
        /// button handlers call this control's client object and return false, which stops the
        /// button's default submit.
        /// </summary>
        private void AddComSearchControl()
        {
            if (null == _comSearch)
            {
                _comSearch = new CommunitySearch();
            }

            _comSearch.ID = "ComSearch";
            _comSearch.EnableMap = false;
            _comSearch.TemplateParamName = ProfileParamName;
            _comSearch.TemplateTarget = EkWebControl.ItemLinkTargets._blank;
            _comSearch.MembersOnly = false;
            _comSearch.MaxTagCount = 10;
            _comSearch.PageSize = 4;

            // This rewrites the ProfileUrl property itself, so a later call finds the prefix
            // already present. For example, with site path "/site/", "profile.aspx" becomes
            // "/site/profile.aspx", and an empty value becomes "/site/".
            if (!ProfileUrl.StartsWith(Connection.api.SitePath))
            {
                ProfileUrl = Connection.api.SitePath + ProfileUrl;
            }

            _comSearch.TemplateUserProfile = ProfileUrl;
            _comSearch.FriendsOnly = FriendsOnly;
            _comSearch.EnableGroupResults = false;
            _comSearch.DisplayXslt = "";
            _comSearch.DisplayXslt = UserSearchDisplayXslt;
            _comSearch.SetDirty();

            HtmlGenericControl innerDiv = new HtmlGenericControl();
            innerDiv.TagName = "div";
            innerDiv.Attributes.Add("class", "UserSelectTargetCtl");
            innerDiv.ID = "TellaraMsgTargetsBody" + ClientID;
            innerDiv.Controls.Add(_comSearch);

            HtmlButton doneBtn = new HtmlButton();
            doneBtn.InnerText = Connection.api.EkMsgRef.GetMessage("btn done");
            doneBtn.Attributes.Add("onclick", "CommunityMsgClass.GetObject('" + ClientID + "').MsgSaveMessageTargetUI(); return false");
            doneBtn.Attributes.Add("class", "TellaraMsgTargetsDoneBtn");
            innerDiv.Controls.Add(doneBtn);

            HtmlButton cancelBtn = new HtmlButton();
            cancelBtn.InnerText = Connection.api.EkMsgRef.GetMessage("btn cancel");
            cancelBtn.Attributes.Add("onclick", "CommunityMsgClass.GetObject('" + ClientID + "').MsgCancelMessageTargetUI(); return false");
            cancelBtn.Attributes.Add("class", "TellaraMsgTargetsCancelBtn");
            innerDiv.Controls.Add(cancelBtn);

            HtmlGenericControl contentDiv = new HtmlGenericControl();
            contentDiv.TagName = "div";
            contentDiv.Attributes.Add("class", "MsgUserSelectCtl");
            contentDiv.Controls.Add(innerDiv);

            HtmlGenericControl thickBoxDiv = new HtmlGenericControl();
            thickBoxDiv.TagName = "div";
            thickBoxDiv.Attributes.Add("class", "EkTB_dialog");
            thickBoxDiv.Controls.Add(contentDiv);

            HtmlGenericControl placeholderDiv = new HtmlGenericControl();
            placeholderDiv.TagName = "div";
            placeholderDiv.Attributes.Add("class", "TellaraMessageCtl_MessageTargetUI");
            placeholderDiv.Style.Add(HtmlTextWriterStyle.Display, "none");
            placeholderDiv.ID = "MessageTargetUI";
            placeholderDiv.Controls.Add(thickBoxDiv);

            this.Controls.Add(placeholderDiv);
        }
        #region editor helper methods
        /// <summary>
        /// For example, a UniqueID of "ctl00$Msg1" gives "ctl00$Msg1$content_html" for the content
        /// designer and "ctl00$Msg1$content_html$textValue" for the aloha editor type. Any other
        /// type uses the bare "content_html".
        /// </summary>
        private string GetEditorFieldName()
        {
            string editorType = GetEditorType();

            if ("contentdesigner" == editorType)
            {
                return UniqueID + "$content_html";
            }
            else if ("aloha" == editorType)
            {
                return UniqueID + "$content_html$textValue";
            }
            else
                return "content_html";
        }
        /// <summary>
        /// Reads "editoroptions" from the cookie, lowercased and trimmed. A missing cookie or value
        /// defaults to "aloha".
        /// </summary>
        private string GetEditorType()
        {
            string output = "";
            objCookieObject = CommonApiBase.GetEcmCookie();
            if ((null != objCookieObject) && null != objCookieObject.Values["editoroptions"])
            {
                output = objCookieObject.Values["editoroptions"].ToLower().Trim();
            }
            if (string.IsNullOrEmpty(output))
            {
                output = "aloha";
            }
            return output;
        }
        #endregion
        /// <summary>
        /// Builds the "ExternalQuerystringValues" string from every query value except the six
        /// control parameter names. For example, "?g=pmessage&amp;tab=2&amp;q=a b" gives
        /// "&amp;amp;tab=2&amp;amp;q=a+b". At design time nothing is added.
        /// </summary>
        private void AddExternalQuerystringValues()
        {
            if (RunTime == false)
                return;

            var qsNameValue = _queryStringParms != null ? _queryStringParms : Page.Request.QueryString;
            var qsOutput = new StringBuilder();
            var invalidQsHash = new Hashtable();

            invalidQsHash.Add(DynamicModeParameter.ToLower(), true);
            invalidQsHash.Add(DynamicMessageIDParameter.ToLower(), true);
            invalidQsHash.Add(DynamicUserIdParameter.ToLower(), true);
            invalidQsHash.Add(DynamicFolderIdParameter.ToLower(), true);
            invalidQsHash.Add(DynamicForwardParameter.ToLower(), true);
            invalidQsHash.Add(DynamicUserMessageIDParameter.ToLower(), true);

            foreach (var key in qsNameValue)
            {
                if (invalidQsHash.ContainsKey(key.ToString().ToLower()) == false)
                {
                    qsOutput.Append("&amp;" + HttpUtility.UrlEncode(key.ToString()) + "=" + HttpUtility.UrlEncode(qsNameValue[key.ToString()]));
                }
            }

            _calCustom.Add("ExternalQuerystringValues");
            _calCustom["ExternalQuerystringValues"].Value = qsOutput.ToString();
        }

        private string GetQueryStringValue(string keyName)
        {
            // The override collection wins only for names it actually contains. Other names still
            // come from the request, so with the override "g=pmessage" a request "uid=5" is still
            // read.
            if (_queryStringParms != null && _queryStringParms[keyName] != null)
            {
                return _queryStringParms[keyName];
            }
            return Page.Request.QueryString[keyName];
        }
    }
}
