/*
 * Builds the HTML for a forum topic's replies by appending markup to the shared _DisplayText
 * buffer, which the rest of the partial Forum class must emit afterwards. ReplyRender writes three
 * parts in order: a command bar with topic-level links, a content table with a caption, and then
 * one block per visible reply made of a header row, a body row and a footer row. The type argument
 * picks the mode, and the visible links depend on ForumLocked, _Board, security_data and the
 * current user ID. BoardStyleSheetFolder supplies the image folder when GetTheme returns nothing,
 * and UserLoggedIn turns the connection's login state into a single flag.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using System.Globalization;

    public partial class Forum : EkWebPart, System.Web.UI.ICallbackEventHandler
    {
        #region Members

        /// <summary>Uses the message component to write the HTML for a topic's answer.</summary>
		/// <param name="m_Replies">The replies to render.</param> 
		/// <param name="type">The render mode: empty, "postreply" or "results".</param>
		private void ReplyRender(EkTasks m_Replies, string type)
		{
			// This culture comes from the connection's content language and supplies the date
			// patterns for every reply's posted date and each author's joined date.
			CultureInfo C;
			// If ContentLanguage is not a valid culture name, the CultureInfo constructor throws
			// and the catch falls back to the fixed identifier 1033. Passing false means user
			// overrides of that culture's settings are ignored.
			try
			{
                C = new CultureInfo(this.Connection.api.ContentLanguage, false);
			}
			catch
			{
				C = new CultureInfo(1033, false);
			}
			DateTimeFormatInfo dInfo = new DateTimeFormatInfo();

			dInfo = C.DateTimeFormat;

			// The named anchor "ektopheader" is the target of the back-to-top link in every reply
			// footer, so it is written before any reply.
			_DisplayText.Append("<a name=\"ektopheader\"></a>").Append(Environment.NewLine);
			// The command bar is a one-row table: an empty navigation cell on the left and a
			// right-aligned cell for action links.
			_DisplayText.Append("<table class=\"command\" cellspacing=\"0\" cellpadding=\"0\" width=\"100%\">").Append(Environment.NewLine);
			_DisplayText.Append("<tr>").Append(Environment.NewLine);
			_DisplayText.Append("	<td class=\"navlinks ekNavLinkReply\"></td>").Append(Environment.NewLine);
			_DisplayText.Append("	<td align='right'>").Append(Environment.NewLine);
			// Only the normal topic view gets the subscription and RSS links; that is any type
			// other than "results" or "postreply", including the empty string.
			if (type != "results" && type != "postreply")
			{
                // The notification link needs a positive user ID, so a visitor with ID 0 sees only
                // the RSS link.
                if (this.Connection.UserID() > 0)
                {
                    _DisplayText.Append("<a title=\"" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl sub unsub", this.LanguageID) + "\" class=\"imagelink\" href=\"").Append(_urlpath).Append("?").Append(_dynamicGroupParam).Append("=notification&objectid=").Append(_topicID.ToString()).Append("&objecttype=topic\"><img align=\"middle\" alt = \"\" src='" + Connection.api.AppImgPath + "icon_email.gif'/></a>&nbsp;").Append(Environment.NewLine);
                }
				// The feed URL carries the topic ID, the names of the dynamic forum, group and
				// thread query parameters, and the current page path as separate query values.
				StringBuilder RSSurlpath = new StringBuilder();
				RSSurlpath.Append(this.Connection.api.AppPath).Append("threadeddisc/threadeddiscussionRSS.aspx?id=").Append(_topicID.ToString())
					.Append("&type=topic&fp=").Append(_dynamicForumParam.ToString())
					.Append("&gp=").Append(_dynamicGroupParam.ToString())
					.Append("&tp=").Append(_dynamicThreadParam.ToString())
					.Append("&page=").Append(_urlpath);
				_DisplayText.Append("<a title=\"" + this.Connection.api.EkMsgRef.GetMessageForLanguage("alt rss img", LanguageID) + "\" class=\"imagelink\" href=\"").Append(RSSurlpath).Append("\"><img align=\"middle\" alt = \"\" src='" + Connection.api.AppImgPath + "feed-icon16x16.gif'/></a>&nbsp;").Append(Environment.NewLine);

				StringBuilder tempRlink = new StringBuilder();
				// The same feed URL is also added to the page head as an Atom alternate link, with
				// the board name HTML-encoded because it goes into an attribute. Page.Header is
				// null unless the page has a server-side head, and then this Add throws.
				tempRlink.Append("<link rel=\"alternate\" type=\"application/atom+xml\" title=\"").Append(EkFunctions.HtmlEncode(_Board.Name)).Append("\" href=\"").Append(RSSurlpath).Append("\" />");
				LiteralControl tempRSSControl = new LiteralControl(tempRlink.ToString());
				Page.Header.Controls.Add(tempRSSControl);
			}
			// In effect this is the same condition as the one guarding the RSS links, so only the
			// normal view reaches the post-reply button.
			if (type != "results" && type != "postreply" && type != "postreply")
			{
                // Admins always get the post-reply button. Anyone else needs an unlocked forum
                // plus one of these: the board does not require authentication, a login redirect
                // URL is configured, or security_data sets IsReadOnlyLib. For example, a non-admin
                // in a locked forum gets no button.
                if (this.Connection.api.IsAdmin() || (!ForumLocked && (!_Board.RequireAuthentication || this.Connection.RequestInformationRef.RedirectToLoginURL.Length > 0 || (this.security_data != null && this.security_data.IsReadOnlyLib))))
				{
					// The image folder is the theme if there is one. Otherwise it is the board
					// style sheet's folder with backslashes turned to slashes, a trailing slash
					// added, and SitePath in front. For example, a folder of "themes\blue" becomes
					// SitePath + "themes/blue/". With no style sheet the result is just SitePath.
					// The edit, delete, reply and report links resolve the folder the same way.
					string AppImgPath = this.GetTheme();
					if (AppImgPath.Length <= 0)
					{
						AppImgPath = BoardStyleSheetFolder();
						if (AppImgPath.Length > 0)
						{
							AppImgPath = AppImgPath.Replace("\\", "/");
							AppImgPath = AppImgPath + "/";
						}
						AppImgPath = this.Connection.api.SitePath + AppImgPath;
					}
					// The link uses the URL server variable, which is the path without the query
					// string, and adds group=postmessage plus the topic and forum IDs under the
					// dynamic thread and forum parameter names.
					_DisplayText.Append("		<a title=\"").Append(this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl post reply", this.LanguageID)).Append("\" class=\"imagelink\" href=\"").Append(Context.Request.ServerVariables["URL"]).Append("?" + _dynamicGroupParam + "=postmessage&" + _dynamicThreadParam + "=").Append(_topicID.ToString()).Append("&" + _dynamicForumParam + "=").Append(_forumID.ToString()).Append("\"><img align=\"middle\" alt=\"\" src='" + AppImgPath + "b_post_reply.png'/></a>").Append(Environment.NewLine);

                    // The category view link appears only when the board's folder has a taxonomy
                    // attached.
                    if (this.Connection.contentapi.EkContentRef.TaxonomyExistsOnFolder(this._Board.Id))
                    {
                        // category_mode=1 is added to the full current URL with "&" if a query
                        // already exists, otherwise with "?". For example, "/forum.aspx?g=posts"
                        // becomes "/forum.aspx?g=posts&category_mode=1".
                        _DisplayText.Append("<a title=\"").Append(this.Connection.contentapi.EkMsgRef.GetMessageForLanguage("lbl category view", this.LanguageID)).Append("\" class=\"imagelink\" href=\"").Append(HttpUtility.HtmlAttributeEncode(System.Web.HttpContext.Current.Request.Url.ToString())).Append((System.Web.HttpContext.Current.Request.Url.ToString().IndexOf("?") > -1) ? "&" : "?").Append("category_mode=1\"><img align=\"middle\" alt=\"" + this.Connection.contentapi.EkMsgRef.GetMessageForLanguage("lbl category view", this.LanguageID) + "\" src='" + ((this.Connection.contentapi.RequestInformationRef.AppImgPath + "branch_view.png")) + "'/></a>&nbsp;").Append(Environment.NewLine);
					}
				}
			}
			// In "postreply" mode the right-hand cell gets a non-breaking space, because none of
			// the links above are written for that mode.
			if (type == "postreply")
			{
				_DisplayText.Append("&nbsp;");
			}
			_DisplayText.Append("	</td>").Append(Environment.NewLine);
			_DisplayText.Append("</tr>").Append(Environment.NewLine);
			_DisplayText.Append("</table>").Append(Environment.NewLine);

			_DisplayText.Append("").Append(Environment.NewLine);

			// The content table has three columns; the caption and link rows below span all three.
			_DisplayText.Append("<table class=\"content ekContent\" cellspacing=\"1\" cellpadding=\"0\" border=\"0\">").Append(Environment.NewLine);
			_DisplayText.Append("<tr>").Append(Environment.NewLine);
			_DisplayText.Append("	<td colspan=\"3\" style=\"padding:0px\">").Append(Environment.NewLine);
			_DisplayText.Append("		<table border=\"0\" cellpadding=\"0\" cellspacing=\"0\" class=\"header1 ekHeader1Reply\">").Append(Environment.NewLine);
			_DisplayText.Append("			<tr class=\"header1\">").Append(Environment.NewLine);
            // The caption text depends on type. Any unrecognised non-empty type writes no caption
            // cell, which leaves only the right-aligned cell in that row.
            if (type == "")
			{
				_DisplayText.Append("				<td class=\"header1\"><span></span></td>").Append(Environment.NewLine);
			}
			else if (type == "postreply")
			{
				_DisplayText.Append("				<td class=\"header1\"><span>Most recent posts</span></td>").Append(Environment.NewLine);
			}
			else if (type == "results")
			{
				// In "results" mode, Count is read here before the null check further down, so
				// this mode needs a non-null collection.
				if (m_Replies.Count == 0)
				{
					_DisplayText.Append("				<td class=\"header1\"><span>No Results Have Been Found</span></td>").Append(Environment.NewLine);
				}
				else
				{
					_DisplayText.Append("				<td class=\"header1\"><span>Results</span></td>").Append(Environment.NewLine);
				}
			}
			_DisplayText.Append("				<td align=\"right\">").Append(Environment.NewLine);
			_DisplayText.Append("				</td>").Append(Environment.NewLine);
			_DisplayText.Append("			</tr>").Append(Environment.NewLine);
			_DisplayText.Append("		</table>").Append(Environment.NewLine);
			_DisplayText.Append("	</td>").Append(Environment.NewLine);
			_DisplayText.Append("</tr>").Append(Environment.NewLine);

			_DisplayText.Append("<tr class=\"header2\">").Append(Environment.NewLine);
			_DisplayText.Append("	<td colspan=\"3\" align=\"right\" class=\"header2links\">").Append(Environment.NewLine);
			_DisplayText.Append("	</td>").Append(Environment.NewLine);
			_DisplayText.Append("</tr>").Append(Environment.NewLine);

            // With a null or empty collection, only the caption rows are written before the table
            // is closed.
            if ((m_Replies != null) && (m_Replies.Count > 0))
            {
                // The collection is read from index 1 through Count inclusive. In "postreply" mode
                // the start is Count minus 10. For example, with 25 replies indexes 15 to 25 are
                // rendered, which is eleven replies. With 8 replies the start would be -2, so it
                // is clamped to 1 and all eight are rendered.
                int tempCount = 1;
                if (type == "postreply")
                {
                    tempCount = (m_Replies.Count - 10);
                    if (tempCount <= 0)
                    {
                        tempCount = 1;
                    }
                }

                for (int tempi = tempCount; tempi <= m_Replies.Count; tempi++)
                {
                    // Completed replies are shown to everyone. Pending replies are shown only to
                    // admins or to users whose security data grants CanAddToImageLib. Replies in
                    // any other state are skipped completely, including their anchors.
                    if ((m_Replies[tempi].State == ((int)Jallavik.Cms.Common.EkEnumeration.TaskState.Completed).ToString()) || (m_Replies[tempi].State == ((int)Jallavik.Cms.Common.EkEnumeration.TaskState.Pending).ToString() && (this.Connection.api.IsAdmin() || (security_data != null && security_data.CanAddToImageLib == true))))
                    {
                        //---------------------------- BEGIN REPLY HEADER MESSAGE ----------------------------
                        string HeaderCSS = "postheader";
                        // A pending reply uses the postheaderpending class on its header row and
                        // header cells, so it can be styled apart from completed ones.
                        if (m_Replies[tempi].State == ((int)Jallavik.Cms.Common.EkEnumeration.TaskState.Pending).ToString())
                        {
                            HeaderCSS = "postheaderpending";
                        }

                        // In "results" mode, each hit gets an extra row linking to its topic. The
                        // list of parameter names, the values "posts", empty and the reply's
                        // ContentID, and the current _urlparams are passed to getencodedurlstring.
                        if (type == "results")
                        {
                            _DisplayText.Append("<tr class=\"header2\">" + Environment.NewLine);
                            _DisplayText.Append(" <td colspan=\"3\"><a href=\"" + _urlpath + getencodedurlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm" }, new string[] { "posts", "", m_Replies[tempi].ContentID.ToString() }, _urlparams) + "\">Go to Topic</a></td>" + Environment.NewLine);
                            _DisplayText.Append("</tr>" + Environment.NewLine);
                        }
                        _DisplayText.Append("<tr class=\"" + HeaderCSS + "\">").Append(Environment.NewLine);
                        _DisplayText.Append("	").Append(Environment.NewLine);
                        _DisplayText.Append("	<td width=\"140px\" colspan=\"2\">");
                        // In the normal view every reply gets a "post" + TaskID anchor, and index
                        // Count also gets "newpost". If that last reply is filtered out by its
                        // state, no "newpost" anchor is written.
                        if ((type == "") && (tempi == m_Replies.Count))
                        {
                            _DisplayText.Append("<a name=\"post" + m_Replies[tempi].TaskID.ToString() + "\"></a><a name=\"newpost\"></a>").Append(Environment.NewLine);
                        }
                        else if (type == "")
                        {
                            _DisplayText.Append("<a name=\"post" + m_Replies[tempi].TaskID.ToString() + "\"></a>").Append(Environment.NewLine);
                        }
                        else {
                            _DisplayText.Append(Environment.NewLine);
                        }

                        // The author cell works in three cases. A display name of "anonymous" in
                        // any letter case shows the localised anonymous label. A CreatedByUserID
                        // below 1 shows the encoded name without a link. Anyone else gets a
                        // profile link.
                        if (m_Replies[tempi].CommentDisplayName.ToLower() == "anonymous")
                        {
                            _DisplayText.Append("		<b>").Append(this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl anon", LanguageID)).Append("</b>").Append(Environment.NewLine);
                        }
                        else if (m_Replies[tempi].CreatedByUserID < 1)
                        {
                            _DisplayText.Append("		<b>" + HttpUtility.HtmlEncode(m_Replies[tempi].CommentDisplayName) + "</b>").Append(Environment.NewLine);
                        }
                        else
                        {
							_DisplayText.Append("		<b><a target=\"").Append(_profileLinkTarget.ToString()).Append("\" href=\"");
							// In default-profile mode, the user's alias is preferred over the
							// profile URL. GetUserAlias is called twice, and the alias is also
							// stored in the _profilelink field, which keeps that value after this
							// method returns.
							if (UseDefaultProfileString())
							{
								if (this.GetUserAlias(m_Replies[tempi].CreatedByUserID) != string.Empty)
								{
									_profilelink = this.GetUserAlias(m_Replies[tempi].CreatedByUserID);
									_DisplayText.Append(_profilelink);
								}
								else
								{
									_DisplayText.Append(_urlpath).Append(getencodedurlstring(new string[] { _dynamicGroupParam, _dynamicForumParam, _dynamicThreadParam, "m", "u", "objectid", "objecttype", "page", "tellara", "pm" }, new string[] { "profile", "", "", "", m_Replies[tempi].CreatedByUserID.ToString() }, _urlparams));
								}
							}
							else
							{
								// Outside default-profile mode, _profilelink is a format string
								// with the user ID as {0}. For example, "/profile.aspx?id={0}"
								// with user 42 gives "/profile.aspx?id=42". Unbalanced braces make
								// string.Format throw a FormatException.
								_DisplayText.Append(string.Format(_profilelink, m_Replies[tempi].CreatedByUserID.ToString()));
							}
							_DisplayText.Append("\">" + HttpUtility.HtmlEncode(m_Replies[tempi].CommentDisplayName) + "</a></b>").Append(Environment.NewLine);
                        }
                        _DisplayText.Append("	</td>").Append(Environment.NewLine);
                        _DisplayText.Append("").Append(Environment.NewLine);
                        _DisplayText.Append("	<td width=\"80%\">").Append(Environment.NewLine);
                        _DisplayText.Append("		<table cellspacing=\"0\" cellpadding=\"0\" width=\"100%\">").Append(Environment.NewLine);
                        _DisplayText.Append("		<tr>").Append(Environment.NewLine);
                        _DisplayText.Append("			<td class=\"" + HeaderCSS + "\">").Append(Environment.NewLine);
                        _DisplayText.Append("				<b>").Append(this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl posted", LanguageID)).Append(":</b> ").Append(Environment.NewLine);
                        // DateCreated is parsed with Convert.ToDateTime, shifted from UTC to the
                        // user's time zone, then written twice: once with the culture's long date
                        // pattern and once with its short time pattern. A string that cannot be
                        // parsed throws a FormatException.
                        _DisplayText.Append("				" + Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(Convert.ToDateTime(m_Replies[tempi].DateCreated), Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone).ToString(dInfo.LongDatePattern) + " " + Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(Convert.ToDateTime(m_Replies[tempi].DateCreated), Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone).ToString(dInfo.ShortTimePattern)).Append(Environment.NewLine);
                        _DisplayText.Append("			</td>").Append(Environment.NewLine);
                        _DisplayText.Append("			<td class=\"" + HeaderCSS + "\" align=\"right\">").Append(Environment.NewLine);
                        _DisplayText.Append("				").Append(Environment.NewLine);

                        // The edit link appears only in the normal view. It is shown to admins,
                        // or, in an unlocked forum, to the reply's own logged-in author or to
                        // holders of CanAddToImageLib.
                        if (type != "postreply" && type != "results")
                        {
                            if (this.Connection.api.IsAdmin() || (!ForumLocked && ((this.Connection.UserID() == m_Replies[tempi].CreatedByUserID && this.Connection.UserID() > 0) || (this.security_data != null && this.security_data.CanAddToImageLib == true))))
                            {
                                string AppImgPath = this.GetTheme();
                                if (AppImgPath.Length <= 0)
                                {
                                    AppImgPath = BoardStyleSheetFolder();
                                    if (AppImgPath.Length > 0)
                                    {
                                        AppImgPath = AppImgPath.Replace("\\", "/");
                                        AppImgPath = AppImgPath + "/";
                                    }
                                    AppImgPath = this.Connection.api.SitePath + AppImgPath;
                                }
                                _DisplayText.Append("				<a title=\"").Append(Connection.api.EkMsgRef.GetMessageForLanguage("alt edit post", LanguageID)).Append("\" href=\"").Append(Context.Request.ServerVariables["URL"]).Append("?").Append(_dynamicGroupParam).Append("=postmessage&m=").Append(m_Replies[tempi].TaskID.ToString()).Append("\"><img align=\"middle\" alt=\"\" src='" + AppImgPath + "b_edit_post.png'/></a>").Append(Environment.NewLine);
                            }
                        }

                        // Index 1 never gets a delete link. Inside this branch type is empty, so
                        // the "postreply" test always passes and the outcome depends on admin
                        // status, the lock and CanAddToImageLib.
                        if ((type == "") && (tempi > 1))
                        {
                            if (this.Connection.api.IsAdmin() || (type != "postreply" && (!ForumLocked && (this.security_data != null && this.security_data.CanAddToImageLib == true))))
                            {
                                string AppImgPath = this.GetTheme();
                                if (AppImgPath.Length <= 0)
                                {
                                    AppImgPath = BoardStyleSheetFolder();
                                    if (AppImgPath.Length > 0)
                                    {
                                        AppImgPath = AppImgPath.Replace("\\", "/");
                                        AppImgPath = AppImgPath + "/";
                                    }
                                    AppImgPath = this.Connection.api.SitePath + AppImgPath;
                                }
                                // The confirm dialog shows a localised message. Cancelling it
                                // returns false, which stops the browser from following the
                                // postdelete link.
                                _DisplayText.Append("				<a title=\"").Append(Connection.api.EkMsgRef.GetMessageForLanguage("alt del post", LanguageID)).Append("\" onclick=\"return confirm('").Append(Connection.api.EkMsgRef.GetMessageForLanguage("js del message", LanguageID)).Append("')\" href=\"").Append(Context.Request.ServerVariables["URL"]).Append("?").Append(_dynamicGroupParam).Append("=postdelete&m=").Append(m_Replies[tempi].TaskID.ToString()).Append("\"><img align=\"middle\" alt=\"\" src='" + AppImgPath + "b_delete_post.png'/></a>").Append(Environment.NewLine);
                            }
                        }

                        _DisplayText.Append("			</td>").Append(Environment.NewLine);
                        _DisplayText.Append("		</tr>").Append(Environment.NewLine);
                        _DisplayText.Append("		</table>").Append(Environment.NewLine);
                        _DisplayText.Append("	</td>").Append(Environment.NewLine);
                        _DisplayText.Append("</tr>").Append(Environment.NewLine);

                        _DisplayText.Append("<tr class=\"post\">").Append(Environment.NewLine);
                        _DisplayText.Append("	<td valign=\"top\" class=\"UserBox\" colspan='2'>").Append(Environment.NewLine);
                        // The user box is filled only outside "results" mode, and only for a known
                        // user: UserInfo is non-null, Id is above 0 and the display name is not
                        // "anonymous". Otherwise the cell stays empty.
                        if (type != "results")
                        {
                            if (m_Replies[tempi].UserInfo != null)
                            {
                                if (m_Replies[tempi].UserInfo.Id > 0)
                                {
                                    if (m_Replies[tempi].CommentDisplayName.ToLower() != "anonymous")
                                    {
                                        _DisplayText.Append("		");
                                        // The rank line needs a rank object whose name is not
                                        // blank after trimming.
                                        if (m_Replies[tempi].UserInfo.Rank != null && m_Replies[tempi].UserInfo.Rank.Name.Trim().Length > 0)
                                        {
                                            _DisplayText.Append("" + this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl user rank", LanguageID) + ": " + m_Replies[tempi].UserInfo.Rank.Name + "<br/>");
                                        }
                                        // The joined date is parsed with the content language. If
                                        // parsing fails and returns null, the raw stored string is
                                        // shown instead.
                                        if (m_Replies[tempi].UserInfo.DateCreated.Trim().Length > 0)
                                        {
                                            DateTime? createdDate = EkFunctions.ConvertDateTime(m_Replies[tempi].UserInfo.DateCreated, CommonApi.Current.RequestInformationRef.ContentLanguage);
                                            if (createdDate.HasValue)
                                            {
                                                _DisplayText.Append(this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl joined", LanguageID) + ": " + createdDate.Value.ToString(dInfo.ShortDatePattern) + "<br/>");
                                            }
                                            else
                                            {
                                                _DisplayText.Append(this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl joined", LanguageID) + ": " + m_Replies[tempi].UserInfo.DateCreated + "<br/>");
                                            }
                                        }
                                        // The post count is shown for any value of 0 or more, so a
                                        // rank with Posts of -1 hides the line.
                                        if (m_Replies[tempi].UserInfo.Rank != null && m_Replies[tempi].UserInfo.Rank.Posts > -1)
                                        {
                                            _DisplayText.Append(this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl posts", LanguageID) + ": " + m_Replies[tempi].UserInfo.Rank.Posts.ToString() + "<br/>");
                                        }
                                        // When a rank icon exists it is followed by two line
                                        // breaks; otherwise a single break is written instead.
                                        if (m_Replies[tempi].UserInfo.Rank != null && m_Replies[tempi].UserInfo.Rank.IconImage.Length > 0)
                                        {
                                            _DisplayText.Append("<img src=\"" + m_Replies[tempi].UserInfo.Rank.IconImage + "\" border=\"0\" />").Append(Environment.NewLine + "<br/><br/>");
                                        }
                                        else
                                        {
                                            _DisplayText.Append("<br/>").Append(Environment.NewLine);
                                        }
                                        // Avatar is read through Length, so it must be non-null
                                        // here. Its value is attribute-encoded because it goes
                                        // into src.
                                        if (m_Replies[tempi].UserInfo.Avatar.Length > 0)
                                        {
                                            _DisplayText.Append("<img src=\"" + HttpUtility.HtmlAttributeEncode(m_Replies[tempi].UserInfo.Avatar) + "\" border=\"0\" />").Append(Environment.NewLine + "<br/>");
                                        }
                                        else
                                        {
                                            _DisplayText.Append("<br/>").Append(Environment.NewLine);
                                        }
                                    }
                                }
                            }
                        }
                        _DisplayText.Append("	</td>").Append(Environment.NewLine);
                        _DisplayText.Append("	<td valign=\"top\" class=\"message\">").Append(Environment.NewLine);
                        _DisplayText.Append("		" + m_Replies[tempi].Description + "<br />").Append(Environment.NewLine);
                        // Only attachments whose DoesExist is true are listed. They are collected
                        // in outFlag first, so a reply whose attachments are all missing shows no
                        // "File Attachment(s)" heading.
                        if (m_Replies[tempi].FileAttachments != null && m_Replies[tempi].FileAttachments.Length > 0)
                        {
                            string outFlag = "";
                            for (int j = 0; j < m_Replies[tempi].FileAttachments.Length; j++)
                            {
                                if (m_Replies[tempi].FileAttachments[j].DoesExist)
                                {
                                    // The icon folder here differs from the other links. With no
                                    // theme and a non-empty StyleSheet, it uses that sheet's
                                    // folder under SitePath. If StyleSheet is empty, or the try
                                    // fails, it uses ApplicationPath + "/threadeddisc/themes/".
                                    // The try fails when GetDirectoryName throws or returns null,
                                    // which makes the Length read throw.
                                    string AppImgPath = "";
                                    string AppImgPath2 = this.GetTheme();
                                    if (AppImgPath2.Length <= 0)
                                    {
                                        if (_Board.StyleSheet != "")
                                        {
                                            try
                                            {
                                                AppImgPath2 = System.IO.Path.GetDirectoryName(_Board.StyleSheet);
                                                if (AppImgPath2.Length > 0)
                                                {
                                                    AppImgPath2 = AppImgPath2.Replace("\\", "/");
                                                    AppImgPath2 = AppImgPath2 + "/";
                                                }
                                                AppImgPath = Connection.api.SitePath + AppImgPath2;
                                            }
                                            catch
                                            {
                                                AppImgPath = this.Connection.api.ApplicationPath + "/threadeddisc/themes/";
                                            }
                                        }
                                        else
                                        {
                                            AppImgPath = this.Connection.api.ApplicationPath + "/threadeddisc/themes/";
                                        }
                                    }
                                    else
                                    {
                                        AppImgPath = AppImgPath2;
                                    }
                                    // Each entry has an icon, a link that opens in a new window
                                    // with an encoded path and name, and the raw FileSize followed
                                    // by "bytes".
                                    outFlag = outFlag + "		<img border='0' src='" + AppImgPath + "icon_file.gif'> <a href=\"" + HttpUtility.HtmlAttributeEncode(m_Replies[tempi].FileAttachments[j].Filepath) + "\" target=\"_blank\" class=\"ekattachment\">" + HttpUtility.HtmlEncode(m_Replies[tempi].FileAttachments[j].Filename) + "</a> <span class='attachinfo'>(" + m_Replies[tempi].FileAttachments[j].FileSize.ToString() + " bytes)</span><br/>" + Environment.NewLine;
                                }
                            }
                            if (outFlag.Length > 0)
                            {
                                outFlag = "		<span class=\"ekattachments\">File Attachment(s):</span><br/>" + Environment.NewLine + outFlag + "		<br/>" + Environment.NewLine;
                                _DisplayText.Append(outFlag);
                            }
                        }
                        _DisplayText.Append("	</td>").Append(Environment.NewLine);
                        _DisplayText.Append("</tr>").Append(Environment.NewLine);
                        _DisplayText.Append("<tr class=\"postfooter\">").Append(Environment.NewLine);
                        _DisplayText.Append("	<td class=\"small\" colspan='2'>").Append(Environment.NewLine);
						// RawUrl keeps the query string, so this link stays on the same page and
						// only jumps to the ektopheader anchor.
						_DisplayText.Append("		<a href=\"" + HttpUtility.HtmlAttributeEncode(HttpContext.Current.Request.RawUrl) + "#ektopheader\">").Append(Connection.api.EkMsgRef.GetMessageForLanguage("lbl backtotop", LanguageID)).Append("</a>").Append(Environment.NewLine);
                        _DisplayText.Append("	</td>").Append(Environment.NewLine);
                        _DisplayText.Append("	<td class=\"postfooter\">").Append(Environment.NewLine);
                        _DisplayText.Append("		<table border=\"0\" cellpadding=\"0\" cellspacing=\"0\" width=\"100%\">").Append(Environment.NewLine);
                        _DisplayText.Append("		<tr>").Append(Environment.NewLine);
                        _DisplayText.Append("			<td>").Append(Environment.NewLine);
                        if (type != "results" && type != "postreply" && type != "postreply")
                        {
                            // This uses the same rule as the top post-reply button, but the link
                            // also passes this reply's TaskID as m.
                            if (this.Connection.api.IsAdmin() || (!ForumLocked && (!_Board.RequireAuthentication || this.Connection.RequestInformationRef.RedirectToLoginURL.Length > 0 || (this.security_data != null && this.security_data.IsReadOnlyLib))))
                            {
                                string AppImgPath = this.GetTheme();
                                if (AppImgPath.Length <= 0)
                                {
                                    AppImgPath = BoardStyleSheetFolder();
                                    if (AppImgPath.Length > 0)
                                    {
                                        AppImgPath = AppImgPath.Replace("\\", "/");
                                        AppImgPath = AppImgPath + "/";
                                    }
                                    AppImgPath = this.Connection.api.SitePath + AppImgPath;
                                }
                                _DisplayText.Append("   \t\t<a title=\"").Append(Connection.api.EkMsgRef.GetMessageForLanguage("lbl post reply", LanguageID)).Append("\" class=\"imagelink\" href=\"").Append(Context.Request.ServerVariables["URL"]).Append("?").Append(_dynamicGroupParam).Append("=postmessage&").Append(_dynamicThreadParam).Append("=").Append(_topicID.ToString()).Append("&m=").Append(m_Replies[tempi].TaskID.ToString()).Append("\"><img align=\"middle\" alt=\"\" src='" + AppImgPath + "b_post_reply.png'/></a>").Append(Environment.NewLine);
                            }
                        }
                        // The report link needs the normal view, a positive user ID and a
                        // completed reply, so pending replies never offer it.
                        if (type != "results" && type != "postreply" && this.Connection.UserID() > 0)
                        {
                            if (m_Replies[tempi].State == ((int)Jallavik.Cms.Common.EkEnumeration.TaskState.Completed).ToString())
                            {
                                string AppImgPath = this.GetTheme();
                                if (AppImgPath.Length <= 0)
                                {
                                    AppImgPath = BoardStyleSheetFolder();
                                    if (AppImgPath.Length > 0)
                                    {
                                        AppImgPath = AppImgPath.Replace("\\", "/");
                                        AppImgPath = AppImgPath + "/";
                                    }
                                    AppImgPath = this.Connection.api.SitePath + AppImgPath;
                                }
                                _DisplayText.Append("		    <a title=\"").Append(Connection.api.EkMsgRef.GetMessageForLanguage("lbl report post", LanguageID)).Append("\" class=\"imagelink\" href=\"").Append(Context.Request.ServerVariables["URL"]).Append("?").Append(_dynamicGroupParam).Append("=reportmessage&m=").Append(m_Replies[tempi].TaskID.ToString()).Append("\"><img align=\"middle\" alt=\"\" src='" + AppImgPath + "b_ReportPost.png'/></a>").Append(Environment.NewLine);
                            }
                        }
                        _DisplayText.Append("			</td>").Append(Environment.NewLine);
                        _DisplayText.Append("			<td align=\"right\"><span class='smallfont'>");
                        // Only admins and holders of CanAddToImageLib see the stored CommentURI,
                        // shown under the localised "lbl ip" label.
                        if (this.Connection.api.IsAdmin() || (this.security_data != null && this.security_data.CanAddToImageLib == true))
                        {
                            _DisplayText.Append("<b>").Append(this.Connection.api.EkMsgRef.GetMessageForLanguage("lbl ip", LanguageID)).Append(":</b> ").Append(m_Replies[tempi].CommentURI);
                        }
                        _DisplayText.Append("</span></td>").Append(Environment.NewLine);
                        _DisplayText.Append("").Append(Environment.NewLine);
                        _DisplayText.Append("		</tr>").Append(Environment.NewLine);
                        _DisplayText.Append("		</table>").Append(Environment.NewLine);
                        _DisplayText.Append("	</td>").Append(Environment.NewLine);
                        _DisplayText.Append("</tr>").Append(Environment.NewLine);
                        // A spacer row five pixels high separates one reply block from the next.
                        _DisplayText.Append("<tr class=\"postsep\"><td colspan=\"3\" style=\"height:5px\"></td></tr>").Append(Environment.NewLine);
                    }
                }
            }
			// This closes the content table opened before the caption; every reply row above sits
			// inside it.
			_DisplayText.Append("</table>").Append(Environment.NewLine);
		}
        /// <summary>The folder of the board's style sheet, or "" when it has none.</summary>
        private string BoardStyleSheetFolder()
        {
            // Both a null or empty StyleSheet and a path whose GetDirectoryName is null give "".
            // For example, "css/forum/site.css" gives the folder part, which on Windows uses
            // backslashes; that is why callers replace them with slashes.
            return string.IsNullOrEmpty(_Board.StyleSheet) ? "" : (System.IO.Path.GetDirectoryName(_Board.StyleSheet) ?? "");
        }
        /// <summary>
        /// The result is true when the user is logged in with a positive ID, or when the user is
        /// not logged in but UserID is exactly 1. Every other case, such as logged in with ID 0,
        /// returns false.
        /// </summary>
        private bool UserLoggedIn()
        {
            bool userLogin = false;
            if (this.Connection.IsLoggedIn() && this.Connection.UserID() > 0)
            {
                userLogin = true;
            }
            else if (!this.Connection.IsLoggedIn() && this.Connection.UserID() == 1)
            {
                userLogin = true;
            }
            return userLogin;
        }
        #endregion
    }
}
