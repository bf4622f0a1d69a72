/*
 * Server control that renders the RSS link markup for one blog, fetched through
 * Connection.GetBlogRSS and held in the shared cache. Rendering calls Fill, which rebuilds only
 * while the control is dirty. BuildOutput first tries the cache under a key made of blog ID,
 * language and preview flag. On a miss it fetches, and it stores a non-empty result for
 * CacheInterval seconds. Text holds the built markup and also acts as the "already built" signal,
 * because BuildOutput does nothing while Text is non-blank.
 */
using System;
using System.Web.UI;
using Jallavik.Cms;
using Jallavik.Cms.ToolBar;
using System.ComponentModel;

[assembly: System.Web.UI.TagPrefix("jallavik", "cms")]
namespace Jallavik.Cms.Controls
{
    //The "<%@ Register TagPrefix=Jallavik %>" mimics the behavior of System.Web.UI.ToolboxDataAttribute (it overrides it). 
	/// <summary>
	/// BlogRSS is a server control used to display the RSS link.
	/// </summary>
	[DefaultProperty("Text"), ToolboxData("<{0}:BlogRSS runat=server></{0}:BlogRSS>")]
	public class BlogRSS:EkWebControl
	{
		private long _BlogID = 0;
		private string _identifier = "";

		/// <summary>
		/// Blog ID for the RSS feed.
		/// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(@"\"),
		Description("The ID of the blog to be output as an RSS feed."),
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
				// Changing the ID marks the control dirty so the next Fill rebuilds, and refreshes
				// the designer view.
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
		Description ("Allows a developer to specify control's tag."),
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

		[
		Bindable(true),
		Category("Jallavik"),
		Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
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

		/// <summary>
		/// Obtains/Refreshes the object's data.
		/// </summary>
		public override void Fill ()
		{
			// Builds only when the control is marked dirty; SetClean stops repeat builds until it
			// is marked dirty again.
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
				bool _bInsertedClass = false;
				// If Text was blank before Fill, the built markup is cleared after writing.
				// Otherwise a later build would see non-blank Text and skip the cache and fetch.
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
					writer.Write ("Blog Roll");
				}
				if (_bInsertedClass)
				{
					ClearText ();
				}
				base.RenderContents (writer);
			}
			catch (System.Exception ex)
			{
				// At run time the exception is swallowed and nothing more is written; only the
				// designer shows the notice and exception text.
				if (DesignTime)
				{
					writer.Write (ErrorNotice);
					writer.Write (ex.ToString());
				}
			}
		}

		protected override void BuildOutput ()
		{
			// WrapTag is forced to div whatever was assigned to the property.
			base.WrapTag = "div";
			// Text already supplied by the page is rendered as is, with no cache lookup or fetch.
			if (Text.Trim() == string.Empty)
			{
				try
				{
					ReadCachedItem ();
					// A cache hit leaves Text filled and skips the fetch. Empty results are never
					// cached, so they are fetched again on every build.
					if (Text == null || Text == string.Empty)
					{
                        Text = Connection.GetBlogRSS(_BlogID, this.Page.Header);
						if (Text != null && Text != string.Empty && Cache.Cacheable() == true)
						{
							Cache.PutCache (_identifier, Text, CacheInterval);
						}
					}
				}
                catch (NullReferenceException)
				{
					// A null reference yields the plain placeholder; other exceptions yield the
					// error placeholder and keep the details in _Error.
					Text = DesignTimeParse("Blog RSS");
				}
				catch (Exception ex)
				{
					Text = DesignTimeParse("Blog RSS - Error");
					_Error = ex.ToString ();
				}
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

		//Caching
		private string GetIdentifier(long BlogID, int LanguageID, Boolean Preview)
		{
			// Example: blog 12, language 3, not preview gives "BlogRSS__12_3_False". The ID,
			// language and preview flag each keep separate entries.
			return ("BlogRSS__" + BlogID + "_" + LanguageID + "_" + Preview);
		}

		private void ReadCachedItem()
		{
			// The key is set even when the cache is skipped, because BuildOutput reuses
			// _identifier for PutCache.
			_identifier = GetIdentifier(_BlogID, LanguageID, Preview);
			if (RunTime && Cache.Cacheable(false))
			{
				try
				{
					Text = ((System.String)(Cache.GetCache(_identifier)));
				}
				catch
				{
					// A failed read or cast counts as a cache miss.
					Text = null;
				}
			}
			else
			{
				// At design time, or when caching is unavailable, Text is null, so BuildOutput
				// always fetches.
				Text = null;
			}
		}
	}
}
