/*
 * Prepares a discussion board control and filters the text that users post to it. OnInit registers
 * client scripts and stylesheets, and adds a rich-text editor in posting modes or a taxonomy
 * browser in category mode. GetBoardID works out which board a request concerns, using BoardID,
 * the query string or a community group, and caches group lookups in the application cache. Posted
 * text goes either through FilterPostedHtml, which strips tags not on an allow list and runs the
 * forum XSLT, or through DecodePostedValue, which only decodes it. NavLinks and the forum list
 * helpers write navigation markup from the loaded _Board.
 */
namespace Jallavik.Cms.Controls {
    using System;
    using System.Collections;
    using System.IO;
    using System.Resources;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Web;
    using System.Windows.Forms;
    using System.Web.UI;
    using System.Web.UI.WebControls.WebParts;
    using System.Web.UI.WebControls;
    using System.Xml.Xsl;
    using System.Net.Http;
    using Newtonsoft.Json;
    using Microsoft.VisualBasic;
    using System.ComponentModel;
    using System.Web.UI.Design;
    using System.Design;
    using System.Collections.Generic;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.ContentDesigner;

    public partial class Forum : EkWebPart, System.Web.UI.ICallbackEventHandler {
        /// <summary>
        /// True when DynamicParameter is blank or equals the second standard value (index 1) of
        /// DynamicContentIDTypeConverter. In that case the board always comes from BoardID and the
        /// query string is ignored.
        /// </summary>
        protected bool Static {
            get {
                DynamicContentIDTypeConverter consts = new DynamicContentIDTypeConverter();
                System.ComponentModel.TypeConverter.StandardValuesCollection collection = new System.ComponentModel.TypeConverter.StandardValuesCollection(consts.GetStandardValues());
                if (collection[1].ToString() == DynamicParameter.Trim() || DynamicParameter.Trim() == string.Empty) {
                    return true;
                }else {
                    return false;
                } ;
            }
        }
        /// <summary>
        /// Same test as Static, but applied to DynamicObjectParameter. It decides whether a group
        /// board's group id comes from DefaultObjectID or from the query string.
        /// </summary>
        protected bool ObjectStatic {
            get {
                DynamicContentIDTypeConverter consts = new DynamicContentIDTypeConverter();
                System.ComponentModel.TypeConverter.StandardValuesCollection collection = new System.ComponentModel.TypeConverter.StandardValuesCollection(consts.GetStandardValues());
                if (collection[1].ToString() == DynamicObjectParameter.Trim() || DynamicObjectParameter.Trim() == string.Empty) {
                    return true;
                }else {
                    return false;
                } ;
            }
        }
		/// <summary>
		/// Order of resolution: at design time, a group board uses DefaultObjectID and any other
		/// board uses BoardID. At run time, a group board takes its group id from DefaultObjectID
		/// or the query string. Other boards use BoardID when static, otherwise the query value,
		/// falling back to BoardID when that value is 0. Example: DynamicParameter is "id" and the
		/// request has id=abc; GetBoardIdParameter returns 0, so the result is BoardID.
		/// </summary>
		protected long GetBoardID {
            get {
                if (DesignTime) {
                    if (this._BoardType == Jallavik.Cms.Common.EkEnumeration.CMSForumTypes.GroupBoard) {
                        return GetGroupBoardId(DefaultObjectID);
                    } else {
                        return this.BoardID;
                    }
                }
                if (this._BoardType == Jallavik.Cms.Common.EkEnumeration.CMSForumTypes.GroupBoard) {
                    if (ObjectStatic) {
                        return GetGroupBoardId(DefaultObjectID);
                    } else {
                        return GetGroupBoardId(GetObjectParameter());
                    }
                }
                if(Static) {
                    return this.BoardID;
                }
                long CurBoardID = GetBoardIdParameter();
                if ( CurBoardID == 0) {
                    return this.BoardID;
                }else {
                    return CurBoardID;
                }
            } 
        }
        #region Display Methods
        /// <summary>
        /// Writes a breadcrumb paragraph whose depth depends on _displaymode. In search mode it is
        /// board » search. In board mode it is the board alone. In forum and postnewtopic modes it
        /// is board » first forum. In any other mode it is board » first forum » that forum's first
        /// topic. Each link is _urlpath plus a query string built from _urlparams. Names and titles
        /// are HTML-encoded before output.
        /// </summary>
        private void NavLinks() {
            _DisplayText.Append("<p class='navlinks'>").Append(System.Environment.NewLine);
            if (this._Board != null) {
                _DisplayText.Append("<a href=\"").Append(EkFunctions.HtmlEncode(_urlpath)).Append(getencodedurlstring(new string [] {_dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "tellara", "pm", "topicstarter"}, new string [] {}, _urlparams)).Append("\">" + EkFunctions.HtmlEncode(_Board.Name) + "</a>").Append(System.Environment.NewLine);
                if (_displaymode == "search") {
                    _DisplayText.Append("&#187;").Append(System.Environment.NewLine);
                    _DisplayText.Append("<a href=\"").Append(EkFunctions.HtmlEncode(_urlpath)).Append(getencodedurlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "tellara", "pm", "topicstarter" }, new string[] { "search" }, _urlparams)).Append("\">").Append(Connection.api.EkMsgRef.GetMessageForLanguage("generic search", LanguageID)).Append("</a>").Append(System.Environment.NewLine);
                } else if (_displaymode != "board") {
                    if (_Board.Forums != null) {
                        if (_Board.Forums[0] != null) {
                            _DisplayText.Append("&#187;").Append(System.Environment.NewLine);
                            _DisplayText.Append("<a href=\"").Append(EkFunctions.HtmlEncode(_urlpath)).Append(getencodedurlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { "topics", _Board.Forums[0].Id.ToString() }, _urlparams)).Append("\">" + EkFunctions.HtmlEncode(_Board.Forums[0].Name) + "</a>").Append(System.Environment.NewLine);
                            if (_displaymode != "forum" && _displaymode != "postnewtopic") {
                                if (_Board.Forums[0].Topics != null) {
                                    if (_Board.Forums[0].Topics[0] != null) {
                                        _DisplayText.Append("&#187;").Append(System.Environment.NewLine);
                                        _DisplayText.Append("<a href=\"").Append(EkFunctions.HtmlEncode(_urlpath)).Append(getencodedurlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm", "topicstarter" }, new string[] { "posts", "", _Board.Forums[0].Topics[0].Id.ToString() }, _urlparams)).Append("\">" + EkFunctions.HtmlEncode(_Board.Forums[0].Topics[0].Title) + "</a>").Append(System.Environment.NewLine);
                                    }
                                }
                            }
                        }
                    }
                }
            }   
            _DisplayText.Append("</p>").Append(System.Environment.NewLine);
        }
       
        /// <summary>
        /// Cleans posted HTML in order: restore "&lt;" from the ~~**~~ marker, decode according to
        /// the editor in use, remove tags not on the allow list, apply the board's word
        /// replacement, swap filmstrip placeholders for a media object, then run the forum XSLT and
        /// the filter XSLT. Aloha editor text skips both transforms.
        /// </summary>
        private string FilterPostedHtml(string stext, string allowedhtml) {
            stext = stext.Replace("~~**~~", "<");
            string EditorType = GetEditorType();
            // The Aloha editor and the editor form fields post "<" and ">" entity-encoded, while
            // the content designer posts URL-encoded text. Only the matching decode is applied, so
            // tags can be matched in the next step.
            if (EditorType == "aloha" || Context.Request.Form["content_html_Action"] != null || Context.Request.Form["ekjseditor"] != null) {
                stext = stext.Replace("&lt;", "<").Replace("&gt;", ">");
            }else if (EditorType == "contentdesigner" ) {
                stext = HttpUtility.UrlDecode(stext); 
            }
            string[] AllowedTags = allowedhtml.Split(',');
            RegexOptions options = RegexOptions.IgnoreCase | RegexOptions.Singleline;
            // Each match runs from a "<" to the nearest following ">", across line breaks because
            // of Singleline. The loop goes from the last match to the first, so removing one tag
            // never shifts the indexes of the matches still to check.
            MatchCollection matches = System.Text.RegularExpressions.Regex.Matches(stext, "<.*?>", options);
            for (int i = matches.Count - 1; i >= 0; i--) {
                if (matches[i].Length > 0) {
                    // Drops the leading "<" and lowercases the rest. Example with allowed "b,i":
                    // "</b>" becomes "/b>", which IsValidTag cuts to "b" and keeps, while
                    // "<script>" becomes "script>", is cut to "script" and is removed.
                    string NewString = stext.Substring(matches[i].Index + 1, matches[i].Length-1).Trim().ToLower();
                    if (!IsValidTag(NewString, AllowedTags)) {
                        stext = stext.Remove(matches[i].Index, matches[i].Length);
                    }
                }
            }
            stext = Connection.ReplaceWordsForBoardPosts(stext, GetBoardID);
            //replacing filmstrip image reference with movie.
            stext = System.Text.RegularExpressions.Regex.Replace(stext, "<a\\s+href=\"?([^\" ]*)\"?\\s*>\\s*<img[^>]+src=\"?[^\"]*filmstrip_ph.jpg\"?[^>]*>[^<]*(?!</\\s*img>)?[^<]*</\\s*a>", "<object id=\"MediaPlayer\" width=320 height=286 classid=\"CLSID:22D6f312-B0F6-11D0-94AB-0080C74C7E95\" standby=\"Loading Windows Media Player components…\" type=\"application/x-oleobject\" codebase=\"http://activex.microsoft.com/activex/controls/mplayer/en/nsmp2inf.cab#Version=6,4,7,1112\"><param name=\"filename\" value=\"$1\"><param name=\"Showcontrols\" value=\"True\"><param name=\"autoStart\" value=\"True\"><embed type=\"application/x-mplayer2\" src=\"$1\" name=\"MediaPlayer\" width=320 height=240></embed></object>",RegexOptions.IgnoreCase | RegexOptions.Multiline);
			if ("aloha" == EditorType) {
				return stext;
			}
            CommonApi commonapi = new CommonApi();
            XsltArgumentList XsltArgumentList = new XsltArgumentList();
            // The forum XSLT receives baseURL as the scheme and host of the request. The scheme is
            // https when HttpsProtocol is "on", otherwise http.
            XsltArgumentList.AddParam("baseURL", string.Empty, (Connection.api.RequestInformationRef.HttpsProtocol == "on" ? "https" : "http") + "://" + Connection.api.RequestInformationRef.HostUrl);
            try {
                bool bOriginalStartsWithRoot = stext.StartsWith("<root>");
                stext = EkFunctions.XSLTransform(stext, HttpContext.Current.Server.MapPath(commonapi.ApplicationPath + "Xslt/forum.xslt"), true, false, XsltArgumentList,false);
                // An empty FilterXslt selects the built-in ForumFilter.xslt under the application
                // path. Any other value is mapped under the site path.
                if (FilterXslt.ToString() == "") {
                    stext = EkFunctions.XSLTransform(stext, HttpContext.Current.Server.MapPath(commonapi.ApplicationPath + "Xslt/ForumFilter.xslt"), true, false, null,false);
                }else {
                    stext = EkFunctions.XSLTransform(stext, HttpContext.Current.Server.MapPath(commonapi.SitePath + FilterXslt), true, false, null,false);
                }
                // Removes a <root> wrapper that the transforms added but the input did not have.
                // Example: "<root><p>x</p></root>", length 21, becomes Substring(6, 8), which is
                // "<p>x</p>".
                if (bOriginalStartsWithRoot == false && stext.StartsWith("<root>") && stext.EndsWith("</root>")) {
                        stext = stext.Substring(6, stext.Length - 13); 
                }
                return stext;
            } catch (Exception Ex) {
                stext = Regex.Replace(HttpUtility.HtmlDecode(stext), "<(.|\\n)*?>", string.Empty);
                return stext;
            } 
        }
        
        /// <summary>
        /// Same marker restore, editor-dependent decoding and word replacement as FilterPostedHtml,
        /// but with no tag filtering and no XSLT. Here the editor form fields get a full HtmlDecode
        /// rather than only the "&lt;" and "&gt;" entities.
        /// </summary>
        private string DecodePostedValue(string stext) {
            stext = stext.Replace("~~**~~", "<");
            if (Context.Request.Form["content_html_Action"] != null || Context.Request.Form["ekjseditor"] != null) {
                stext = Context.Server.HtmlDecode(stext);
            } else if (GetEditorType() == "contentdesigner") {
                stext = HttpUtility.UrlDecode(stext);
            } 
            stext = Connection.ReplaceWordsForBoardPosts(stext, GetBoardID);
            return stext;
        }
        /// <summary>
        /// The tag arrives lowercased and without its leading "&lt;". The search for a cut point
        /// starts at index 1, so the "/" of a closing tag survives the cut and is then removed. A
        /// self-closing "br/&gt;" reduces to "br". Allowed names are compared exactly, so
        /// allowedhtml entries must be lowercase with no spaces around the commas: "b, i" yields "
        /// i" and never matches "i".
        /// </summary>
        private bool IsValidTag(string tag, string[] AllowedTags) {
            char[] array1 = { ' ', '>', '/', '\t' };
            int i_space = tag.IndexOfAny(array1, 1);
            if (i_space > 0) {
                tag = tag.Substring(0, i_space);
            }
            if (tag[0] == '/') {
                tag = tag.Substring(1);
            }
            foreach (string AnAllowedTag in AllowedTags) {
                if (tag == AnAllowedTag) {
                    return true;
                }
            }
            return false;
        }
       
        #endregion
        #region Miscellaneous Methods
        /// <summary>
        /// Collects every form field whose key contains ek_attachedfile_id_, in any case, as an
        /// existing FileAttachment whose id is the field's value. The values must be numeric,
        /// because Convert.ToInt64 throws otherwise. Without a page, request or form, the result is
        /// an empty array rather than null.
        /// </summary>
        private FileAttachment[] ObtainFileAttachmentInfo() {
            FileAttachment[] fas = new FileAttachment[] { };  //empty array
            FileAttachment fa;
            ArrayList faList = new ArrayList();
            if ((this.Page != null) && (Context.Request != null) && (Context.Request.Form != null)) {
                for (int i = 0; i < Context.Request.Form.Count; i++) {
                    if (Context.Request.Form.Keys[i].ToLower().IndexOf("ek_attachedfile_id_") > -1) {
                        fa = new FileAttachment();
                        fa.DoesExist = true;
                        fa.SetID(Convert.ToInt64(Context.Request.Form[i]));
                        faList.Add(fa);
                    }
                }
                fas = (FileAttachment[])(faList.ToArray(typeof(FileAttachment)));
            }
            return fas;
        }
        
        /// <summary>
        /// True only on a postback that has form fields, and only in two modes. In pmessage mode,
        /// both the subject and the editor field must be non-empty. In managenotification mode, the
        /// delete control must be posted, either by name or as image-button .x and .y coordinates.
        /// Any exception makes the result false.
        /// </summary>
        private bool CheckForPostback(){
            bool b_Return = false;
            bool b_PagePostback = false;
            try {
                if (this.Page.IsPostBack == true) {
                    b_PagePostback = true;
                }
                if (b_PagePostback == true && this.Page.Request.Form.HasKeys() == true) {
                    switch (_displaymode) {
                        case "pmessage":
                            if (this.Page.Request.Form["ekpmsgsubject"] != null && this.Page.Request.Form[this.GetEditorFieldName()] != null) {
                                if (this.Page.Request.Form["ekpmsgsubject"].ToString().Length > 0 && this.Page.Request.Form[this.GetEditorFieldName()].ToString().Length > 0) {
                                    b_Return = true;
                                }
                            }
                            break;
                        case "managenotification":
                            if (Context.Request.Form[this.ClientID + "_del_notify"] != null || (Context.Request.Form[this.ClientID + "_del_notify.x"] != null && Context.Request.Form[this.ClientID + "_del_notify.y"] != null))
                            {
                                b_Return = true;
                            } else
                            {
                                b_Return = false;
                            }
                            break;
                    }
                }
            } catch {
                b_Return = false;
            }
            return b_Return;
        }
        #endregion
        /// <summary>
        /// Returns the theme with a trailing "/", or "" when no theme is set. A rooted theme on a
        /// site not at "/" gets the site path prefixed and doubled backslashes collapsed. The
        /// prefixed value is written back into _theme itself.
        /// </summary>
        private string GetTheme() {
            if (_theme.Length > 0) {
                if(_theme.StartsWith("/") && Connection.api.SitePath != "/"){
                    _theme = Connection.api.SitePath + _theme;
                    _theme =_theme.Replace("\\\\", "\\");
                }
                return _theme + "/";
            } else {
                return "";
            }
        }

        /// <summary>
        /// Returns 0 when the parameter is missing or does not parse as a long. GetBoardID reads 0
        /// as "use BoardID".
        /// </summary>
        private long GetBoardIdParameter() { // QueryString[DynamicParameter]
            try {
                if (this.Page.Request.QueryString[DynamicParameter] != null) {
                    return Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
                } else {
                    return 0;
                }
            } catch {
                return 0;
            }
        }

        private string GroupBoardCacheId(long groupId) {
            return "GroupForum_" + groupId.ToString();
        }

        /// <summary>
        /// Keys are per group and per user, for example GroupAccess_12_7 for group 12 and user 7,
        /// so one member's status is never served to another user.
        /// </summary>
        private string GroupAccessCacheId(long groupId, long userId) {
            return "GroupAccess_" + groupId.ToString() + "_" + userId.ToString();
        }

        private string GroupEnrollCacheId(long groupId) {
            return "GroupEnroll_" + groupId.ToString();
        }

        /// <summary>
        /// Group ids of 0 or less give 0 with no lookup. On a cache hit, and on a fresh lookup that
        /// finds a board, GroupAccess is also called so the current user's member status gets
        /// cached; its return value is not used here. A lookup that finds no board is not cached,
        /// so the next request asks again.
        /// </summary>
        private long GetGroupBoardId(long groupId) {
            if (groupId > 0) {
                if (Cache.IsCached(GroupBoardCacheId(groupId))) {
                    GroupAccess(groupId);
                    return Jallavik.Cms.Common.Cache.ApplicationCache.Get<long>(GroupBoardCacheId(groupId));
                }
                long Board = Connection.GetGroupBoardId(groupId);
                if (Board > 0) {
                    GroupAccess(groupId);
                    Jallavik.Cms.Common.Cache.ApplicationCache.Insert(GroupBoardCacheId(groupId), Board);
                }
                return Board;
            } else {
                return 0;
            }
        }

        /// <summary>
        /// A user id of 0 or less gets the enum's default value, and nothing is cached for that
        /// user. For a logged-in user, the status is fetched once and then served from the
        /// application cache under that user's key.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus GroupAccess(long groupId) {
            if (Connection.UserID() > 0 && Cache.IsCached(GroupAccessCacheId(groupId, Connection.UserID()))) {
                return Jallavik.Cms.Common.Cache.ApplicationCache.Get<Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus>(GroupAccessCacheId(groupId, Connection.UserID()));
            } else {
                if (Connection.UserID() > 0) {
                    Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus GroupMemberStatus = Connection.communityGroupApi.GetGroupMemberStatus(groupId, Connection.UserID());
                    Jallavik.Cms.Common.Cache.ApplicationCache.Insert(GroupAccessCacheId(groupId, Connection.UserID()), GroupMemberStatus);
                    return GroupMemberStatus;
                } else {
                    return default(Jallavik.Cms.Common.EkEnumeration.GroupMemberStatus);
                }
            }
        }

        /// <summary>
        /// The cache is checked before the zero test, so group 0 is looked up under GroupEnroll_0
        /// first. On a miss, group 0 gives false without caching it. Any other id, negative ones
        /// included, is fetched and cached.
        /// </summary>
        private bool GroupEnroll(long groupId) {
            if (Cache.IsCached(GroupEnrollCacheId(groupId))) {
                return Jallavik.Cms.Common.Cache.ApplicationCache.Get<bool>(GroupEnrollCacheId(groupId));

            } else {
                bool GroupEnroll = false;
                if (groupId != 0) {
                    GroupEnroll = Connection.communityGroupApi.GetCommunityGroupByID(groupId).Enroll;
                    Jallavik.Cms.Common.Cache.ApplicationCache.Insert(GroupEnrollCacheId(groupId), GroupEnroll);
                }
                return GroupEnroll;
            }
        }

        /// <summary>
        /// Unlike GetBoardIdParameter, this falls back to DefaultObjectID rather than 0 when the
        /// parameter is missing or cannot be parsed.
        /// </summary>
        private long GetObjectParameter() { // QueryString[DynamicObjectParameter]
            try {
                if (this.Page.Request.QueryString[DynamicObjectParameter] != null) {
                    return Convert.ToInt64(this.Page.Request.QueryString[DynamicObjectParameter]);
                } else {
                    return this.DefaultObjectID;
                }
            } catch {
                return this.DefaultObjectID;
            }
        }

        #region Public UI Properties

        /// <summary>
        /// A path under the site path to the XSLT that FilterPostedHtml runs after forum.xslt. An
        /// empty string selects the built-in ForumFilter.xslt instead.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue("/workarea/xslt/ForumFilter.xslt"),
        Description(""),
        Personalizable, WebBrowsable]
        public string FilterXslt {
            get { return _filterXslt; }
            set { _filterXslt = value; }
        }
        #endregion
        #region Control Events

        /// <summary>
        /// Init order matters: the editor and taxonomy controls must be added here, before view
        /// state and post data load, so that posted editor text reaches them. base.OnInit runs
        /// last, after every script and child control is in place.
        /// </summary>
        protected override void OnInit(EventArgs e) {
            DoInitFill = false;
            if (EnableForumQuickSelect) {
                AddForwardJS();
            }
            if (!DesignTime) {
                if (this.Page.Request.QueryString[this._dynamicGroupParam] != null) {
                    // When a board id is set, the board is loaded if it is not already, and
                    // _folderID is taken from its first forum. Both editors use that folder id.
                    if (this._BoardID != 0) {
                        if (this._Board == null) {
                            this._Board = Connection.GetBoard(this.GetBoardID);
                        }
                        this._folderID = this._Board.Forums[0].Id;
                    }
                    string EditorType = this.GetEditorType();
                    string forumMode = this.Page.Request.QueryString[_dynamicGroupParam];
                    switch (forumMode) {
                        case "postmessage":
                        case "postnewtopic":
                        case "postreply":
                        case "postquote":
                        case "pmessage":
                            //poster control begins
                            if (EditorType == "aloha") {
                                aEditor = (EditorBase)Page.LoadControl(Connection.api.ApplicationPath + "controls\\Editor\\Aloha.ascx");
                                if (null != aEditor) {
                                    aEditor.ID = "content_html";
                                    SiteAPI siteApi = new Cms.SiteAPI();
                                    aEditor.ToolbarConfig = "DiscussionTopic";
                                    aEditor.HtmlEncoded = true;
                                    aEditor.FolderId = _folderID;
                                    int userCulture = Connection.api.RequestInformationRef.UserCulture;
                                    LanguageData aloha_culture = siteApi.GetLanguageById(userCulture);
                                    aEditor.DefaultContentLanguage = Connection.api.RequestInformationRef.DefaultContentLanguage;
                                    aEditor.ContentLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                                    aEditor.UserLanguage = userCulture;
                                    string editorCSS = this.ResolveUrl(this.EditorCSS);
                                    // When EditorCSS is empty and a board is loaded, _stylesheet
                                    // (if set) first replaces the board's own stylesheet. The
                                    // editor then uses the site path plus the board's stylesheet.
                                    if (this._Board != null && editorCSS == "") {
                                        if (!string.IsNullOrEmpty(_stylesheet)) {
                                            this._Board.StyleSheet = _stylesheet;
                                        }
                                        editorCSS = Connection.api.SitePath + this._Board.StyleSheet;
                                    }
                                    if (editorCSS.Length > 0) {
                                        aEditor.Stylesheet = editorCSS;
                                    }
                                    // DoInitFill was set to false at the start of OnInit, so the
                                    // Aloha editor's CheckVisibility is always false here.
                                    aEditor.CheckVisibility = DoInitFill;
                                    this.litScriptBeforeEditor = new Literal();
                                    this.litScriptAfterEditor = new Literal();
                                    this.Controls.Add(this.litScriptBeforeEditor);
                                    this.Controls.Add(aEditor);
                                    this.Controls.Add(litScriptAfterEditor);
                                }
                            } else {
                                this.litScriptBeforeEditor = new Literal();
                                litScriptAfterEditor = new Literal();
                                this.cdEditor = new ContentDesigner();
                                cdEditor.ID = "content_html";
                                cdEditor.AllowScripts = false;
                                cdEditor.StripAbsoluteAnchorPaths = false;
                                cdEditor.StripAbsoluteImagesPaths = false;
                                cdEditor.Height = new System.Web.UI.WebControls.Unit(_jseheight, System.Web.UI.WebControls.UnitType.Pixel);
                                cdEditor.Width = new System.Web.UI.WebControls.Unit(_jsewidth, System.Web.UI.WebControls.UnitType.Pixel);
                                cdEditor.ScriptLocation = this.Connection.api.ApplicationPath + "ContentDesigner/";
                                cdEditor.ScriptResourceLocation = this.Connection.api.ApplicationPath + "java/";
                                cdEditor.SkinsPath = this.Connection.api.ApplicationPath + "csslib/";
                                cdEditor.Skin = "Editor";
                                cdEditor.ShowSubmitCancelButtons = false;
                                cdEditor.ShowHtmlMode = false;
                                cdEditor.ShowPreviewMode = false;
                                cdEditor.EnableHtmlIndentation = false;
                                SiteAPI siteApi = new Cms.SiteAPI();
                                SettingsData siteSettings = siteApi.GetSiteVariables(Connection.api.RequestInformationRef.UserId);
                                cdEditor.StripFormattingOnPaste = this.MSWordFilterOptions(siteSettings);
                                bool CanUpload = false;
                                // The tools file always receives LibraryAllowed=false. Upload
                                // rights come from the folder's CanAddToImageLib permission; for
                                // example, "&LibraryAllowed=false&CanModifyImg=True" is sent when
                                // that permission is present.
                                string query = "&LibraryAllowed=false";
                                if (Connection.LoadPerm(this._folderID, "folder").CanAddToImageLib) {
                                    CanUpload = true;
                                }
                                query += "&CanModifyImg=" + CanUpload.ToString();
                                cdEditor.LibraryAllowed = false;
                                cdEditor.CanModifyImg = CanUpload;
                                cdEditor.ToolsFile = Connection.api.ApplicationPath + "ContentDesigner/configurations/InterfaceBlog.aspx?mode=forum&toolButtons=" + this.EditorToolbar + query;
                                cdEditor.FolderId = this._folderID;
                                int userCulture = Connection.api.RequestInformationRef.UserCulture;
                                Jallavik.Cms.LanguageData cd_culture = siteApi.GetLanguageById(userCulture);
                                cdEditor.Language = cd_culture.XmlLang;
                                cdEditor.ContentLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                                cdEditor.UserLanguage = userCulture;
                                string editorCSS = this.ResolveUrl(this.EditorCSS);
                                if (this._Board != null && editorCSS == "") {
                                    if (!string.IsNullOrEmpty(this._stylesheet)) {
                                        this._Board.StyleSheet = this._stylesheet;
                                    }
                                    editorCSS = Connection.api.SitePath + this._Board.StyleSheet;
                                }
                                if (editorCSS.Length > 0) {
                                    cdEditor.CssFiles = new string[] { editorCSS };
                                }
                                this.Controls.Add(this.litScriptBeforeEditor);
                                this.Controls.Add(cdEditor);
                                this.Controls.Add(litScriptAfterEditor);
                            }
                              //poster control ends..
                            break;
                    } //switch
                } //if
            }
            // Registered on every init, design time included. The fixed key keeps the script to
            // one copy per page even when several controls are present.
            this.Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "__EkCategorySelectJS", GetCategorySelectJS(), true);
            this.GetToolbarCss();
            if (RunTime) {
                // CallerId is switched to InternalAdmin only for the folder lookup and the
                // category setup that follows. It is put back to the previous caller at the end of
                // this block.
                long previousCallerId = Connection.contentapi.RequestInformationRef.CallerId;
                Connection.contentapi.RequestInformationRef.CallerId = EkConstants.InternalAdmin;
                FolderData BoardData = Connection.contentapi.GetFolderById(GetBoardID, true);
                if (BoardData != null) {
                    CategoryRequired = BoardData.CategoryRequired;
                    // The control's own Stylesheet wins over the board's stylesheet. A file is
                    // registered only when it exists on disk, under the key ClientID + "CSS", so
                    // each control registers at most one.
                    if (Stylesheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + Stylesheet))) {
                        //allows for unique registration of stylesheet
                        Jallavik.Cms.API.Css.RegisterCss(this, Connection.api.SitePath + Stylesheet, this.ClientID + "CSS");
                    } else if (BoardData.StyleSheet != string.Empty && File.Exists(HttpContext.Current.Server.MapPath(Connection.api.SitePath + BoardData.StyleSheet))) {
                        //allows for unique registration of stylesheet
                        Jallavik.Cms.API.Css.RegisterCss(this, Connection.api.SitePath + BoardData.StyleSheet, this.ClientID + "CSS");
                    }
                }
                if (this.Page.Request.QueryString["category_mode"] != null & this.Page.Request.QueryString["category_mode"] == "1") {
                    Literal backLink = new Literal();
                    backLink.Page = this.Page;
                    backLink.ID = "EkForumCategoryViewBack";
                    // The back link is the current URL with category_mode=1 and the __taxonomyid
                    // pair removed. Example: "?x=1&category_mode=1&__taxonomyid=5" becomes
                    // "?x=1&__taxonomyid=5" and then "?x=1".
                    string url = HttpContext.Current.Request.Url.ToString().Replace("&category_mode=1", "").Replace("?category_mode=1", "");
                    if (this.Page.Request.QueryString["__taxonomyid"] != null) {
                        url = url.Replace("?__taxonomyid=" + this.Page.Request.QueryString["__taxonomyid"], "").Replace("&__taxonomyid=" + this.Page.Request.QueryString["__taxonomyid"], "").Replace("__taxonomyid=" + this.Page.Request.QueryString["__taxonomyid"], "");
                    }
                    backLink.Text = "<a title=\"" + Connection.contentapi.EkMsgRef.GetMessageForLanguage("lbl goback", LanguageID) + " \" class=\"imagelink\" href=\"" + EkFunctions.HtmlEncode(url) + "\">Go Back&nbsp;<img alt=\"\" src='" + Connection.contentapi.RequestInformationRef.AppImgPath + "undo.png'/></a>";
                    this.Controls.Add(backLink);
                    tax = new Directory();
                    tax.Page = this.Page;
                    tax.Recursive = true;
                    tax.EnablePaging = true;
                    tax.EnableAjax = true;
                    tax.MaxResults = 10;
                    tax.ShowCount = true;
                    tax.TaxonomyCols = this.TaxonomyCols;
                    tax.MarkupLanguage = this.TaxonomyMarkupLanguage;
                    tax.ID = "EkForumCategoryView";
                    // The Directory control shows the first taxonomy attached to the board's
                    // folder. If the board has none, or the board could not be loaded, TaxonomyId
                    // is left unset.
                    TaxonomyBaseData[] directoryTaxonomy = BoardData != null ? BoardData.FolderTaxonomy : null;
                    if (directoryTaxonomy != null && directoryTaxonomy.Length > 0) {
                        tax.TaxonomyId = directoryTaxonomy[0].TaxonomyId;
                    }
                    this.Controls.Add(tax);
                }
                Connection.contentapi.RequestInformationRef.CallerId = previousCallerId;
            }
            // Scripts are skipped on callbacks. Only logged-in users get the discussion board
            // scripts and stylesheet; the search script and jQuery are registered for everyone.
            if (RunTime && !this.Page.IsCallback) {
                this.Page.ClientScript.RegisterClientScriptInclude("ForumAjaxScript", Connection.api.AppPath + "java/forumsearch.js");
                if (this.IsLoggedIn) {
                    Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJS);
                    Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJSON);
                    Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikDiscussionBoardJS);
                    this.RegisterStylesheet(Jallavik.Cms.API.Css.ManagedStyleSheet.DiscussionBoardCss);
                }
                this.RegisterJQueryScript();
            }

            if (RunTime && this.ShowCategories) {
                Page.ClientScript.RegisterClientScriptBlock(GetType(), "SetImagePath", "EkTaxonomySearch.imagepath = \"" + Connection.api.AppPath + "images/application\";", true);
                Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikTaxonomySearchJS);
                RegisterStylesheet(Connection.api.ApplicationPath + "csslib/TaxonomySearch.css", "TaxonomySearchCss");
                RegisterStylesheet(Jallavik.Cms.API.Css.ManagedStyleSheet.TaxonomySearchCSS);
            }
            AddMoveThreadJS();
            base.OnInit(e);
        }

        /// <summary>
        /// Registers a client function that sends the browser to the given URL with the mode
        /// parameter set to topics and the forum parameter set to the value of the chosen element.
        /// It adds "&amp;" or "?" depending on whether the URL already has a query string.
        /// </summary>
        private void AddForwardJS() {
            StringBuilder ftSb = new StringBuilder();
            ftSb.Append("function ekfrm_ForwardTo(target_id, url) {").Append(System.Environment.NewLine);
            ftSb.Append("var target = document.getElementById(target_id);").Append(System.Environment.NewLine);
            ftSb.Append("window.location = url + (url.indexOf('?') > -1 ? '&' : '?') + '" + this._dynamicGroupParam + "=topics&" + _dynamicForumParam + "=' + target.value; }").Append(System.Environment.NewLine);
            this.Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "ekfrm_ForwardTo", ftSb.ToString(), true);
        }

        /// <summary>
        /// Like the forward script, but it asks for confirmation first and then navigates with
        /// mode=move, the chosen forum and the thread id.
        /// </summary>
        private void AddMoveThreadJS() {
            if (RunTime) {
                StringBuilder ftSb = new StringBuilder();
                ftSb.Append("function ekfrm_MovePost(target_id, thread_id, url) {").Append(System.Environment.NewLine);
                ftSb.Append("var target = document.getElementById(target_id);").Append(System.Environment.NewLine);
                ftSb.Append("if( confirm('Are you sure you want to move this thread?')) {").Append(System.Environment.NewLine);
                ftSb.Append("window.location = url + (url.indexOf('?') > -1 ? '&' : '?') + '" + this._dynamicGroupParam + "=move&" + _dynamicForumParam + "=' + target.value + '&" + _dynamicThreadParam + "=' + thread_id; }").Append(System.Environment.NewLine);
                ftSb.Append("}").Append(System.Environment.NewLine);
                this.Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "ekfrm_MovePost", ftSb.ToString(), true);
            }
        }

        private string ForumList {
            get {
                // The quick-select list appears in every mode except board, postmessage,
                // postnewtopic and postreply.
                if (this.EnableForumQuickSelect && _displaymode != "board" && _displaymode != "postmessage" && _displaymode != "postnewtopic" && _displaymode != "postreply") {
                    return GetForumListCode("forward", "Jump to different Forum...");            
                } else {
                    return string.Empty;
                }
            }
        }

        /// <summary>
        /// The list links back to the current path, keeping only the pageid parameter. In topic
        /// mode, the current forum is the first forum of the topic being viewed. At design time,
        /// and on any failure, including a non-numeric board id in the query string, the result is
        /// an empty string.
        /// </summary>
        private string GetForumListCode(string identifier, string label) {
            try {
                long currentForumID = _forumID;
                if (_Board == null) {
                    _Board = Connection.GetBoard(GetBoardID);
                }
                FolderData forum = _Board;
                if (_displaymode == "topic") {
                    currentForumID = Connection.GetTopicForEdit(_topicID, LanguageID).Forums[0].Id;
                }
                StringBuilder sb = new StringBuilder();
                if (RunTime) {
                    string sForumList = Connection.contentapi.GetForumListCode(identifier, ClientID, _topicID, currentForumID, _Board, Page.Request.Url.AbsolutePath.ToString() + (Page.Request.QueryString["pageid"] == null ? "" : "?pageid="+Page.Request.QueryString["pageid"]), Page.Request.QueryString[DynamicParameter] == null ? 0 : Convert.ToInt64(Page.Request.QueryString[DynamicParameter]), DynamicParameter);
                    if (sForumList.Trim().Length > 0) {
                        return "<br />" + label + "&nbsp;" + sForumList;
                    } else {
                        return "";
                    }
                } else {
                    return "";                    
                }
            } catch {
                return string.Empty;
            }
        }
        #endregion
        /// <summary>
        /// Writes a fixed word straight into the response stream whenever it runs.
        /// </summary>
        private void OnForumsListChange(object o, EventArgs ea) {
            Page.Response.Write("word");
        }
    }
}
