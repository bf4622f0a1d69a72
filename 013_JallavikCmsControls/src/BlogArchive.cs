/*
 * Renders a blog archive fragment from Connection.GetBlogArchive. The blog ID comes from the
 * control or the query string, and the call also uses the archive mode, the request URL path and
 * the language. RenderContents calls Fill, which runs BuildOutput only while the control is dirty,
 * then writes Text unchanged through Wrap. BuildOutput first tries the cache, under a key made of
 * blog ID, language, preview flag and mode, and stores non-empty results for CacheInterval
 * seconds. It restores the request's content language when done, so the rest of the page is not
 * affected.
 */
namespace Jallavik.Cms.Controls
{
	using System;
	using System.Drawing.Design;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.ComponentModel;
	
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.PageBuilder;

    /// <summary>
    /// Blog control
    /// </summary>
	[DefaultProperty("BlogID"), 
	ToolboxData("<{0}:BlogArchive runat=server></{0}:BlogArchive>")]
	public class BlogArchive : EkWebControl
	{
        #region members
		/// <summary>
		/// Set by GetCurrentDate from blogyear/blogmonth/blogday, falling back to the current UTC
		/// time when parsing fails.
		/// </summary>
		private System.DateTime calDate = System.DateTime.UtcNow;
		/// <summary>
		/// Query-string key for a dynamic blog ID. It is also passed to GetBlogArchive with the URL
		/// path.
		/// </summary>
		private string _DynamicParameter = "blogid";
		/// <summary>
		/// Cache key computed by ReadCachedItem and later reused by PutCache. ReadCachedItem must
		/// run first.
		/// </summary>
		private string _identifier = "";
		private long _BlogID = 0;
		private string urlpath = "";
		private Jallavik.Cms.Common.EkEnumeration.BlogArchiveMode _archivemode;
        #endregion
        #region accessors
        /// <summary>
		/// Gets or Sets the QueryString parameter to read a Blog ID dynamically. Set to "" if you wish to always display the default blog.
		/// </summary>
		[
        Bindable(true),    
		Category("Jallavik"),
		Description("Gets or sets the QueryString parameter to read a Blog ID dynamically. Set to \"\" if you wish to always display the default blog."),
		DefaultValue("blogid"),
		TypeConverter(typeof(DynamicBlogIDTypeConverter))
		]
        public string DynamicParameter
		{
			get
			{
				return _DynamicParameter;
			}
			set
			{
				CheckForSpecialChars("DynamicParameter", value);
				_DynamicParameter = value;
			}
		}

