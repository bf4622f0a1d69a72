/*
 * Renders one blog post as an ASP.NET server control built on ContentBlock, together with its
 * comment list and a form for leaving a new comment. BuildOutput drives the work: it fetches the
 * post's HTML or teaser, loads the blog data from the cache or the connection, and then fills Text
 * either through CreateXml and the display XSLT or through ShowTitle. ShowComments then appends
 * the comment section. On a postback, CheckForPostback and ReadPostValues read back the hidden
 * form fields that ShowComments wrote. Those fields are named with a prefix plus ClientID, so the
 * writing and reading sides must use the same names. BuildOutput switches the request's content
 * language while it fetches and puts the original language back at the end, and Wrap puts the
 * editing toolbar around the output at run time.
 */
using System;
using System.Globalization;
using System.ComponentModel;
using System.Web;

using System.Web.UI;
using System.Web.UI.WebControls;

using System.Text;
using System.Xml;

using System.Data.OleDb;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using System.Resources;
using Jallavik.Cms.Controls;
using Jallavik.Cms.Instrumentation;
namespace Jallavik.Cms.Controls 
{
	/// <summary>
	/// Gives the tag markup the designer inserts when the control is dropped onto a page; the
	/// DefaultProperty attribute names the property the property grid selects first.
	/// </summary>
	[ToolboxData("<{0}:BlogPost runat=server></{0}:BlogPost>")]
    [DefaultProperty("Text")]
	public class BlogPost : ContentBlock
	{

#region private vars
        /// <summary>
        /// Chooses what is rendered. Description makes BuildOutput use the teaser instead of the
        /// full HTML, and makes CreateXml leave out the Html element. The value is also part of the
        /// application cache key.
        /// </summary>
        private eShowType m_eShowType = eShowType.Content;
        /// <summary>
        /// Filled by ReadPostValues from the posted post-id field and used in the cache key in
        /// BuildOutput; the postID local declared inside ShowComments hides this field within that
        /// method.
        /// </summary>
        private long postID;
        /// <summary>
        /// The blog's post array as taken in ShowComments; it is indexed by the array position that
        /// FindPostID returns, not by a post ID.
        /// </summary>
        private Jallavik.Cms.BlogPostData[] _PostInfo;
        /// <summary>
        /// Set in the finally block of CreateXml, so the XmlDoc getter calls CreateXml at most once
        /// per instance, even when CreateXml throws or finds nothing to build.
        /// </summary>
        private bool HasCalledCreateXml = false;
#endregion
        #region Inherited Variables
        #endregion
		#region Properties
        #region ShowType
        /// <summary>
        /// Shows either a blog post's content and its comments or just the blog post's comments. The default is 'Content'. 
        /// 'Content' shows a blog post's content and its comments. 
        /// 'Description' shows a blog post's comments only.
        /// </summary>
        [
        Category("Jallavik"), 
        Localizable(true), 
        Bindable(true), 
        DefaultValue("Content"),
        Description("Shows a blog post’s content and its comments or just the blog post’s comments. The default is Content. \"Content\" shows a blog post’s content and its comments. \"Description\" shows a blog post’s comments only.")
        ] 
        public eShowType ShowType
        {
            get
            {
                return m_eShowType;
            }
            set
            {
                // The dirty mark is set on every assignment, including one that repeats the
                // current value, and unlike the other setters no DesignTimeFill refresh follows.
                SetDirty();
                m_eShowType = value;
            }
        }
        #endregion

        protected bool _GetThankYouMessage = false;

