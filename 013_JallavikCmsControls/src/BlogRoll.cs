/*
 * Server control that renders one blog's blog roll, fetched through Connection.GetBlogRoll and
 * held in the shared cache. RenderContents calls Fill, and Fill runs BuildOutput only while the
 * control is dirty. BuildOutput tries the cache first, under a key of blog ID, language and
 * preview flag, then fetches and caches a non-empty result for CacheInterval seconds. At run time
 * outside preview, Wrap embeds the markup in an edit toolbar tied to the blog ID. Text carries the
 * built markup, and a non-blank Text makes BuildOutput skip all work.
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
	/// BlogRoll is a server control used to obtain and display the blog link.
	/// </summary>
	[DefaultProperty("Text"), ToolboxData("<{0}:BlogRoll runat=server></{0}:BlogRoll>")]
	public class BlogRoll:EkWebControl
	{
		private long _BlogID = 0;
		private Jallavik.Cms.BlogRoll _BlogRoll = new Jallavik.Cms.BlogRoll ();
		private string _identifier = "";

		/// <summary>
		/// Blog ID from which to output entries.
		/// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(@"\"),
		Description("The ID of the blog from which to select entries."),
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
				// Only a real change marks the control dirty, triggering a rebuild and a designer
				// refresh.
				if (_BlogID != value)
				{
					_BlogID = value;
					SetDirty ();
					DesignTimeFill();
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
			// _FillCount counts actual builds; SetClean prevents another build until the control
			// is dirty again.
			if (Dirty && CallBackCheck ())
			{
				_FillCount++;
				BuildOutput ();
				SetClean ();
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
		/// Renders inner content of tag.
		/// </summary>
		/// <param name="writer"></param>
		protected override void RenderContents (HtmlTextWriter writer)
		{
			try
			{
				bool _bInsertedClass = false;
				// Markup built during this render is cleared afterwards, so the next render looks
				// it up or fetches it again instead of treating it as fixed text.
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
				// At design time the notice is written; in every case the exception text is kept
				// in _Error and rendering stops silently.
				if (DesignTime)
				{
					writer.Write (ErrorNotice);
				}
				_Error = ex.ToString ();
			}
		}

		protected override void BuildOutput ()
		{
			// WrapTag is always reset to div before building, whatever the property was set to.
			base.WrapTag = "div";
			if (Text.Trim() == string.Empty)
			{
				try
				{
					ReadCachedItem ();
					// A cache hit skips the fetch, and only non-empty results are cached.
					if (Text == null || Text == string.Empty)
					{
                        Text = Connection.GetBlogRoll(_BlogID);
						if (Text != null && Text != string.Empty && Cache.Cacheable() == true)
						{
							Cache.PutCache (_identifier, Text, CacheInterval);
						}
					}
					// If the fetch returned null, this Length check throws, and the
					// NullReferenceException handler supplies the placeholder.
					if (Text.Length == 0)
					{
						Text = DesignTimeParse ("No Items");
					}
				}
				catch (WsDneException)
				{
                    // A missing web service, a null reference and any other exception each get
                    // their own placeholder; only the last records _Error.
                    Text = DesignTimeParse("Blog Roll - WebService Not Found");
				}
                catch (NullReferenceException)
				{
					Text = DesignTimeParse("Blog Roll");
				}
				catch (Exception ex)
				{
                    Text = DesignTimeParse("Blog Roll - Error");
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

		/// <summary>
		/// Wraps the blog roll in toolbars that are used to edit it when it's on an assest that's being editted.
		/// </summary>
		/// <param name="Html">Blog roll html.</param>
		/// <returns></returns>
		public override string Wrap (string Html)
		{
			// The toolbar is added only at run time outside CMS preview; design time and preview
			// return the markup untouched.
			if (RunTime)
			{
				if (! (Connection.api.CmsPreview))
				{
					EkWebMenu toolbar;
					string outputhtml;
					try
					{
						// The blog ID serves as both object path and folder ID. The toolbar's
						// language follows the request's current content language, not this
						// control's LanguageID.
						toolbar = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
						toolbar.MenuContent.Append(Html);
						toolbar.ObjectInformation.ObjectPath = _BlogID.ToString();
						toolbar.ObjectInformation.FolderId = _BlogID;
						toolbar.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
						toolbar.DisplayType.DisplayType = toolbar.DisplayType.BlogRoll;
						outputhtml = toolbar.Render().ToString();
					}
					catch
					{
						// Any failure while building the toolbar falls back to the bare markup, so
						// the roll still renders.
						outputhtml = Html;
					}
					return (outputhtml);
				}
				else
				{
					return (Html);
				}
			}
			else
			{
				return (Html);
			}
		}

		//Caching
		private string GetIdentifier(long BlogID, int LanguageID, Boolean Preview)
		{
			// Example: blog 12, language 3, preview on gives "BlogRoll__12_3_True".
			return ("BlogRoll__" + BlogID + "_" + LanguageID + "_" + Preview);
		}

		private void ReadCachedItem()
		{
            // _identifier is set first because BuildOutput passes it to PutCache after a miss.
            _identifier = GetIdentifier(_BlogID, LanguageID, Preview);
			if (RunTime && Cache.Cacheable(false))
			{
				try
				{
					Text = ((System.String)(Cache.GetCache(_identifier)));
				}
				catch
				{
					// A failed cache read or cast is treated as a miss.
					Text = null;
				}
			}
			else
			{
				// Outside run time, or with caching unavailable, Text is null, so BuildOutput
				// always fetches.
				Text = null;
			}
		}
	}
}