        /// <summary>
        /// Returns/Sets the blog ID
        /// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
		Description("The ID of the blog for which to display an archive."),
		DefaultValue(0),
		Editor(typeof(DefaultBlogIDUITypeEditor), typeof(UITypeEditor))
		]
        public long BlogID
		{
			get
			{
				return  this._BlogID;

			}
			set
			{
				// Only a changed ID marks the control dirty, so Fill rebuilds the output and the
				// design view refreshes.
				if (this._BlogID != value)
				{
					this._BlogID = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

        /// <summary>
        /// Returns/Sets the cache intervale
        /// </summary>
		[Bindable(true), 
		Category("Jallavik"),
		Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."), 
		DefaultValue(0)]
        public virtual double CacheInterval
		{
			get
			{
				return(_CacheInterval);
			}
			set
			{
				
				// The interval is in seconds and is passed to PutCache when a fetched archive is
				// cached.
				if (_CacheInterval != value)
				{
					_CacheInterval = value;
				}
			}
		}

        /// <summary>
        /// Returns/Sets the wrapping tag
        /// </summary>
        [DefaultValue("div")]
        public string WrapTag
        {
            get
            {
                return base.WrapTag;
            }
            set
            {
                if (base.WrapTag != value)
                {
                    base.WrapTag = value;
                }

            }
        }

        /// <summary>
        /// Returns/Sets the archive mode
        /// </summary>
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
        #endregion
        #region Methods
        /// <summary>
        /// Fills the control with content
        /// </summary>
        public override void Fill()
		{
			// Builds at most once per dirty state. SetClean stops repeated calls from refetching,
			// and _FillCount records each build.
			if (Dirty && (this.CallBackCheck()))
			{
				_FillCount ++;
				this.BuildOutput();
				this.SetClean();
			}
		}
        #endregion
        #region Render/RenderContents/OnPreRender
        /// <summary>
        /// Renders the HTML contents of the control.
        /// </summary>
		/// <param name="writer"></param>
		protected override void RenderContents(HtmlTextWriter writer)
		{
			try
			{
                // BuildOutput fetches only when Text is blank. If Text was blank before Fill,
                // ClearText runs after writing, so the generated markup is not mistaken for preset
                // text on a later build.
                bool EmptyText = false;

                if (Text.Trim() == string.Empty)
                    EmptyText = true;

                Fill();

                // A hidden control writes only the design-time placeholder instead of the archive.
                if (this.Hide == false)
					writer.Write(this.Wrap(Text));
				else
					writer.Write(DesignTimeParse("Blog Archive"));

				if (EmptyText == true) ClearText();

				base.RenderContents(writer);
			}
			catch (Exception ex)
			{
				// At runtime an exception produces no visible message. The details are kept only
				// in _Error.
				if(this.DesignTime)
				{
					writer.Write(this.ErrorNotice);
				}
				_Error = ex.ToString();
			}
		}

        /// <summary>
        /// Builds the output to be displayed.
        /// </summary>
        protected override void BuildOutput()
		{
			// The request's content language is captured at runtime so it can be put back if it
			// has changed by the end of the build.
			int PreviousDisplayLanguage = 0;

			if (DesignTime == false)
			{
				PreviousDisplayLanguage = Connection.api.RequestInformationRef.ContentLanguage;
			}

			int LangID = LanguageID;
			// -1 means no specific language, so the site's default content language is used.
			if (LangID == -1)
			{
				LangID = Connection.api.RequestInformationRef.DefaultContentLanguage;
			}

			try
			{
				// The current request URL is passed to the archive so its links can point back to
				// this page. Any failure leaves it empty.
				if (RunTime)
					urlpath = this.Context.Request.ServerVariables["URL"];
			}
			catch
			{
				urlpath = "";
			}

			GetCurrentDate();

            // Preset Text is shown as is. Only a blank Text triggers a cache read or a fetch.
            if (Text.Trim() == string.Empty)
            {

                try
                {

                    // A non-positive resolved ID skips both the cache and the fetch.
                    long id = this.GetBlogID;             
                    if (id > 0)
                    {
                        // Sets Text to the cached markup, or to null on a miss, so the fetch below
                        // runs only when nothing was cached.
                        ReadCachedItem();
                        if ((Text == null) || (Text == string.Empty))
                        {
                            Text = Connection.GetBlogArchive(id, this._archivemode, urlpath, this._DynamicParameter, LangID);

                            if ((Text != null) && (Text != string.Empty) && (Cache.Cacheable(false)))
                            {
                                Cache.PutCache(_identifier, this.Text, CacheInterval);
                            }
                        }
                    }

                    // An empty result resets _BlogID to 0 and shows the placeholder. The design
                    // view then no longer shows a stale blog.
                    if (Text == "")
                    {
                        this._BlogID = 0;
                        Text = DesignTimeParse("Blog Archive");
                    }
                }
                catch (WsDneException)
                {
                    // A missing web service, null data and other errors each map to their own
                    // placeholder. Only the general case records the exception in _Error.
                    Text = DesignTimeParse("Blog Archive - WebService Not Found");
                }
                catch (NullReferenceException)
                {
                    Text = DesignTimeParse("Blog Archive");
                }
                catch (Exception ex)
                {
                    Text = DesignTimeParse("Blog Archive - Error");
                    _Error = ex.ToString();
                }
            }

			// The language is written back only at runtime and only when it differs from the
			// captured value.
			if ((DesignTime == false) && (PreviousDisplayLanguage != Connection.api.RequestInformationRef.ContentLanguage))
			{
				Connection.api.RequestInformationRef.ContentLanguage = PreviousDisplayLanguage;
			}

		}

        /// <summary>
        /// Returns/Sets the displayed text
        /// </summary>
        public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				base.Text = value;
			}
		}

        /// <summary>
        /// Returns the markup unchanged
        /// </summary>
        /// <param name="Html"></param>
        /// <returns>String</returns>
        public override string Wrap(string Html)
        {

            // The archive markup is returned as is, without an edit menu.
            return Html;
        }

        #endregion

        /// <summary>
        /// Determines if control is dynamic
        /// </summary>
        protected bool Static
		{
			get
			{
				DynamicContentIDTypeConverter converter = new DynamicContentIDTypeConverter();
				TypeConverter.StandardValuesCollection coll = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());
				// Same rule as elsewhere: a blank parameter, or the converter's second standard
				// value, means the query string is ignored.
				if ((coll[1].ToString() == DynamicParameter.Trim()) || (DynamicParameter.Trim() == string.Empty))
				{
					return true;
				}
				else
				{
					return false;
				}
			}
		}

