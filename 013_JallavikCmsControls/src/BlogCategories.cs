/*
 * Renders a blog's category list from Connection.GetBlogCategories for the control's BlogID. At
 * runtime, when not in CMS preview, the list is wrapped in an edit toolbar menu. Output is cached
 * under a key of blog ID, language and preview flag, and non-empty results are kept for
 * CacheInterval seconds. As in the other blog controls, Fill runs BuildOutput only while the
 * control is dirty, and the request's content language is restored afterward.
 * DefaultBlogIDUITypeEditor lets a designer pick the blog through a CMS explorer dialog in blog
 * mode.
 */
namespace Jallavik.Cms.Controls
{
	using System;
	using System.Web;
	using System.Web.UI;
	using System.ComponentModel;
	using System.Web.UI.WebControls;
	using System.Drawing.Design;
	
    using Jallavik.Cms;
    using Jallavik.Cms.PageBuilder;

    /// <summary>
    /// Blog control
    /// </summary>
	[DefaultProperty("Text"), 
	ToolboxData("<{0}:BlogCategories runat=server></{0}:BlogCategories>")]
	public class BlogCategories : EkWebControl
	{
        #region members
        private Jallavik.Cms.BlogData _Blog = new Jallavik.Cms.BlogData();
		/// <summary>
		/// Cache key set by ReadCachedItem before BuildOutput may store a result under it.
		/// </summary>
		private string _identifier = "";
		private long _BlogID = 0;
        #endregion
        #region accessors

        /// <summary>
        /// Returns/Sets blog ID
        /// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
		Description("The ID of the blog from which to display a list of categories."),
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
        /// Returns/Sets the wrapping tag
        /// </summary>
        [Browsable(false),
         DefaultValue("div")]
        public string WrapTag
        {
            get
            {
                return base.WrapTag;
            }
            set
            {
                // Hidden from the designer. BuildOutput sets it to "div" on every build anyway.
                if (base.WrapTag != value)
                {
                    base.WrapTag = value;
                }

            }
        }

        /// <summary>
        /// Returns/Sets the cache interval
        /// </summary>
		[Bindable(true), 
		Category("Jallavik"),
		Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."), 
		DefaultValue(0)
		]
        public virtual double CacheInterval
		{
			get
			{
				return(_CacheInterval);
			}
			set
			{
				
				// Seconds for which a fetched category list stays cached.
				if (_CacheInterval != value)
				{
					_CacheInterval = value;
				}
			}
		}
        #endregion
        #region Methods

