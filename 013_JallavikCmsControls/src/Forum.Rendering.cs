/*
 * Reads the request to choose what the Forum web part shows, builds its markup, and answers client
 * search callbacks. GetMode maps the query string, keyed by the configured group, forum and thread
 * parameter names, to a display mode and ids in shared fields. Fill runs GetMode, ReadAll and
 * BuildOutput, then SetClean. RenderContents calls Fill and writes Text plus optional rating and
 * forum-list markup. For searches, Render registers a client script that calls back to the server,
 * RaiseCallbackEvent runs the search into _callbackresult, and GetCallbackResult hands that string
 * back to the browser.
 */
using System;
using System.Collections;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Telerik.Web.UI;
using Jallavik.Cms.Localization;
using DC = Jallavik.Cms.Common.EkConstants;
using RE = Jallavik.Cms.Common.EkFunctions;
using System.Text;
using System.Web.UI;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo;
using Microsoft.VisualBasic.CompilerServices;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.Commerce;
namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Summary description for Jallavik.Cms.Controls.Forum.
    /// </summary>
    public partial class Forum : EkWebPart, System.Web.UI.ICallbackEventHandler
    {

        #region Members and Properties

        /// <summary>
        /// Handles the hidden move_thread span in the markup. Only at run time in topic mode, and
        /// only when the user is an admin or the board's folder permissions report
        /// CanAddToImageLib, is the span replaced by the list built by GetForumListCode("move",
        /// "Move to..."). In every other case the span is removed. The search text must match the
        /// markup character for character, or Replace leaves it in place.
        /// </summary>
        private string ReplaceConditionals(string input)
        {
            if ((RunTime & (_displaymode == "topic")))
            {
                // Permissions are stored in the shared security_data field, so this overwrites any
                // value GetMode left there.
                security_data = Connection.LoadPerm(GetBoardID, "folder");
                if ((Connection.api.IsAdmin() || security_data.CanAddToImageLib))
                {
                    return input.Replace("<span style=\"display:none\" id=\"move_thread\"></span>", GetForumListCode("move", "Move to..."));
                }
                else
                {
                    return input.Replace("<span style=\"display:none\" id=\"move_thread\"></span>", "");
                }
            }
            else
            {
                return input.Replace("<span style=\"display:none\" id=\"move_thread\"></span>", "");
            }
        }

        /// <summary>
        /// ASP.NET calls RaiseCallbackEvent first and then this method. The string is empty when
        /// the callback carried no search text.
        /// </summary>
        public string GetCallbackResult()
        {
            return _callbackresult;
        }
        protected override void Render(HtmlTextWriter writer)
        {
            string clientdependentevents = string.Empty;
            // Builds the client call that sends "args" and "context" to this control and routes
            // the reply to EkForumSearchResult.displayResult, or to displayError on failure. The
            // last argument asks for a call that is not asynchronous.
            clientdependentevents = Page.ClientScript.GetCallbackEventReference(this, "args", "EkForumSearchResult.displayResult", "context", "EkForumSearchResult.displayError", false);
            if (!DesignTime)
            {
                // Defines window.__LoadForumSearchResult under the key
                // "JallavikLoadForumSearchResult". It joins context, "&" and args into one
                // query-style string before the callback, so context "eklistForum=5" and args
                // "txtSearchString=abc" arrive as "eklistForum=5&txtSearchString=abc". Nothing is
                // registered at design time.
                Jallavik.Cms.API.JS.RegisterJSBlock(this, "window.__LoadForumSearchResult = function __LoadForumSearchResult(args,context){args=context+\"&\"+args;" + clientdependentevents + "}", "JallavikLoadForumSearchResult");
            }
            // Registration happens before base.Render so the script is in place when the control's
            // markup is written.
            base.Render(writer);
        }
        public void RaiseCallbackEvent(string eventArgs)
        {
            // Reset first, so a callback without search text returns an empty string instead of an
            // earlier result.
            _callbackresult = "";
            System.Collections.Specialized.NameValueCollection qsIn = new System.Collections.Specialized.NameValueCollection();
            qsIn = new System.Collections.Specialized.NameValueCollection();
            // Decodes the joined string built by the client script in Render into its keys and
            // values.
            qsIn = System.Web.HttpUtility.ParseQueryString(eventArgs);
            // Convert.ToInt32 of a missing key (null) gives 0. Text that is not a number throws
            // FormatException, which is not caught in this method.
            _currentpage = System.Convert.ToInt32(qsIn["__ecmcurrentpage"]);
            long forumid = System.Convert.ToInt64(qsIn["eklistForum"]);
            int _searchwhat = System.Convert.ToInt32(qsIn["eklistSearchWath"]);
            string _searchstring = "";
            // The whole search runs only when txtSearchString is present and not empty. Otherwise
            // the callback result stays empty.
            if (qsIn["txtSearchString"] != null && qsIn["txtSearchString"].Length > 0)
            {
                _searchstring = qsIn["txtSearchString"].ToString();
                // The board is loaded once and then kept in _Board.
                if (_Board == null)
                { _Board = Connection.GetBoard(GetBoardID); }



                // Copies the board's categories and forums into fields and applies the configured
                // stylesheet override. It then appends a link tag to _DisplayText, so the callback
                // HTML carries its own stylesheet ahead of the search output.
                if ((_Board != null))
                {
                    //fill
                    _boardID = _Board.Id;
                    _Category = _Board.Categories;
                    _Forum = _Board.Forums;
                    if (!string.IsNullOrEmpty(_stylesheet))
                    {
                        _Board.StyleSheet = (string)_stylesheet;
                    }
                    _DisplayText.Append("<link href=\"" + Connection.api.SitePath + _Board.StyleSheet + "\" rel=\"stylesheet\" type=\"text/css\" />");
                }

                // Defaults to the board id and is replaced by the chosen forum when eklistForum is
                // positive. For example, eklistForum=12 passes 12 to DoSearch and SearchRender,
                // while a missing eklistForum (0) passes the board id.
                long forumidbak = GetBoardID;
                ArrayList forumidList = new ArrayList();
                long[] forumids = new long[0];
                string[] strSearchterms = new string[0];

                if ((forumid > 0))
                {
                    forumidbak = forumid;
                    forumids = new long[] { forumidbak };
                }
                if ((_searchstring.Length > 0))
                {
                    // Trim removes only the outer spaces. Double spaces inside still give empty
                    // entries, so "red  car" splits into "red", "", "car".
                    strSearchterms = _searchstring.Trim().Split(' ');
                }
                // Takes the taxonomy selection from ecmSelTaxCategory only when categories are
                // shown. In every other case it is set to empty so no earlier value carries over.
                if (ShowCategories)
                {
                    if (qsIn["ecmSelTaxCategory"] != null && qsIn["ecmSelTaxCategory"].Length > 0)
                        _searchCategories = qsIn["ecmSelTaxCategory"];
                    else
                        _searchCategories = "";
                }
                else
                {
                    _searchCategories = "";
                }
                // DoSearch runs before SearchRender with the same page, text and forum or board
                // id. The callback result is then read from _DisplayText after both calls.
                DoSearch(_currentpage, _searchstring, _searchwhat, forumidbak);
                SearchRender(_searchstring, forumidbak);
                if (((_DisplayText != null) && _DisplayText.ToString().Length > 0))
                {
                    _callbackresult = _DisplayText.ToString();
                }
                // JavaScriptStringEncode escapes quotes and backslashes in the category XML so it
                // fits inside the single-quoted argument of EkTaxonomySearch.loadTaxonomy. The
                // script is deferred until the page has parsed it.
                if (ShowCategories)
                    _callbackresult += "<script type=\"text/javascript\" defer=\"true\">EkTaxonomySearch.loadTaxonomy('" + System.Web.HttpUtility.JavaScriptStringEncode(_categoryXml.ToString()) + "'); </script>";
            }

        }
        #region Public Properties

        /// <summary>
        /// True when the loaded board is locked or its first forum is locked. It is false when
        /// _Board is null. Forums beyond the first are not checked.
        /// </summary>
        protected bool ForumLocked
        {
            get
            {
                bool theState = false;
                if (_Board != null)
                {
                    theState = (theState || _Board.LockBoard);
                    if ((_Board.Forums.Length > 0) && (_Board.Forums[0] != null))
                    {
                        theState = (theState || _Board.Forums[0].LockForum);
                    }
                }
                return theState;
            }
        }

        #endregion
        /// <summary>
        /// Runs only while the control is dirty and CallBackCheck() allows it. GetMode must come
        /// first because ReadAll and BuildOutput depend on the display mode and ids it sets.
        /// _FillCount counts how many times the sequence ran.
        /// </summary>
        public override void Fill()
        {
            if ((Dirty == true) && CallBackCheck())
            {
                _FillCount = _FillCount + 1;
                GetMode();
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }

        /// <summary>
        /// Returns the given markup as is.
        /// </summary>
        /// <param name="Html"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        public override string Wrap(string Html)
        {
            return Html;
        }



        #region Renderers


        /// <summary>
        /// Notes whether Text was empty before Fill, so that Text generated during this render can
        /// be cleared after it is written while Text set beforehand by the page is kept. Any
        /// exception writes ErrorNotice instead and keeps the full exception text in _Error.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {

                bool emptyText = false;

                if (Text.Trim() == string.Empty)
                {
                    emptyText = true;
                }

                Fill();
                if ((!CategoryMode))
                {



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
                        // When hidden, a design-time placeholder naming the board id is written
                        // instead of the content.
                        writer.Write(DesignTimeParse("Forum[ForumID = " + _BoardID.ToString() + "]"));
                    }

                    if (emptyText)
                    {
                        ClearText();
                    }
                }
                else
                {
                    //categories list here
                    StringBuilder catsb = new StringBuilder();

                }

                // The rating widget appears only when thread rating is enabled, the mode is topic
                // (in any letter case), it is run time and the control is not in category mode.
                // Its element id is ClientID plus "_rating", and an xslt attribute with the value
                // "ajax 5 stars with increments" is passed by reference.
                if (this.EnableThreadRating && (_displaymode.ToLower() == "topic") && (RunTime == true) && (CategoryMode == false))
                {
                    CustomAttributeList param = new CustomAttributeList();
                    param.Add("xslt");
                    param["xslt"].Value = "ajax 5 stars with increments";

                    var contentRatingString = Connection.GetContentRatingString(_topicID, ClientID + "_rating", "", this.Context.Request.ServerVariables["URL"], Context.Request.QueryString, ref param);
                    writer.Write(contentRatingString);
                }

                // The forum list, when it has content, is written after the main text and rating.
                if (CategoryMode == false && ForumList.Length > 0)
                {
                    writer.Write(ForumList);
                }
                // Child controls render after the markup written above.
                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                writer.Write(ErrorNotice);
                _Error = ex.ToString();
            }
        }

        #endregion

        #region Executors

        #region BuildOutput

        /// <summary>
        /// Takes one of two paths. When Text is blank, it builds Text from _DisplayText through
        /// ReplaceConditionals and returns. When Text is already set, it splits Text around an
        /// editor marker into litScriptBeforeEditor and litScriptAfterEditor and clears Text.
        /// </summary>
        protected override void BuildOutput()
        {

            if ((Text.Trim() == string.Empty))
            {

                try
                {
                    string originalText = ReplaceConditionals(_DisplayText.ToString());
                    if (originalText.Trim() != string.Empty)
                    {
                        // Blank generated output leaves Text unchanged at run time.
                        Text = originalText;
                    }
                    // At design time, blank output is replaced by a placeholder so the designer
                    // still shows the control.
                    if (((RunTime == false)))
                    {
                        if ((originalText.Trim() != string.Empty))
                        {
                            Text = originalText;
                        }
                        else
                        {
                            Text = DesignTimeParse("Forum[ForumID = " + _BoardID.ToString() + "]");
                        }
                    }
                }
                catch (WsDneException wsDneError)
                {
                    Text = DesignTimeParse("Forum[ForumID = " + _BoardID.ToString() + "]");
                }
                catch (NullReferenceException nullRefError)
                {
                    Text = DesignTimeParse("Forum[ForumID = " + _BoardID.ToString() + "]");
                }
                catch (Exception ex)
                {
                    Text = DesignTimeParse("Forum[ForumID = " + _BoardID.ToString() + "] - Error");
                    _Error = ex.ToString();
                }
                return;

            }
            // 25 is the length of "<!-- editor goes here -->", so the marker stays at the end of
            // the first part. For example, "A<!-- editor goes here -->B" gives "A<!-- editor goes
            // here -->" and "B". Text is then cleared so the markup is rendered only through the
            // two literals.
            if (Text.IndexOf("<!-- editor goes here -->") != -1)
            {

                this.litScriptBeforeEditor.Text = Text.Substring(0, (Text.IndexOf("<!-- editor goes here -->") + 25));
                this.litScriptAfterEditor.Text = Text.Substring((Text.IndexOf("<!-- editor goes here -->") + 25));
                Text = "";
                return;
            }
            else if (_displaymode == "pmessage" && Text.IndexOf("<!-- editor -->") > -1 && GetEditorType() != "jseditor")
            {
                this.litScriptBeforeEditor.Text = Text.Substring(0, (Text.IndexOf("<!-- editor -->") + 15));
                this.litScriptAfterEditor.Text = Text.Substring((Text.IndexOf("<!-- editor -->") + 15));
                Text = "";

            }





        }

        #endregion

        #region Other functions

        /// <summary>
        /// This function will return the tool text, no support for datamode
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        public override string ToString()
        {
            // Wrap returns its input unchanged in this class, so both branches give Text.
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
        /// At run time it first records the URL path, the query string and a page size taken from
        /// the ECM cookie. When the group parameter is present, its lowercased value picks the
        /// display mode and fills ids such as _topicID, _forumID and _messageID. A missing or
        /// unknown value gives "board" with _boardID 0. Any exception sets Text to the error
        /// placeholder and records it in _Error.
        /// </summary>
        private void GetMode()
        {
            try
            {

                if ((!DesignTime))
                {
                    _urlpath = this.Context.Request.ServerVariables["URL"];
                    _urlparams = this.Context.Request.QueryString;
                    objCookieObject = CommonApiBase.GetEcmCookie();
                    if (objCookieObject != null && objCookieObject.Values["pagesize"] != null)
                    {
                        try
                        {
                            // A pagesize cookie value that is not numeric sets the page size to 0.
                            _ipagesize = Convert.ToInt32(objCookieObject.Values["pagesize"]);
                        }
                        catch
                        {
                            _ipagesize = 0;
                        }
                    }

                }

                if ((!DesignTime))
                {

                    if ((this.Page.Request.QueryString[_dynamicGroupParam] != null))
                    {
                        if ((this.Page.Request.QueryString["page"] != null))
                        {
                            // A page value that is not a number is ignored, so _currentpage keeps
                            // its earlier value.
                            try
                            {
                                _currentpage = Convert.ToInt32((this.Page.Request.QueryString["page"]));
                            }
                            catch
                            {

                            }
                        }

                        // Saves the current content language, which the move branch restores in
                        // its finally block.
                        m_langIDBak = Connection.api.RequestInformationRef.ContentLanguage;
                        int langTypeId = LanguageID;
                        switch (this.Page.Request.QueryString[_dynamicGroupParam].ToString().ToLower())
                        {
                            case "deletetopic":



                                _displaymode = "deletetopic";
                                // Convert.ToInt64 of a missing parameter gives 0, so an absent
                                // thread id becomes topic 0 here and in the cases below.
                                _topicID = Convert.ToInt64(this.Page.Request.QueryString[_dynamicThreadParam]);

                                break;

                            case "approvetopic":
                                _displaymode = "approvetopic";
                                _topicID = Convert.ToInt64(this.Page.Request.QueryString[_dynamicThreadParam]);
                                if ((this.Page.Request.QueryString[_dynamicForumParam] != null))
                                {
                                    _forumID = Convert.ToInt64(this.Page.Request.QueryString[_dynamicForumParam]);
                                }


                                break;

                            // The "topics" value shows a single forum, so it maps to display mode
                            // "forum". Sorting comes from the optional sortby value.
                            case "topics":
                                _displaymode = "forum";
                                _forumID = Convert.ToInt64(this.Page.Request.QueryString[_dynamicForumParam]);
                                if ((this.Page.Request.QueryString["sortby"] != null))
                                {
                                    _sortby = this.Page.Request.QueryString["sortby"];
                                }
                                break;

                            case "pmessage":
                                _displaymode = "pmessage";
                                if ((this.Page.Request.QueryString["u"] != null))
                                {
                                    _userID = Convert.ToInt64(this.Page.Request.QueryString["u"]);
                                }
                                if ((this.Page.Request.QueryString["pm"] != null))
                                {
                                    _messageID = Convert.ToInt64(this.Page.Request.QueryString["pm"]);
                                }

                                break;

                            case "messages":
                                _displaymode = "messages";
                                if ((this.Page.Request.QueryString["folder"] != null))
                                {
                                    _folderID = Convert.ToInt64(this.Page.Request.QueryString["folder"]);
                                }
                                if ((this.Page.Request.QueryString["pm"] != null))
                                {
                                    _messageID = Convert.ToInt64(this.Page.Request.QueryString["pm"]);
                                }

                                break;

                            // The "posts" value shows one thread, so it maps to display mode
                            // "topic". The optional m value picks a message within it.
                            case "posts":
                                _displaymode = "topic";
                                _topicID = System.Convert.ToInt64(this.Page.Request.QueryString[_dynamicThreadParam]);
                                if (this.Page.Request.QueryString["m"] != null)
                                {
                                    _messageID = System.Convert.ToInt64(this.Page.Request.QueryString["m"]);
                                }

                                break;

                            case "moderate":
                                _displaymode = "moderate";
                                break;

                            case "approvemessage":
                                _displaymode = "approvemessage";
                                _messageID = System.Convert.ToInt64(this.Page.Request.QueryString["m"]);



                                break;

                            case "reportmessage":
                                _displaymode = "reportmessage";
                                _messageID = System.Convert.ToInt64(this.Page.Request.QueryString["m"]);
                                break;

                            case "postdelete":
                                _displaymode = "postdelete";
                                _messageID = System.Convert.ToInt64(this.Page.Request.QueryString["m"]);

                                break;
                            // postquote and postmessage share one path, and the final mode is
                            // chosen further down: postedit, postreply or postnewtopic.
                            case "postquote":
                            case "postmessage":


                                bool valid = true;

                                Content.EkTask mess = new Content.EkTask();

                                // Only when neither tellara nor the forum parameter is present is
                                // message m loaded. Its language becomes the request's content
                                // language, and content permissions in that language set valid
                                // from CanAddToImageLib. Otherwise valid stays true.
                                if (this.Page.Request.QueryString["tellara"] == null && this.Page.Request.QueryString[_dynamicForumParam] == null)
                                {
                                    mess = Connection.GetMessage(Convert.ToInt64(this.Page.Request.QueryString["m"]));
                                    int lid = mess.LanguageID;
                                    Connection.api.RequestInformationRef.ContentLanguage = lid;
                                    security_data = Connection.contentapi.LoadPermissions(mess.ContentID, "content", lid, ContentAPI.PermissionResultType.Common);
                                    valid = security_data.CanAddToImageLib;
                                }

                                BlogPostData blogPostData = new BlogPostData();

                                long userid = 0;

                                // Request user id of comment author


                                BlogComment[] comments = Connection.api.EkContentRef.GetPostDataForBlogPost(Convert.ToInt64(this.Page.Request.QueryString["tid"]), true).Comments;

                                for (int i = 0; i < comments.Length; ++i)
                                {
                                    BlogComment comment = comments[i];

                                    if (Convert.ToInt64(this.Page.Request.QueryString["m"]) == comment.ID)
                                    {
                                        userid = comment.UserID;
                                    }
                                }

                                if (_Board == null) { _Board = Connection.GetBoard(GetBoardID); }

                                // With board authentication on, a redirect to the login page ends
                                // GetMode. A user who is not an admin, is not the comment's
                                // author, has valid false, and whose query has neither thread nor
                                // forum parameter also leaves GetMode here, with _displaymode as
                                // it was before this call.
                                if (_Board.RequireAuthentication == true)
                                {
                                    if (this.RedirectToLoginPage())
                                    {
                                        return;
                                    }


                                    if ((Connection.api.IsAdmin() == false) && (Connection.UserID() != userid) && (!valid) && (this.Page.Request.QueryString[_dynamicThreadParam] == null) && (this.Page.Request.QueryString[_dynamicForumParam] == null))
                                    {

                                        return;
                                    }
                                }



                                if ((this.Page.Request.QueryString["tid"] != null))
                                {
                                    _topicID = Convert.ToInt64(this.Page.Request.QueryString["tid"]);
                                }

                                if ((this.Page.Request.QueryString["topicstarter"] != null))
                                {
                                    _topicstarter = Convert.ToBoolean(this.Page.Request.QueryString["topicstarter"]);
                                }


                                // The m value without a thread parameter means an edit. A thread
                                // parameter means a reply, and a quoted reply for postquote.
                                // Neither means a new topic in the given forum.
                                if ((this.Page.Request.QueryString["m"] != null) && this.Page.Request.QueryString[_dynamicThreadParam] == null)
                                {
                                    _displaymode = "postedit";
                                    _messageID = System.Convert.ToInt64(this.Page.Request.QueryString["m"]);
                                }
                                else if ((this.Page.Request.QueryString[_dynamicThreadParam] != null))
                                {
                                    //post reply

                                    if (this.Page.Request.QueryString[_dynamicGroupParam].ToString().ToLower() == "postquote")
                                    {
                                        _quote = true;
                                    }
                                    _displaymode = "postreply";
                                    _topicID = Convert.ToInt64(this.Page.Request.QueryString[_dynamicThreadParam]);
                                    // A reply without the forum parameter gets forum id 0.
                                    _forumID = Convert.ToInt64(this.Page.Request.QueryString[_dynamicForumParam]);
                                    if (this.Page.Request.QueryString["m"] != null)
                                    {
                                        _messageID = Convert.ToInt64(this.Page.Request.QueryString["m"]);
                                    }

                                }
                                else
                                {
                                    _displaymode = "postnewtopic";
                                    _forumID = Convert.ToInt64(this.Page.Request.QueryString[_dynamicForumParam]);
                                    //new thread
                                }

                                break;

                            // Search clears _boardID and narrows to a forum only when the forum
                            // parameter is given.
                            case "search":
                                _displaymode = "search";
                                _boardID = 0;
                                if ((this.Page.Request.QueryString[_dynamicForumParam] != null))
                                {
                                    _forumID = Convert.ToInt64(this.Page.Request.QueryString[_dynamicForumParam]);
                                }
                                break;

                            case "profile":

                                _displaymode = "profile";
                                if ((this.Page.Request.QueryString["u"] != null))
                                {
                                    _userID = Convert.ToInt64(this.Page.Request.QueryString["u"]);
                                }



                                break;

                            case "notification":
                                _displaymode = "notification";

                                // Needs both objectid and objecttype. Only "board", "forum" and
                                // "topic" set _objecttype, and any other value leaves it as it
                                // was.
                                if (this.Page.Request.QueryString["objectid"] != null && this.Page.Request.QueryString["objecttype"] != null)
                                {
                                    _objectid = System.Convert.ToInt64(this.Page.Request.QueryString["objectid"]);
                                    string _objecttypeString = this.Page.Request.QueryString["objecttype"].ToString().ToLower();
                                    switch (_objecttypeString)
                                    {
                                        case "board":
                                            _objecttype = EkEnumeration.CMSObjectTypes.DiscussionBoard;
                                            break;
                                        case "forum":
                                            _objecttype = EkEnumeration.CMSObjectTypes.DiscussionForum;
                                            break;
                                        case "topic":
                                            _objecttype = EkEnumeration.CMSObjectTypes.DiscussionTopic;
                                            break;
                                        default:
                                            break;
                                    }

                                }


                                break;

                            case "managenotification":
                                _displaymode = "managenotification";
                                break;

                            // Loads the topic and takes its current forum from the first forum and
                            // its language from the first topic. Permissions are checked on the
                            // topic as content in that language, and the move happens only for
                            // admins or when CanAddToImageLib holds. The accounting step runs
                            // before the move while the topic is still in its previous forum.
                            case "move":
                                try
                                {
                                    _displaymode = "move";
                                    _topicID = Convert.ToInt64(this.Page.Request.QueryString[_dynamicThreadParam]);
                                    _forumID = Convert.ToInt64(this.Page.Request.QueryString[_dynamicForumParam]);
                                    DiscussionBoard currentTopic = Connection.contentapi.GetTopic(_topicID, false, LanguageID);
                                    long prevForumID = currentTopic.Forums[0].Id;
                                    langTypeId = currentTopic.Forums[0].Topics[0].LanguageId;
                                    security_data = Connection.LoadPerm(_topicID, "content", langTypeId);

                                    if (security_data.IsAdmin || security_data.CanAddToImageLib)
                                    {
                                        Connection.contentapi.DoMoveThreadAccounting(_topicID, prevForumID, _forumID);
                                        Connection.contentapi.MoveForumTopic(_forumID, _topicID, true, langTypeId);
                                        string returnurl = Page.Request.Url.AbsolutePath + getencodedurlstring(new string[] {
                                                _dynamicGroupParam,
                                                _dynamicForumParam,
                                                _dynamicThreadParam,
                                                _ObjectParameter,
                                                "m",
                                                "u",
                                                "objectid",
                                                "objecttype",
                                                "page",
                                                "tellara",
                                                "pm",
                                                "sterms",
                                                "forum"
                                            }, new string[] { }, _urlparams);
                                        // Adds "&" if returnurl already has a query, else "?",
                                        // then the group value "topics" and the new forum id, plus
                                        // the board id when the request carried DynamicParameter.
                                        // For example, "/forum.aspx" becomes
                                        // "/forum.aspx?<group>=topics&<forum>=7". Passing true
                                        // ends the response after the redirect.
                                        Page.Response.Redirect(returnurl + (returnurl.IndexOf("?") > -1 ? "&" : "?") + _dynamicGroupParam + "=topics&" + _dynamicForumParam + "=" + _forumID + (this.Page.Request.QueryString[DynamicParameter] == null ? "" : "&" + DynamicParameter + "=" + GetBoardID), true);
                                    }
                                }
                                catch
                                {
                                }
                                finally
                                {
                                    // Runs even after an exception, putting back the content
                                    // language saved before the switch.
                                    if (m_langIDBak != Connection.api.RequestInformationRef.ContentLanguage)
                                    {
                                        Connection.api.RequestInformationRef.ContentLanguage = m_langIDBak;
                                    }
                                }

                                break;

                            // Any value not listed above shows the board overview.
                            default:
                                _displaymode = "board";
                                _boardID = 0;
                                break;

                        }

                    }
                    else
                    {
                        _displaymode = "board";
                        _boardID = 0;
                    }


                }

            }
            catch (Exception extShelpError)
            {
                // The error placeholder goes into Text, so BuildOutput, which builds output only
                // when Text is blank, shows the placeholder in place of the forum.
                Text = DesignTimeParse("Forum[ForumID = " + _BoardID.ToString() + "] - Error");
                _Error = extShelpError.ToString();
            }
        }

        #endregion
        #endregion
        #endregion
    }
}
