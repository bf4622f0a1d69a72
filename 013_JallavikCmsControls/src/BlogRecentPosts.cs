using System;
using System.Web.UI;
using Jallavik.Cms;
using Jallavik.Cms.ToolBar;
using System.ComponentModel;
using Jallavik.Cms.Common;



[assembly: System.Web.UI.TagPrefix("jallavik", "cms")]
namespace Jallavik.Cms.Controls
{
    //The "<%@ Register TagPrefix=Jallavik %>" mimics the behavior of System.Web.UI.ToolboxDataAttribute (it overrides it). 
	/// <summary>
	/// BlogRecentPosts is a server control used to obtain and display recent posts from a blog and renders the blog link for those posts.
	/// </summary>
	[DefaultProperty("Text"), ToolboxData("<{0}:BlogRecentPosts runat=server></{0}:BlogRecentPosts>")]
	public class BlogRecentPosts:EkWebControl
	{
		private long _BlogID = 0;
		private int _numberrecent = 5;
		BlogData _Blog = new BlogData ();
		private string _identifier = "";
		private EkEnumeration.BlogStartDateRange _RangeType; //Added for filtering
		/// <summary>
		/// Blog ID for which to output entries.
		/// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(0),
		Description("The ID of the blog from which to select recent posts."),
		Editor(typeof(DefaultBlogIDUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public long BlogID
		{
			get
			{
				return (_BlogID);
			}
			set
			{
				if (_BlogID != value)
				{
					_BlogID = value;
					SetDirty ();
					DesignTimeFill();
				}
			}
		}
		[
		Browsable (false),
		DefaultValue ("div")
		]
		public new string WrapTag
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
		/// Number of blog entries to display.
		/// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
		Description("Sets the number of recent posts to display."),
		DefaultValue(5)
		]
		public int NumberofPosts
		{
			get
			{
				return (_numberrecent);
			}
			set
			{
				// The guard tests the current value, not the new one, so a negative value can be
				// stored once; after that, further sets only reset it to 0.
				if (_numberrecent > -1 && _numberrecent != value)
				{
					_numberrecent = value;
					SetDirty ();
					DesignTimeFill();
				}
				else if (_numberrecent < 1)
				{
					// Reached when the value is unchanged or the current value is negative.
					_numberrecent = 0;
				}
			}
		}

		[
		Bindable(true),
		Category("Jallavik"),
		Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
		DefaultValue(0)
		]
		/// <summary>
		/// The duration that the result set will be cached
		/// </summary>
		public virtual double CacheInterval
		{
			get {
                return _CacheInterval;
			}
			set
			{
				if (_CacheInterval != value)
				{
					_CacheInterval = value;
				}
			}
		}

		[
		Bindable(true),
		Category("Jallavik"),
		Description("Sets the start date of the blog post from the current date."),
		DefaultValue(0)
		]
		public EkEnumeration.BlogStartDateRange BlogStartDateRange
		{
			get
			{
				return (_RangeType);
			}
			set
			{
				// Not marking the control dirty, so a change takes effect only on the next build
				// that another setter or the base triggers.
				_RangeType = value; //set here and used in BuildOutput()
			}
		}

		/// <summary>
		/// Obtains/Refreshes the object's data.
		/// </summary>
		public override void Fill ()
		{
			// Rebuilds only when dirty and the callback check passes, then marks clean so repeated
			// renders reuse Text.
			if (Dirty && CallBackCheck ())
			{
				_FillCount++;
				BuildOutput ();
				SetClean ();
			}
		}

		/// <summary>
		/// Renders inner content of tag.
		/// </summary>
		/// <param name="writer"></param>
		protected override void RenderContents (HtmlTextWriter writer)
		{
			try
			{
				// Remembers whether Text was empty before Fill so generated output is cleared
				// after rendering and rebuilt next time rather than persisting.
				bool _bInsertedClass = false;
				if (Text.Trim () == string.Empty)
				{
					_bInsertedClass = true;
				}
				Fill ();
				if (! Hide)
				{
					writer.Write (Wrap (Text));
				}
				else
				{
					writer.Write ("Blog Recent Entries");
				}
				if (_bInsertedClass)
				{
					ClearText ();
				}
				base.RenderContents (writer);
			}
			catch (System.Exception ex)
			{
				if (DesignTime)
				{
					writer.Write (ErrorNotice);
				}
				_Error = ex.ToString ();
			}
		}

		protected override void BuildOutput ()
		{
			int orig_Language = 0;
			// The request language is captured so it can be restored after the fetch, which may
			// change it; at design time there is no connection to read.
			if (!DesignTime) {
				//Added for Design to not crash on build the site
				orig_Language = this.Connection.api.RequestInformationRef.ContentLanguage;
			}
			int newLanguageid = (int)(this.LanguageID);
			
			// -1 selects the site's default content language.
			if (newLanguageid == -1) {
				
				//If the language id is equal to -1, we are using the default language.
                newLanguageid = Connection.api.RequestInformationRef.DefaultContentLanguage;
			}
			// Forces div whatever WrapTag was set to.
			base.WrapTag = "div";
			// Text set in markup is output as is and never fetched or cached.
			if (Text.Trim() == string.Empty)
			{
				try
				{
					// BlogID 0 or negative skips the fetch and shows the "No Items" notice.
					if (_BlogID > 0)
					{
						ReadCachedItem ();
						if (Text == null || Text == string.Empty)
						{
							Text = Connection.GetBlogRecentPosts (_BlogID, _numberrecent, newLanguageid, _RangeType); //Added EkEnum param for Filtering
							// Empty results are never cached, so an empty blog is fetched on every
							// build.
							if (Text != null && Text != string.Empty && Cache.Cacheable() == true)
							{
								Cache.PutCache (_identifier, Text, CacheInterval);
							}
						}
					}
					else
					{
						Text = "";
					}
					if (Text == "")
					{
						Text = DesignTimeParse ("No Items");
					}
				}
				catch (WsDneException)
				{
					Text = DesignTimeParse("Blog Recent Posts - WebService Not Found");
				}
                catch (NullReferenceException)
				{
					Text = DesignTimeParse("Blog Recent Posts");
				}
				catch (Exception ex)
				{
					Text = DesignTimeParse("Blog Recent Posts - Error");
					_Error = ex.ToString ();
				}
			}

			//Restore Contentlanguage (If this will be language defined on the Widget)
			if (!DesignTime && orig_Language != this.Connection.api.RequestInformationRef.ContentLanguage) {
				this.Connection.api.RequestInformationRef.ContentLanguage = orig_Language;
			}
		}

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
		/// Wraps blogs in toolbars that are used to edit content when it's on an assest that's being editted.
		/// </summary>
		/// <param name="Html">Blog html.</param>
		/// <returns></returns>
		public override string Wrap (string Html)
		{
			if (RunTime)
			{
				// The editing toolbar is added only at run time outside preview; if building it
				// fails, the plain HTML is shown.
				if (!(Connection.api.CmsPreview))
				{
					EkWebMenu toolbar;
					string outputhtml;
					try
					{
						toolbar = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
						toolbar.MenuContent.Append(Html);
						toolbar.ObjectInformation.ObjectPath = _BlogID.ToString();
						toolbar.ObjectInformation.FolderId = _BlogID;
						toolbar.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
						toolbar.DisplayType.DisplayType = toolbar.DisplayType.BlogEntries;
						outputhtml = toolbar.Render().ToString();
					}
					catch
					{
						outputhtml = Html;
					}
					return (outputhtml);
				}
				else
				{
					//in preview and callback situations
					return (Html);
				}
			}
			else
			{
				//DesignTime situations
				return (Html);
			}
		}

		//Caching
		private string GetIdentifier(long BlogID, int LanguageID, Boolean Preview, int NumberRecent)
		{
			// Key example: blog 12, 5 posts, language 1033, not preview gives
			// "BlogRecentPosts__12_5_1033_False_" followed by the date range. The date range is in
			// the key, so controls differing only by range keep separate entries.
			return ("BlogRecentPosts__" + BlogID + "_" + NumberRecent + "_" + LanguageID + "_" + Preview + "_" + _RangeType);
		}

		private void ReadCachedItem()
		{
			_identifier = GetIdentifier(_BlogID, LanguageID, Preview, _numberrecent);
			// Cache is read only at run time; otherwise Text is nulled so BuildOutput fetches
			// fresh.
			if (RunTime && Cache.Cacheable(false))
			{
				try
				{
					// A missing or non-string entry leaves Text null or is caught, which forces a
					// fetch.
					Text = ((System.String)(Cache.GetCache(_identifier)));
				}
				catch
				{
					Text = null;
				}
			}
			else
			{
				Text = null;
			}
		}
	}
}