        #region GetThankYouMessage
        /// <summary>
        /// If set to true, displays the 'Thank you' Message after adding a Blog Comment.
        /// </summary>
        [
        Category("Jallavik"), 
        Bindable(true), 
        DefaultValue(false),
        Editor(typeof(BlogPostUITypeEditor), typeof(System.Drawing.Design.UITypeEditor)),
        Description("If set to true, displays the 'Thank you' Message after adding a Blog Comment.")
        ] 
        public bool GetThankYouMessage
        {
            get
            {
                return _GetThankYouMessage;
            }
            set
            {
                // Only a real change marks the control dirty and re-renders the design view, so
                // assigning the same value again costs nothing.
                if (_GetThankYouMessage != value)
                {
                    _GetThankYouMessage = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }
        #endregion

        #region DefaultContentID
        /// <summary>
        /// The ID of a default blog post that appears where you inserted this server control if no other content block is identified, or is not available.
        /// </summary>
        [
        Category("Jallavik"), 
        Bindable(true),
        Editor(typeof(BlogPostUITypeEditor), typeof(System.Drawing.Design.UITypeEditor)),
        DefaultValue(0),
        Description("The ID of a default blog post that appears where you inserted this server control if no other content block is identified, or is not available.")
        ]
        public new long DefaultContentID
        {
            get
            {
                return _DefaultContentID;
            }
            set
            {
                // A new value is taken only when it differs and IsValid accepts it; anything else
                // is dropped silently, with no exception and no design-time refresh.
                if ((value != _DefaultContentID) && (IsValid(value)))
                {
                    SetDirty();
                    _DefaultContentID = value;
                    DesignTimeFill();
                }
            }
        }
        #endregion
        
        /// <summary>
		/// sets or returns the xml for the ContentBlock.
		/// </summary>
		public override XmlDocument XmlDoc
		{
			get
			{
                // Builds the document lazily on first read. Later reads return _Doc as it stands,
                // which can have empty InnerXml when CreateXml had no blog data to work from.
                if (!HasCalledCreateXml)
                {
                    this.CreateXml();
                }
                return this._Doc;
			}
			set
			{
				// Assigning does not touch HasCalledCreateXml. If the getter has not run yet, its
				// first read still calls CreateXml, and that call only fills a document whose
				// InnerXml is empty.
				SetDirty();
				_Doc = value;
			}
		}

        /// <summary>
        /// Escapes the five XML special characters. The ampersand is replaced first so the entities
        /// added by the later replacements are not escaped twice; for example a&lt;b &amp; 'c'
        /// becomes a&amp;lt;b &amp;amp; &amp;apos;c&amp;apos;. A null input gives an empty string.
        /// </summary>
        protected string xmlSafe(string str)
        {
            if(str != null)
            {
                return str.Replace("&", "&amp;").Replace("<","&lt;").Replace(">","&gt;").Replace("'","&apos;").Replace("\"","&quot;");
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// Returns the HTML for the comment area. When CommentsCreated is true, the XSLT path has
        /// already shown the comments, so the posted-by line and the comment list are skipped and
        /// only the validation script and the form are written. The form fields it emits are what
        /// CheckForPostback and ReadPostValues read on the next request.
        /// </summary>
        protected string ShowComments(bool CommentsCreated)
        {

            CultureInfo ci;
            // The content language is used as a culture LCID; if the cast, the conversion or the
            // culture lookup throws, the culture falls back to 1033.
            try
            {
                ci = new System.Globalization.CultureInfo(Convert.ToInt32(((CommonApiBase)Connection.api).ContentLanguage), false);
            }
            catch
            {
                ci = new System.Globalization.CultureInfo(1033, false);
            }
            DateTimeFormatInfo dtInfo = new System.Globalization.DateTimeFormatInfo();
            dtInfo = new System.Globalization.DateTimeFormatInfo();
            DateTimeFormatInfo currentculture = DateTimeFormatInfo.CurrentInfo;
            // Only this culture's short date and short time patterns are used, for the comment
            // timestamps further down.
            dtInfo = ci.DateTimeFormat;

            StringBuilder sbOut = new StringBuilder();
            
            // Posting starts out allowed; only the authentication branch further down turns it off
            // and then back on under its own conditions.
            bool bLoggedin = false, bPostedBack = false, bCanPostComment = true;
            long postID = 0;
            string loggedInUserName = "";
            // True only for a submit from this control's own comment form that carries non-empty
            // hidden text.
            bPostedBack = CheckForPostback();
            if (((CommonApiBase)Connection.api).UserId > 0)
            {
                bLoggedin = true;
            }
            // A comment postback renders only the thank-you block and returns; the comment list
            // and the form are not written on that request.
            if (bPostedBack)
            {
                BlogComment bgComment = new BlogComment();

                ReadPostValues(bgComment);

                // A language of zero or less is replaced by the default content language before
                // the comment is stored.
                if (Language <= 0)
                {
                    ((CommonApiBase)Connection.api).ContentLanguage = ((CommonApi)Connection.api).DefaultContentLanguage;
                }

                // When the blog needs a login and no user is signed in, the comment is not stored.
                // If RedirectToLoginPage reports true, an empty string is returned; otherwise
                // execution goes on to the thank-you block below.
                if(_Blog.RequiresAuthentication && Connection.UserID() == 0)
                {
                    if (RedirectToLoginPage() == true)
                    {
                        return sbOut.ToString();
                    }
                }
                else
                {
                    Connection.AddCommentForPost(bgComment);
                }
                sbOut.Append("<br/><br/><div class=\"ekhasleftcomment\">" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl comment thank you") + Environment.NewLine);
                // When the thank-you property is off, the emitted script reloads the page so that
                // a normal view follows the post. It also focuses and hides the helper input if
                // that input exists, and any script error is ignored.
                if (!GetThankYouMessage)
                {
                    sbOut.Append("<input type=\"text\" id=\"ek_commentget" + this.ClientID + "\" name=\"ek_commentget" + this.ClientID + "\" value=\"\" size=\"0\" />" + Environment.NewLine);
                    sbOut.Append("<script language=\"javascript\" type=\"text/javascript\">" + Environment.NewLine);
                    sbOut.Append("    location.href=location.href;" + Environment.NewLine);
                    sbOut.Append("    if (document.getElementById('ek_commentget" + this.ClientID + "')){" + Environment.NewLine);
                    sbOut.Append("    try{" + Environment.NewLine);
                    sbOut.Append("    document.getElementById('ek_commentget" + this.ClientID + "').focus();" + Environment.NewLine);
                    sbOut.Append("    document.getElementById('ek_commentget" + this.ClientID + "').style.visibility = 'hidden';" + Environment.NewLine);
                    sbOut.Append("    }" + Environment.NewLine);
                    sbOut.Append("    catch(e){}" + Environment.NewLine);
                    sbOut.Append("    }" + Environment.NewLine);

                    sbOut.Append("</script>" + Environment.NewLine);
                }
                sbOut.Append("</div>");
            }
            else
            {
                // With no blog data loaded, the non-postback path adds nothing and the method
                // returns an empty string.
                if (_Blog != null)
                {
                    if (!CommentsCreated)
                    {
                        // Opens the posted-by paragraph with the last editor's name and the
                        // modified time. The time is converted from UTC to the user's time zone
                        // and upper-cased in the MM/dd/yyyy hh:mm:ss tt format. The paragraph is
                        // closed by whichever branch below runs.
                        sbOut.Append("<p>" +((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl posted by") +" " + _Item.LastEditorFname + " " + _Item.LastEditorLname + " " + ((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl at") + " " + EkFunctions.ConvertDateTimeUtcToClient(_Item.DateModified , CommonApi.Current.RequestInformationRef.UserTimeZone).ToString("MM/dd/yyyy hh:mm:ss tt").ToUpper() + "&nbsp;");
                    }
                    if (_Blog.EnableComments)
                    {
                        if (!CommentsCreated)
                        {
                            _PostInfo = _Blog.Content;

                            // The result is an index into _PostInfo or -1, so it is cast to int to
                            // read the matching entry.
                            postID = FindPostID(ContentID, _PostInfo);
                            if(postID != -1)
                            {
                                // A null comment array writes a zero-count label. An array that is
                                // not null, even an empty one, goes through the list branch.
                                if (_PostInfo[(int)postID].Comments != null)
                                {
                                    sbOut.Append("|&nbsp;");
                                    sbOut.Append("</p><br/>");

                                    // An anonymous visitor on a blog that needs a login gets a
                                    // Comments link whose click only shows an alert asking them to
                                    // log in.
                                    if (!bLoggedin)
                                    {
                                        if (_Blog.RequiresAuthentication)
                                        {
                                            sbOut.Append("<a title=\"Comments\" href=\"#\" onclick=\" alert('" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("js login to enter comments") + "')\" >" + ((CommonApi)Connection.api).EkMsgRef.GetMessage("comments label") + "</a>");
                                        }
                                    }
                                    // Each comment gets its own table. The message is HTML-encoded
                                    // first and its newlines are then turned into br tags, so the
                                    // tags added here are not escaped.
                                    for (int x = 0; x < _PostInfo[(int)postID].Comments.Length; x++)
                                    {
                                        sbOut.Append("<table border=\"0\">");
                                        sbOut.Append("<tr><td>" + EkFunctions.HtmlEncode(_PostInfo[(int)postID].Comments[x].Message).Replace(Environment.NewLine, "<br />"));
                                        sbOut.Append("<br/>" +((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl posted by") +": " + EkFunctions.HtmlEncode(_PostInfo[(int)postID].Comments[x].DisplayName));
                                        sbOut.Append(" (&nbsp;<a class=\"blogpostemail\" href=\"mailto:" + EkFunctions.HtmlEncode(_PostInfo[(int)postID].Comments[x].Email) + "\">" +((CommonApi)Connection.api).EkMsgRef.GetMessage("generic email") +"</a>&nbsp;");
                                        if (_PostInfo[(int)postID].Comments[x].URI.Length > 0)
                                        {
                                            sbOut.Append("|&nbsp;<a class=\"blogpostvisit\" href=\"" + EkFunctions.HtmlEncode(_PostInfo[(int)postID].Comments[x].URI) + "\" target=\"_blank\">" +((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl visit") +"</a>&nbsp;");
                                        }
                                        // The creation time is converted to the user's time zone
                                        // and written with the short date and short time patterns
                                        // of the content-language culture chosen at the top of the
                                        // method.
                                        sbOut.Append(") " +((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl at") +" " + EkFunctions.ConvertDateTimeUtcToClient(_PostInfo[(int)postID].Comments[x].DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone).ToString(dtInfo.ShortDatePattern) + " " + EkFunctions.ConvertDateTimeUtcToClient(_PostInfo[(int)postID].Comments[x].DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone).ToString(dtInfo.ShortTimePattern) + "<br/><br/>");
                                        sbOut.Append("</td></tr>");
                                        sbOut.Append("</table><br/>");
                                    }
                                }
                                else
                                {
                                    sbOut.Append("|&nbsp;" +((CommonApi)Connection.api).EkMsgRef.GetMessage("comments label") +" (0)");
                                    sbOut.Append("</p>");
                                }
                            }
                            else
                            {
                                sbOut.Append("</p>");
                            }
                        }
                        // The validation function is written whenever comments are enabled, even
                        // if the form itself is not rendered further down.
                        sbOut.Append("<script language=\"javascript\" type=\"text/javascript\">" + Environment.NewLine);
                        sbOut.Append("function ekcommentvalidate(uniqueid) {" + Environment.NewLine);
                        // Anonymous users are checked against the name and email inputs. For a
                        // signed-in user the script compares literal values written in at render
                        // time, because those fields are hidden.
                        if (!bLoggedin)
                        {
                            sbOut.Append("     var sName = 'ekcommentname' + uniqueid;" + Environment.NewLine);
                            sbOut.Append("     var sEmail = 'ekcommentemail' + uniqueid;" + Environment.NewLine);
                            sbOut.Append("     var iNameLen = document.getElementById(sName).value;" + Environment.NewLine);
                            sbOut.Append("     var iEmailLen = document.getElementById(sEmail).value;" + Environment.NewLine);
                        }
                        else
                        {
                            sbOut.Append("     var iNameLen = \"" + loggedInUserName + "\" ;" + Environment.NewLine);
                            sbOut.Append("     var iEmailLen = \"dummyemail\" ;" + Environment.NewLine);
                        }
                        sbOut.Append("     var sText = 'ekcommenttext' + uniqueid;" + Environment.NewLine);
                        sbOut.Append("     var sHidden = 'ekcommenttext_hidden' + uniqueid;" + Environment.NewLine);
                        sbOut.Append("     var iTextLen = document.getElementById(sText).value;" + Environment.NewLine);

                        // Trims each value with a regular expression and requires all three to be
                        // non-empty. On success it moves the text into the hidden field, clears
                        // the textarea and sets the postback flag to 1, and the hidden text is
                        // what CheckForPostback tests for.
                        sbOut.Append("     if ((iNameLen.replace(/^\\s+|\\s+$/g,\"\").length > 0) && (iEmailLen.replace(/^\\s+|\\s+$/g,\"\").length > 0) && (iTextLen.replace(/^\\s+|\\s+$/g,\"\").length > 0)) {" + Environment.NewLine);
                        sbOut.Append("         document.getElementById(sHidden).value = iTextLen; ").Append(Environment.NewLine);
                        sbOut.Append("         document.getElementById(sText).value = '';" + Environment.NewLine);
                        sbOut.Append("         document.getElementById('ekcommentpostback' + uniqueid).value = 1;" + Environment.NewLine);
                        sbOut.Append("         return true;" + Environment.NewLine);
                        sbOut.Append("     } else {" + Environment.NewLine);
                        // Signed-in and anonymous users get different message keys, since a
                        // signed-in user only has to fill in the text.
                        sbOut.Append("         alert('" +((CommonApi)Connection.api).EkMsgRef.GetMessage(bLoggedin ? "js required comment fields2" : "js required comment fields") +"');" + Environment.NewLine);
                        sbOut.Append("         return false;" + Environment.NewLine);
                        sbOut.Append("     }" + Environment.NewLine);
                        sbOut.Append("}" + Environment.NewLine);
                        sbOut.Append("</script>" + Environment.NewLine);
                        
                        // When a login is required, posting is allowed only for a signed-in user
                        // or when RedirectAvailable reports true. At design time it stays off, so
                        // the form is not rendered.
                        if (_Blog.RequiresAuthentication)
                        {
                            bCanPostComment = false;

                            if (!DesignTime)
                            {
                                if (Connection.UserID() > 0)
                                {

                                    // The full name from the site cookie is URL-decoded and then
                                    // HTML-encoded, because it is written into a value attribute
                                    // of the form.
                                    HttpCookie myCookie = CommonApi.GetEcmCookie();
                                    if (myCookie != null)
                                    {
                                        if (myCookie.Values["user_id"] != null)
                                        {
                                            if (Convert.ToInt64(myCookie.Values["user_id"]) > 0)
                                            {
                                                loggedInUserName = EkFunctions.HtmlEncode(Context.Server.UrlDecode(myCookie.Values["userfullname"]));
                                            }
                                        }
                                    }
                                    bCanPostComment = true;
                                    loggedInUserName = EkFunctions.HtmlEncode(Context.Server.UrlDecode(myCookie.Values["userfullname"]));
                                }
                                else if (RedirectAvailable())
                                {
                                    bCanPostComment = true;
                                }
                            }
                        }
                        else
                        {
                            bCanPostComment = true;
                        }

                        // Every field name ends in ClientID, so several BlogPost controls on one
                        // page keep their values apart; the reading methods build the same names.
                        if (bCanPostComment)
                        {
                            //New Comment box code

                            sbOut.Append("<a name=\"PostComments\"></a><div class=\"ekleavecomment\">" + Environment.NewLine);

                            sbOut.Append("<span class=\"ekcommentheader\">" +((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl leave comment") +"</span>" + Environment.NewLine);

                            // Anonymous users get visible name and email inputs. A signed-in user
                            // gets hidden fields with their name and "@" as the email, so the
                            // posted values are never empty.
                            if (!bLoggedin)
                            {

                                sbOut.Append("<div class=\"ekcommentdata\"><span class=\"ekcommentlabel\">" +((CommonApi)Connection.api).EkMsgRef.GetMessage("generic name") +" <font color=\"red\">*</font></span><br /><input type=\"text\" size=\"45\" id=\"ekcommentname" + this.ClientID + "\" name=\"ekcommentname" + this.ClientID + "\" value=\"" + loggedInUserName + "\" /></div>" + Environment.NewLine);
                                sbOut.Append("<div class=\"ekcommentdata\"><span class=\"ekcommentlabel\">" +((CommonApi)Connection.api).EkMsgRef.GetMessage("generic email") +" <font color=\"red\">*</font></span><br /><input type=\"text\" size=\"45\" id=\"ekcommentemail" + this.ClientID + "\" name=\"ekcommentemail" + this.ClientID + "\" value=\"\" /></div>" + Environment.NewLine);
                            }
                            else
                            {
                                sbOut.Append("<input type=\"hidden\" id=\"ekcommentname" + this.ClientID + "\" name=\"ekcommentname" + this.ClientID + "\" value=\"" + loggedInUserName + "\" />" + Environment.NewLine);
                                sbOut.Append("<input type=\"hidden\" id=\"ekcommentemail" + this.ClientID + "\" name=\"ekcommentemail" + this.ClientID + "\" value=\"" + "@" + "\" />" + Environment.NewLine);
                            }

                            sbOut.Append("<div class=\"ekcommentdata\"><span class=\"ekcommentlabel\">" +((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl homepage") +"</span><br /><input type=\"text\" size=\"45\" id=\"ekcommenturi" + this.ClientID + "\" name=\"ekcommenturi" + this.ClientID + "\" value=\"http://\"/></div>" + Environment.NewLine);
                            // The submit button returns the validator's result, so a false result
                            // cancels the form submit.
                            sbOut.Append("<div class=\"ekcommenttext\"><span class=\"ekcommentlabel\">" +((CommonApi)Connection.api).EkMsgRef.GetMessage("comment text") +"</span><br/><textarea id=\"ekcommenttext" + this.ClientID + "\" name=\"ekcommenttext" + this.ClientID + "\" rows=\"7\" cols=\"50\"></textarea><br/><input type=\"submit\" value=\"" +((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl btn post comment") +"\" onclick=\"javascript:return ekcommentvalidate('" + this.ClientID + "');\" class=\"ekcommentbutton\" /></div>" + Environment.NewLine);
                            sbOut.Append("</div>" + Environment.NewLine);

                            // Carries the post's ContentID. ReadPostValues reads it back as the
                            // comment's PostID.
                            sbOut.Append("<input type=\"hidden\" id=\"ekcommentpostid" + this.ClientID + "\" name=\"ekcommentpostid" + this.ClientID + "\" value=\"" + ContentID + "\" />" + Environment.NewLine);
                            // Starts at 0. CheckForPostback checks only that the field exists, not
                            // its value.
                            sbOut.Append("<input type=\"hidden\" id=\"ekcommentpostback" + this.ClientID + "\" name=\"ekcommentpostback" + this.ClientID + "\" value=\"0\" />" + Environment.NewLine);
                            sbOut.Append("<input type=\"hidden\" id=\"ekcommenttext_hidden" + this.ClientID + "\" name=\"ekcommenttext_hidden" + this.ClientID + "\" value=\"\" />" + Environment.NewLine);
                        }

                    }
                }
            }
            return sbOut.ToString();
        }
        /// <summary>
        /// Reports a comment submission only when the page is a postback, the form has keys, this
        /// control's postback field is present and its hidden text is non-empty. Any exception,
        /// such as a missing hidden field, counts as no submission.
        /// </summary>
        private bool CheckForPostback()
        {
            bool bCommentRequest = false;
            bool bReplyRequested = false;
            try
            {
                if (((Page)this.Page).IsPostBack)
                {
                    bReplyRequested = true;
                }

                if (bReplyRequested)
                {
                    if (((Page)this.Page).Request.Form.HasKeys())
                    {
                        if (((Page)this.Page).Request.Form["ekcommentpostback" + this.ClientID] != null)
                        {
                            if (((Page)this.Page).Request.Form["ekcommenttext_hidden" + this.ClientID].ToString().Length > 0)
                            {
                                bCommentRequest = true;
                            }
                        }
                    }
                }
            }
            catch
            {
                bCommentRequest = false;
            }

            return bCommentRequest;
        }
        /// <summary>
        /// These fields hold the values read by the last ReadPostValues call on this instance; they
        /// are not cleared between calls.
        /// </summary>
        string message = "";
        string DisplayName = "";
        string emailaddress = "";
        string URI = "";
        /// <summary>
        /// Fills the given comment from the posted form and returns the same object. The "~~**~~"
        /// marker in the message is turned into "&lt;", and the time is stamped in UTC so the
        /// display code can convert it to the user's zone.
        /// </summary>
        private BlogComment ReadPostValues(BlogComment bgComment)
        {
            message = ((Page)this.Page).Request.Form["ekcommenttext_hidden" + this.ClientID].Replace("~~**~~", "<");
            // Convert.ToInt64 turns a missing field into 0 and throws on text that is not a
            // number.
            postID = Convert.ToInt64(((Page)this.Page).Request.Form["ekcommentpostid" + this.ClientID]);
            DisplayName = ((Page)this.Page).Request.Form["ekcommentname" + this.ClientID];
            emailaddress = ((Page)this.Page).Request.Form["ekcommentemail" + this.ClientID];
            URI = ((Page)this.Page).Request.Form["ekcommenturi" + this.ClientID];
            // A homepage left at the default prefix, in any letter case, becomes empty; anything
            // else goes through FixExternalHyperlink.
            if (URI.ToLower() == "http://")
            {
                URI = "";
            }
            else
            {
                URI = EkFunctions.FixExternalHyperlink(URI);
            }

            // The comment title is taken from the post being shown, not from the form.
            bgComment.Title = _Item.Title;
            bgComment.Message = message;
            bgComment.PostID = postID;
            bgComment.DisplayName = DisplayName;
            bgComment.Email = emailaddress;
            bgComment.URI = URI;
            bgComment.DateCreated = DateTime.UtcNow;

            return bgComment;
        }



        /// <summary>
        /// Scans the whole array and returns the index of the last entry whose PostID matches, or
        /// -1 for a null array, an empty array or no match. For example, post IDs 5, 9 and 12 with
        /// iPostID 9 give 1.
        /// </summary>
        private long FindPostID(long iPostID, BlogPostData[] PostArray)
        {
            long pIndex = -1;
            if (PostArray == null)
            {
                pIndex = -1;
            }
            else if (PostArray.Length < 1)
            {
                pIndex = -1;
            }
            else
            {
                for (int i = 0; i < PostArray.Length; i++)
                {
                    if (PostArray[i].PostID == iPostID)
                    {
                        pIndex = i;
                    }
                }
            }

            return pIndex;
        }

		/// <summary>
		/// Builds Text only when it is still empty. It fetches the content, loads the blog data,
		/// then composes the HTML on the XSLT path or the title path. Failures become a designer
		/// placeholder, and the request's content language is always restored at the end.
		/// </summary>
		protected override void BuildOutput()
		{
			// Keeps the request language from before the fetch, because SetContentLanguage may
			// change it; the block at the end puts it back.
			int iSiteLang = 0;
			// Added variable because once we correct the content language we need to change it back
			// for the rest of the server controls to display correctly
			if (!DesignTime)
			{
				iSiteLang = ((CommonApiBase)Connection.api).RequestInformationRef.ContentLanguage;
			}
			
			// A LanguageID of -1 is replaced by the default content language; tLang is then used
			// only when loading the blog data.
			int tLang = LanguageID;
			string cache_Key = string.Empty;
			//Just in case....
			if (tLang == -1)
			{
				tLang = ((CommonApiBase)Connection.api).RequestInformationRef.DefaultContentLanguage;
			}

            // If Text was already set, none of the rendering runs and only the language restore at
            // the end takes effect.
            if (Text.Trim() == String.Empty)
            {
                try
                {
                    // The output is wrapped in a div, and view state is off because the HTML is
                    // rebuilt on every request.
                    this.WrapTag = "div";
                    this.EnableViewState = false;


                    string result = "";
                    int oxslt = Convert.ToInt32(_OverrideXslt);
                    // With no display XSLT, DisplayXsltEnabled is cleared. Output then comes from
                    // ShowTitle and ShowComments(false) instead of the XSLT display.
                    if (DisplayXslt.Trim() == String.Empty)
                    {
                        DisplayXsltEnabled = false;
                        if (DesignTime)
                        {
                            if (m_eShowType == eShowType.Description)
                            {
                                result = _Item.Teaser;
                            }
                            else
                            {
                                result = Connection.ShowContentBlockEx(this.ContentID, "",oxslt,LanguageID);
                            }
                        }
                        else
                        {
						    SetContentLanguage();
                            // The key joins the show type, the literal Description, the override
                            // value and the postID field. For example, Content with override 0 and
                            // postID 0 gives "Content_Description_0_0".
                            cache_Key = this.m_eShowType + "_" + BlogPost.eShowType.Description + "_" + oxslt + "_" + postID;
                            // The cache is read only when CacheInterval is positive; a null or
                            // empty hit falls through to a fresh fetch.
                            result = (this.CacheInterval > 0) ? (Jallavik.Cms.Common.Cache.ApplicationCache.Get<string>(cache_Key)) : (null);
                            if ((result == null) || (result == string.Empty))
                            {
                                if (m_eShowType == eShowType.Description)
                                {
                                    result = _Item.Teaser;
                                    if (this.CacheInterval > 0)
                                    {
                                        Jallavik.Cms.Common.Cache.ApplicationCache.Insert(cache_Key, result, this.CacheInterval);
                                    }
                                }
                                else
                                {
                                    // _Item is passed by ref, so the call can refresh the item
                                    // that later feeds the title, the toolbar and the XML.
                                    result = Connection.api.ecmNextGenContentBlock(ref _Item, "", oxslt);
                                    if (this.CacheInterval > 0)
                                    {
                                        Jallavik.Cms.Common.Cache.ApplicationCache.Insert(cache_Key, result, this.CacheInterval);
                                    }
                                }
                            }
							// Pairs with SetContentLanguage above; the two calls must stay
							// together around the fetch and the cache work.
							ResetContentLanguage();
                        }
                    }
                    else
                    {
                        // With a display XSLT, content is fetched only at design time. At run time
                        // result stays empty while DisplayXsltEnabled stays true, so output comes
                        // from GetDisplayString.
                        try
                        {
                            if (DesignTime)
                            {
                                if (m_eShowType == eShowType.Description)
                                {
                                    result = _Item.Teaser;
                                }
                                else
                                {
                                    result = Connection.ShowContentBlockEx(this.ContentID, this.DisplayXslt, oxslt, LanguageID);
                                }
        
                            }
                        }
                        catch
                        {
                            // A design-time fetch that fails shows a placeholder naming the
                            // default content ID.
                            result = this.DesignTimeParse("BlogPost[ID=" + this.DefaultContentID + "]");
                        }
                    }
                    // An empty result with no XSLT shows the placeholder instead of an empty post.
                    if (result.Trim() == String.Empty && DisplayXsltEnabled == false)
                    {
                        this.Text = this.DesignTimeParse("BlogPost[ID=" + this.DefaultContentID + "]");
                    }
                    else
                    {
                        //If an Error occurs in GetContentBlockByID, _Blog will not be populated.
                        try
                        {
                            // Tries the cache first, then the connection. A load error is
                            // swallowed and leaves _Blog null, and then ShowComments adds nothing.
                            this.ReadCachedItem();
                            if (_Blog == null)
                            {
                                // When LanguageID is -1, the resolved default language is used,
                                // provided it is not 0.
                                if (LanguageID ==-1 && tLang !=0)
                                {
                                    _Blog = Connection.GetBlogDataForPost(this.ContentID, tLang);
                                }
                                else
                                {
                                    _Blog = Connection.GetBlogDataForPost(this.ContentID, LanguageID);
                                }
                                if (_Blog != null)
                                {
                                    // Stores the loaded blog data under the identifier set by
                                    // ReadCachedItem, so the next request with the same content,
                                    // language and preview state reads it from the cache.
                                    if (Cache.Cacheable(false))
                                    {
                                        Cache.PutCache(_identifier, _Blog, this.CacheInterval);
                                    }
                                }
                            }
                        }
                        catch{}
                        
                        // At run time the XML is built first so that GetDisplayString has data to
                        // transform. At design time the raw result is followed by the comment
                        // section.
                        if ((RunTime == true))
                        {
                            this.CreateXml();
                            if (DisplayXsltEnabled == true)
                            {
                                // Comments are passed as already rendered, because the XSLT output
                                // is expected to contain them.
                                this.Text = this.Text + this.GetDisplayString();
                                this.Text = this.Text + this.ShowComments(true);

                            }
                            else
                            {
                                this.Text = this.ShowTitle(result) + this.ShowComments(false);
                            }
                        }
                        else
                        {
                            this.Text = result + this.ShowComments(false);
           
                        }
                    }
                }
                catch(WsDneException)
                {
                    this.Text = this.DesignTimeParse("ContentBlock[ID=" + this.DefaultContentID + "]");
                }
                catch(System.NullReferenceException)
                {
                    this.Text = this.DesignTimeParse("ContentBlock[ID=" + this.DefaultContentID + "]");
                }
                catch(System.Exception exp)
                {
                    this.Text = this.DesignTimeParse("ContentBlock[ID=" + this.DefaultContentID + "] - error occured");
                    this._Error = exp.ToString();
                }
            }
			// Puts the request language back only if it differs, so other controls on the page
			// render in the site's language.
			if (! DesignTime)
			{
				if (iSiteLang != ((CommonApiBase)Connection.api).RequestInformationRef.ContentLanguage)
				{
					((CommonApiBase)Connection.api).RequestInformationRef.ContentLanguage = iSiteLang;
				}
			} 
		}

		/// <summary>
		/// Creates the XML for the datatype.
		/// </summary>
        protected override void CreateXml()
        {
            try
            {
                if (((_Blog != null) && (_Blog.Content != null)) && ((_Blog.Content.Length != 0) && (_Doc.InnerXml == "")))
                {
                    BlogPostData[] data = _Blog.Content;
                    // The normalized array is the one the loop reads from; _Blog.Content itself is
                    // left as it was.
                    this.NormalizeBaseArray(ref data);
                    StringBuilder builder = new StringBuilder();
                    builder.Append("<Collection>");
                    int i = 0;
                    while (i < data.Length)
                    {
                        System.DateTime utcNow = System.DateTime.UtcNow;

                        int iSubType = 0;

                        bool newDay = true;
                     
                        // The creation time is converted to the user's time zone once per element;
                        // it feeds DateCreated, EntryDate and the NewDay calculation.
                        System.DateTime UserTime = EkFunctions.ConvertDateTimeUtcToClient(_Item.DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone);
                        // Each element takes its content fields from _Item; only Categories, Tags
                        // and Comments come from data[i].
                        builder.Append("<Content>");
                        builder.Append("<ID>" + _Item.Id + "</ID>");
                        builder.Append("<Type>" + _Item.ContentType + "</Type>");
                        builder.Append("<Title>" + _Item.Title + "</Title>");
                        builder.Append("<QuickLink>" + _Item.QuickLink + "</QuickLink>");
                       
                        // Form content types get an empty teaser. Every other type gets its teaser
                        // inside CDATA, so the teaser's markup is passed through without being
                        // parsed.
                        if (Jallavik.Cms.Common.EkEnumeration.CMSContentType.Forms == _Item.ContentType || Jallavik.Cms.Common.EkEnumeration.CMSContentType.Archive_Forms == _Item.ContentType)
                        {
                            builder.Append("<Teaser></Teaser>");
                        }
                        else
                        {
                            builder.Append("<Teaser><![CDATA[" + _Item.Teaser + "]]></Teaser>");
                        }

                        // With iSubType at 0, utcNow is cut down to the calendar day of UserTime
                        // and newDay stays true.
                        if (0 == System.Convert.ToInt32(iSubType))
                        {
                            utcNow = new System.DateTime(UserTime.Year, UserTime.Month, UserTime.Day);
                        }
                        else
                        {
                            System.DateTime time4 = new System.DateTime(utcNow.Year, utcNow.Month, utcNow.Day);
                            utcNow = new System.DateTime(UserTime.Year, UserTime.Month, UserTime.Day);
                            if (utcNow.Equals(time4.Date))
                            {
                                newDay = false;
                            }
                            else
                            {
                                newDay = true;
                            }
                        }
                        // Description mode leaves out the post body, so the XSLT sees only the
                        // teaser.
                        if (this.m_eShowType != BlogPost.eShowType.Description)
                        {
                            builder.Append("<Html><![CDATA[" + _Item.Html + "]]></Html>");
                        }
                        

                        builder.Append("<StartDate>" + EkFunctions.ConvertDateTimeUtcToClient(_Item.StartDate, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</StartDate>");
		
                        builder.Append("<DateModified>" + EkFunctions.ConvertDateTimeUtcToClient(_Item.DateModified, CommonApi.Current.RequestInformationRef.UserTimeZone)+ "</DateModified>");
                        builder.Append("<DateCreated>" + UserTime + "</DateCreated>");
                        // Written in lower case, "true" or "false", for XSLT tests.
                        builder.Append("<NewDay>" + newDay.ToString().ToLower() + "</NewDay>");
                        // Only the date part of the client-zone creation time, in MM/dd/yyyy
                        // format.
                        builder.Append("<EntryDate>" + UserTime.Date.ToString("MM/dd/yyyy") + "</EntryDate>");

                        builder.Append("<EndDate>" + EkFunctions.ConvertDateTimeUtcToClient(_Item.EndDate, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</EndDate>");

                        builder.Append("<LastEditorFname>" + _Item.LastEditorFname + "</LastEditorFname>");
                        builder.Append("<LastEditorLname>" + _Item.LastEditorLname + "</LastEditorLname>");
                        builder.Append("<Hyperlink>" + _Item.HyperLink + "</Hyperlink>");
                        builder.Append("<DisplayStartDate>" + _Item.DisplayStartDate + "</DisplayStartDate>");
                        builder.Append("<FolderID>" + _Item.FolderId.ToString() + "</FolderID>");
                        builder.Append("<ContentStatus>" + _Item.ContentStatus.ToString() + "</ContentStatus>");
                        builder.Append("<Language>" + _Item.Language.ToString() + "</Language>");
                        builder.Append("<DisplayDateModified>" + _Item.DisplayDateModified + "</DisplayDateModified>");
                        builder.Append("<DisplayDateCreated>" + _Item.DisplayDateCreated + "</DisplayDateCreated>");
                        builder.Append("<DisplayEndDate>" + _Item.DisplayEndDate + "</DisplayEndDate>");
                        builder.Append("<EndDateAction>" + _Item.EndDateAction.ToString() + "</EndDateAction>");
                        builder.Append("<Comment>" + _Item.Comment + "</Comment>");
                        builder.Append("<Categories>");
                        // Empty category strings are skipped, and the "~@~@~" marker in a category
                        // is turned back into a semicolon.
                        if ((data[i].Categories != null) && (data[i].Categories.Length != 0))
                        {
                            for (int index = 0; index < data[i].Categories.Length; index++)
                            {
                                if (data[i].Categories[index].ToString().Length > 0)
                                {
                                    builder.Append("<Category><Title>" + data[i].Categories[index].ToString().Replace("~@~@~", ";") + "</Title></Category>");
                                }
                            }
                        }
                        builder.Append("</Categories>");

                        builder.Append("<Tags>" + data[i].Tags + "</Tags>");

                        // The comments block and CommentTotal appear only when comments are
                        // enabled. A null comment array gives an empty block and a total of 0.
                        if (_Blog.EnableComments == true)
                        {
                            builder.Append("<Comments>");
                            if (data[i].Comments != null)
                            {
                                for (int index = 0; index < data[i].Comments.Length; index++)
                                {
                                    DateTime cT = EkFunctions.ConvertDateTimeUtcToClient(data[i].Comments[index].DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone); 

                                    builder.Append("<Comment>");
                                    builder.Append("<Title>" + xmlSafe(data[i].Comments[index].Title) + "</Title>");
                                    // The message is escaped and then wrapped in CDATA, so the
                                    // XSLT receives the entity text itself, not markup.
                                    builder.Append("<Message><![CDATA[" + ( xmlSafe(data[i].Comments[index].Message) ) + "]]></Message>");
                                    builder.Append("<DateCreated>" + cT.ToString("MM/dd/yyyy") + "</DateCreated>");
                                    builder.Append("<DateCreatedExpanded>");
                                    builder.Append("    <Year>" + cT.Year.ToString() + "</Year>");
                                    builder.Append("    <Month>" + cT.Month.ToString() + "</Month>");
                                    builder.Append("    <Day>" + cT.Day.ToString() + "</Day>");
                                    builder.Append("    <Hour>" + cT.Hour.ToString() + "</Hour>");
                                    builder.Append("    <Minute>" + cT.Minute.ToString() + "</Minute>");
                                    // Despite the element name, this holds cT, the client-zone
                                    // time, in the default DateTime format.
                                    builder.Append("    <UniversalTime>" + cT.ToString()+ "</UniversalTime>");
                                    builder.Append("</DateCreatedExpanded>");
                                    builder.Append("<ID>" + data[i].Comments[index].ID.ToString() + "</ID>");
                                    builder.Append("<PostID>" + data[i].Comments[index].PostID.ToString() + "</PostID>");
                
                                    builder.Append("<DisplayName>" + xmlSafe(data[i].Comments[index].DisplayName) + "</DisplayName>");
                                    builder.Append("<Email>" + xmlSafe(data[i].Comments[index].Email) + "</Email>");
                                    builder.Append("<URI>" + xmlSafe(data[i].Comments[index].URI) + "</URI>");
                                    builder.Append("</Comment>");
                                }
                                builder.Append("</Comments>");
                                builder.Append("<CommentTotal>" + data[i].Comments.Length.ToString() + "</CommentTotal>");
                            }
                            else
                            {
                                builder.Append("</Comments>");
                                builder.Append("<CommentTotal>0</CommentTotal>");
                            }
                        }
                        builder.Append("</Content>");
                        i++;
                    }
                    builder.Append("</Collection>");
                    // Setting InnerXml parses the string. Malformed text, such as an unescaped
                    // ampersand in a title, throws and ends up in _Error.
                    _Doc.InnerXml = builder.ToString();
                }
            }
            catch (Exception exp)
            {
                _Error = exp.Message;
            }
            finally
            {
                HasCalledCreateXml = true;
            }
        }
		/// <summary>
		/// Wraps the fetched body in an entry div with the title link, the post's categories and a
		/// permalink. When _Item is null it returns an empty string, and the body is dropped.
		/// </summary>
		private string ShowTitle(string result)
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			if (_Item != null)
			{
                builder.Append("<div class=\"entry\">");
				builder.Append("<h3 class=\"entryTitle\"><a href=\"");
                // Assets link to DownloadAsset.aspx by ID. Other types use the QuickLink with
                // ampersands escaped, plus the blog ID when the link contains ".aspx?" in any
                // case; for example post.aspx?id=7&x=1 with blog 3 becomes
                // post.aspx?id=7&amp;x=1&amp;blogid=3.
                if (_Item.ContentType == Jallavik.Cms.Common.EkEnumeration.CMSContentType.Assets || _Item.ContentType.ToString() == "Assets")
                {
                    builder.Append(((CommonApi)Connection.api).AppPath + "DownloadAsset.aspx?id=" + _Item.Id.ToString());
                }
                else
                {
                    builder.Append(_Item.QuickLink.Replace("&", "&amp;"));
                    builder.Append((_Item.QuickLink.ToLower().IndexOf(".aspx?") > -1) ? ("&amp;blogid=" + _Blog.BlogID) : ("") );
                }
                builder.Append("\" >");
				// An already-escaped "&amp;#39;" is turned back into an apostrophe entity, with a
				// space in front.
				string ls_Title = _Item.Title.Replace("&amp;#39;" , " &#39;");
                builder.Append(ls_Title + "</a></h3>");
				builder.Append(Connection.contentapi.GetBlogPostCategoryForContent(_Item.Id));
                builder.Append("&nbsp;<a title=\"" +((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl perm link") +"\" href=\"");
                // The permalink uses the same URL rule as the title link above, so changes to one
                // need to be made to the other.
                if (_Item.ContentType == Jallavik.Cms.Common.EkEnumeration.CMSContentType.Assets || _Item.ContentType.ToString() == "Assets")
                {
                    builder.Append(((CommonApi)Connection.api).AppPath + "DownloadAsset.aspx?id=" + _Item.Id.ToString());
                }
                else
                {
                    builder.Append(_Item.QuickLink.Replace("&","&amp;"));
                    builder.Append((_Item.QuickLink.ToLower().IndexOf(".aspx?") > -1) ? ("&amp;blogid=" + _Blog.BlogID) : (""));
                }
                builder.Append("\" ><span class=\"entrypermalink\">" +((CommonApi)Connection.api).EkMsgRef.GetMessage("lbl perm link") +"</span></a>");
                
                builder.Append("<div class=\"entryBody\">");
                builder.Append(result);
                builder.Append("</div>");
                builder.Append("</div>");
                // Responsive image markup in the body needs the picture script and its start-up
                // call; both are registered under fixed keys.
                if(result.Contains("jallavik-responsive-imageset"))
                {
                    Jallavik.Cms.API.JS.RegisterJS(this, ((CommonApi)Connection.api).ApplicationPath + @"FrameworkUI/js/Jallavik/Controls/ZenteTo/Editor/Aloha/lib/vendor/jallavik/jquerypicture/jquery-picture-min.js" , "ResponsiveImageSetJS");
                    Jallavik.Cms.API.JS.RegisterJSBlock(this, "$jallavik('.jallavik-responsive-imageset').picture();$jallavik('.jallavik-responsive-imageset img').css('max-width','100%');", "InitResponsiveImageSet" );
                }
            }
			return builder.ToString();
		}
        /// <summary>
        /// At run time, outside preview, puts the HTML inside the editing toolbar. Any exception,
        /// preview mode or design time returns the HTML unchanged.
        /// </summary>
        public override string Wrap(string Html)
        {
            if (RunTime)
            {
                try
                {
                    if (!(((CommonApiBase)Connection.api).CmsPreview))
                    {
                        ToolBar.EkWebMenu toolBar = (Jallavik.Cms.ToolBar.EkWebMenu)((CommonApi)Connection.api).CreateToolbarObj();
                        toolBar.MenuContent.Append(Html);
                        toolBar.ObjectInformation.ObjectTitle = EkItem.Title;
                        // A failure reading the folder ID sets the toolbar folder to 0 instead of
                        // dropping the toolbar.
                        try
                        {
                            toolBar.ObjectInformation.FolderId = EkItem.FolderId;
                        }
                        catch
                        {
                            toolBar.ObjectInformation.FolderId = 0;
                        }
                        toolBar.ObjectInformation.ObjectType = Convert.ToInt32(_Item.ContentType).ToString();
                        toolBar.ObjectInformation.ObjectId = _Item.Id;
                        toolBar.ObjectInformation.ObjectStatus = _Item.ContentStatus;
                        toolBar.ObjectInformation.ObjectLanguage = ((CommonApiBase)Connection.api).ContentLanguage;
                        
                        // The toolbar language starts as the request's content language. It is
                        // replaced by the item's language in the first two branches, and by the
                        // default language only in the last branch.
                        if (_Item.Language == Convert.ToInt32(((CommonApiBase)Connection.api).GetCookieValue("SiteLanguage")))
                        {
                            toolBar.ObjectInformation.ObjectLanguage = _Item.Language;
                        }
                        else if (Convert.ToString(_Item.Language) != string.Empty)
                        {
                            toolBar.ObjectInformation.ObjectLanguage = _Item.Language;
                        }
                        else if (((CommonApi)Connection.api).EnableMultilingual == 0)
                        {
                            toolBar.ObjectInformation.ObjectLanguage = ((CommonApi)Connection.api).DefaultContentLanguage;
                        }
                        toolBar.DisplayType.DisplayType = toolBar.DisplayType.Content;
                        return toolBar.Render().ToString();
                    }
                    return Html;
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


		/// <summary>
		/// Builds the blog-data cache key; for example, content 42, language 1033 and no preview
		/// give "BlogPost__42_1033_False".
		/// </summary>
		private string GetIdentifier(long ContentID, int LanguageID, bool Preview)
		{
			return ("BlogPost__" + ContentID + "_" + LanguageID + "_" + Preview.ToString());
		}

		/// <summary>
		/// Starts as an empty object, but ReadCachedItem replaces it, with a cached value or null,
		/// before BuildOutput uses it.
		/// </summary>
		private Jallavik.Cms.BlogData _Blog = new Jallavik.Cms.BlogData();

		/// <summary>
		/// Sets the cache identifier and reads the blog data only at run time when caching is
		/// allowed. A missing or unreadable entry, or a design-time call, leaves _Blog null, so
		/// BuildOutput loads it fresh.
		/// </summary>
		private void ReadCachedItem()
		{
			_identifier = GetIdentifier(ContentID, LanguageID, Preview);
			if ((RunTime == true) && (Cache.Cacheable(false)))
			{
				try
				{
					_Blog = (Jallavik.Cms.BlogData)Cache.GetCache(_identifier);
				}
				catch
				{
                    _Blog = null;
				}
			}
			else
			{
				_Blog = null;
			}
		}
        /// <summary>
        /// Starts true and is cleared only when DisplayXslt is empty, which sends BuildOutput down
        /// the ShowTitle path.
        /// </summary>
        private bool DisplayXsltEnabled = true;
		#endregion

        /// <summary>
        /// Content is 0 and Description is 1; these values reach the cache key only through the
        /// enum names.
        /// </summary>
        public enum eShowType : int
        {
            Content = 0,
            Description = 1
        }

		#region Member Variables

		/// <summary>
		/// Set by ReadCachedItem and used as the key when BuildOutput puts freshly loaded blog data
		/// into the cache.
		/// </summary>
		private string _identifier = "";


		#endregion

		#region Constructors
		public BlogPost()
		{
		}
		#endregion

		#region Events


		#endregion
	}
}
