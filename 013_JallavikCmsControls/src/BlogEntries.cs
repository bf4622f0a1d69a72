/*
 * Renders a blog as a web control and gives it other uses: a post editor, comment handling,
 * notification settings, an RSS feed and a data source. Fill runs GetMode, which reads the query
 * string and form into _displaymode, _blogpostid, _DatetoStart and _category. ReadAll then loads
 * the named values that AddDataProp collects in _customparams, passes them to
 * Connection.GetBlogString and turns the returned markup into Text. BuildOutput handles the case
 * where Text is still empty by placing a content editor between two literals. Property setters
 * mark the control dirty, so Fill rebuilds only after a change. GetBlogID decides which blog is
 * shown, and ReadAll, CreateXml, GetRssFeed and CheckForPostback all depend on it. CreateXml turns
 * the BlogData that GetBlogString leaves in _customparams into XML for an XSLT display.
 */
#region using
using System;
using System.ComponentModel;
using System.Collections;
using System.Collections.Specialized;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.Design;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Drawing.Design;
using System.Text;
using Jallavik.Cms.Common;
using System.Xml;
#endregion

#region Namespace
namespace Jallavik.Cms.Controls
{
	#region Properties
	/// <summary>
	/// Displays blog results
	/// </summary>
	[DefaultProperty("BlogID"),
	 ToolboxData("<{0}:BlogEntries runat=server></{0}:BlogEntries>")]
	public class BlogEntries : EkXsltBase, IEnumerator, IEnumerable, IListSource, IDataSource
	{
		#region Properties
		#region Text & Data Definitions
		/// <summary>
		///  Gets or sets the Xslt used to display the blog results.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		Description("The Xslt to use to render the Control (optional)."),
		TypeConverter(typeof(XsltBlogTypeConverter)),
		DefaultValue("ecmBlog")]
		public override string DisplayXslt
		{
			get
			{
				return _DisplayXslt;
			}
			set
			{
				// Only a real change marks the control dirty, so assigning the same XSLT again
				// does not make the next Fill rebuild the output.
				if (_DisplayXslt != value)
				{
					this.SetDirty();
					this._DisplayXslt = value;
					DesignTimeFill();
				}
			}
		}
		#endregion

