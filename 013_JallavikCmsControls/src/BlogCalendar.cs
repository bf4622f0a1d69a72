/*
 * Renders a blog calendar from Connection.GetBlogCalendar for the control's own BlogID; it never
 * reads a blog ID from the query string. The date comes from blogyear/blogmonth/blogday when
 * present. It follows the same Fill/RenderContents flow as the other blog controls: BuildOutput
 * runs only while the control is dirty and only when Text is blank. No cache is read or written,
 * and the request's content language is restored afterward. WrapTag is kept in its own field and
 * copied to the base class at build time.
 */
namespace Jallavik.Cms.Controls 
{
	using System;
	using System.Drawing.Design;
	using System.Web;
	using System.Web.UI;
	using System.ComponentModel;
	using System.Web.UI.WebControls;
	
    using Jallavik.Cms;
    using Jallavik.Cms.PageBuilder;

    /// <summary>
    /// Blog control
    /// </summary>
	[DefaultProperty("BlogID"), 
	ToolboxData("<{0}:BlogCalendar runat=server></{0}:BlogCalendar>")]
	public class BlogCalendar : EkWebControl
	{
        #region members
        private Jallavik.Cms.BlogData _Blog = new Jallavik.Cms.BlogData();
		/// <summary>
		/// Passed to GetBlogCalendar. It falls back to the current UTC time when the query-string
		/// date cannot be parsed.
		/// </summary>
		private System.DateTime calDate = System.DateTime.UtcNow;
		private string urlpath = "";
		private long _BlogID = 0;
		/// <summary>
		/// Local copy of the wrapping tag, defaulting to "div". BuildOutput pushes it to the base
		/// class.
		/// </summary>
		protected string _WrapTag = "div";
        #endregion
        #region accessors

        /// <summary>
        /// Returns the blog ID associated with control
        /// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
		Description("The ID of the blog for which to display a calendar for."),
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
				// Only a changed ID marks the control dirty and refreshes the design view.
				if (this._BlogID != value)
				{
					this._BlogID = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

        /// <summary>
        /// Returns/Sets the cache internval
        /// </summary>
        [Browsable(false),
#pragma warning disable 0618
        Obsolete("CacheInterval is not supported by this control."),
#pragma warning restore 0618
        Description("Interval to cache this control in second(s)."), 
		DefaultValue(0)]
        public virtual double CacheInterval
		{
			get
			{
				return(_CacheInterval);
			}
			set
			{
				
				if (_CacheInterval != value)
				{
					_CacheInterval = value;
				}
			}
		}

        /// <summary>
        /// returns/sets the wrapping tag
        /// </summary>
        [Browsable(true),
        Category("Jallavik"),
		Description("Allows a developer to specify control's tag. Default is assumed '<div>'."),
		DefaultValue("div"),
		TypeConverter(typeof(WrapTagTypeConverter))
		]
        public string WrapTag
		{
			get
			{
				return _WrapTag;
			}
			set
			{
				// Stored only here. It takes effect when BuildOutput copies it to base.WrapTag.
				if (_WrapTag != value)
				{
					_WrapTag = value;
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
			// Builds only while dirty and when CallBackCheck allows it. SetClean prevents a second
			// fetch during the same render.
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
                bool EmptyText = false;

                // If Text was blank before Fill, it is cleared after writing, so the next build
                // fetches again instead of treating the calendar markup as preset text.
                if (Text.Trim() == string.Empty)
                    EmptyText = true;

                Fill();
				if (this.Hide == false)
					writer.Write(this.Wrap(Text));
				else
					writer.Write(DesignTimeParse("Blog Calendar"));

				if (EmptyText == true) ClearText();

				base.RenderContents(writer);
			}
			catch (Exception ex)
			{
				// At runtime an exception produces no visible message.
				if(this.DesignTime)
				{
					writer.Write(this.ErrorNotice);
				}
				// The exception text is kept in _Error, not written to the output.
				_Error = ex.ToString();
			}
		}

        /// <summary>
        /// Builds the output to be displayed.
        /// </summary>
		protected override void BuildOutput()
		{
			// The request's content language is captured at runtime so it can be restored if it
			// changes during the build.
			int PreviousDisplayLanguage = 0;

			if (DesignTime == false)
			{
				PreviousDisplayLanguage = Connection.api.RequestInformationRef.ContentLanguage;
			}

			int LangID = LanguageID;
			// -1 selects the site's default content language.
			if (LangID == -1)
			{
				LangID = Connection.api.RequestInformationRef.DefaultContentLanguage;
			}

            // The local WrapTag must be copied to the base class before rendering, or the base
            // would keep its own tag.
            base.WrapTag = this.WrapTag;

            try
			{
				// The URL path lets the calendar's links point back to this page. A failure to
				// read it leaves it empty.
				if (RunTime)
					urlpath = this.Context.Request.ServerVariables["URL"];
			}
			catch
			{
				urlpath = "";
			}

			GetCurrentDate();

            if (Text.Trim() == string.Empty)
            {
                try
                {
                    // Uses _BlogID directly. A blog ID of 0 or less shows the placeholder without
                    // calling the service.
                    if (this._BlogID > 0)
                    {
                        Text = Connection.GetBlogCalendar(this._BlogID, urlpath, calDate, 1, 1, LangID);
                        // An empty calendar resets _BlogID to 0 and shows the placeholder.
                        if (Text == "")
                        {
                            this._BlogID = 0;
                            Text = DesignTimeParse("Blog Calendar");
                        }
                    }
                    else
                    {
                        Text = DesignTimeParse("Blog Calendar");
                    }
                }
                catch (WsDneException)
                {
                    // A missing web service, null data and other errors each produce their own
                    // placeholder. Only the general case keeps the exception text.
                    Text = DesignTimeParse("Blog Calendar - WebService Not Found");
                }
                catch (NullReferenceException)
                {
                    Text = DesignTimeParse("Blog Calendar");
                }
                catch (Exception ex)
                {
                    Text = DesignTimeParse("Blog Calendar - Error");
                    _Error = ex.ToString();
                }
            }
			// The language is restored only at runtime and only when it differs from the captured
			// value.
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
        /// Wraps the content of the control.
        /// </summary>
        /// <param name="Html"></param>
        /// <returns></returns>
        public override string Wrap(string Html)
        {

            // The calendar markup is returned without an edit menu.
            return Html;
        }

        #endregion

        /// <summary>
        /// Gets the current date
        /// </summary>
        private void GetCurrentDate()
		{
			if (RunTime)
			{
				try
				{
					// blogday is optional and defaults to 1. For example, blogyear=Y&blogmonth=3
					// gives the 1st of March in year Y. A missing month converts to 0, or an
					// impossible day such as 30 in February, makes DateTime throw, and UtcNow is
					// used instead.
					if ((Context.Request != null) && (Context.Request.QueryString["blogyear"] != null))
					{
						int year = Convert.ToInt32(Context.Request.QueryString["blogyear"]);
						int month = Convert.ToInt32(Context.Request.QueryString["blogmonth"]);
						int day;
						if (Context.Request.QueryString["blogday"] != null)
							day = Convert.ToInt32(Context.Request.QueryString["blogday"]);
						else
							day = 1;
						calDate = new DateTime(year, month, day);
					}
				}
				catch
				{
					calDate = System.DateTime.UtcNow;
				}
			}
		}
	}
}