        #region Blog Methods
        /// <summary>
        /// Returns the blog id of control
        /// </summary>
        protected long GetBlogID
		{
			get
			{
                // Resolution order: design time uses _BlogID, a static setting uses BlogID, and
                // otherwise the query string is read with BlogID as the fallback. For example,
                // ?blogid=abc yields 0 from GetBlogIdParameter, so BlogID is used.
                if (DesignTime)
                {
                    return this._BlogID;
                }
                else if (this.Static)
                {	// no need to check QueryString if the "Use Default" option is selected
                    return this.BlogID;
                }
                else
                {
                    long id = this.GetBlogIdParameter();
                    if (id == 0)
                    {
                        return this.BlogID;
                    }
                    else
                    {
                        return id;
                    }
                }
			}
		}
        #endregion
        #region Helpers
        /// <summary>
        /// Returns the blog id from passed in query
        /// </summary>
        /// <returns>long</returns>
        private long GetBlogIdParameter()
        {
            // A missing or unparsable parameter gives 0. A negative number such as "-5" passes
            // through, and BuildOutput then skips it because it is not above 0.
            try
            {
                if (this.Page.Request.QueryString[this.DynamicParameter] != null)
                {
                    long id = Convert.ToInt64(this.Page.Request.QueryString[this.DynamicParameter]);
                    return id;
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
        /// Gets the current date
        /// </summary>
        private void GetCurrentDate()
		{
			if (RunTime)
			{
				try
				{
					// When blogyear is present, all three parts are required. A missing blogday
					// converts to 0, the DateTime constructor throws, and the catch falls back to
					// UtcNow.
					if ((Context.Request != null) && (Context.Request.QueryString["blogyear"] != null))
					{
						calDate = new DateTime(Convert.ToInt32(Context.Request.QueryString["blogyear"]), 
							Convert.ToInt32(Context.Request.QueryString["blogmonth"]),
							Convert.ToInt32(Context.Request.QueryString["blogday"]));

					}
				}
				catch
				{
					calDate = System.DateTime.UtcNow;
				}
			}
		}

        /// <summary>
        /// Builds the cache key
        /// </summary>
        /// <param name="BlogID"></param>
        /// <param name="LanguageID"></param>
        /// <param name="Preview"></param>
        /// <param name="ArchiveMode"></param>
        /// <returns>string</returns>
        private string GetIdentifier(long BlogID, int LanguageID, bool Preview, string ArchiveMode)
		{
			// The key combines the resolved blog ID, the language, the preview flag and the mode
			// name. For example, blog 7, language 2, no preview and a given mode give
			// "BlogArchive__7_2_False_" followed by the mode name.
			return ("BlogArchive__" + GetBlogID.ToString() + "_" + LanguageID.ToString() + "_" + Preview.ToString() + "_" + ArchiveMode);
		}

        /// <summary>
        /// Reads from cache
        /// </summary>
        private void ReadCachedItem()
		{
			// The key is set before the cacheable check, so PutCache in BuildOutput always has it.
			// When caching is off, Text becomes null and forces a fetch.
			this._identifier = GetIdentifier(GetBlogID, LanguageID, Preview, _archivemode.ToString());
			if (RunTime && Cache.Cacheable(false))
			{
				try 
				{
					// A cache miss casts to null, and a failed read is also treated as a miss.
					Text = (string)(Cache.GetCache(this._identifier));
				}
				catch 
				{
					Text = null;
				}
			}
			else
				Text = null;
        }
        #endregion
    }
}