        /// <summary>
        /// Fills control with content
        /// </summary>
        public override void Fill()
		{
			// Builds at most once per dirty state. SetClean prevents refetching during the same
			// render.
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

                // A Text that was blank before Fill is cleared after writing, so a later build
                // fetches fresh data.
                if (Text.Trim() == string.Empty)
                    EmptyText = true;

                Fill();
                // A hidden control writes the "Blog Roll" placeholder instead of the list.
                if (this.Hide == false)
					writer.Write(this.Wrap(Text));
				else
					writer.Write(DesignTimeParse("Blog Roll"));

				if (EmptyText == true) ClearText();

				base.RenderContents(writer);
			}
			catch (Exception ex)
			{
				// At runtime an exception leaves no visible message. The details go only to
				// _Error.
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
			// changes during the build.
			int PreviousDisplayLanguage = 0;

			if (DesignTime == false)
			{
				PreviousDisplayLanguage = Connection.api.RequestInformationRef.ContentLanguage;
			}

			int LangID = LanguageID;
			if (LangID == -1)
			{
				LangID = Connection.api.RequestInformationRef.DefaultContentLanguage;
			}

            // Any WrapTag set earlier is replaced with "div" on every build.
            WrapTag = "div";

            if (Text.Trim() == string.Empty)
            {
                try
                {
                    // The URL path is read outside any local catch. If reading it fails at
                    // runtime, the general handler below shows the error placeholder.
                    string urlpath = ""; 

                    if (RunTime)
                    {
                        urlpath = this.Context.Request.ServerVariables["URL"];
                    }

                    // For a positive ID, the cache is tried first and the list is fetched only on
                    // a miss. A non-positive ID shows the "Blog Categories" placeholder.
                    if (this._BlogID > 0)
                    {
                        ReadCachedItem();
                        if ((Text == null) || (Text == string.Empty))
                        {
                            Text = Connection.GetBlogCategories(this._BlogID, urlpath, LangID);

                            // Only non-empty results are cached, and only when caching is allowed,
                            // so an empty list is fetched again next time.
                            if ((Text != null) && (Text != string.Empty) && (Cache.Cacheable(false)))
                            {
                                Cache.PutCache(_identifier, this.Text, CacheInterval);
                            }
                        }
                    }
                    else
                    {
                        Text = DesignTimeParse("Blog Categories");
                    }

                    // An empty list resets _BlogID to 0 and shows a "No Items" placeholder.
                    if (Text == "")
                    {
                        this._BlogID = 0; Text = DesignTimeParse("No Items");
                    }
                }
                catch (WsDneException)
                {
                    // A missing web service, null data and other errors each produce their own
                    // placeholder. Only the general case records the exception.
                    Text = DesignTimeParse("Blog Categories - WebService Not Found");
                }
                catch (NullReferenceException)
                {
                    Text = DesignTimeParse("Blog Categories");
                }
                catch (Exception ex)
                {
                    Text = DesignTimeParse("Blog Categories - Error");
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
        /// Returns/Sets displayed text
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
        /// Wraps the control with edit menus
        /// </summary>
        /// <param name="Html">String</param>
        /// <returns></returns>
        public override string Wrap(string Html)
        {

            // The menu is added only at runtime outside CMS preview. In every other case the
            // markup is returned unchanged.
            if (RunTime)
            {
                if (!Connection.api.CmsPreview)
                {
                    ToolBar.EkWebMenu menu;

                    try
                    {
                        menu = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
                        menu.MenuContent.Append(Html);
                        // The blog ID serves as both the menu's object path and its folder ID.
                        menu.ObjectInformation.ObjectPath = _BlogID.ToString();
                        menu.ObjectInformation.FolderId = _BlogID;
                        menu.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                        
                        menu.DisplayType.DisplayType = menu.DisplayType.BlogCategories;

                        return menu.Render().ToString();
                    }
                    catch
                    {
                        // If building or rendering the menu fails, the unwrapped list is shown
                        // instead of an error.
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
        #endregion
        #region helpers
        /// <summary>
        /// Returns the cache key for the control
        /// </summary>
        /// <param name="BlogID"></param>
        /// <param name="LanguageID"></param>
        /// <param name="Preview"></param>
        /// <returns></returns>
        private string GetIdentifier(long BlogID, int LanguageID, bool Preview)
		{
			// For example, blog 7, language 2 and no preview give the key
			// "BlogCategories__7_2_False".
			return ("BlogCategories__" + BlogID.ToString() + "_" + LanguageID.ToString() + "_" + Preview.ToString());
		}

        /// <summary>
        /// Retreives a cached item
        /// </summary>
        private void ReadCachedItem()
		{
			// The key is set even when caching is off, so PutCache and the read always use the
			// same key. Caching being off forces Text to null and a fresh fetch.
			this._identifier = GetIdentifier(_BlogID, LanguageID, Preview);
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
    #region helping type editors

    /// <summary>
    /// Lets the blog ID be picked at design time
    /// </summary>
    public class DefaultBlogIDUITypeEditor : System.Drawing.Design.UITypeEditor
	{
		
		/// <summary>
		/// A modal dialog is offered only when both a context and a control instance are present.
		/// </summary>
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			if (context != null)
			{
				if (context.Instance != null) 
				{
					return UITypeEditorEditStyle.Modal;
				}
				else
				{
					return base.GetEditStyle(context);
				}
			}
			else
			{
				return base.GetEditStyle(context);
			}
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			// Without a context, a provider and an instance, the value is returned unchanged.
			if ((context != null) && (provider != null))
			{
				if (context.Instance != null)
				{
                    // The explorer always opens with this fixed language ID, whatever the
                    // control's language is.
                    const int languageId = 1033;
                    CmsExplorer explorer = new CmsExplorer(DisplayType.UseBlogUI, value, languageId);
					if (explorer.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
                        // On OK, the selected blog replaces the value unconditionally. No check
                        // for 0 is made here, unlike the analytics editor.
                        value = explorer.GetSelectedBlog();
					}
					// The dialog is disposed whether or not the user chose OK.
					explorer.Dispose();
					return value;
				}
				else
				{
					return value;
				}
			}
			else
			{
				return value;
			}
		}
    }
    #endregion
}