		#region User Definitions
        /// <summary>
        /// Gets or sets the UserID displayed by this control
        /// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue(0L),
        Description("The ID of the user who owns the blog to be displayed. This is used when the server control displays a user's blog. To display a blog not associated with a user, leave this property set to 0 (zero) and enter the blog's ID in the BlogID property.")]
		public long DefaultUserID
		{
			get
			{
				return _uid;
			}
			set
			{
				// When the user id resolved by GetUserID is positive, GetBlogID shows that user's
				// blog and ignores BlogID; in static mode a value of -1 stands for the user
				// currently logged in.
				if (this._uid != value)
				{
					this._uid = value;
					this.SetDirty();
					DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Gets or sets the QueryString parameter to read a User ID dynamically.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		Description("Gets or sets the QueryString parameter to read a User ID dynamically. Set to \"Use Default\" if you wish to always display the default user's blog (static.)"),
		TypeConverter(typeof(DynamicUserIDTypeConverter)),
		DefaultValue("")]
		public string DynamicUserParameter
		{
			get
			{
				return _dynuidparam;
			}
			set
			{
				// The value is checked by CheckForSpecialChars before it is stored and later used
				// as a query-string key by GetUserIdParameter; unlike most setters here, it does
				// not mark the control dirty.
				CheckForSpecialChars("DynamicUserParameter", value);
				_dynuidparam = value;
			}
		}

		/// <summary>
		/// Gets or sets the BlogID of the Blog to display
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue(0L),
		Description("The ID of the blog to display when the blog is not associated with a specific user. To display a blog associated with a user, leave this property set to 0 (zero) and enter the user's ID in the DefaultUserID property."),
		Editor(typeof(DefaultBlogIDUITypeEditor), typeof(UITypeEditor))]
		public long BlogID
		{
			get
			{
				return _blogid;
			}
			set
			{
				// BlogID is used only when GetUserID is zero or less, either directly in static
				// mode or as the fallback when the dynamic query-string value is missing or zero.
				if (this._blogid != value)
				{
					this._blogid = value;
					this.SetDirty();
					DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Maximum result to return
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue(-3),
		Description("The maximum number of posts to show. If set to zero, there is no limit. If -1, all posts for the day are shown. If -2, all post for the month are shown. If set to -3, the control uses the # of Post Visible setting in the Workarea.")]
		public int MaxResults
		{
			get
			{
				return _MaxNumber;
			}
			set
			{
				// Day can replace this value for one request: a blogday/blogmonth/blogyear request
				// sets _MaxNumber to -1, a month and year sets -2, and a year alone sets -4.
				if (this._MaxNumber != value)
				{
					this._MaxNumber = value;
					this.SetDirty();
					DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Determines if HTML mode is allowed for the JavascriptEditor.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue(true),
		Description("Determines if HTML mode is allowed for the Javascript Editor. True enables HTML mode."),
		Obsolete("JavaScriptEditor has been deprecated. Instead control is using CMS400WebEditor.")]
		public bool JavascriptEditorHTMLMode
		{
			get
			{
				return _jsehtml;
			}
			set
			{
				_jsehtml = value;
			}
		}

		/// <summary>
		/// Determines the vertical size of the editor
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue(400),
		Description("The pixel height for the Editor.")]
		public int EditorHeight
		{
			get
			{
				return _jseheight;
			}
			set
			{
				_jseheight = value;
			}
		}

		/// <summary>
		/// Determines the horizontal size of the editor
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue(625),
		Description("The pixel width for the Editor.")]
		public int EditorWidth
		{
			get
			{
				return _jsewidth;
			}
			set
			{
				_jsewidth = value;
			}
		}

		/// <summary>
		/// Determines the date to start displaying blog postings at
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		Description("The Date from which to get posts.")]
		public System.DateTime DateToStart
		{
			get
			{
				return _DatetoStart;
			}
			set
			{
				// Dateset is raised even when the date does not change, so Day falls back to
				// DateToStart instead of the current time. Only the date part is compared, so a
				// new time on the same day is not stored.
				Dateset = true;
				if (this._DatetoStart.Date != value.Date)
				{
					this._DatetoStart = value;
					this.SetDirty();
					DesignTimeFill();
				}
				
			}
		}

		/// <summary>
		/// Gets or sets whether to show the header
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue(true),
		Description("Shows the title and tagline when set to True.")]
		public bool ShowHeader
		{
			get
			{
				return _ShowTitle;
			}
			set
			{
				if (this._ShowTitle != value)
				{
					this._ShowTitle = value;
					this.SetDirty();
					DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Gets or sets the QueryString parameter to read a single post dynamically.
		/// </summary>
        [Bindable(true),
		Category("Jallavik"),
		DefaultValue("id"),
		TypeConverter(typeof(DynamicContentIDTypeConverter)),
		Description("Checks the QueryString for this value and replaces the blog with that post when specified.")]
		public string BlogPostParameter
		{
			get
			{
				return _PostParameter;
			}
			set
			{
				// GetPostParameter reads this key from the query string; when it is "id", an
				// "ekfrm" value is read first.
				_PostParameter = value;
			}
		}

        /// <summary>
		/// Gets or sets the QueryString parameter to read a Blog ID dynamically.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		Description("Gets or sets the QueryString parameter to read a Blog ID dynamically. Set to \"Use Default\" if you wish to always display the default blog (static.)"),
		TypeConverter(typeof(DynamicContentIDTypeConverter)),
		DefaultValue("blogid")]
		public string DynamicParameter
		{
			get
			{
				return _DynamicParameter;
			}
			set
			{
				// An empty value, or the converter's second standard value, makes the Static
				// property true, so the query string is no longer read for a blog or user id.
				CheckForSpecialChars("Dynamic Parameter", value);
				_DynamicParameter = value;
			}
		}

		/// <summary>
		/// Gets or sets the server control’s data cache interval.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300."),
		DefaultValue(0)]
		public double CacheInterval
		{
			get
			{
				return m_nCacheInterval;
			}
			set
			{
				// No dirty flag is set here; the value reaches GetBlogString through the
				// "CacheInterval" data property in ReadAll.
				if (this.m_nCacheInterval != value)
				{
					m_nCacheInterval = value;
				}
			}
		}


        /// <summary>
        /// Passed as the last argument of every GetBlogString call in ReadAll.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.BlogStartDateRange _BlogStartDateType;

        /// <summary>
        /// Determines the date to start displaying blog postings at
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        Description("Sets the start date of the blog post from the current date."),
        DefaultValue(0)]
        public Jallavik.Cms.Common.EkEnumeration.BlogStartDateRange BlogStartDateRange
        {
            get
            {
                return _BlogStartDateType;
            }
            set
            {
                // Stored without marking the control dirty, so a change takes effect on the next
                // fill that is triggered some other way.
                _BlogStartDateType = value;
            }
        }

		#region RSSSection

		/// <summary>
		/// Returns the blog's RSS feed
		/// </summary>
		/// <returns>The feed as RDF XML</returns>
		public string GetRssFeed()
		{
            Cms.BlogData cTemplateData;
            StringBuilder RssFeed;
            string HTTPHostServerVariable;
			
			HTTPHostServerVariable = HttpContext.Current.Request.Url.Scheme + "://";

            // When no blog id resolves, cTemplateData stays null and the feed is only the XML
            // declaration with an empty rdf:RDF root.
            if (this.GetBlogID > 0)
            {
                // The start date is passed as month/day/year with no zero padding; month 3, day 7
                // and year Y give "3/7/Y". The language is OriginalLanguageId when it is positive,
                // otherwise _LanguageID.
                cTemplateData = (BlogData)Connection.GetBlog(this.GetBlogID, _DatetoStart.Month.ToString() + "/" + _DatetoStart.Day.ToString() + "/" + _DatetoStart.Year.ToString(), _MaxNumber, ((CommonApi.Current.OriginalLanguageId > 0) ? CommonApi.Current.OriginalLanguageId : _LanguageID));
            }
            else
            {
                cTemplateData = null;
            }
			RssFeed = new StringBuilder();

			RssFeed.Append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>" + System.Environment.NewLine);
			RssFeed.Append("<rdf:RDF xmlns:rdf=\"http://www.w3.org/1999/02/22-rdf-syntax-ns#\" xmlns:dc=\"http://purl.org/dc/elements/1.1/\" xmlns=\"http://purl.org/rss/1.0/\" xmlns:l=\"http://purl.org/rss/1.0/modules/link/\" xmlns:content=\"http://purl.org/rss/1.0/modules/content/\">" + System.Environment.NewLine);
			RssFeed.Append(" <!-- Generated by Jallavik CMS400.NET -->" + System.Environment.NewLine);

            if (cTemplateData != null)
            {
                // The channel's rdf:about and link are both built from scheme, HTTP_HOST, the site
                // path, the blog's template file and "?blogid=" plus the blog id.
                RssFeed.Append(" <channel rdf:about=\"" + HTTPHostServerVariable + Context.Request.ServerVariables["HTTP_HOST"] + Connection.api.SitePath + cTemplateData.TemplateFileName + "?blogid=" + cTemplateData.Id + "\">" + System.Environment.NewLine);
                RssFeed.Append("  <title>" + cTemplateData.Title + "</title>" + System.Environment.NewLine);
                RssFeed.Append("  <link>" + HTTPHostServerVariable + Context.Request.ServerVariables["HTTP_HOST"] + Connection.api.SitePath + cTemplateData.TemplateFileName + "?blogid=" + cTemplateData.Id + "</link>" + System.Environment.NewLine);
                RssFeed.Append("  <description>" + cTemplateData.Description + "</description>" + System.Environment.NewLine);
                // The channel date is the current UTC date plus the time of day in the invariant
                // "c" format, with a literal Z suffix.
                RssFeed.Append("  <dc:date>" + System.DateTime.UtcNow.ToString("yyyy-MM-dd") + "T" + System.DateTime.UtcNow.TimeOfDay.ToString("c") + "Z</dc:date>" + System.Environment.NewLine);
                RssFeed.Append("  <dc:language>en-US</dc:language>" + System.Environment.NewLine);
                RssFeed.Append("  <items>" + System.Environment.NewLine);
                RssFeed.Append("   <rdf:Seq>" + System.Environment.NewLine);

                // Two passes run over the same Content array. This first pass lists each post in
                // the channel's rdf:Seq, and the second pass writes one item element per post;
                // both build the quick link the same way.
                for (int i = 0; i < cTemplateData.Content.Length; i++)
                {
                    string quickLink = cTemplateData.Content[i].QuickLink;
                    // A blogid is appended only if the link lacks one. "/blog.aspx?id=5" with blog
                    // 12 becomes "/blog.aspx?id=5&blogid=12", while "/post/5" becomes
                    // "/post/5?blogid=12".
                    if (quickLink.ToLowerInvariant().IndexOf("blogid=") == -1)
                    {
                        if (quickLink.ToLower().IndexOf(".aspx?") > -1)
                        {
                            quickLink += "&blogid=" + GetBlogID;
                        }
                        else
                        {
                            quickLink += "?blogid=" + GetBlogID;
                        }
                    }
                    // HTML-encoding turns each & into &amp;, so the link can sit inside an XML
                    // attribute.
                    quickLink = this.Page.Server.HtmlEncode(quickLink);

                    // Links that already contain a scheme are written as they are; relative ones
                    // get the request scheme and the encoded HTTP_HOST in front.
                    if (quickLink.IndexOf("http://") != -1 || quickLink.IndexOf("https://") != -1)
                    {
                        RssFeed.Append("    <rdf:li rdf:resource=\"" + quickLink + "\" />" + System.Environment.NewLine);
                    }
                    else
                    {
                        RssFeed.Append("    <rdf:li rdf:resource=\"" + HTTPHostServerVariable + Page.Server.HtmlEncode(Context.Request.ServerVariables["HTTP_HOST"]) + quickLink + "\" />" + System.Environment.NewLine);
                    }
                }
                RssFeed.Append("   </rdf:Seq>" + System.Environment.NewLine);
                RssFeed.Append("  </items>" + System.Environment.NewLine);
                RssFeed.Append(" </channel>" + System.Environment.NewLine);

                for (int i = 0; i < cTemplateData.Content.Length; i++)
                {
                    string quickLink = cTemplateData.Content[i].QuickLink;
                    // The same blogid rule as in the first pass, so each item's link carries the
                    // blog id as well.
                    if (quickLink.ToLowerInvariant().IndexOf("blogid=") == -1)
                    {
                        if (quickLink.ToLower().IndexOf(".aspx?") > -1)
                        {
                            quickLink += "&blogid=" + GetBlogID;
                        }
                        else
                        {
                            quickLink += "?blogid=" + GetBlogID;
                        }
                    }
                    quickLink = this.Page.Server.HtmlEncode(quickLink);

                    // HTTPHost is the base used to make links inside the post body absolute. It
                    // starts as the request scheme plus host; when HttpsProtocol is "on" it
                    // switches to https and adds ":" plus HostSSLPort if that port is not empty.
                    string HTTPHost = HTTPHostServerVariable;
                    string cHtml = cTemplateData.Content[i].Html;
                    HTTPHost += Context.Request.ServerVariables["HTTP_HOST"];
                    if (Connection.contentapi.RequestInformationRef.HttpsProtocol.ToLower() == "on")
                    {
                        HTTPHost = "https://";
                        HTTPHost += Context.Request.ServerVariables["HTTP_HOST"];
                        if (Connection.contentapi.RequestInformationRef.HostSSLPort != "")
                        {
                            HTTPHost = HTTPHost + ":" + Connection.contentapi.RequestInformationRef.HostSSLPort;
                        }
                    }

                    if (cHtml.Trim().Length > 0)
                    {
                        cHtml = cHtml.Replace("href=\"" + Connection.contentapi.RequestInformationRef.SitePath, "href=\"" + HTTPHost + Connection.contentapi.RequestInformationRef.SitePath);
                        cHtml = cHtml.Replace("src=\"" + Connection.contentapi.RequestInformationRef.SitePath, "src=\"" + HTTPHost + Connection.contentapi.RequestInformationRef.SitePath);
                    }

                    RssFeed.Append(" <item rdf:about=\"" + quickLink + "\">" + System.Environment.NewLine);
                    RssFeed.Append("  <title>" + cTemplateData.Content[i].Title + "</title>" + System.Environment.NewLine);

                    if (quickLink.IndexOf("http://") != -1 || quickLink.IndexOf("https://") != -1)
                    {
                        RssFeed.Append("  <link>" + quickLink + "</link>" + System.Environment.NewLine);
                    }
                    else
                    {
                        RssFeed.Append("  <link>" + HTTPHostServerVariable + Context.Request.ServerVariables["HTTP_HOST"] + quickLink + "</link>" + System.Environment.NewLine);
                    }
                    // Teaser and body are wrapped in CDATA, while the title and the creator name
                    // are written as they are.
                    RssFeed.Append("  <description><![CDATA[" + cTemplateData.Content[i].Teaser + "]]></description>" + System.Environment.NewLine);
                    RssFeed.Append("  <dc:creator>" + cTemplateData.Content[i].CreatorDisplayName + "</dc:creator>" + System.Environment.NewLine);
                    // The creation time is converted from UTC to the user's time zone with
                    // ConvertDateTimeUtcToClient before the date and the "c" time-of-day are
                    // written.
                    System.DateTime dtTemp = EkFunctions.ConvertDateTimeUtcToClient(cTemplateData.Content[i].DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone);
                    RssFeed.Append("  <dc:date>" + dtTemp.ToString("yyyy-MM-dd") + "T" + (Convert.ToDateTime(dtTemp)).TimeOfDay.ToString("c") + "Z</dc:date>" + System.Environment.NewLine);
                    RssFeed.Append("  <content:encoded><![CDATA[" + cHtml + "]]></content:encoded>" + System.Environment.NewLine);

                    RssFeed.Append(" </item>" + System.Environment.NewLine);
                }
            }			
			RssFeed.Append("</rdf:RDF>" + System.Environment.NewLine);
			
			return RssFeed.ToString();
		}
		#endregion
		#endregion
		#endregion

		/// <summary>
		/// The posted body field is named after the editor type. For contentdesigner, or when there
		/// is no editor cookie value, the editor is a child control, so its name carries the
		/// UniqueID and "$" as a prefix; other editors use "content_html" plus ClientID. ReadAll
		/// and CheckForPostback both read the form through this name.
		/// </summary>
		private string GetEditorFieldName()
		{
			if (GetEditorType() == "contentdesigner" || GetEditorType() == "")
				return this.UniqueID + "$" + "content_html" + this.ClientID;
			else
				return "content_html" + this.ClientID;
		}

		/// <summary>
		/// Get the current editortype from the cookie
		/// </summary>
		/// <returns>The editor type in lower case, or an empty string</returns>
		private string GetEditorType()
		{
			// The cookie is read again on every call, and the result is lower-cased only when both
			// the ecm cookie and its "editoroptions" value are present.
			objCookieObject = CommonApiBase.GetEcmCookie();
			if (objCookieObject != null && Connection.api.GetCookieValue("editoroptions") != null)
			{
				return Connection.api.GetCookieValue("editoroptions").ToLower();
			}
			else
			{
				return "";
			}
		}

		/// <summary>
		/// Gets the current user's blog and primes the cache
		/// </summary>
		/// <param name="uid">The user id</param>
		/// <returns>The blog id, or 0 if the user has none</returns>
		private long GetUsersBlogId(long uid)
		{
			// A positive result is cached in _userblogid. Later calls then return the cached id
			// whatever uid they pass. A result of zero or less is not cached, so the lookup is
			// repeated.
			long bIdResult = 0;
			if (_userblogid > 0)
			{
				bIdResult = _userblogid;
			}
			else
			{
				bIdResult = Connection.GetUsersBlogId(uid);
			}
			if (bIdResult > 0)
			{
				_userblogid = bIdResult;
				return bIdResult;
			}
			else
			{
				return 0;
			}
		}

		private void ReadAll()
		{
			#region ReadAll
			// At design time without the web service, nothing is built and _EntriesDisplayText
			// keeps its previous contents.
			if (!CmsConnection.WSExists && this.DesignTime)
			{
				return;
			}
			_EntriesDisplayText = new System.Text.StringBuilder();

			// declare var's
			string entrytext = "";
			string style = "";
			string blogstyle = "";

			if (!this.DesignTime)
			{
				// The request's content language is saved here and written back at the end of this
				// method if it has changed.
				m_LangIDBak = Connection.api.RequestInformationRef.ContentLanguage;
			}
			int i_languageid = LanguageID;
			
			// A LanguageID of -1 means the site's default content language is used.
			if (i_languageid == -1)
			{
				i_languageid = Connection.api.RequestInformationRef.DefaultContentLanguage;
			}

			#region options
            // These values reach GetBlogString through _customparams. AddDataProp replaces any
            // existing key, whereas ShowHeader is added only when absent, so a ShowHeader value
            // already in the table wins.
            AddDataProp("blogentries", true);
            AddDataProp("recentposts", this._numberrecent);
			AddDataProp("dynamicparameter", this.DynamicParameter);
			if (!EkFunctions.DoesKeyExist(_customparams, "ShowHeader"))
			{
				_customparams.Add("ShowHeader", this.ShowHeader);
			}
			#endregion

			// _displaymode comes from GetMode. The default label shares the first section, so any
			// unknown mode renders as the plain blog.
			switch (_displaymode)
			{
				#region Code View
				case "":
				case null:
				case "blog":
				default:
                    //Get Blog
					if (this.DesignTime && GetBlogID == 0)
					{
						entrytext = "Jallavik Blog Control" + System.Environment.NewLine;
						break;
					}

					if (GetBlogID > 0)
					{
						#region Cache options
						// Each mode sends its own CustomCacheKeys value; the plain blog view uses
						// the constant "_blog".
						AddDataProp("CacheInterval", this.CacheInterval);
						AddDataProp("CustomCacheKeys", "_blog");
						#endregion
						//  read the text
						entrytext = Connection.GetBlogString(GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, _urlparams, ref _customparams, i_languageid, this.Page.Header, _BlogStartDateType);
						// An empty string from GetBlogString is treated as a missing blog or an
						// error. _BlogExists is cleared so that CreateXml does not try to fill
						// again, and a message goes into Text.
						if (entrytext == "")
						{
							_BlogExists = false;
							Text = "Either the blog with ID = " + GetBlogID + " doesn't exist or an Error Occured";
						}
					}

					break;
				#endregion

				#region Delete Post
				case "delblogpost":
                    // Delete mode passes the post id read from the query string along with the
                    // "delblogpost" mode string.
                    AddDataProp("postid", _blogpostid);

                    entrytext = Connection.GetBlogString(GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, _urlparams, ref _customparams, i_languageid, this.Page.Header, _BlogStartDateType);
					break;
				#endregion Delete Post

				#region Add, Edit :: addedit
				case "addedit":
					#region setup vars
					string searchfor = "";
					string replaceby = "";
					int catlen = 0;
					#endregion

                    //Check for and handle post
                    bPost = CheckForPostback();

                    // bPost, set by CheckForPostback just above, is true only when a non-empty
                    // title and the editor field were both posted.
                    AddDataProp("postid", _blogpostid);
					AddDataProp("postparameter", this.BlogPostParameter);
					AddDataProp("postback", bPost);

					if (bPost)
					{	
						// The body and title come from fields named with this control's ClientID.
						// The body is HTML-decoded for the ewebeditpro editor or when the hidden
						// ekjseditor field (written by the jseditor branch below) is present, and
						// URL-decoded for contentdesigner.
						searchfor = Context.Request.Form[GetEditorFieldName()].ToString();
						replaceby = Context.Request.Form["ekposttitle_" + this.ClientID].ToString();

						if ("ewebeditpro" == _seditor || Context.Request.Form["ekjseditor"] != null)
						{
							searchfor = Context.Server.HtmlDecode(searchfor);
						}
						else if (GetEditorType() == "contentdesigner" || GetEditorType() == "")
						{
							searchfor = HttpUtility.UrlDecode(searchfor);
						}

						AddDataProp("title", replaceby);
						AddDataProp("contenthtml", searchfor);
						AddDataProp("tags", Context.Request.Form["blogposttags_" + this.ClientID]);
						// Only the presence of the ping-back checkbox field matters; it is sent as
						// 1 or 0.
						if (Context.Request.Form["chkPingBack_" + this.ClientID] != null)
						{
							AddDataProp("pingback", 1);
						}
						else {
							AddDataProp("pingback", 0);
						}
						AddDataProp("trackback", Context.Request.Form["trackback_" + this.ClientID]);

						// Convert.ToInt32 gives 0 for a missing field, and a non-numeric value
						// throws, which ends up in RenderContents' catch.
						catlen = System.Convert.ToInt32(Context.Request.Form["blogpostcatlen_" + this.ClientID]);
						AddDataProp("catlen", catlen);
						string catPrefix = "blogcategories";
						string catSuffix = "_" + this.ClientID;
						// Category fields are named "blogcategories" + index + "_" + ClientID.
						// With ClientID "c1" and catlen 4, "blogcategories3_c1" becomes
						// "category3". "blogcategories03_c1" is skipped because "3" does not match
						// "03" in the round-trip check, and an index above catlen is skipped too.
						foreach (string catKey in Context.Request.Form.AllKeys)
						{
							if (catKey == null || catKey.Length <= catPrefix.Length + catSuffix.Length
								|| !catKey.StartsWith(catPrefix, StringComparison.OrdinalIgnoreCase)
								|| !catKey.EndsWith(catSuffix, StringComparison.OrdinalIgnoreCase))
							{
								continue;
							}
							string catIndex = catKey.Substring(catPrefix.Length, catKey.Length - catPrefix.Length - catSuffix.Length);
							int i;
							if (int.TryParse(catIndex, out i) && i >= 0 && i <= catlen && i.ToString() == catIndex)
							{
								if (Context.Request.Form[catKey] != null)
								{
									AddDataProp("category" + i.ToString(), Context.Request.Form[catKey]);
								}
							}
						}

						if (Context.Request.Form["blogposttaxid_" + this.ClientID] != null)
						{
							AddDataProp("BlogPostTaxonomyIds", Context.Request.Form["blogposttaxid_" + this.ClientID]);
						}
					}
					// GetBlogString runs for both the first display and the postback; only the
					// first display sets up an editor below.
					entrytext = Connection.GetBlogString(GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, _urlparams, ref _customparams, i_languageid, this.Page.Header, _BlogStartDateType);

					if (!bPost)
					{
						#region Editor
						// Find the blog's stylesheet for the editor
						if (entrytext.IndexOf("<!-- style-") > -1)
						{
							blogstyle = entrytext.Substring(entrytext.IndexOf("<!-- style-") + 11, (entrytext.IndexOf("-style -->") - (entrytext.IndexOf("<!-- style-") + 11)));
						}
						else
						{
							// Without a marker, the blog is fetched again so that its StyleSheet
							// can be prefixed with the site path.
							BlogData editorBlog = Connection.GetBlog(GetBlogID, _DatetoStart.ToString(), _MaxNumber, LanguageID);
							if (editorBlog != null)
							{
								blogstyle = Connection.api.SitePath + editorBlog.StyleSheet;
							}
						}

						// Any "contenthtml" value now in _customparams becomes the editor's
						// initial content; on this non-postback path it can only come from
						// GetBlogString or an earlier fill.
						if (_customparams.ContainsKey("contenthtml"))
						{
							searchfor = _customparams["contenthtml"].ToString();
						}

						// An editor is created only when GetBlogString returned the "<!-- editor
						// -->" marker.
						if (entrytext.IndexOf("<!-- editor -->") > -1)
						{
							// The IsReadOnlyLib permission on the blog's folder decides whether
							// the library button is added to the toolbar.
							bool libraryAllowed = Connection.LoadPerm(GetBlogID, "folder").IsReadOnlyLib;

							switch (_seditor)
							{
								// This editor is rendered to a string in place of the marker, with
								// a style block that hides the "#content_html_ContentInfo"
								// element, and the toolbar buttons are appended to its Config
								// inside the text.
								case "ewebeditpro":
									ctlEditor = new HtmlEditor();
									ctlEditor.ShowTitle = false;
									ctlEditor.ShowCMSToolbar = false;
									ctlEditor.ToolbarLevel = "forum";
									ctlEditor.ID = "content_html" + this.ClientID;
									ctlEditor.Width = new Unit(_jsewidth, UnitType.Pixel);
									ctlEditor.Height = new Unit(_jseheight, UnitType.Pixel);
									ctlEditor.Text = searchfor;
									if (libraryAllowed)
									{
										_editortoolbar += ",library";
									}
									entrytext = entrytext.Replace("<!-- editor -->", "<style type=\"text/css\">" + System.Environment.NewLine + "#content_html_ContentInfo" + System.Environment.NewLine + "{" + System.Environment.NewLine + "    display:none;" + System.Environment.NewLine + "}" + System.Environment.NewLine + "</style>" + ctlEditor.ToString());
									entrytext = entrytext.Replace(ctlEditor.Config, ctlEditor.Config + "&toolButtons=" + _editortoolbar);
									entrytext += GetSubmitHandlerScript("");
									break;

								// The hidden ekjseditor input placed in front of the text is what
								// makes the next postback take the HTML-decode branch.
								case "jseditor":
									ftbEditor = new jsEditor();
									ftbEditor.ID = "content_html" + this.ClientID;
									ftbEditor.Width = new Unit(_jsewidth, UnitType.Pixel);
									ftbEditor.Height = new Unit(_jseheight, UnitType.Pixel);
									ftbEditor.ToolbarLayout = "ParagraphMenu,FontFacesMenu,FontSizesMenu,FontForeColorsMenu|Bold,Italic,Underline,Strikethrough;Superscript,Subscript,RemoveFormat|JustifyLeft,JustifyCenter,JustifyRight,JustifyFull;BulletedList,NumberedList,Indent,Outdent;CreateLink,Unlink,InsertRule|Cut,Copy,Paste;Undo,Redo,Print|InsertTable,EditTable;InsertTableRowAfter,InsertTableRowBefore,DeleteTableRow;InsertTableColumnAfter,InsertTableColumnBefore,DeleteTableColumn";
									ftbEditor.Text = searchfor;
									ftbEditor.EnableHtmlMode = _jsehtml;
									ftbEditor.Page = this.Page;
									entrytext = entrytext.Replace("<!-- editor -->", ftbEditor.ToString());
									entrytext = "<input type=\"hidden\" id=\"ekjseditor\" name=\"ekjseditor\" value=\"true\" >" + entrytext;
									entrytext += GetSubmitHandlerScript(System.Environment.NewLine + "         FTB_API['content_html" + this.ClientID + "'].DesignTabClick();");
									break;

								// Any other editor type, including an empty one, is set to
								// "contentdesigner", which is the value BuildOutput checks before
								// adding the editor as a child control.
								default:
									_seditor = "contentdesigner";
									cdEditor = new Jallavik.ContentDesigner.ContentDesigner();
									cdEditor.ID = "content_html" + this.ClientID;
									cdEditor.AllowScripts = false;
									cdEditor.StripAbsoluteAnchorPaths = false;
									cdEditor.StripAbsoluteImagesPaths = false;
									cdEditor.Height = new Unit(_jseheight, UnitType.Pixel);
									cdEditor.Width = new Unit(_jsewidth, UnitType.Pixel);
									cdEditor.ScriptLocation = Connection.api.ApplicationPath + "ContentDesigner/";
									cdEditor.ScriptResourceLocation = Connection.api.ApplicationPath + "java/";
									cdEditor.SkinsPath = Connection.api.ApplicationPath + "csslib/";
									cdEditor.Skin = "Editor";
									cdEditor.ShowSubmitCancelButtons = false;
									cdEditor.SaveInFile = false;
									cdEditor.ShowHtmlMode = _jsehtml;
									cdEditor.ShowPreviewMode = false;
									cdEditor.EnableHtmlIndentation = false;
									cdEditor.Content = searchfor;

									SiteAPI siteApi = new SiteAPI();
									SettingsData siteSettings = siteApi.GetSiteVariables(Connection.api.RequestInformationRef.UserId);
									// Paste filtering comes from the site settings of the current
									// user through MSWordFilterOptions.
									cdEditor.StripFormattingOnPaste = MSWordFilterOptions(siteSettings);

									string toolsParams = "&LibraryAllowed=" + libraryAllowed.ToString();
									bool canModifyImg = Connection.LoadPerm(GetBlogID, "folder").CanAddToImageLib;
									toolsParams += "&CanModifyImg=" + canModifyImg.ToString();
									// Without hyperlink-library permission, the ",linkmenu" entry
									// is removed from the toolbar list.
									if (!Connection.LoadPerm(GetBlogID, "folder").CanAddToHyperlinkLib)
									{
										_editortoolbar = _editortoolbar.Replace(",linkmenu", "");
									}
									if (libraryAllowed)
									{
										_editortoolbar += ",library";
									}
									_editortoolbar += ",WMV";
									cdEditor.LibraryAllowed = libraryAllowed;
									cdEditor.CanModifyImg = canModifyImg;
									// The tools file URL carries the library and image permissions
									// and the toolbar list as query values.
									cdEditor.ToolsFile = Connection.api.ApplicationPath + "ContentDesigner/configurations/InterfaceBlog.aspx?mode=forum" + toolsParams + "&toolButtons=" + _editortoolbar;
									cdEditor.FolderId = GetBlogID;
									if (blogstyle.Length > 0)
									{
										cdEditor.CssFiles = new string[] { blogstyle };
									}

									// The editor is added as a control between the text before and after its marker
									int editorPosition = entrytext.IndexOf("<!-- editor -->");
									// The text is split at the marker into a literal before it and
									// a literal after it; BuildOutput later places the editor
									// between the two. entrytext is cleared, so Text stays empty,
									// and an empty Text is the condition BuildOutput needs.
									litScriptBeforeContentDesigner = new Literal();
									litScriptBeforeContentDesigner.Text = entrytext.Substring(0, editorPosition);
									entrytext = entrytext.Substring(editorPosition + "<!-- editor -->".Length);
									// For this editor the submit check also fetches the editor by
									// an id built from GetCleanUniqueID and ClientID, and blocks
									// the submit with a message when its trimmed content is empty.
									entrytext += GetSubmitHandlerScript(System.Environment.NewLine + " var editor = GetRadEditor('" + GetCleanUniqueID() + "_content_html" + this.ClientID + "')"
										+ System.Environment.NewLine + " var ftext = editor.getContent(\"document\"); "
										+ System.Environment.NewLine + " if (Trim(ftext).length > 0) "
										+ System.Environment.NewLine + "     return true; "
										+ System.Environment.NewLine + " else {"
										+ System.Environment.NewLine + "     alert('" + Connection.contentapi.EkMsgRef.GetMessage("lbl null text message") + "');return false; }");
									litScriptAfterContentDesigner = new Literal();
									litScriptAfterContentDesigner.Text = entrytext;
									entrytext = "";
									break;
							}
						}
						#endregion
					}

					break;
				#endregion Add, Post :: addedit

				#region Blog Notification Functionality
				case "notification":
					// Notification mode sends the object type and id that GetMode read from the
					// query string, plus the page's own postback flag.
					AddDataProp("objecttype", _objecttype);
					AddDataProp("objectid", _objectid);
					AddDataProp("postparameter", this.BlogPostParameter);
					AddDataProp("postback", this.Page.IsPostBack);

					if (this.Page.IsPostBack == true)
					{
                        EkEnumeration.NotificationType watchType = EkEnumeration.NotificationType.None;

						// An "ekunsub" field selects FolderAndContent; otherwise
						// "eknotificationtypes" is parsed by enum name, and a name that does not
						// match throws.
						if (Page.Request.Form["ekunsub"] != null)
						{
                            watchType = EkEnumeration.NotificationType.FolderAndContent;
						}
						else
						{
							if (Page.Request.Form["eknotificationtypes"] != null)
							{
								watchType = (EkEnumeration.NotificationType)Enum.Parse(typeof(EkEnumeration.NotificationType), Page.Request.Form["eknotificationtypes"]);
							}
						}
						// The chosen notification type is sent as its hash code.
						AddDataProp("watch_type", watchType.GetHashCode());
					}


					#region Cache options
                    AddDataProp("CacheInterval", this.CacheInterval);
					// The cache key contains the post parameter, the object type and id, and the
					// postback flag, so a postback gets a separate cache entry.
					AddDataProp("CustomCacheKeys", this.BlogPostParameter + "_" + _objecttype + "_" + _objectid + "_" + this.Page.IsPostBack);
					#endregion
					//  read the text
					entrytext = Connection.GetBlogString(GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, _urlparams, ref _customparams, i_languageid, this.Page.Header, _BlogStartDateType);
					if (entrytext == "")
					{
						_BlogExists = false;
						Text = "Either the blog with ID = " + GetBlogID + " doesn't exist or an Error Occured";
					}

					// A script block returned by GetBlogString through _customparams is registered
					// on the page.
					if (_customparams.ContainsKey("ClientScriptBlock"))
						Jallavik.Cms.API.JS.RegisterJSBlock(this, _customparams["ClientScriptBlock"].ToString(), "setTimeout");

					break;
				#endregion

				#region Display a Post
				case "post":
                    //Implements postback

                    //Check for and handle already-posted comments
                    bPost = CheckForPostback();

					string hiddentext = "";

					// Post mode sends the post id; on a valid comment postback the comment fields
					// from the form are added too.
					AddDataProp("postid", _blogpostid);
					AddDataProp("postparameter", this.BlogPostParameter);
					AddDataProp("postback", bPost);

					if (bPost)
					{
						// Every "~~**~~" in the hidden comment text is turned back into "<" before
						// the message is passed on.
						AddDataProp("message", Page.Request.Form["ekcommenttext_hidden" + this.ClientID].Replace("~~**~~", "<"));
						AddDataProp("displayname", Page.Request.Form["ekcommentname" + this.ClientID]);
						AddDataProp("email", Page.Request.Form["ekcommentemail" + this.ClientID]);
						AddDataProp("url", Page.Request.Form["ekcommenturi" + this.ClientID]);
					}

					#region Cache setup
					AddDataProp("CacheInterval", this.CacheInterval);
					// The cache key combines the postback flag, the parameter name and the post
					// id, such as "False_id_42".
					AddDataProp("CustomCacheKeys", bPost.ToString() + "_" + this.BlogPostParameter + "_" + _blogpostid);
					#endregion

					//read the text
					entrytext = Connection.GetBlogString(GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, _urlparams, ref _customparams, i_languageid, this.Page.Header, _BlogStartDateType);
					if (entrytext == "")
					{
						_BlogExists = false;
						Text = "Either the blog with ID = " + GetBlogID + " doesn't exist or an Error Occured";
					}
					// The redirect marker sends the user to the login page, and the method returns
					// at once without setting Text.
					if (entrytext.IndexOf("<!-- redirect -->") > -1)
					{
						RedirectToLoginPage();
						return;
					}
					// The content marker is replaced with the post's HTML. BlogPost is filled
					// first to learn the content type, and form content is rendered through a
					// FormBlock instead.
					if (entrytext.IndexOf("<!-- content -->") > -1)
					{
						//Present blog post

						//Get the HTML
						#region Get HTML
						//Simpler to go through the generic interface and determine the content type
						BlogPost blogpost = new BlogPost();
						blogpost.DefaultContentID = _blogpostid;
						blogpost.Language = this.LanguageID;
						blogpost.Page = Page;
						blogpost.Fill();
						if (EkEnumeration.CMSContentType.Forms == blogpost.EkItem.ContentType)
						{
							FormBlock fBlogPost = new FormBlock();
							fBlogPost.DefaultFormID = _blogpostid;
							fBlogPost.Page = Page;
							fBlogPost.Fill();
							hiddentext = fBlogPost.ToString();
						}
						else
						{
							hiddentext = blogpost.ToString();
						}
						if (entrytext == String.Empty)
						{
							hiddentext = "&nbsp;";
						}
						entrytext = entrytext.Replace("<!-- content -->", hiddentext);
						#endregion Get HTML
					}
					break;
				#endregion Post

				#region Category
				case "category":
					AddDataProp("category", _category);
					#region Cache
                    AddDataProp("CacheInterval", CacheInterval);
					AddDataProp("CustomCacheKeys", _category);
					#endregion
					//  read the text
					entrytext = Connection.GetBlogString(GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, _urlparams, ref _customparams, i_languageid, this.Page.Header, _BlogStartDateType);
					if (entrytext == "")
					{
						_BlogExists = false;
						Text = "Either the blog with ID = " + GetBlogID + " doesn't exist or an Error Occured";
					}
					break;
				#endregion
			}

			#region Additional Cleanup
			// GetBlogString can leave the loaded BlogData in _customparams; it is kept in _Blog,
			// and CreateXml builds the XML from it.
			if (_customparams.ContainsKey("BlogData"))
			{
				this._Blog = (BlogData)_customparams["BlogData"];
			}

			// Setup the CSS
			style = "";
			// Use the blog's stylesheet found for the editor first
			if (blogstyle.Length > 0)
			{
				// A stylesheet found earlier for the editor takes precedence over a style marker
				// in the final text.
				style = blogstyle;

			}
			else if (entrytext.IndexOf("<!-- style-") > -1)
			{
				style = entrytext.Substring(entrytext.IndexOf("<!-- style-") + 11, (entrytext.IndexOf("-style -->") - (entrytext.IndexOf("<!-- style-") + 11)));
			}

			if (!this.DesignTime)
			{
				if (style != "")
				{
					// The stylesheet is registered only at run time and only when a path was
					// found.
					RegisterCSS(style, "blog", "");
				}
			}

			_EntriesDisplayText.Append(entrytext);

			// The XSLT path applies only to the blog, post and category modes, and only when
			// DisplayXslt is not "", "None" or "ecmBlog" (compared case-insensitively). Any
			// message already in Text stays in front of the transformed output.
			if (_displaymode == "" || _displaymode == "post" || _displaymode == "category" || _displaymode == "blog")
			{
				if (this.DisplayXslt != "" && this.DisplayXslt != "None" && this.DisplayXslt.ToLower() != "ecmBlog".ToLower())
				{
					CreateXml();
					this.Text = Text + this.GetDisplayString();
				}
				else
				{
					this.Text = _EntriesDisplayText.ToString();
				}
			}
			else
			{
				this.Text = _EntriesDisplayText.ToString();
			}

			// Restores the content language id
			if (!this.DesignTime && m_LangIDBak != Connection.api.RequestInformationRef.ContentLanguage)
			{
				Connection.api.RequestInformationRef.ContentLanguage = m_LangIDBak;
			}
			#endregion

			#endregion
		}

		#region Fill, Wrap, RenderContents, BuildOutput

		/// <summary>
		/// Reads the content and assembles the output
		/// </summary>
		public override void  Fill()
		{
			// Work happens only while the control is dirty and CallBackCheck passes; SetClean
			// afterwards makes further calls do nothing until a setter marks the control dirty
			// again.
			if (Dirty && CallBackCheck())
			{
				_FillCount++;
				// Get the URI data
				this.GetMode();

				// Fill the text
				ReadAll();

				// Build the output
				BuildOutput();

				SetClean();
			}
		}

		/// <summary>
		/// Wraps the HTML in the toolbar menu only at run time and outside preview mode; any
		/// failure while building the toolbar returns the HTML unwrapped.
		/// </summary>
		public override string Wrap(string Html)
		{
			if (this.RunTime)
			{
				if (!Connection.api.CmsPreview)
				{
					try
					{
						//  tool bar
						ToolBar.EkWebMenu e = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
						e.MenuContent.Append(Html);

						e.ObjectInformation.ObjectPath = _displaymode;
						e.ObjectInformation.FolderId = this.GetBlogID;
						e.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
						// The toolbar is told the display mode, the resolved blog id, the current
						// content language and that it is showing blog entries.
						e.DisplayType.DisplayType = e.DisplayType.BlogEntries;

						return e.Render().ToString();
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
			else
			{
				return Html;
			}
		}

		protected override void RenderContents(HtmlTextWriter writer)
		{
            try
            {
                // Whether Text was empty before Fill is remembered, so that ClearText is called
                // after the Text produced by this render has been written.
                bool clearText = false;
                if (Text.Trim() == string.Empty)
                {
                    clearText = true;
                }
                Fill();

                if (!Hide)
                {
                    if (this.WrapMe == true)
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
                    // A hidden control writes only the design-time placeholder with the blog id.
                    writer.Write(DesignTimeParse("Blog[BlogID = " + _blogid.ToString() + "]"));
                }
                if (clearText)
                {
                    ClearText();
                }

                // The base call renders child controls, which for the content designer are the two
                // literals and the editor added by BuildOutput.
                base.RenderContents(writer);
            }
            catch (Exception Ex)
            {
                // Any error while filling or rendering writes ErrorNotice instead of the blog and
                // keeps the exception text in _Error.
                writer.Write(ErrorNotice);
                _Error = Ex.ToString();
            }
		}

		protected override void BuildOutput()
		{
			// BuildOutput acts only when ReadAll left Text empty, which is what happens on the
			// content designer path.
			if (this.Text.Trim() == String.Empty)
			{
				try
				{
                    string newText = _EntriesDisplayText.ToString();
                    if (newText.Trim() != String.Empty)
                    {
                        this.Text = newText;
                    }

					if (this.RunTime)
					{
						if ("contentdesigner" == _seditor || "" == _seditor)
						{
							// All three parts must exist; the child controls are cleared first so
							// that the literal, editor, literal order is not added twice.
							if (litScriptBeforeContentDesigner != null && cdEditor != null && litScriptAfterContentDesigner != null)
							{
								this.Controls.Clear();
								this.Controls.Add(litScriptBeforeContentDesigner);
								this.Controls.Add(cdEditor);
								this.Controls.Add(litScriptAfterContentDesigner);
							}
						}
					}
					else
					{
                        // At design time an empty result is replaced by a placeholder showing the
                        // blog id.
                        if (newText.Trim() != String.Empty)
                        {
                            this.Text = newText;
                        }
                        else
                        {
                            this.Text = DesignTimeParse("Blog[BlogID = " + _blogid.ToString() + "]");
                        }
					}
				}
                catch (Cms.WsDneException )
				{
                    // A missing web service or a null reference shows the plain placeholder; any
                    // other error adds "- Error" and stores the details.
                    Text = DesignTimeParse("Blog[BlogID = " + _blogid.ToString() + "]");
				}
				catch (System.NullReferenceException)
				{
					Text = DesignTimeParse("Blog[BlogID = " + _blogid.ToString() + "]");
				}
				catch (System.Exception Ex)
				{
					Text = DesignTimeParse("Blog[BlogID = " + _blogid.ToString() + "] - Error");
					_Error = Ex.ToString();
				}
			}
		}

		/// <summary>
		/// Returns the same markup RenderContents writes when the control is not hidden: Text,
		/// wrapped in the toolbar when WrapMe is set.
		/// </summary>
		public override string ToString()
		{
			if (this.WrapMe == true)
			{
				return this.Wrap(this.Text);
			}
			else
			{
				return this.Text;
			}
		}
        #endregion

        #region Xml
        protected override void CreateXml()
        {
            // A Fill is started first only at run time, with a positive blog id, no BlogData yet,
            // no earlier CreateXml call and a blog that exists.
            if (!this.DesignTime && this.GetBlogID > 0 && this._Blog == null && !this.HasCalledCreateXml && _BlogExists)
            {
                this.Fill();
            }

            try
            {
                // The XML is built only once: only while _Doc is still empty and the blog has at
                // least one post.
                if (this._Blog != null && this._Blog.Content != null && this._Blog.Content.Length > 0 && _Doc.InnerXml == "" )
                {
                    Jallavik.Cms.BlogPostData[] contents = this._Blog.Content;
                    NormalizeBaseArray(ref contents);
                    System.Text.StringBuilder xmlContents = new System.Text.StringBuilder();
                    xmlContents.Append("<Collection>");
                    bool isnewday = true;
                    DateTime dtnewday = DateTime.UtcNow;
                    DateTime dtmodified;
                    for (int i = 0; i < contents.Length; i++)
                    {
                        #region find new days
			
                        // NewDay marks the first post of each calendar day in the user's time
                        // zone. The first post is always true, and each later one is compared with
                        // the day of the post before it; days 5, 5, 4 give true, false, true.
                        DateTime dt2 = EkFunctions.ConvertDateTimeUtcToClient(contents[i].DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone);

                        if (i == 0)
                        {
                            dtnewday = new DateTime(dt2.Year, dt2.Month, dt2.Day);
                        }
                        else
                        {
                            dtmodified = new DateTime(dtnewday.Year, dtnewday.Month, dtnewday.Day);
                            dtnewday = new DateTime(dt2.Year, dt2.Month, dt2.Day);
                            if (!dtnewday.Equals(dtmodified.Date))
                            {
                                isnewday = true;
                            }
                            else
                            {
                                isnewday = false;
                            }
                        }
                        #endregion

                        xmlContents.Append ("<Content>");
						xmlContents.Append("<ID>" + contents[i].Id + "</ID>");
						xmlContents.Append("<Type>" + contents[i].ContentType + "</Type>");
						xmlContents.Append("<Title>" + contents[i].Title + "</Title>");
						xmlContents.Append("<QuickLink>" + contents[i].QuickLink + "</QuickLink>");
                        // Form and asset posts get an empty Teaser element.
                        if (EkEnumeration.CMSContentType.Forms == contents[i].ContentType || EkEnumeration.CMSContentType.Assets == contents[i].ContentType)
                        {
                            xmlContents.Append("<Teaser></Teaser>");
                        }
                        else
                        {
						    xmlContents.Append("<Teaser>" + contents[i].Teaser + "</Teaser>");
                        }
						// Title, Html, Teaser, Comment and Tags are inserted unescaped, unlike the
						// creator and comment fields that go through xmlSafe. Markup that is not
						// well-formed makes InnerXml throw; only the message is kept in _Error,
						// and _Doc stays empty.
						xmlContents.Append("<Html>" + contents[i].Html + "</Html>");
						xmlContents.Append("<StartDate>" + EkFunctions.ConvertDateTimeUtcToClient(contents[i].StartDate, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</StartDate>");
						xmlContents.Append("<DateModified>" + EkFunctions.ConvertDateTimeUtcToClient(contents[i].DateModified, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateModified>");
						xmlContents.Append("<DateCreated>" +  dt2 + "</DateCreated>");
                        xmlContents.Append("<NewDay>" + isnewday.ToString().ToLowerInvariant() + "</NewDay>");
                        xmlContents.Append("<EntryDate>" + dt2.Date.ToString("MM/dd/yyyy") + "</EntryDate>");
						xmlContents.Append("<EndDate>" + EkFunctions.ConvertDateTimeUtcToClient(contents[i].EndDate, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</EndDate>");
						xmlContents.Append("<LastEditorFname>" + contents[i].LastEditorFname + "</LastEditorFname>");
						xmlContents.Append("<LastEditorLname>" + contents[i].LastEditorLname + "</LastEditorLname>");
						xmlContents.Append("<Hyperlink>" + contents[i].HyperLink + "</Hyperlink>");
						xmlContents.Append("<DisplayStartDate>" + contents[i].DisplayStartDate + "</DisplayStartDate>");
						xmlContents.Append("<FolderID>" + contents[i].FolderId.ToString() + "</FolderID>");
						xmlContents.Append("<ContentStatus>" + contents[i].ContentStatus.ToString() + "</ContentStatus>");
						xmlContents.Append("<Language>" + contents[i].Language.ToString() + "</Language>");
						xmlContents.Append("<DisplayDateModified>" + contents[i].DisplayDateModified + "</DisplayDateModified>");
						xmlContents.Append("<DisplayDateCreated>" + contents[i].DisplayDateCreated + "</DisplayDateCreated>");
						xmlContents.Append("<DisplayEndDate>" + contents[i].DisplayEndDate + "</DisplayEndDate>");
						xmlContents.Append("<EndDateAction>" + contents[i].EndDateAction.ToString() + "</EndDateAction>");
						xmlContents.Append("<Comment>" + contents[i].Comment + "</Comment>");
						xmlContents.Append("<CreatorDisplayname>" + xmlSafe(contents[i].CreatorDisplayName) + "</CreatorDisplayname>");
						xmlContents.Append("<CreatorFname>" +  xmlSafe(contents[i].CreatorFName) + "</CreatorFname>");
						xmlContents.Append("<CreatorLname>" +  xmlSafe(contents[i].CreatorLName) + "</CreatorLname>");

						#region Cats
						xmlContents.Append("<Categories>");
						if (contents[i].Categories != null)
						{
							if (contents[i].Categories.Length > 0)
							{
								for (int x = 0; x < contents[i].Categories.Length; x++)
								{
									if (contents[i].Categories[x].ToString().Length > 0)
									{
										// Empty category entries are skipped, and "~@~@~" inside a
										// category is written as ";".
										xmlContents.Append("<Category><Title>" + contents[i].Categories[x].ToString().Replace("~@~@~", ";") + "</Title></Category>");
									}
								}
							}
						}
						xmlContents.Append("</Categories>");
						#endregion

						xmlContents.Append("<Tags>" + contents[i].Tags + "</Tags>");

						#region Comments
						// Comment elements are written only when the blog enables comments; a post
						// with no comment array gets an empty Comments element and a CommentTotal
						// of 0.
						if (this._Blog.EnableComments)
						{
							xmlContents.Append("<Comments>");
							if (contents[i].Comments != null)
							{
								for (int y = 0; y < contents[i].Comments.Length; y++)
								{
									DateTime dtTemp = EkFunctions.ConvertDateTimeUtcToClient(contents[i].Comments[y].DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone);
									xmlContents.Append("<Comment>");
									xmlContents.Append("<Title>" +  xmlSafe(contents[i].Comments[y].Title) + "</Title>");
									xmlContents.Append("<Message>" +  xmlSafe(contents[i].Comments[y].Message) + "</Message>");
									xmlContents.Append("<DateCreated>" + dtTemp.ToString("MM/dd/yyyy") + "</DateCreated>");
									xmlContents.Append("<DateCreatedExpanded>");
									xmlContents.Append("    <Year>" + dtTemp.Year.ToString() + "</Year>");
									xmlContents.Append("    <Month>" + dtTemp.Month.ToString() + "</Month>");
									xmlContents.Append("    <Day>" + dtTemp.Day.ToString() + "</Day>");
									xmlContents.Append("    <Hour>" + dtTemp.Hour.ToString() + "</Hour>");
									xmlContents.Append("    <Minute>" + dtTemp.Minute.ToString() + "</Minute>");
									xmlContents.Append("    <UniversalTime>" + dtTemp.ToString() + "</UniversalTime>");
									xmlContents.Append("</DateCreatedExpanded>");
									xmlContents.Append("<ID>" + contents[i].Comments[y].ID.ToString() + "</ID>");
									xmlContents.Append("<PostID>" + contents[i].Comments[y].PostID.ToString() + "</PostID>");
									xmlContents.Append("<DisplayName>" +  xmlSafe(contents[i].Comments[y].DisplayName) + "</DisplayName>");
									xmlContents.Append("<Email>" +  xmlSafe(contents[i].Comments[y].Email) + "</Email>");
									xmlContents.Append("<URI>" +  xmlSafe(contents[i].Comments[y].URI) + "</URI>");
									xmlContents.Append("</Comment>");
								}
								xmlContents.Append("</Comments>");
								xmlContents.Append("<CommentTotal>" + contents[i].Comments.Length.ToString() + "</CommentTotal>");
							}
							else
							{
								xmlContents.Append("</Comments>");
								xmlContents.Append("<CommentTotal>0</CommentTotal>");
							}
						}
						#endregion

                        xmlContents.Append("</Content>");
                    }
                    xmlContents.Append("</Collection>");
                   _Doc.InnerXml = xmlContents.ToString();
                }
            }
            catch (Exception Ex)
            {
                _Error = Ex.Message;
            }
            finally
            {
                // The flag is set even after a failure, so the XmlDoc getter does not try to build
                // again.
                this.HasCalledCreateXml = true;
            }
        }

        /// <summary>
        /// Gets or sets the XmlDoc
        /// </summary>
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                // The XML is built on first read; later reads return _Doc as it stands.
                if (!this.HasCalledCreateXml)
                {
                    this.CreateXml();
                }
                return _Doc;
            }
            set
            {
                // Assigning a document marks the control dirty so the next Fill runs again.
                this.SetDirty();
                _Doc = value;
            }
        }

        protected string xmlSafe(string str)
        {
            if (str != null)
            {
                // "&" is replaced first so that the entities added afterwards are not escaped a
                // second time; "a<b & c" becomes "a&lt;b &amp; c". A null input gives an empty
                // string.
                return str.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("'", "&apos;").Replace("\"", "&quot;");
            }
            else
            {
                return "";
            }
        }
        #endregion

        #region Helper Functions
        /// <summary>
		/// Is the URL query informational static.
		/// </summary>
		protected bool Static
		{
			get
			{
				// The second standard value of DynamicContentIDTypeConverter is compared with the
				// trimmed DynamicParameter; either a match or an empty parameter means the query
				// string is not read.
				DynamicContentIDTypeConverter c = new DynamicContentIDTypeConverter();
				TypeConverter.StandardValuesCollection cl = new TypeConverter.StandardValuesCollection(c.GetStandardValues());
				// The second item is the Use Default No Linking:
				if ((cl[1].ToString() == this.DynamicParameter.Trim()) || (this.DynamicParameter.Trim() == string.Empty))
				{
					return true;
				}

				return false;
			}
		}

		/// <summary>
		/// Returns the postid from the Querystring
		/// </summary>
		/// <returns>The post id, or 0</returns>
		private long GetPostParameter()
		{
			try
			{
				// When the parameter name is "id", an "ekfrm" query value takes precedence. A
				// value that is not a number falls into the catch and gives 0.
				if (this.BlogPostParameter.ToLowerInvariant() == "id" && Page.Request.QueryString["ekfrm"] != null)
				{
					return System.Convert.ToInt64(Page.Request.QueryString["ekfrm"]);
				}
				else if (Page.Request.QueryString[this.BlogPostParameter] != null)
				{
					return System.Convert.ToInt64(Page.Request.QueryString[this.BlogPostParameter]);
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
		/// Returns the user id from the Querystring
		/// </summary>
		/// <returns>The user id, or 0</returns>
		private long GetUserIdParameter()
		{
			try
			{
				// A missing key gives 0, and the catch also turns a value that is not a number
				// into 0.
				if (Page.Request.QueryString[this.DynamicUserParameter] != null)
				{
					return System.Convert.ToInt64(Page.Request.QueryString[this.DynamicUserParameter]);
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
		/// Returns the blogid from the Querystring
		/// </summary>
		/// <returns>The blog id, or 0</returns>
		private long GetBlogIdParameter()
		{
			try
			{
				// A missing or non-numeric value gives 0, which GetBlogID treats as "use BlogID".
				if (Page.Request.QueryString[this.DynamicParameter] != null)
				{
					return System.Convert.ToInt64(Page.Request.QueryString[this.DynamicParameter]);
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
		/// Returns the user id to use
		/// </summary>
		protected long GetUserID
		{
			get
			{
				// At design time DefaultUserID is returned as it is. In static mode -1 becomes the
				// current user's id. In dynamic mode a non-zero query value wins, otherwise
				// DefaultUserID is returned, including -1. Static is decided by DynamicParameter,
				// not by DynamicUserParameter.
				if (this.DesignTime)
				{
					return _uid;
				}
				else
				{
					if (Static)
					{
						if (_uid == -1)
						{
							return this.Connection.UserID();
						}
						else
						{
							return _uid;
						}
					}
					else
					{
						 long i = GetUserIdParameter();
						 if (i == 0)
						 {
							 return _uid;
						 }
						 else
						 {
							 return i;
						 }
					}
				}
			}
		}

		/// <summary>
		/// Returns the blogid to use
		/// </summary>
		protected long GetBlogID
		{
			get
			{
				// A positive user id always means that user's blog, through the cached
				// GetUsersBlogId. Otherwise, with DynamicParameter "blogid", "?blogid=7" gives 7
				// and a missing or zero value gives BlogID.
				if (GetUserID > 0)
				{
					return GetUsersBlogId(GetUserID);
				}
				else
				{
					if (this.DesignTime)
					{
						return this.BlogID;
					}
					else
					{
						if (Static)
						{
							return this.BlogID;
						}
						else
						{
							long i = GetBlogIdParameter();
							if (i == 0)
							{
								return this.BlogID;
							}
							else
							{
								return i;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Gets the Mode information from the URL
		/// </summary>
		private void GetMode()
		{
			try
			{
				if (this.DesignTime == false)
				{

					// The editor type is read from the cookie at each fill and decides how ReadAll
					// names, decodes and builds the editor.
					this._seditor = GetEditorType();

                    if (Context.Request.Form["__EVENTTARGET"] != null && Context.Request.Form["__EVENTARGUMENT"] != null && Context.Request.Form["__EVENTTARGET"].Length > 0 && Context.Request.Form["__EVENTARGUMENT"].Length > 0)
					{
                        _DatetoStart = Day();
					}
					else
					{
						_DatetoStart = Day();
					}

					// The page URL and the query string are kept for GetBlogString, which receives
					// them as _urlpath and _urlparams.
					_urlpath = Context.Request.ServerVariables["URL"];

					if (Context.Request.QueryString != null)
					{
						_urlparams = Context.Request.QueryString;
					}

					this._blogpostid = this.GetPostParameter();

					// A "g" parameter has precedence over everything else. Only a value equal to
					// this control's ClientID plus "delblogpost" (ignoring case) selects delete
					// mode, so other blog controls on the page ignore it. "addedit" and
					// "notification" select those modes, and anything else selects the blog view.
					if (Page.Request.QueryString["g"] != null)
					{
						if (Page.Request.QueryString["g"].ToString().ToLower() == (this.ClientID + "delblogpost").ToLower())
						{
							this._displaymode = "delblogpost";
						}
						else
						{
							switch (Page.Request.QueryString["g"].ToString().ToLower())
							{
								case "addedit":
									_displaymode = "addedit";
									break;
								case "notification":
									_displaymode = "notification";
									if (Page.Request.QueryString["objectid"] != null && Page.Request.QueryString["objecttype"] != null)
									{
										// A non-numeric objectid throws and falls into the catch
										// below. An unknown objecttype leaves _objecttype at its
										// last value, which starts as Blog.
										_objectid = System.Convert.ToInt64(Page.Request.QueryString["objectid"]);
										switch (Page.Request.QueryString["objecttype"].ToString().ToLower())
										{
											case "blog":
												_objecttype = EkEnumeration.CMSObjectTypes.Blog;
												break;
											case "blogpost":
												_objecttype = EkEnumeration.CMSObjectTypes.BlogPost;
												break;
										}

									}
									break;
								default:
									_displaymode = "";
									break;
							}
						}
					}
					else if (_blogpostid > 0)
					{
						// Without "g", a positive post id shows that post, then a "category" value
						// selects category mode, and otherwise the blog is shown.
						_displaymode = "post";
					}
					else if (Page.Request.QueryString["category"] != null)
					{
						_displaymode = "category";
						_category = (Page.Request.QueryString["category"].ToString());
					}
					else
					{
						_displaymode = "";
					}
				}
				else
				{
					// Defaults to Blog
					_displaymode = "";
				}
			}
			catch (Exception Ex)
			{
				// A failure here puts the error placeholder into Text and keeps the exception text
				// in _Error.
				Text = DesignTimeParse("Blog[BlogID = " + _blogid.ToString() + "] - Error");
				_Error = Ex.ToString();
			}
		}

		#region NewDate
		// Get date input from the post querystring
		// Sets max number of entries to display
		private System.DateTime Day()
		{
			DateTime dResultTime;
			// Request.Params covers the query string, the form, cookies and server variables. Day,
			// month and year give that date and a limit of -1. Month and year give the last day of
			// that month (February in a leap year gives 29) and -2. A year alone gives December 31
			// and -4. Invalid numbers return the current UTC time and leave _MaxNumber unchanged.
			if ((! (this.Context.Request.Params["blogday"] == null)) && (this.Context.Request.Params["blogmonth"] != null) && (this.Context.Request.Params["blogyear"] != null))
			{
				try
				{
					dResultTime = new DateTime(System.Convert.ToInt32(this.Context.Request.Params["blogyear"]), System.Convert.ToInt32(this.Context.Request.Params["blogmonth"]), System.Convert.ToInt32(this.Context.Request.Params["blogday"]));
					_MaxNumber = -1;
					return dResultTime;
				}
				catch
				{
					return System.DateTime.UtcNow;
				}
			}
			else if ((! (this.Context.Request.Params["blogmonth"] == null)) && (this.Context.Request.Params["blogyear"] != null))
			{
				try
				{
					int year = System.Convert.ToInt32(this.Context.Request.Params["blogyear"]);
					int month = System.Convert.ToInt32(this.Context.Request.Params["blogmonth"]);
					dResultTime = new DateTime(year, month, DateTime.DaysInMonth(year, month));
					_MaxNumber = -2;
					return dResultTime;
				}
				catch
				{
					return System.DateTime.UtcNow;
				}
			}
			else if ((! (this.Context.Request.Params["blogyear"] == null)))
			{
				try
				{
					int year = System.Convert.ToInt32(this.Context.Request.Params["blogyear"]);
					int month = 12;
					dResultTime = new DateTime(year, month, DateTime.DaysInMonth(year, month));
					_MaxNumber = -4;
					return dResultTime;
				}
				catch
				{
					return System.DateTime.UtcNow;
				}
			}
			// Without date parameters, DateToStart is used once it has been set, otherwise the
			// current UTC time.
			if (Dateset)
			{
				return this.DateToStart;
			}
			else
			{
				return System.DateTime.UtcNow;
			}



		}
		#endregion

		/// <summary>
		/// Returns whether there is valid postback from comment form
		/// </summary>
		/// <returns>True when the posted form can be handled</returns>
		private bool CheckForPostback()
		{
			// True only on a page postback with a positive blog id and a non-empty form. In
			// addedit mode the title must be non-empty and the editor field present; in post mode
			// the ekcommentpostback field and non-empty hidden comment text are needed. Any
			// exception, such as missing hidden text, gives false, as does any other mode.
			bool bRetVal = false;
			bool bispostback = false;

			try
			{
				//Check for blog postback (comment or forum reply)
				if (this.Page.IsPostBack)
				{
					bispostback = true;
				}

				if (bispostback && this.GetBlogID > 0)
				{
					if (Page.Request.Form.HasKeys())
					{

						switch (_displaymode)
						{
							case "delblogpost":
								_displaymode = "delblogpost";
								break;
							case "addedit":
								if (Page.Request.Form["ekposttitle_" + this.ClientID] != null && Page.Request.Form[GetEditorFieldName()] != null)
								{
									if (Page.Request.Form["ekposttitle_" + this.ClientID].ToString().Length > 0)
									{
										bRetVal = true;
									}
								}
								break;
							case "post":
								if (Page.Request.Form["ekcommentpostback" + this.ClientID] != null && Page.Request.Form["ekcommenttext_hidden" + this.ClientID].ToString().Length > 0)
								{
									bRetVal = true;
								}
								break;
						}
					}
				}
			}
			catch
			{
				bRetVal = false;
			}
			return bRetVal;
		}

		/// <summary>
		/// Adds data to such that it gets passed to the connector
		/// </summary>
		/// <param name="sname">The name of the value</param>
		/// <param name="oval">The value</param>
		private void AddDataProp(string sname, object oval)
		{
			// An existing key is replaced, so the last value wins. Because _customparams lives as
			// long as the control, values from one fill remain for the next unless they are
			// overwritten.
			if (_customparams.ContainsKey(sname))
			{
				_customparams.Remove(sname);
			}
			_customparams.Add(sname, oval);
		}

		/// <summary>
		/// Builds the script that checks the post form before it is submitted
		/// </summary>
		/// <param name="editorCheck">Script run after the title has been found</param>
		/// <returns>The script block</returns>
		private string GetSubmitHandlerScript(string editorCheck)
		{
			// The script defines a function named ClientID + "_shandler" that blocks the submit
			// with a localized message when the trimmed title is empty, and otherwise runs
			// editorCheck. The Trim it also defines strips only space characters, not tabs or line
			// breaks.
			string newLine = System.Environment.NewLine;
			StringBuilder script = new StringBuilder();
			script.Append(newLine + "<script type=\"text/javascript\" language=\"Javascript\">" + newLine + "function " + this.ClientID + "_shandler() {");
			script.Append(newLine + "     if (Trim(document.getElementById('ekposttitle_" + this.ClientID + "').value).length > 0) { ");
			script.Append(editorCheck);
			script.Append(newLine + "         return true; ");
			script.Append(newLine + "     } else { ");
			script.Append(newLine + "         alert('" + Connection.contentapi.EkMsgRef.GetMessage("js: title required msg") + "'); return false; ");
			script.Append(newLine + "     }");
			script.Append(newLine + " } ");
			script.Append(newLine + "function Trim (string) { ");
			script.Append(newLine + " if (string.length > 0) { ");
			script.Append(newLine + "     string = RemoveLeadingSpaces (string); ");
			script.Append(newLine + " } ");
			script.Append(newLine + " if (string.length > 0) { ");
			script.Append(newLine + "     string = RemoveTrailingSpaces(string); ");
			script.Append(newLine + " } ");
			script.Append(newLine + " return string; ");
			script.Append(newLine + "} ");
			script.Append(newLine + "function RemoveLeadingSpaces(string) { ");
			script.Append(newLine + " while(string.substring(0, 1) == \" \") { ");
			script.Append(newLine + "     string = string.substring(1, string.length); ");
			script.Append(newLine + " } ");
			script.Append(newLine + " return string; ");
			script.Append(newLine + "} ");
			script.Append(newLine + "function RemoveTrailingSpaces(string) { ");
			script.Append(newLine + " while(string.substring((string.length - 1), string.length) == \" \") { ");
			script.Append(newLine + "     string = string.substring(0, (string.length - 1)); ");
			script.Append(newLine + " } ");
			script.Append(newLine + " return string; ");
			script.Append(newLine + "} ");
			script.Append(newLine + "</script>");
			return script.ToString();
		}

        #endregion

        #region IListSource Members

        #region IEnumerator Members

        [Browsable(false)]
        public bool IsSynchronized
        {
            get
            {
                // These collection, enumerator and list members all work on the rows of the first
                // table in _Item.
                return _Item.Tables[0].Rows.IsSynchronized;
            }
        }

        [Browsable(false)]
        public int Count
        {
            get
            {
                return _Item.Tables[0].Rows.Count;
            }
        }

        public void CopyTo(System.Array array, int index)
        {
            _Item.Tables[0].Rows.CopyTo(array, index);
        }

        [Browsable(false)]
        public object SyncRoot
        {
            get
            {
                return _Item.Tables[0].Rows.SyncRoot;
            }
        }
        #endregion

        #region IEnumerable Members

        [Browsable(false)]
        public IEnumerator GetEnumerator()
        {
            return _Item.Tables[0].Rows.GetEnumerator();
        }
        #endregion

        #region IEnumerator Members
        public void Reset()
        {
            _index = 0;
        }

        [Browsable(false)]
        public object Current
        {
            get
            {
                // With no rows, Current returns an empty string instead of a row.
                if (Count > 0)
                {
                    return _Item.Tables[0].Rows[_index];
                }
                else
                {
                    return string.Empty;
                }
            }
        }

        public bool MoveNext()
        {
            // The index is increased before the bound check, so the initial value of -1 moves to
            // row 0 on the first call.
            _index++;
            return (_index < _Item.Tables[0].Rows.Count);
        }


        #endregion

        #region IDataSource Members

        public DataSourceView GetView(string viewName)
        {
            // The view is created on first request and reused; viewName is not used.
            if (_dsv == null)
            {
                _dsv = new EkDataSourceView(this, this.ID, _Item);
            }
            return _dsv;
        }

        public ICollection GetViewNames()
        {
            ArrayList views = new ArrayList(1);

            // A single view name, "CollectionResult", is reported.
            views.Add("CollectionResult");
            return (ICollection)views;
        }

        event System.EventHandler IDataSource.DataSourceChanged
        {
            add
            {
                // Handlers are stored in the control's Events list under the static key
                // _OnDataSourceChanged.
                this.Events.AddHandler(_OnDataSourceChanged, value);
            }
            remove
            {
                this.Events.RemoveHandler(_OnDataSourceChanged, value);
            }
        }
        private static readonly object _OnDataSourceChanged = new object();
        #endregion

        #region IListSource Members

        public bool ContainsListCollection
        {
            get
            {
                return (((IListSource)_Item.Tables[0]).ContainsListCollection);
            }
        }

        public IList GetList()
        {
            return (((IListSource)_Item.Tables[0]).GetList());
        }

        /// <summary>
        /// Indexer
        /// </summary>
        /// <param name="i">index.</param>
        [Browsable(false)]
        public ContentItem.ContentRow this[int i]
        {
            get
            {
                // The row at i in the first table is cast to ContentItem.ContentRow.
                return (ContentItem.ContentRow)_Item.Tables[0].Rows[i];
            }
        }

        [Browsable(false)]
        public ContentBase[] EkItems
        {
            get
            {
                return _Item2;
            }
        }
        #endregion
        #endregion

        #region Local Variables
        private string _urlpath = "";
        private System.Collections.Specialized.NameValueCollection _urlparams = new NameValueCollection();
        /// <summary>
        /// _customparams is the named-value table shared by ReadAll, GetBlogString (passed by ref)
        /// and the cleanup step that picks out BlogData. It persists across fills.
        /// </summary>
        private Hashtable _customparams = new Hashtable();
        private EkEnumeration.CMSObjectTypes _objecttype = EkEnumeration.CMSObjectTypes.Blog;
        private long _objectid;
        private long _blogid;
        private string _PostParameter = "id";
        private string _DynamicParameter = "blogid";
        private string _category = "";
        private bool _bShowRSS = true;
        private bool _ShowTitle = true;
        /// <summary>
        /// _displaymode is set by GetMode to "", "post", "category", "addedit", "notification" or
        /// "delblogpost" and selects the branch in ReadAll.
        /// </summary>
        private string _displaymode = "";
        private int m_LangIDBak;
        private StringBuilder _EntriesDisplayText = new StringBuilder();
        private long _blogpostid;
        /// <summary>
        /// _DatetoStart is set to the UTC time when the control is constructed, and GetMode
        /// replaces it through Day at each run-time fill.
        /// </summary>
        private DateTime _DatetoStart = DateTime.UtcNow;
        private bool WrapMe = true;
        /// <summary>
        /// _MaxNumber starts at -3, the MaxResults default, and Day can replace it with -1, -2 or
        /// -4.
        /// </summary>
        private int _MaxNumber = -3;
        private int _numberrecent = 5;
        private EkEnumeration.BlogArchiveMode _archivemode;
        /// <summary>
        /// Dateset is raised by the DateToStart setter so that Day returns that date instead of the
        /// current time.
        /// </summary>
        private bool Dateset;
        private int _jseheight = 400;
        private int _jsewidth = 625;
        private bool _jsehtml = true;
        private string _seditor = "";
        private bool bPost;
        private string _dynuidparam = "";

        private HttpCookie objCookieObject;
        private const string COOKIE_NAME = "ecm";
        private Literal litScriptBeforeContentDesigner;
        private Literal litScriptAfterContentDesigner;
        private ContentDesigner.ContentDesigner cdEditor;
        private HtmlEditor ctlEditor;
        private jsEditor ftbEditor;
        private ContentItem _Item = new ContentItem();
        /// <summary>
        /// _index starts at -1, so the first MoveNext lands on row 0.
        /// </summary>
        private int _index = -1;
        private long _uid = 0;
        /// <summary>
        /// _userblogid caches the first positive result of GetUsersBlogId.
        /// </summary>
        private long _userblogid = 0;
        /// <summary>
        /// _editortoolbar is the toolbar list for the editors. ReadAll can append ",library" and
        /// ",WMV" and remove ",linkmenu" before it is passed on.
        /// </summary>
        private string _editortoolbar = "clipboardmenu,stylemenu,fontmenu,textformatmenu,linkmenu,paragraphmenu";
        private ContentBase[] _Item2;
        /// <summary>
        /// HasCalledCreateXml is set after the first CreateXml attempt and stops XmlDoc and
        /// CreateXml from running the build again.
        /// </summary>
        private bool HasCalledCreateXml;
        private Jallavik.Cms.BlogData _Blog;
        /// <summary>
        /// _BlogExists is cleared when GetBlogString returns an empty string, which stops CreateXml
        /// from calling Fill.
        /// </summary>
        private bool _BlogExists = true;

        #endregion
    }
    #endregion
}
#endregion
