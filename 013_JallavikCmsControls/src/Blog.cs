/*
 * Renders a CMS blog whose view is chosen per request: the whole blog, one post with its comment
 * form, a category listing, a notification form, a post delete, or an add/edit form with a
 * rich-text editor. Fill runs three steps in order. GetMode reads the query string, or the
 * QueryString override, to set the mode, date window and post id. ReadAll loads settings into
 * _customparams, fetches markup from Connection.GetBlogString and patches its placeholder
 * comments. BuildOutput fills Text. OnPreRender and RenderContents call Fill when Text is empty,
 * and Wrap adds the CMS toolbar around the output.
 */
#pragma warning disable 1591

using System;
using System.Text;
using System.Web.UI;
using System.Xml.XPath;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Web;
using System.Web.Caching;
using System.Web.Security;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using Jallavik.ContentDesigner;
using Jallavik.Telerik.WebControls;
using Jallavik.Cms;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Controls
{
	#region Content Blog

	/// <summary>
	/// Displays a blog on the page.
	/// </summary>
	[DefaultProperty("BlogID"), ToolboxData("<{0}:Blog runat=server></{0}:Blog>")]
	public class Blog : EkWebPart
	{
		#region Member Variables

		/// <summary>
		/// Request URL path taken from the URL server variable in GetMode and handed to every
		/// GetBlogString call.
		/// </summary>
		private string _urlpath = "";
		/// <summary>
		/// Target of a notification subscription. GetMode fills this and _objecttype from the
		/// object id and object type query parameters, and ReadAll passes both on in notification
		/// mode.
		/// </summary>
		private long _objectid = 0;
		private long _blogid = 0;
		/// <summary>
		/// Name/value bag passed by ref to every GetBlogString call. AddDataProp puts settings and
		/// posted form values in, and ReadAll reads results back out (contenthtml,
		/// ClientScriptBlock). It lives as long as the control, so entries from an earlier fill
		/// stay unless overwritten.
		/// </summary>
		Hashtable _customparams = new Hashtable();
		/// <summary>
		/// Stays BlogAndPosts unless the object type parameter reads blogpost in notification mode,
		/// which selects Content.
		/// </summary>
		private EkEnumeration.CMSObjectTypes _objecttype = EkEnumeration.CMSObjectTypes.BlogAndPosts;
		/// <summary>
		/// Markup being assembled during ReadAll; BuildOutput copies it into Text when Text is
		/// still blank.
		/// </summary>
		private StringBuilder _DisplayText;
		/// <summary>
		/// Request content language saved at the start of ReadAll and written back at its end if it
		/// changed in between.
		/// </summary>
		private int m_LangIDBak;
		/// <summary>
		/// Post to show, edit or delete; 0 means none, and GetMode then reads it from the post
		/// parameter.
		/// </summary>
		private long _blogpostid = 0;

		private string _PostParameter = "id";
		private string _DynamicParameter = "blogid";
		/// <summary>
		/// Category name from the category query parameter, used only in category mode.
		/// </summary>
		private string _category = "";
		private bool _bShowRSS = true;
		private bool _ShowTitle = true;
		/// <summary>
		/// View chosen by GetMode: addedit, notification, delblogpost, post, category, or empty for
		/// the whole blog.
		/// </summary>
		private string _displaymode = "";
		/// <summary>
		/// Date from which posts are read; GetMode replaces it with the result of Day() on every
		/// runtime fill.
		/// </summary>
		private DateTime _DatetoStart = DateTime.UtcNow;
		private bool WrapMe = true;
		/// <summary>
		/// Post count limit passed to GetBlogString. The MaxResults description gives 0 as no
		/// limit, -1 as one day, -2 as one month and -3 as the Workarea setting; Day() also sets -4
		/// when only a year is in the query string.
		/// </summary>
		private int _MaxNumber = -3;
		private int _numberrecent = 5;
		private int _jseheight = 400;
		private int _jsewidth = 625;
		private EkEnumeration.BlogArchiveMode _archivemode = EkEnumeration.BlogArchiveMode.ByMonth;
		/// <summary>
		/// Raised once DateToStart is assigned; Day() then falls back to DateToStart instead of the
		/// current UTC time.
		/// </summary>
		private bool bdateset = false;

		private bool _jsehtml = true;
		/// <summary>
		/// Editor type from the editoroptions cookie, lowercased: ewebeditpro, jseditor,
		/// contentdesigner or empty. The ContentDesigner branch rewrites empty or unknown values to
		/// contentdesigner.
		/// </summary>
		private string _seditor = "";
		/// <summary>
		/// Result of CheckForPostback for the current fill: true only when the posted form carries
		/// what the current mode needs to save.
		/// </summary>
		private bool bPost = false;

		private string _dynuidparam = "";
		/// <summary>
		/// Application, image and eWebEditPro paths read from Connection.api in GetMode at runtime;
		/// the jseditor script uses _apppath and _appewebpath.
		/// </summary>
		private string _apppath = "";
		private string _appimgpath = "";
		private string _appewebpath = "";
		/// <summary>
		/// Set by CheckDoFill so that RenderContents calls ClearText after writing output that was
		/// produced during rendering.
		/// </summary>
		private bool _clear = false;
		/// <summary>
		/// Share type sent to GetBlogString and used in cache keys; GetBlogID switches it to
		/// UserBlog when the blog belongs to the signed-in user.
		/// </summary>
		private string _BlogShareType = "Blog";
		/// <summary>
		/// Comma-separated toolbar buttons appended as toolButtons to the editor configuration; the
		/// editor branches add or remove entries in this field itself.
		/// </summary>
		private string _editortoolbar = "clipboardmenu,stylemenu,fontmenu,textformatmenu,linkmenu,paragraphmenu";
		private HttpCookie objCookieObject;
		private const string COOKIE_NAME = "ecm";
        private string _RssTemplate = "";
	    private Jallavik.Cms.Common.EkEnumeration.BlogStartDateRange _BlogStartDateType;
	    /// <summary>
	    /// Query string override parsed from the QueryString property; GetQueryStringValue and
	    /// AddExternalQuerystringValues read it before the real request.
	    /// </summary>
	    protected NameValueCollection _queryStringParms = null;
        /// <summary>
        /// The ContentDesigner branch splits the output around the editor placeholder into these
        /// two literals, so BuildOutput can add them as children with cdEditor between them.
        /// </summary>
        private Literal litScriptBeforeContentDesigner;
        private Literal litScriptAfterContentDesigner;
        /// <summary>
        /// One of these three editors is created per add/edit fill, depending on _seditor.
        /// </summary>
        private Jallavik.ContentDesigner.ContentDesigner cdEditor;
        private HtmlEditor ctlEditor;
        private jsEditor ftbEditor;
		private long _SelTaxonomyID = 0;
		#endregion

		#region Constructor
		/// <summary>
		/// Sets the default query parameter names, matching each property's DefaultValue attribute;
		/// markup can reassign them.
		/// </summary>
		public Blog()
		{
			this.DynamicDisplayModeParameter = "g";
			this.DynamicObjectIdParameter = "objectid";
			this.DynamicObjectTypeParameter = "objecttype";
			this.DynamicCatagoryParameter = "category";
			this.DynamicBlogDayParameter = "blogday";
			this.DynamicBlogMonthParameter = "blogmonth";
			this.DynamicBlogYearParameter = "blogyear";
			this.DynamicContentTypeParameter = "ContType";
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets the user id.
		/// </summary>
		/// <value>The user id.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Description("The ID of the user who owns the blog to be displayed. This is used when the server control displays a user's blog. To display a blog not associated with a user, leave this property set to 0 (zero) and enter the blog's ID in the BlogID property."),
		DefaultValue(0),
		WebBrowsable(true),
		Personalizable(true)
		]
		public long DefaultUserID
		{
			get
			{
				return _uid;
			}
			set
			{
				// Like most setters here, only a real change marks the control dirty, so the next
				// Fill rebuilds output, and DesignTimeFill refreshes the designer view.
				if (_uid != value)
				{
					_uid = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Gets or sets the QueryString parameter to read a User ID dynamically. Set to "Use Default" if you wish to always display the default user's blog (static.)
		/// </summary>
		/// <value>Returns the querstring parameter.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		TypeConverter(typeof(DynamicUserIDTypeConverter)),
		Description("Gets or sets the QueryString parameter to read a User ID dynamically. Set to \"Use Default\" if you wish to always display the default user's blog (static.)"),
		DefaultValue("") // Use Default
		]
		public string DynamicUserParameter
		{
			get
			{
				return _dynuidparam;
			}
			set
			{
				// Validated by the base class before storing; the same check guards
				// DynamicParameter.
				this.CheckForSpecialChars("DynamicUserParameter", value);

				_dynuidparam = value;
			}
		}

		/// <summary>
		/// Gets or sets the blog ID.
		/// </summary>
		/// <value>The blog ID.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Editor(typeof(DefaultBlogIDUITypeEditor), typeof(UITypeEditor)),
		DefaultValue(0),
		Description("The ID of the blog to display when the blog is not associated with a specific user. To display a blog associated with a user, leave this property set to 0 (zero) and enter the user's ID in the DefaultUserID property."),
		Personalizable(true),
		WebBrowsable(true)
		]
		public long BlogID
		{
			get
			{
				return _blogid;
			}
			set
			{
				if (_blogid != value)
				{
					_blogid = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// This property allows setting the BlogPostId externally, to override or replace the use of querystring
		/// </summary>
		[
		Category("Jallavik"),
		Bindable(true),
		Browsable(false),
		DefaultValue(0),
		EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never),
		Description("This property allows setting the BlogPostId externally, to override or replace the use of querystring")
		]
		public long BlogPostId
		{
			get
			{
				return _blogpostid;
			}
			set
			{
				if ( _blogpostid != value)
				{
					_blogpostid = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Gets or sets the max results.
		/// </summary>
		/// <value>The max results.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Description("The maximum number of posts to show. If set to zero, there is no limit. If -1, all posts for the day are shown. If -2, all post for the month are shown. If set to -3, the control uses the # of Post Visible setting in the Workarea."),
		DefaultValue(-3)
		]
		public int MaxResults
		{
			get
			{
				return _MaxNumber;
			}
			set
			{
				if (_MaxNumber != value)
				{
					_MaxNumber = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Gets or sets the javascript editor HTML mode.
		/// </summary>
		/// <value>The javascript editor HTML mode.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Description("Determines if HTML mode is allowed for the Javascript Editor. True enables HTML mode."),
		DefaultValue(true)
		]
		[Obsolete("JavaScriptEditor has been deprecated. Instead control is using CMS400WebEditor.")]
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
		/// Gets or sets the height of the editor.
		/// </summary>
		/// <value>The height of the editor.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Description("The pixel height for the Editor."),
		DefaultValue(400)
		]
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
		/// Gets or sets the width of the editor.
		/// </summary>
		/// <value>The width of the editor.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Description("The pixel width for the Editor."),
		DefaultValue(625)
		]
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
		/// Gets or sets a value indicating whether [show RSS].
		/// </summary>
		/// <value><c>true</c> if [show RSS]; otherwise, <c>false</c>.</value>
		[
		Category("Jallavik"),
		Localizable(true),
		Bindable(true),
		Description("Displays the icon for the RSS feed when set to True."),
		DefaultValue(true)
		]
		public bool ShowRSS
		{
			get
			{
				return _bShowRSS;
			}
			set
			{
				if (_bShowRSS != value)
				{
					_bShowRSS = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Gets or sets the archive mode.
		/// </summary>
		/// <value>The archive mode.</value>
		[
		Category("Jallavik"),
		Localizable(true),
		Bindable(true),
		Description("Select whether the archive appears in month format or year format. The default is month."),
		DefaultValue(EkEnumeration.BlogArchiveMode.ByMonth)
		]
		public EkEnumeration.BlogArchiveMode ArchiveMode
		{
			get
			{
				return _archivemode;
			}
			set
			{
				if (_archivemode != value)
				{
					_archivemode = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Gets or sets the recent posts.
		/// </summary>
		/// <value>The recent posts.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Description("Number of Recent Posts to Display. Value must be greater than 0 (Zero)."),
		DefaultValue(5)
		]
		public int RecentPosts
		{
			get
			{
				return _numberrecent;
			}
			set
			{
				if (_numberrecent > -1)
				{
					if (_numberrecent != value)
					{
						_numberrecent = value;
						this.SetDirty();
						this.DesignTimeFill();
					}
				}
				else if (_numberrecent < 1)
				{
					_numberrecent = 0;
				}
			}
		}

		/// <summary>
		/// Gets or sets the date to start.
		/// </summary>
		/// <value>The date to start.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Description("The Date from which to get posts.")
		]
		public DateTime DateToStart
		{
			get
			{
				return _DatetoStart;
			}
			set
			{
				// bdateset is raised even when the date is unchanged, so Day() uses this value
				// from now on. Only the date part is compared, so a time-only change neither
				// stores the new value nor marks the control dirty.
				bdateset = true;
				if (_DatetoStart.Date != value.Date)
				{
					_DatetoStart = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether [show header].
		/// </summary>
		/// <value><c>true</c> if [show header]; otherwise, <c>false</c>.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Description("Shows the title and tagline when set to True."),
		DefaultValue(true)
		]
		public bool ShowHeader
		{
			get
			{
				return _ShowTitle;
			}
			set
			{
				if (_ShowTitle != value)
				{
					_ShowTitle = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Gets or sets the post parameter.
		/// </summary>
		/// <value>The post parameter.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		TypeConverter(typeof(DynamicContentIDTypeConverter)),
		Description("Checks the QueryString for this value and replaces the blog with that post when specified."),
		DefaultValue("id")
		]
		public string PostParameter
		{
			get
			{
				return _PostParameter;
			}
			set
			{
				_PostParameter = value;
			}
		}

		/// <summary>
		/// Gets or sets the dynamic parameter.
		/// </summary>
		/// <value>The dynamic parameter.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		TypeConverter(typeof(DynamicContentIDTypeConverter)),
		Description("Gets or sets the QueryString parameter to read a Blog ID dynamically. Set to \"Use Default\" if you wish to always display the default blog (static.)"),
		DefaultValue("blogid") // Use Default
		]
		public string DynamicParameter
		{
			get
			{
				return _DynamicParameter;
			}
			set
			{
				this.CheckForSpecialChars("Dynamic Parameter", value);

				_DynamicParameter = value;
			}
		}

		/// <summary>
		/// Gets or sets the QueryString parameter name for the Display Mode.
		/// </summary>
		/// <value>The dynamic parameter.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Description("Gets or sets the QueryString parameter name for the Display Mode."),
		DefaultValue("g") // Use Default
		]
		public string DynamicDisplayModeParameter
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the QueryString parameter name for the Object Id.
		/// </summary>
		/// <value>The dynamic parameter.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Description("Gets or sets the QueryString parameter name for the Object Id."),
		DefaultValue("objectid") // Use Default
		]
		public string DynamicObjectIdParameter
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the QueryString parameter name for the Object Type.
		/// </summary>
		/// <value>The dynamic parameter.</value>
		[
		 Category("Jallavik"),
		 Bindable(true),
		 Description("Gets or sets the QueryString parameter name for the Object Type."),
		 DefaultValue("objecttype") // Use Default
		 ]
		public string DynamicObjectTypeParameter
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the QueryString parameter name for the Catagory.
		/// </summary>
		/// <value>The dynamic parameter.</value>
		[
		 Category("Jallavik"),
		 Bindable(true),
		 Description("Gets or sets the QueryString parameter name for the Catagory."),
		 DefaultValue("category") // Use Default
		 ]
		public string DynamicCatagoryParameter
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the QueryString parameter name for the Blog-Day.
		/// </summary>
		/// <value>The dynamic parameter.</value>
		[
		 Category("Jallavik"),
		 Bindable(true),
		 Description("Gets or sets the QueryString parameter name for the Blog-Day."),
		 DefaultValue("blogday") // Use Default
		 ]
		public string DynamicBlogDayParameter
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the QueryString parameter name for the Blog-Month.
		/// </summary>
		/// <value>The dynamic parameter.</value>
		[
		 Category("Jallavik"),
		 Bindable(true),
		 Description("Gets or sets the QueryString parameter name for the Blog-Month."),
		 DefaultValue("blogmonth") // Use Default
		 ]
		public string DynamicBlogMonthParameter
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the QueryString parameter name for the Blog-Year.
		/// </summary>
		/// <value>The dynamic parameter.</value>
		[
		 Category("Jallavik"),
		 Bindable(true),
		 Description("Gets or sets the QueryString parameter name for the Blog-Year."),
		 DefaultValue("blogyear") // Use Default
		 ]
		public string DynamicBlogYearParameter
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the QueryString parameter name for the Content-Type.
		/// </summary>
		/// <value>The dynamic parameter.</value>
		[
		 Category("Jallavik"),
		 Bindable(true),
		 Description("Gets or sets the QueryString parameter name for the Content-Type."),
		 DefaultValue("ContType") // Use Default
		 ]
		public string DynamicContentTypeParameter
		{
			get;
			set;
		}

		/// <summary>
		/// Sets the page to use for Blog RSS support.
		/// </summary>
		/// <value>Returns the page.</value>
		[
        Category("Jallavik"),
        Bindable(true),
        Description("Sets the page to use for Blog RSS support.")
        ]
		public string RssTemplate
		{
            set
            {
                // Write-only; ReadAll passes it to GetBlogString as RssTemplate only when
                // non-empty.
                _RssTemplate = value;
            }
		}
		[
		Category("Jallavik"),
		Bindable(true),
		Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300."),
		DefaultValue(0)
		]
		public double CacheInterval
		{
			get
			{
				return _cacheInterval;
			}
			set
			{
				// Sent as CacheInterval, together with a CustomCacheKeys string, in the
				// notification, post, category and blog modes.
				if (_cacheInterval != value)
				{
					_cacheInterval = value;
				}
			}
		}

        /// <summary>
        /// Sets the start date of the blog post from the current date.
        /// </summary>
        /// <value>Returns the start date.</value>
        [
        Category("Jallavik"),
        Bindable(true),
        Description("Sets the start date of the blog post from the current date."),
        DefaultValue(0)
        ]
        public Jallavik.Cms.Common.EkEnumeration.BlogStartDateRange BlogStartDateRange
        {
            get
            {
                return _BlogStartDateType;
            }
            set
            {
                // Passed unchanged as the last argument of each GetBlogString call.
                _BlogStartDateType = value;
            }
        }

		/// <summary>
		/// Allows overriding the actual querystring with desired values.
		/// </summary>
		/// <value>Returns the querstring parameter.</value>
		[
		Category("Jallavik"),
		Bindable(true),
		Browsable(false),
		DefaultValue(""),
		Description("Allows overriding the actual querystring with desired values. For best performance, be sure to set DoInitFill='false' on this controls tag, otherwise the markup may be generated twice.")
		]
		public string QueryString
		{
			set
			{
				// A null or empty string is ignored and leaves any earlier override in place.
				// Otherwise the string is parsed into name/value pairs, the control is marked
				// dirty and Text is cleared, so CheckDoFill fills again with the new values.
				if (!(String.IsNullOrEmpty(value)))
				{
					this._queryStringParms = HttpUtility.ParseQueryString(value);
					this.Dirty = true;
					this.Text = string.Empty;
				}
			}
		}

		/// <summary>
		/// Gets or sets the TaxonomyID for this Control.
		/// </summary>
		[
		Category("Jallavik"),
		Bindable(true),
		Description("Gets or Sets the TaxonomyID for this Control."),
		DefaultValue(0),
		WebBrowsable(true),
		Personalizable(true)
		]
		public long SelTaxonomyID
		{
			get
			{
				return _SelTaxonomyID;
			}
			set
			{
				// A non-zero value is also sent to GetBlogString in blog mode and to the toolbar
				// in Wrap.
				if (_SelTaxonomyID != value)
				{
					this.SetDirty();
					_SelTaxonomyID = value;
					this.DesignTimeFill();
				}
			}
		}
		#endregion

		#region Private Methods

		/// <summary>
		/// Function gets the user's blog id
		/// </summary>
		/// <param name="uid"></param>
		/// <returns></returns>
		private long GetUsersBlogId(long uid)
		{
			// Returns the cached _userblogid when set; otherwise it asks Connection for the user's
			// blog and caches a positive answer. 0 means the user has no blog. Once cached, the
			// uid argument is no longer consulted.
			long lId = 0;

			if (this._userblogid > 0)
			{
				lId = this._userblogid;
			}
			else
			{
				lId = Connection.GetUsersBlogId(uid);
			}

			if (lId > 0)
			{
				_userblogid = lId;
				return lId;
			}
			else
			{
				return 0;
			}
		}

		/// <summary>
		/// Builds the markup for the current _displaymode and needs GetMode to have run first,
		/// since it reads _displaymode, _seditor, _DatetoStart and _blogpostid. Every branch fills
		/// _customparams and calls Connection.GetBlogString; some then replace placeholder comments
		/// in the returned markup (style, editor, redirect, content). Afterwards it registers the
		/// blog style sheet and the jQuery and ThickBox scripts, stores the result in Text and puts
		/// back the request content language.
		/// </summary>
		private void ReadAll()
		{

			// In the designer without the CMS web service there is nothing to fetch, so Text keeps
			// its previous value.
			if ((!CmsConnection.WSExists) && (this.DesignTime))
			{
				return;
			}

			_DisplayText = new StringBuilder();
			string strStyleSheet = "";

			if (!(DesignTime))
			{
				// Saved so the end of this method can undo any content-language change made by the
				// calls below.
				this.m_LangIDBak = Connection.api.RequestInformationRef.ContentLanguage;
			}

			int LangId = this.LanguageID;
			// A LanguageID of -1 stands for the site's default content language.
			if (LangId == -1)
			{
				LangId = Connection.api.RequestInformationRef.DefaultContentLanguage;
			}

			this.AddDataProp("recentposts", this._numberrecent);

            // The designer's "None - Use Default" choice is sent as the plain blogid parameter
            // name.
            if (DynamicParameter.Equals("None - Use Default", StringComparison.OrdinalIgnoreCase))
            {
                AddDataProp("dynamicparameter", "blogid");
            }
            else
            {
                AddDataProp("dynamicparameter", DynamicParameter);
            }
			
            AddDataProp("postparameter", PostParameter);
			AddDataProp("DynamicUserParameter", DynamicUserParameter);

			AddDataProp("DynamicDisplayModeParameter", DynamicDisplayModeParameter);
			AddDataProp("DynamicObjectIdParameter", DynamicObjectIdParameter);
			AddDataProp("DynamicObjectTypeParameter", DynamicObjectTypeParameter);
			AddDataProp("DynamicCatagoryParameter", DynamicCatagoryParameter);
			AddDataProp("DynamicBlogDayParameter", DynamicBlogDayParameter);
			// Besides the parameter names, the raw day, month and year values are sent as read
			// from the override or request query string.
			AddDataProp("DynamicBlogDayParameterValue", GetQueryStringValue(DynamicBlogDayParameter));
			AddDataProp("DynamicBlogMonthParameter", DynamicBlogMonthParameter);
			AddDataProp("DynamicBlogMonthParameterValue", GetQueryStringValue(DynamicBlogMonthParameter));
			AddDataProp("DynamicBlogYearParameter", DynamicBlogYearParameter);
			AddDataProp("DynamicBlogYearParameterValue", GetQueryStringValue(DynamicBlogYearParameter));
			AddDataProp("DynamicContentTypeParameter", DynamicContentTypeParameter);
			AddExternalQuerystringValues();

            if (_RssTemplate.Length > 0)
            {
                AddDataProp("RssTemplate", _RssTemplate);
            }

			// ShowHeader is added only if absent, so a value already in _customparams from an
			// earlier fill or from GetBlogString is kept.
			if(false == Jallavik.Cms.Common.EkFunctions.DoesKeyExist(_customparams,"ShowHeader"))
			{
				_customparams.Add("ShowHeader", ShowHeader);
			}
            
			switch (_displaymode)
			{
				// Delete mode, chosen by GetMode when the display-mode parameter equals this
				// control's ClientID followed by delblogpost.
				case "delblogpost":
					AddDataProp("postid", _blogpostid);
					this.AddDataProp("BlogShareType", _BlogShareType);
					this._DisplayText.Append(Connection.GetBlogString(this.GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, null, ref _customparams, LangId, this.Page.Header, _BlogStartDateType));
					break;
				case "addedit":
					string strEditorData = "";
					string sblogposttitle = "";
					// CheckForPostback reads _displaymode, so it must follow GetMode; true means a
					// title and editor content were posted.
					bPost = CheckForPostback();
					this.AddDataProp("postid", _blogpostid);
					this.AddDataProp("postback", bPost);
					if (bPost)
					{
						// Posted editor HTML is looked up under GetEditorFieldName, whose name
						// differs for ContentDesigner.
						strEditorData = this.Context.Request.Form[GetEditorFieldName()].ToString();
						sblogposttitle = this.Context.Request.Form["ekposttitle_" + this.ClientID].ToString();
						// ewebeditpro content, or any post carrying the ekjseditor hidden field
						// inserted by the jseditor branch below, arrives HTML-encoded;
						// ContentDesigner or empty editor-type content arrives URL-encoded.
						if (("ewebeditpro" == _seditor) || (this.Context.Request.Form["ekjseditor"] != null))
						{
							strEditorData = this.Context.Server.HtmlDecode(strEditorData);
						}
                        else if (this.GetEditorType() == "contentdesigner" || this.GetEditorType().Equals("",StringComparison.InvariantCultureIgnoreCase))
                        {
                            strEditorData = System.Web.HttpUtility.UrlDecode(strEditorData);
                        }
						this.AddDataProp("title", sblogposttitle);
						this.AddDataProp("contenthtml", strEditorData);
						this.AddDataProp("tags", this.Context.Request.Form["blogposttags_" + this.ClientID]);
						// A checkbox field is only posted when ticked, so its presence alone
						// decides whether pingback is 1 or 0.
						if (this.Context.Request.Form["chkPingBack_" + this.ClientID] != null)
						{
							this.AddDataProp("pingback", 1);
						}
						else
						{
							this.AddDataProp("pingback", 0);
						}
						this.AddDataProp("trackback", this.Context.Request.Form["trackback_" + this.ClientID]);
						// A missing count field converts to 0, because Convert.ToInt32 maps a null
						// string to 0. The loop is inclusive: a count of 3 checks blogcategories0
						// through blogcategories3 and sends each field present as category0 to
						// category3.
						int intcatlen = System.Convert.ToInt32(this.Context.Request.Form["blogpostcatlen_" + this.ClientID]);
						this.AddDataProp("catlen", intcatlen);
						for (int i = 0; i <= intcatlen; ++i)
						{
							if (this.Context.Request.Form["blogcategories" + i.ToString() + "_" + this.ClientID] != null)
							{
								this.AddDataProp("category" + i.ToString(), this.Context.Request.Form["blogcategories" + i.ToString() + "_" + this.ClientID]);
							}
						}

						if (this.Context.Request.Form["blogposttaxid_" + this.ClientID] != null)
						{
							this.AddDataProp("BlogPostTaxonomyIds", this.Context.Request.Form["blogposttaxid_" + this.ClientID]);
						}
						this.AddDataProp("BlogShareType", _BlogShareType);
						// After a save the returned markup is used as is and no editor is built;
						// the break leaves the addedit case early.
						this._DisplayText.Append(Connection.GetBlogString(this.GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, null, ref _customparams, LangId, this.Page.Header, _BlogStartDateType));
						break;
					}

					// First visit, or a postback that did not qualify as a save: fetch the form,
					// then insert an editor.
					this.AddDataProp("BlogShareType", _BlogShareType);
					this._DisplayText.Append(Connection.GetBlogString(this.GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, null, ref _customparams, LangId, this.Page.Header, _BlogStartDateType));
					// The blog's style sheet path sits between "<!-- style-" (11 characters) and
					// "-style -->". For "<!-- style-a.css-style -->" the substring starts 11 past
					// the marker and yields "a.css". Without the marker, the path is built from
					// the site path and the blog folder's StyleSheet.
					if (this._DisplayText.ToString().IndexOf("<!-- style-") > -1)
					{
						strStyleSheet = this._DisplayText.ToString().Substring(this._DisplayText.ToString().IndexOf("<!-- style-") + 11, this._DisplayText.ToString().IndexOf("-style -->") - (this._DisplayText.ToString().IndexOf("<!-- style-") + 11));
					}
					else
					{
						BlogData objblog = Connection.GetBlog(this.GetBlogID, _DatetoStart.ToString(), _MaxNumber, this.LanguageID);
						if (null != objblog)
						{
							strStyleSheet = Connection.api.SitePath + ((FolderData)(objblog)).StyleSheet;
						}
					}

					// GetBlogString can return existing post HTML through _customparams; it seeds
					// the editor when a post is being edited.
					if (this._customparams.ContainsKey("contenthtml"))
					{
						strEditorData = this._customparams["contenthtml"].ToString();
					}

					// An editor is only inserted where the returned markup holds the editor
					// placeholder.
					if (this._DisplayText.ToString().IndexOf("<!-- editor -->") > -1)
					{
						bool locked = false;
						// locked is true when the folder permission reports IsReadOnlyLib. It adds
						// the library toolbar button and, for ContentDesigner, sets
						// LibraryAllowed.
						if (Connection.LoadPerm(this.GetBlogID, "folder").IsReadOnlyLib)
						{
							locked = true;
						}
						switch (this._seditor)
						{
                            // The HtmlEditor is rendered to a string and swapped in for the
                            // placeholder, preceded by a style rule that hides its content-info
                            // element.
                            case "ewebeditpro":
                                this.ctlEditor = new HtmlEditor();
                                this.ctlEditor.ShowTitle = false;
                                this.ctlEditor.ShowCMSToolbar = false;
                                this.ctlEditor.ToolbarLevel = "forum";
                                this.ctlEditor.ID = "content_html" + this.ClientID;
                                this.ctlEditor.Width = new Unit(this._jsewidth, UnitType.Pixel);
                                this.ctlEditor.Height = new Unit(this._jseheight, UnitType.Pixel);
                                this.ctlEditor.Text = strEditorData;
                                if (locked)
                                {
                                    this._editortoolbar = this._editortoolbar + ",library";
                                }
                                this._DisplayText.Replace("<!-- editor -->", "<style type=\"text/css\">" + System.Environment.NewLine + "#content_html_ContentInfo" + System.Environment.NewLine + "{" + System.Environment.NewLine + "    display:none;" + System.Environment.NewLine + "}" + System.Environment.NewLine + "</style>" + this.ctlEditor.ToString());
                                // The toolbar list is attached by rewriting the editor's Config
                                // text wherever it already appears in the output.
                                string strConfigPara = this.ctlEditor.Config + "&toolButtons=" + _editortoolbar;
                                this._DisplayText.Replace(this.ctlEditor.Config, strConfigPara);
                                this._DisplayText.Append(System.Environment.NewLine + "<script type=\"text/javascript\" language=\"Javascript\">");
                                // Client-side submit guard named ClientID_shandler: it refuses a
                                // title made only of spaces with a localized alert. The Trim
                                // helpers strip plain spaces one at a time from each end, and the
                                // same helpers are emitted in each editor branch.
                                this._DisplayText.Append(System.Environment.NewLine + "function " + this.ClientID + "_shandler() {");
                                this._DisplayText.Append(System.Environment.NewLine + "     if (Trim(document.getElementById('ekposttitle_" + this.ClientID + "').value).length > 0) { ");
                                this._DisplayText.Append(System.Environment.NewLine + "         return true; ");
                                this._DisplayText.Append(System.Environment.NewLine + "     } else { ");
                                this._DisplayText.Append(System.Environment.NewLine + "         alert('" + Connection.contentapi.EkMsgRef.GetMessage("js: title required msg") + "'); return false; ");
                                this._DisplayText.Append(System.Environment.NewLine + "     }");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + "function Trim (string) { ");
                                this._DisplayText.Append(System.Environment.NewLine + " if (string.length > 0) { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = RemoveLeadingSpaces (string); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " if (string.length > 0) { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = RemoveTrailingSpaces(string); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " return string; ");
                                this._DisplayText.Append(System.Environment.NewLine + "} ");
                                this._DisplayText.Append(System.Environment.NewLine + "function RemoveLeadingSpaces(string) { ");
                                this._DisplayText.Append(System.Environment.NewLine + " while(string.substring(0, 1) == \" \") { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = string.substring(1, string.length); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " return string; ");
                                this._DisplayText.Append(System.Environment.NewLine + "} ");
                                this._DisplayText.Append(System.Environment.NewLine + "function RemoveTrailingSpaces(string) { ");
                                this._DisplayText.Append(System.Environment.NewLine + " while(string.substring((string.length - 1), string.length) == \" \") { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = string.substring(0, (string.length - 1)); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " return string; ");
                                this._DisplayText.Append(System.Environment.NewLine + "} ");
                                this._DisplayText.Append(System.Environment.NewLine + "</script>");
                                break;
                            // The jseditor is rendered inline like ewebeditpro, with a fixed
                            // toolbar layout and HTML mode taken from JavascriptEditorHTMLMode.
                            case "jseditor":
                                this.ftbEditor = new jsEditor();
                                this.ftbEditor.ID = "content_html" + this.ClientID;
                                this.ftbEditor.Width = new Unit(this._jsewidth, UnitType.Pixel);
                                this.ftbEditor.Height = new Unit(this._jseheight, UnitType.Pixel);
                                this.ftbEditor.ToolbarLayout = "ParagraphMenu,FontFacesMenu,FontSizesMenu,FontForeColorsMenu|Bold,Italic,Underline,Strikethrough;Superscript,Subscript,RemoveFormat|JustifyLeft,JustifyCenter,JustifyRight,JustifyFull;BulletedList,NumberedList,Indent,Outdent;CreateLink,Unlink,InsertImage,EkLibrary,InsertRule|Cut,Copy,Paste;Undo,Redo,Print|InsertTable,EditTable;InsertTableRowAfter,InsertTableRowBefore,DeleteTableRow;InsertTableColumnAfter,InsertTableColumnBefore,DeleteTableColumn";
                                this.ftbEditor.Text = strEditorData;
                                this.ftbEditor.EnableHtmlMode = this._jsehtml;
                                this.ftbEditor.Page = this.Page;
                                this._DisplayText.Replace("<!-- editor -->", this.ftbEditor.ToString());
                                // This hidden ekjseditor field comes back on submit and makes the
                                // postback branch HTML-decode the content.
                                this._DisplayText.Insert(0, "<input type=\"hidden\" id=\"ekjseditor\" name=\"ekjseditor\" value=\"true\" >");
                                this._DisplayText.Append(System.Environment.NewLine + "<script type=\"text/javascript\" language=\"Javascript\">");
                                this._DisplayText.Append(System.Environment.NewLine + "function " + this.ClientID + "_shandler() {");
                                this._DisplayText.Append(System.Environment.NewLine + "     if (Trim(document.getElementById('ekposttitle_" + this.ClientID + "').value).length > 0) { ");
                                // Inside this guard the editor's DesignTabClick is called before
                                // submit is allowed.
                                this._DisplayText.Append(System.Environment.NewLine + "         FTB_API['content_html" + this.ClientID + "'].DesignTabClick();");
                                this._DisplayText.Append(System.Environment.NewLine + "         return true; ");
                                this._DisplayText.Append(System.Environment.NewLine + "     } else { ");
                                this._DisplayText.Append(System.Environment.NewLine + "         alert('" + Connection.contentapi.EkMsgRef.GetMessage("js: title required msg") + "'); return false; ");
                                this._DisplayText.Append(System.Environment.NewLine + "     }");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + "function Trim (string) { ");
                                this._DisplayText.Append(System.Environment.NewLine + " if (string.length > 0) { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = RemoveLeadingSpaces (string); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " if (string.length > 0) { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = RemoveTrailingSpaces(string); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " return string; ");
                                this._DisplayText.Append(System.Environment.NewLine + "} ");
                                this._DisplayText.Append(System.Environment.NewLine + "function RemoveLeadingSpaces(string) { ");
                                this._DisplayText.Append(System.Environment.NewLine + " while(string.substring(0, 1) == \" \") { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = string.substring(1, string.length); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " return string; ");
                                this._DisplayText.Append(System.Environment.NewLine + "} ");
                                this._DisplayText.Append(System.Environment.NewLine + "function RemoveTrailingSpaces(string) { ");
                                this._DisplayText.Append(System.Environment.NewLine + " while(string.substring((string.length - 1), string.length) == \" \") { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = string.substring(0, (string.length - 1)); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " return string; ");
                                this._DisplayText.Append(System.Environment.NewLine + "} ");
                                // Helper functions insert text, links and images into this editor
                                // instance and drive the media library window, whose location URL
                                // carries the blog id as the folder.
                                this._DisplayText.Append("   var _eWebEditProPath = '" + this._apppath + this._appewebpath + "';" + System.Environment.NewLine);
                                this._DisplayText.Append("   function JSEInsert(mytext) " + System.Environment.NewLine);
                                this._DisplayText.Append("   { " + System.Environment.NewLine);
                                this._DisplayText.Append("       FTB_API['content_html" + this.ClientID + "'].InsertHtml(mytext); " + System.Environment.NewLine);
                                this._DisplayText.Append("   } " + System.Environment.NewLine);
                                this._DisplayText.Append("   function JSEURLInsert(myurl, mytext) " + System.Environment.NewLine);
                                this._DisplayText.Append("   { " + System.Environment.NewLine);
                                this._DisplayText.Append("       FTB_API['content_html" + this.ClientID + "'].CreateURLLink(myurl, mytext); " + System.Environment.NewLine);
                                this._DisplayText.Append("   } " + System.Environment.NewLine);
                                this._DisplayText.Append("   function JSEIMGInsert(myurl, mytitle) " + System.Environment.NewLine);
                                this._DisplayText.Append("   { " + System.Environment.NewLine);
                                this._DisplayText.Append("       FTB_API['content_html" + this.ClientID + "'].CreateIMGtag(myurl, mytitle); " + System.Environment.NewLine);
                                this._DisplayText.Append("   } " + System.Environment.NewLine);
                                this._DisplayText.Append("   function EkLibrary_locationhandler(selectedtext) { " + System.Environment.NewLine);
                                this._DisplayText.Append("       return '" + this._apppath + "mediainsert.aspx?scope=all&action=ViewLibraryByCategory&folder=" + this.GetBlogID + "&type=images&dentrylink=0&EditorName=JSEditor&enhancedmetaselect=&selectids=&selecttitles=&separator=&metadataformtagid=&selected=' + selectedtext; " + System.Environment.NewLine);
                                this._DisplayText.Append("   } " + System.Environment.NewLine);
                                this._DisplayText.Append("   function EkLibrary_closehandler() { " + System.Environment.NewLine);
                                this._DisplayText.Append("       try {ewebchildwin.close();} catch(ex) {} " + System.Environment.NewLine);
                                this._DisplayText.Append("   } " + System.Environment.NewLine);
                                this._DisplayText.Append("   function publish_handler() { " + System.Environment.NewLine);
                                this._DisplayText.Append("       EkLibrary_closehandler(); " + System.Environment.NewLine);
                                this._DisplayText.Append("       Wait(true);" + System.Environment.NewLine);
                                this._DisplayText.Append("       return true; " + System.Environment.NewLine);
                                this._DisplayText.Append("   } " + System.Environment.NewLine);
                                this._DisplayText.Append(System.Environment.NewLine + "</script>");
                                break;
                            // Any other or empty editor type falls through to ContentDesigner, and
                            // _seditor is rewritten so BuildOutput adds the editor as child
                            // controls.
                            default:
                            case "contentdesigner":
                                this._seditor = "contentdesigner";
                                this.cdEditor = new Jallavik.ContentDesigner.ContentDesigner();
                                this.cdEditor.ID = "content_html" + this.ClientID;
                                this.cdEditor.AllowScripts = false;
                                this.cdEditor.StripAbsoluteAnchorPaths = false;
                                this.cdEditor.StripAbsoluteImagesPaths = false;
                                this.cdEditor.Height = new Unit(_jseheight, UnitType.Pixel);
                                this.cdEditor.Width = new Unit(_jsewidth, UnitType.Pixel);
                                this.cdEditor.ScriptLocation = Connection.api.ApplicationPath + "ContentDesigner/";
                                this.cdEditor.ScriptResourceLocation = Connection.api.ApplicationPath + "java/";
                                this.cdEditor.SkinsPath = Connection.api.ApplicationPath + "csslib/";
                                this.cdEditor.Skin = "Editor";
                                this.cdEditor.ShowSubmitCancelButtons = false;
                                this.cdEditor.SaveInFile = false;
                                this.cdEditor.ShowHtmlMode = this._jsehtml;
                                this.cdEditor.ShowPreviewMode = false;
                                this.cdEditor.EnableHtmlIndentation = false;
                                this.cdEditor.Content = strEditorData;
                                SiteAPI siteApi = new SiteAPI();
                                SettingsData sData = siteApi.GetSiteVariables(Connection.api.RequestInformationRef.UserId);
                                // Paste filtering comes from the site settings for the current
                                // user, passed through MSWordFilterOptions.
                                this.cdEditor.StripFormattingOnPaste = MSWordFilterOptions(sData);

                                // Now setting extra paramters.
                                string sLocked = "";

                                // Extra settings travel as query parameters on the ToolsFile URL,
                                // for example "&LibraryAllowed=False&CanModifyImg=True", followed
                                // by the toolbar list.
                                sLocked = sLocked + "&LibraryAllowed=" + (locked).ToString();

                                bool modifyImg = false;
                                if (Connection.LoadPerm(this.GetBlogID, "folder").CanAddToImageLib)
                                {
                                    modifyImg = true;
                                }
                                sLocked = sLocked + "&CanModifyImg=" + modifyImg.ToString();

                                // Without permission to add to the hyperlink library the link menu
                                // is removed, and ",WMV" is always appended; these edits change
                                // the _editortoolbar field itself.
                                if (false == Connection.LoadPerm(this.GetBlogID, "folder").CanAddToHyperlinkLib)
                                {
                                    this._editortoolbar = this._editortoolbar.Replace(",linkmenu", "");
                                }
                                if (locked)
                                {
                                    this._editortoolbar = this._editortoolbar + ",library";
                                }
                                this._editortoolbar = this._editortoolbar + ",WMV";
                                this.cdEditor.LibraryAllowed = locked;
                                this.cdEditor.CanModifyImg = modifyImg;
                                this.cdEditor.ToolsFile = Connection.api.ApplicationPath + "ContentDesigner/configurations/InterfaceBlog.aspx?mode=forum" + sLocked + "&toolButtons=" + _editortoolbar;
                                this.cdEditor.FolderId = this.GetBlogID;

                                // The style sheet found earlier is loaded into the editor as its
                                // CSS.
                                if (strStyleSheet.Length > 0)
                                {
                                    this.cdEditor.CssFiles = new string[] { strStyleSheet };
                                }
                                // The output is split at the placeholder. Text before it goes to
                                // the first literal, and the 15-character marker is dropped. The
                                // rest plus the submit script goes to the second literal, and
                                // _DisplayText is emptied. Text therefore ends up blank, and
                                // BuildOutput renders the literals and the editor as children
                                // instead.
                                int rep_start_pos = this._DisplayText.ToString().IndexOf("<!-- editor -->");
                                this.litScriptBeforeContentDesigner = new Literal();
                                this.litScriptBeforeContentDesigner.Text = this._DisplayText.ToString(0, rep_start_pos);
                                this._DisplayText.Remove(0, rep_start_pos+15);
                                this._DisplayText.Append(System.Environment.NewLine + "<script type=\"text/javascript\" language=\"Javascript\">");
                                this._DisplayText.Append(System.Environment.NewLine + "function " + this.ClientID + "_shandler() {");
                                this._DisplayText.Append(System.Environment.NewLine + "if (Trim(document.getElementById('ekposttitle_" + this.ClientID + "').value).length > 0) { ");
                                // Here the guard also requires non-blank editor content, looking
                                // the editor up under GetCleanUniqueID, "_content_html" and
                                // ClientID.
                                this._DisplayText.Append(System.Environment.NewLine + " var editor = GetRadEditor('" + this.GetCleanUniqueID() + "_content_html" + this.ClientID + "')");
                                this._DisplayText.Append(System.Environment.NewLine + " var ftext = editor.getContent(\"document\"); ");
                                this._DisplayText.Append(System.Environment.NewLine + " if (Trim(ftext).length > 0) ");
                                this._DisplayText.Append(System.Environment.NewLine + "     return true; ");
                                this._DisplayText.Append(System.Environment.NewLine + " else {");
                                this._DisplayText.Append(System.Environment.NewLine + "     alert('" + Connection.contentapi.EkMsgRef.GetMessage("js: null text message") + "');return false; }");
                                this._DisplayText.Append(System.Environment.NewLine + "     } else { ");
                                this._DisplayText.Append(System.Environment.NewLine + "         alert('" + Connection.contentapi.EkMsgRef.GetMessage("js: title required msg") + "'); return false; ");
                                this._DisplayText.Append(System.Environment.NewLine + "     }");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + "function Trim (string) { ");
                                this._DisplayText.Append(System.Environment.NewLine + " if (string.length > 0) { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = RemoveLeadingSpaces (string); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " if (string.length > 0) { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = RemoveTrailingSpaces(string); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " return string; ");
                                this._DisplayText.Append(System.Environment.NewLine + "} ");
                                this._DisplayText.Append(System.Environment.NewLine + "function RemoveLeadingSpaces(string) { ");
                                this._DisplayText.Append(System.Environment.NewLine + " while(string.substring(0, 1) == \" \") { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = string.substring(1, string.length); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " return string; ");
                                this._DisplayText.Append(System.Environment.NewLine + "} ");
                                this._DisplayText.Append(System.Environment.NewLine + "function RemoveTrailingSpaces(string) { ");
                                this._DisplayText.Append(System.Environment.NewLine + " while(string.substring((string.length - 1), string.length) == \" \") { ");
                                this._DisplayText.Append(System.Environment.NewLine + "     string = string.substring(0, (string.length - 1)); ");
                                this._DisplayText.Append(System.Environment.NewLine + " } ");
                                this._DisplayText.Append(System.Environment.NewLine + " return string; ");
                                this._DisplayText.Append(System.Environment.NewLine + "} ");
                                this._DisplayText.Append(System.Environment.NewLine + "</script>");
                                this.litScriptAfterContentDesigner = new Literal();
                                this.litScriptAfterContentDesigner.Text = this._DisplayText.ToString();
                                this._DisplayText.Length = 0;
                                break;
						}
					}
					break;
				case "notification":
					// Notification mode sends the object picked by GetMode; on postback it also
					// sends the chosen watch type.
					this.AddDataProp("objecttype", _objecttype);
					this.AddDataProp("objectid", _objectid);
					this.AddDataProp("postback", this.Page.IsPostBack);
					if (this.Page.IsPostBack)
					{
						// ekunsub in the form wins and means Unsubscribe. Otherwise
						// eknotificationtypes is parsed as a NotificationType name or number, and
						// with neither field the type stays 0. The value is sent through
						// GetHashCode.
						EkEnumeration.NotificationType watchType = 0;
						if (this.Page.Request.Form["ekunsub"] != null)
						{
							watchType = EkEnumeration.NotificationType.Unsubscribe;
						}
						else if (this.Page.Request.Form["eknotificationtypes"] != null)
						{
							watchType = (EkEnumeration.NotificationType)System.Enum.Parse(typeof(EkEnumeration.NotificationType), this.Page.Request.Form["eknotificationtypes"]);
						}

						this.AddDataProp("watch_type", watchType.GetHashCode());
					}
					this.AddDataProp("BlogShareType", _BlogShareType);
					this.AddDataProp("CacheInterval", this.CacheInterval);
					// The cache key combines share type, post parameter name, object type and id,
					// and whether this is a postback.
					this.AddDataProp("CustomCacheKeys", this._BlogShareType + "_" + this.PostParameter + "_" + this._objecttype + "_" + this._objectid + "_" + this.Page.IsPostBack);
					this._DisplayText.Append(Connection.GetBlogString(this.GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, null, ref _customparams, LangId, this.Page.Header, _BlogStartDateType));

					// GetBlogString can hand back a script through _customparams, which is then
					// registered on the page.
					if (this._customparams.ContainsKey("ClientScriptBlock"))
					{
						Jallavik.Cms.API.JS.RegisterJSBlock(this, this._customparams["ClientScriptBlock"].ToString(), "setTimeout");
					}
					break;
				case "post":
					// Post mode: a qualifying comment postback sends the comment fields. The
					// hidden text field encodes "<" as "~~**~~", which is turned back here.
					bPost = CheckForPostback();
					string _content = "";
					this.AddDataProp("postid", _blogpostid);
					this.AddDataProp("postback", bPost);
					if (bPost)
					{
						this.AddDataProp("message", this.Page.Request.Form["ekcommenttext_hidden" + this.ClientID].Replace("~~**~~", "<"));
						this.AddDataProp("displayname", this.Page.Request.Form["ekcommentname" + this.ClientID]);
						this.AddDataProp("email", this.Page.Request.Form["ekcommentemail" + this.ClientID]);
						this.AddDataProp("url", this.Page.Request.Form["ekcommenturi" + this.ClientID]);
					}
					this.AddDataProp("BlogShareType", _BlogShareType);
					this.AddDataProp("CacheInterval", this.CacheInterval);
					// Example key for a saved comment on post 42 with the default parameter name:
					// Blog_True_id_42.
					this.AddDataProp("CustomCacheKeys", this._BlogShareType + "_" + bPost.ToString() + "_" + this.PostParameter + "_" + _blogpostid);
					string widgetString = Connection.GetBlogString(this.GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, null, ref _customparams, LangId, this.Page.Header, _BlogStartDateType);
		
					this._DisplayText.Append(widgetString);
					// A redirect placeholder sends the visitor to the login page and returns at
					// once, skipping style registration, the Text assignment and the language
					// restore below.
					if (this._DisplayText.ToString().IndexOf("<!-- redirect -->") > -1)
					{
						RedirectToLoginPage();
						return;
					}
					// The content placeholder is replaced with the post itself, rendered by a
					// BlogPost control, or by a FormBlock when the post's content type is a form;
					// empty output becomes &nbsp;.
					if (this._DisplayText.ToString().IndexOf("<!-- content -->") > -1)
					{
						BlogPost blogpost = new BlogPost();
						blogpost.DefaultContentID = this._blogpostid;
						blogpost.Language = LanguageID;
						blogpost.Page = this.Page;
						blogpost.Fill();
						if (blogpost.EkItem.ContentType == EkEnumeration.CMSContentType.EkForms)
						{
							FormBlock formblock = new FormBlock();
							formblock.DefaultFormID = this._blogpostid;
							formblock.Page = this.Page;
							formblock.Fill();
							_content = formblock.ToString();
						}
						else
						{
							_content = blogpost.ToString();
						}
						if (_content == string.Empty)
						{
							_content = "&nbsp;";
						}

						this._DisplayText.Replace("<!-- content -->", _content);

					}
					break;
				case "category":
					// Category mode; the cache key is the share type and category, e.g. Blog_news.
					this.AddDataProp("category", _category);
					this.AddDataProp("BlogShareType", _BlogShareType);
					this.AddDataProp("CacheInterval", this.CacheInterval);
					this.AddDataProp("CustomCacheKeys", _BlogShareType + "_" + _category);
					this._DisplayText.Append(Connection.GetBlogString(this.GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, null, ref _customparams, LangId, this.Page.Header, _BlogStartDateType));
					break;
				case "blog":
				default:

					// In the designer with no blog resolved, a fixed label is shown instead of a
					// fetch.
					if ((( this.DesignTime)) && (GetBlogID == 0))
					{
						this._DisplayText.Append("Jallavik Blog Control" + System.Environment.NewLine);
						break;
					}

					// At runtime a blog id of 0 produces no output in this mode.
					if (this.GetBlogID > 0)
					{
						this.AddDataProp("BlogShareType", _BlogShareType);
						this.AddDataProp("CacheInterval", this.CacheInterval);
						this.AddDataProp("CustomCacheKeys", _BlogShareType + "_" + "_blog");

						if (this.SelTaxonomyID > 0)
						{
							this.AddDataProp("SelTaxonomyID", this.SelTaxonomyID.ToString());
						}

						this._DisplayText.Append(Connection.GetBlogString(this.GetBlogID, this.ClientID, _MaxNumber, _DatetoStart, _bShowRSS, _displaymode, _archivemode, _urlpath, null, ref _customparams, LangId, this.Page.Header, _BlogStartDateType));
					}
					break;
			}

			// Runtime only: the addedit style sheet, or one found between the style markers, is
			// registered as the blog CSS, and jQuery and ThickBox are registered on every runtime
			// fill.
			if (!this.DesignTime)
			{
				string strpath = "";
				if (strStyleSheet.Length > 0)
				{
					strpath = strStyleSheet;
				}
				else if (this._DisplayText.ToString().IndexOf("<!-- style-") > -1)
				{
					strpath = this._DisplayText.ToString().Substring(this._DisplayText.ToString().IndexOf("<!-- style-") + 11, this._DisplayText.ToString().IndexOf("-style -->") - (this._DisplayText.ToString().IndexOf("<!-- style-") + 11));
				}

				if (strpath != "")
				{
					RegisterCSS(strpath, "blog", "");
				}

                RegisterJQueryScript();
                RegisterThickBoxScript();
                RegisterThickBoxCSS();
			}

			this.Text = this._DisplayText.ToString();

			// Puts back the content language saved at the start if it was changed during this
			// method.
			if (!DesignTime && this.m_LangIDBak != Connection.api.RequestInformationRef.ContentLanguage)
			{
				Connection.api.RequestInformationRef.ContentLanguage = this.m_LangIDBak;
			}

		}

		/// <summary>
		/// Adds a child only when it exists; the ContentDesigner literals and editor are null
		/// unless that branch ran.
		/// </summary>
		private void SafeAddControl(Control control)
        {
            if (control != null)
            {
                this.Controls.Add(control);
            }
        }


		#endregion

		#region Public Methods
		/// <summary>
		/// Executes fill.
		/// </summary>
		public override void Fill()
		{
			// Work is done only when the control is dirty and CallBackCheck passes. The order
			// matters: GetMode sets the mode and parameters that ReadAll depends on, BuildOutput
			// then moves the markup into Text, and SetClean marks the work as done.
			if (this.Dirty && CallBackCheck())
			{
				this._FillCount++;
				GetMode();
				ReadAll();
				BuildOutput();
				this.SetClean();
			}
		}

		/// <summary>
		/// Executes wrap.
		/// </summary>
		/// <param name="Html">The HTML.</param>
		/// <returns></returns>
		public override string Wrap(string Html)
		{
			// Toolbar wrapping happens only at runtime, for non-empty markup, outside preview. The
			// menu receives the mode, blog id, content language and any taxonomy id. Any exception
			// while building it falls back to the bare markup.
			if (this.RunTime && !string.IsNullOrEmpty(Html))
			{
				if (!Connection.api.CmsPreview)
				{
					try
					{
						ToolBar.EkWebMenu tellaraMenu = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
						tellaraMenu.MenuContent.Append(Html);
						if (this.SelTaxonomyID != 0)
						{
							tellaraMenu.ObjectInformation.SelTaxonomyId = this.SelTaxonomyID;
						}
						tellaraMenu.ObjectInformation.ObjectPath = _displaymode;
						tellaraMenu.ObjectInformation.FolderId = GetBlogID;
						tellaraMenu.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
						tellaraMenu.DisplayType.DisplayType = tellaraMenu.DisplayType.BlogEntries;
						return tellaraMenu.Render().ToString();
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
		/// <summary>
		/// Fills on demand when nothing has been produced yet, remembering in _clear that this
		/// output is cleared after rendering.
		/// </summary>
		protected void CheckDoFill()
		{
			if (this.Text == string.Empty)
			{
				this._clear = true;
				this.Fill();
			}
		}
		protected override void OnPreRender(System.EventArgs e)
		{
			base.OnPreRender(e);
			// Filling here happens before rendering, so BuildOutput can still add the editor child
			// controls.
			CheckDoFill();
		}
		protected override void RenderContents(HtmlTextWriter writer)
		{
			try
			{
				// A further chance to fill if Text is still empty, as after the ContentDesigner
				// branch; Fill itself does nothing unless the control is dirty.
				CheckDoFill();

				// A hidden control shows the designer placeholder with the blog id instead of its
				// output.
				if (!(Hide))
				{
					if (WrapMe)
					{
						writer.Write(Wrap(this.Text));
					}
					else
					{
						writer.Write(this.Text);
					}
				}
				else
				{
					writer.Write(DesignTimeParse("Blog[BlogID = " + this._blogid.ToString() + "]"));
				}
				if (this._clear)
				{
					ClearText();
				}
				// Child controls, such as the ContentDesigner literals and editor, render after
				// the text.
				base.RenderContents(writer);
			}
			catch (Exception e)
			{
				// Any rendering error writes ErrorNotice and keeps the exception text in _Error.
				writer.Write(ErrorNotice);
				this._Error = e.ToString();
			}
		}

		/// <summary>
		/// Executes build output.
		/// </summary>
		protected override void BuildOutput()
		{
			// Runs only when Text is blank. Non-blank _DisplayText becomes Text. At runtime with
			// ContentDesigner or an empty editor type, the literals and editor are added as
			// children, and SafeAddControl skips those not created. In the designer, blank output
			// gives a placeholder naming the blog id.
			if (this.Text.Trim() == string.Empty)
			{
				try
				{
					string _sb = this._DisplayText.ToString();
					if (_sb.Trim() != string.Empty)
					{
						this.Text = _sb;
					}
					if (this.RunTime)
					{
						if (("contentdesigner" == _seditor) || ("" == _seditor))
						{
                            SafeAddControl(litScriptBeforeContentDesigner);
                            SafeAddControl(cdEditor);
                            SafeAddControl(litScriptAfterContentDesigner);
						}
					}
					else if (_sb.Trim() != string.Empty)
					{
						this.Text = _sb;
					}
					else
					{													
						this.Text = this.DesignTimeParse("Blog[BlogID = " + this._blogid.ToString() + "]");
					}
				}
				catch (WsDneException)
				{
					//webservice isn't installed
					this.Text = this.DesignTimeParse("Blog[BlogID = " + this._blogid.ToString() + "]");
				}
				catch (NullReferenceException)
				{
					// A missing web service or a null reference gives the plain placeholder; any
					// other error appends " - Error" and stores the exception text.
					this.Text = this.DesignTimeParse("Blog[BlogID = " + this._blogid.ToString() + "]");
				}
				catch (Exception e)
				{
					this.Text = this.DesignTimeParse("Blog[BlogID = " + this._blogid.ToString() + "] - Error");
					this._Error = e.ToString();
				}
			}
		}
		/// <summary>
		/// Returns the string value.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			// Same wrapping rule as RenderContents.
			if (WrapMe)
				return Wrap(this.Text);
			return this.Text;
		}
		/// <summary>
		/// True when the blog id is not taken from the query string: DynamicParameter is blank or
		/// equals the second standard value of DynamicContentIDTypeConverter.
		/// </summary>
		protected bool Static
		{
			get
			{
				DynamicContentIDTypeConverter converter = new DynamicContentIDTypeConverter();
				System.ComponentModel.TypeConverter.StandardValuesCollection values = new System.ComponentModel.TypeConverter.StandardValuesCollection(converter.GetStandardValues());
				if ((values[1].ToString() == this.DynamicParameter.Trim()) || (this.DynamicParameter.Trim() == string.Empty))
				{
					return true;
				}
				else
				{
					return false;
				}
			}
		}

		/// <summary>
		/// Post id from the query string. With the parameter named id (any case), an ekfrm value
		/// takes precedence. Missing, non-numeric or overflowing values give 0; in the designer
		/// GetQueryStringValue returns an empty string, which fails conversion and also gives 0.
		/// </summary>
		private long GetPostParameter()
		{
			try
			{
				if (("id" == this.PostParameter.ToLowerInvariant()) && (this.GetQueryStringValue("ekfrm") != null))
				{
					return Convert.ToInt64(this.GetQueryStringValue("ekfrm"));
				}
				if (this.GetQueryStringValue(this.PostParameter) != null)
				{
					return Convert.ToInt64(this.GetQueryStringValue(this.PostParameter));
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
		/// User id from DynamicUserParameter; missing or unparsable values give 0.
		/// </summary>
		private long GetUserIdParameter()
		{
			try
			{
				if (this.GetQueryStringValue(this.DynamicUserParameter) != null)
				{
					return Convert.ToInt64(this.GetQueryStringValue(this.DynamicUserParameter));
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
		/// Blog id from DynamicParameter; missing or unparsable values give 0.
		/// </summary>
		private long GetBlogIdParameter()
		{
			try
			{
				if (this.GetQueryStringValue(this.DynamicParameter) != null)
				{
					return Convert.ToInt64(this.GetQueryStringValue(this.DynamicParameter));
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
		/// Owner user id. In the designer it is the property value. In static mode it is also the
		/// property value, with -1 meaning Connection.UserID(). Otherwise it is the query string
		/// value, falling back to the property when that is 0.
		/// </summary>
		protected long GetUserID
		{
			get
			{
				if (this.DesignTime)
				{
					return this._uid;
				}
				else
				{
					if (this.Static)
					{
						if (this._uid == -1)
						{
							return this.Connection.UserID();
						}
						else
						{
							return this._uid;
						}
					}
					else
					{
						long uid = GetUserIdParameter();
						if (uid == 0)
						{
							return this._uid;
						}
						else
						{
							return uid;
						}
					}
				}
			}
		}
		/// <summary>
		/// A positive user id wins and maps to that user's blog, or 0 if the user has none. When
		/// that user is the request's own user, the share type becomes UserBlog. Otherwise BlogID
		/// is used in the designer or in static mode. In other cases the query string blog id is
		/// used, falling back to BlogID when it is 0.
		/// </summary>
		protected long GetBlogID
		{
			get
			{
				long udi = 0;

				udi = GetUserID;

				//This allows for either a user blog which we'll find in the database, or the specific blog id one, or output nothing
				if (udi > 0)
				{
					if (udi == Connection.api.RequestInformationRef.UserId)
					{
						this._BlogShareType = "UserBlog";
					}
					return this.GetUsersBlogId(udi);
				}
				else
				{
					if (this.DesignTime)
					{
						return this._blogid;
					}
					else
					{
						if (this.Static)
						{
							return this._blogid;
						}
						else
						{
							long id = GetBlogIdParameter();
							if (id == 0)
							{
								return this._blogid;
							}
							else
							{
								return id;
							}
						}
					}
				}
			}
		}
		/// <summary>
		/// Sets the paths, editor type, date window, URL path, post id and _displaymode from the
		/// request, and must run before ReadAll. In the designer the mode is always empty. Any
		/// exception puts an error placeholder into Text and keeps the exception text.
		/// </summary>
		private void GetMode()
		{
			try
			{
				if (!(DesignTime))
				{
					_apppath = Connection.api.ApplicationPath;
					_appimgpath = Connection.api.AppImgPath;
					_appewebpath = Connection.api.AppeWebPath;
					_seditor = this.GetEditorType();
					if ((this.Context.Request.Form["__EVENTTARGET"] != null) && (this.Context.Request.Form["__EVENTTARGET"].Length > 0) && (this.Context.Request.Form["__EVENTARGUMENT"] != null) && (this.Context.Request.Form["__EVENTARGUMENT"].Length > 0))
					{
						//maintain the date for the archived posts
						_DatetoStart = Day();
					}
					else
					{
						_DatetoStart = Day();
					}
					_urlpath = this.Context.Request.ServerVariables["URL"];

					// The post id is read from the query string when either the property or the
					// field is 0; assigning through BlogPostId marks the control dirty if the
					// value changes.
					if (this.BlogPostId == 0 || _blogpostid == 0)
					{
						this.BlogPostId = GetPostParameter();
					}

					// An explicit display-mode parameter wins, compared in lowercase: addedit,
					// notification, or ClientID plus delblogpost for deletion; any other value
					// shows the whole blog. Without it, a post id selects post mode and a category
					// parameter selects category mode.
					if (this.GetQueryStringValue(this.DynamicDisplayModeParameter) != null)
					{
						switch (this.GetQueryStringValue(this.DynamicDisplayModeParameter).ToString().ToLower())
						{
							case "addedit":
								_displaymode = "addedit";
								break;
							case "notification":
								_displaymode = "notification";
								// Both object id and object type must be present. An unknown type
								// keeps the previous _objecttype, and a non-numeric id throws into
								// the catch below.
								if ((this.GetQueryStringValue(this.DynamicObjectIdParameter) != null) && (this.GetQueryStringValue(this.DynamicObjectTypeParameter) != null))
								{
									this._objectid = System.Convert.ToInt64(this.GetQueryStringValue(this.DynamicObjectIdParameter));

									switch (this.GetQueryStringValue(this.DynamicObjectTypeParameter).ToString().ToLower())
									{
										case "blog":
											this._objecttype = EkEnumeration.CMSObjectTypes.BlogAndPosts;
											break;
										case "blogpost":
											this._objecttype = EkEnumeration.CMSObjectTypes.Content;
											break;
									}
								}
								break;
							default:
								{
									if (this.GetQueryStringValue(this.DynamicDisplayModeParameter).ToString().ToLower() == (this.ClientID + "delblogpost").ToLower()) { //deletion
										_displaymode = "delblogpost";
									} else {
										_displaymode = "";
									}
								}
								break;
						}
					}
					else if (_blogpostid > 0)
					{
						_displaymode = "post";
					}
					else if (this.GetQueryStringValue(this.DynamicCatagoryParameter) != null)
					{
						_displaymode = "category";
						_category = this.GetQueryStringValue(this.DynamicCatagoryParameter).ToString();
					}
					else
					{
						_displaymode = "";
					}
				}
				else
				{
					_displaymode = "";
				}
			}
			catch (Exception e)
			{
				this.Text = this.DesignTimeParse("Blog[BlogID = " + this._blogid.ToString() + "] - Error");
				this._Error = e.ToString();
			}
		}
		/// <summary>
		/// Picks the date window from the query string and sets _MaxNumber to match. Day, month and
		/// year give that day with -1. Month and year give the month's last day with -2; month 2 of
		/// a leap year gives day 29. Year alone gives the last day of month 12 with -4. Invalid
		/// numbers fall back to UTC now and leave _MaxNumber unchanged. With no date parameters,
		/// DateToStart is used if it was ever set, else UTC now.
		/// </summary>
		private DateTime Day()
		{
			if ((this.GetQueryStringValue(this.DynamicBlogDayParameter) != null) && (this.GetQueryStringValue(this.DynamicBlogMonthParameter) != null) && (this.GetQueryStringValue(this.DynamicBlogYearParameter) != null))
			{
				try
				{
					DateTime daytoshow = new DateTime(Convert.ToInt32(this.GetQueryStringValue(this.DynamicBlogYearParameter)), Convert.ToInt32(this.GetQueryStringValue(this.DynamicBlogMonthParameter)), Convert.ToInt32(this.GetQueryStringValue(this.DynamicBlogDayParameter)));
					_MaxNumber = -1;
					return daytoshow;
				}
				catch
				{
					return System.DateTime.UtcNow;
				}
			}
			else if ((this.GetQueryStringValue(this.DynamicBlogMonthParameter) != null) && (this.GetQueryStringValue(this.DynamicBlogYearParameter) != null))
			{
				try
				{
					int year = Convert.ToInt32(this.GetQueryStringValue(this.DynamicBlogYearParameter));
					int month = Convert.ToInt32(this.GetQueryStringValue(this.DynamicBlogMonthParameter));
					DateTime monthtoshow = new DateTime(year, month, DateTime.DaysInMonth(year, month));
					_MaxNumber = -2;
					return monthtoshow;
				}
				catch
				{
					return System.DateTime.UtcNow;
				}
			}
			else if ((this.GetQueryStringValue(this.DynamicBlogYearParameter) != null))
			{
				try
				{
					int year = Convert.ToInt32(this.GetQueryStringValue(this.DynamicBlogYearParameter));
					int month = 12;
					DateTime monthtoshow = new DateTime(year, month, DateTime.DaysInMonth(year, month));
					_MaxNumber = -4;
					return monthtoshow;
				}
				catch
				{
					return System.DateTime.UtcNow;
				}
			}
			else
			{
				if (this.bdateset)
					return DateToStart;

				else
					return System.DateTime.UtcNow;
			}
		}

		/// <summary>
		/// Function checks for blog postback
		/// </summary>
		/// <returns></returns>
		private bool CheckForPostback()
		{
			// True only for a real postback on a resolved blog whose form carries what the current
			// mode saves. In addedit that means a non-empty title and the editor field; in post,
			// the comment postback marker and non-empty hidden comment text. Any exception, such
			// as a missing comment text field, counts as no save.
			bool bsave = false;
			bool bpost = false;
			try
			{
				if (this.Page.IsPostBack)
				{
					bpost = true;
				}
				if (bpost && this.GetBlogID > 0)
				{
					if (this.Page.Request.Form.HasKeys())
					{
						switch (_displaymode)
						{
							case "addedit":
								if ((this.Page.Request.Form["ekposttitle_" + this.ClientID] != null) && (this.Page.Request.Form[GetEditorFieldName()] != null) && (this.Page.Request.Form["ekposttitle_" + this.ClientID].ToString().Length > 0))
								{
									bsave = true;
								}
								break;
							case "post":
								if ((this.Page.Request.Form["ekcommentpostback" + this.ClientID] != null) && (this.Page.Request.Form["ekcommenttext_hidden" + this.ClientID].ToString().Length > 0))
								{
									bsave = true;
								}
								break;
						}
					}
				}
			}
			catch
			{
				bsave = false;
			}

			return bsave;

		}

		/// <summary>
		/// Replaces or inserts a value in _customparams, so the last call for a name wins.
		/// </summary>
		private void AddDataProp(string sname, object oval)
		{
			if (this._customparams.ContainsKey(sname))
			{
				this._customparams.Remove(sname);
			}
			this._customparams.Add(sname, oval);
		}
		 
		/// <summary>
		/// Adds any url querystring paramters that aren't specifically used by this control to the list of data properties.
		/// </summary>
		private void AddExternalQuerystringValues()
		{
			// Skipped in the designer; the result is sent as ExternalQuerystringValues.
			if (!RunTime)
			{
				return;
			}
			NameValueCollection keyVarCollection = _queryStringParms != null ? _queryStringParms : this.Page.Request.QueryString;
			System.Text.StringBuilder querystring = new System.Text.StringBuilder();
			// The control's own parameter names are excluded, compared in lowercase. They must
			// differ from one another after lowercasing, since Hashtable.Add throws on a duplicate
			// key.
			Hashtable ignoredParams = new Hashtable();

			//these querystring paramters aren't to be passed on
			ignoredParams.Add(this.PostParameter.ToLower(), true);
			ignoredParams.Add(this.DynamicParameter.ToLower(), true);
			ignoredParams.Add(this.DynamicDisplayModeParameter.ToLower(), true);
			ignoredParams.Add(this.DynamicObjectIdParameter.ToLower(), true);
			ignoredParams.Add(this.DynamicObjectTypeParameter.ToLower(), true);
			ignoredParams.Add(this.DynamicCatagoryParameter.ToLower(), true);
			ignoredParams.Add(this.DynamicBlogDayParameter.ToLower(), true);
			ignoredParams.Add(this.DynamicBlogMonthParameter.ToLower(), true);
			ignoredParams.Add(this.DynamicBlogYearParameter.ToLower(), true);
			ignoredParams.Add(this.DynamicContentTypeParameter.ToLower(), true);
			foreach (string keyName in keyVarCollection)
			{
				if (keyName != null && !ignoredParams.ContainsKey(keyName.ToLower()))
				{
					string keyValue = keyVarCollection[keyName];
					// NameValueCollection joins repeated keys with commas, so only the first value
					// is kept: tag=a&tag=b&x=1 yields "&tag=a&x=1". The key is URL-encoded, and
					// the value is appended as read.
					if (!string.IsNullOrEmpty(keyValue) && keyValue.Contains(","))
					{
						keyValue = keyValue.Split(',')[0];
					}
					querystring.Append("&" + HttpUtility.UrlEncode(keyName) + "=" + keyValue);
				}
			}
			AddDataProp("ExternalQuerystringValues", querystring.ToString());
		}

		/// <summary>
		/// The override collection is consulted first, but only for keys it contains. Otherwise the
		/// value comes from the request query string at runtime (null when absent), or is an empty
		/// string in the designer.
		/// </summary>
		private string GetQueryStringValue(string keyName)
		{
			if ((_queryStringParms != null) && (_queryStringParms[keyName] != null))
				return _queryStringParms[keyName];

			if (RunTime)
				return Page.Request.QueryString[keyName];

			return "";
		}		

		/// <summary>
		/// ContentDesigner is added as a child with ID content_html plus ClientID, so its posted
		/// value is found under this control's UniqueID, "$" and that ID; the other editors post
		/// under the bare ID.
		/// </summary>
		private string GetEditorFieldName()
		{
			if (GetEditorType() == "contentdesigner" || GetEditorType() == "")
				return UniqueID + "$content_html" + ClientID;
			else
				return "content_html" + ClientID;
		}

		/// <summary>
		/// Editor preference from the editoroptions cookie value, lowercased, provided the ecm
		/// cookie exists. Otherwise it is an empty string, which the rest of the code treats like
		/// contentdesigner.
		/// </summary>
		private string GetEditorType()
		{
			objCookieObject = Jallavik.Cms.CommonApiBase.GetEcmCookie();
			if (null != objCookieObject)
			{
				if (null != Connection.api.GetCookieValue("editoroptions"))
				{
					return Connection.api.GetCookieValue("editoroptions").ToLower();
				}
			}
			return "";
		}

		#endregion

		/// <summary>
		/// Owner user id set through DefaultUserID; in static mode -1 means the currently signed-in
		/// connection user, as resolved in GetUserID.
		/// </summary>
		private long _uid = 0;
		/// <summary>
		/// Once positive, GetUsersBlogId returns this value for any user id passed to it.
		/// </summary>
		private long _userblogid = 0; //this is used to cache the blog id once we find it
	}
	#endregion
}
