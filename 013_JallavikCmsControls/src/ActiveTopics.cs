/*
 * Renders a list of forum topics for one board as an ASP.NET server control, ordered by activity
 * or by recency. Fill drives the work: ReadAll first tries the cache through ReadCacheItem,
 * otherwise asks the connection for ready-made HTML and caches it under the key built by
 * GetIdentifier, and BuildOutput then settles Text, falling back to a design-time placeholder.
 * RenderContents calls Fill, writes Text, and clears it again when it started empty. The BoardID,
 * DisplayMode, URLPath and MaxNumber setters mark the control dirty and refill the designer view,
 * so the next Fill fetches again. A modal property editor and two standard-value converters
 * support the designer.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Web;
using System.Web.UI;
using Jallavik.Cms;

namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Text carries the rendered HTML between calls; _DisplayText is rebuilt by ReadAll and read
	/// back by BuildOutput, so ReadAll must run before BuildOutput within Fill.
	/// </summary>
	[DefaultProperty("BoardID"),
	ToolboxData("<{0}:ActiveTopics runat=server></{0}:ActiveTopics>")]
    public class ActiveTopics : EkWebControl
	{
		#region Member Variables

		#region Properties

		private long _BoardID = 0;
		/// <summary>
		/// Defaults to Active because Active is the enum's zero value.
		/// </summary>
		private eDisplayMode _displaymode;
		/// <summary>
		/// Stays null until the first ReadAll that gets past the design-time web service check;
		/// BuildOutput catches the resulting NullReferenceException.
		/// </summary>
		private System.Text.StringBuilder _DisplayText;
        /// <summary>
        /// These three query string names are passed to the connection as custom attributes and are
        /// also part of the cache key.
        /// </summary>
        private string _dynamicForumParam =     "f";
        private string _dynamicGroupParam =     "g";
        private string _dynamicThreadParam =    "t";
		private int _MaxNumber = 10;
		/// <summary>
		/// Never changed in the shown code, and Wrap returns its input unchanged, so both output
		/// branches write the same Text.
		/// </summary>
		private bool WrapMe = true;
		/// <summary>
		/// When this is blank at runtime, ReadAll replaces it with the current request URL and
		/// keeps that value for later fills.
		/// </summary>
		private string _urlpath = "";
		/// <summary>
		/// Cache key computed by ReadCacheItem and reused by ReadAll when storing the fetched HTML.
		/// </summary>
		private string _identifier = string.Empty;
		#endregion
			
		#region Enumerations

		public enum eDisplayMode
		{
			Active = 0,
			Recent = 1
		}		
		
		#endregion
		
		#region Properties

		/// <summary>
		/// ID of the board from which to get entries.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue(0),
		Description("The ID of the board from which to get entries."),
		Editor(typeof(DefaultForumUITypeEditor), typeof(UITypeEditor))]
		public long BoardID
		{
			get
			{
				return _BoardID;
			}
			set
			{
				// Only a real change marks the control dirty and refreshes the designer view, so
				// assigning the same board ID does not cause a refetch.
				if(_BoardID != value)
				{
					_BoardID = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// Active or Recent. In Active mode, the server control displays the most active posts. In Recent mode, the server control displays the latest posts.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue(eDisplayMode.Active),
		Description("Choose between Active or Recent. In Active mode, the server control displays the most active posts. In Recent mode, the server control displays the latest posts.")]
		public eDisplayMode DisplayMode
		{
			get
			{
				return _displaymode;
			}
			set
			{
				if(_displaymode != value)
				{
					_displaymode = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
			}
		}

        /// <summary>
        /// Gets or Sets the QueryString parameter to read a Forum ID dynamically.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue("f"),
        Description("Gets or Sets the QueryString parameter to read a Forum ID dynamically.")]
        public string DynamicForumParameter
        {
            get
            {
                return _dynamicForumParam;
            }

            set
            {
                // Unlike BoardID, this setter does not call SetDirty, so the new name is used only
                // when a Fill runs because of some other change; it also changes the cache key.
                CheckForSpecialChars("DynamicForumParameter", value);
                _dynamicForumParam = value;
            }

        }
        /// <summary>
        /// Gets or Sets the QueryString parameter to read a Thread ID dynamically.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue("t"),
        Description("Gets or Sets the QueryString parameter to read a Thread ID dynamically.")]
        public string DynamicThreadParameter
        {
            get
            {
                return _dynamicThreadParam;
            }

            set
            {
                // Same handling as DynamicForumParameter: checked by CheckForSpecialChars and
                // stored without marking the control dirty.
                CheckForSpecialChars("DynamicThreadParameter", value);
                _dynamicThreadParam = value;
            }

        }
        /// <summary>
        /// Gets or Sets the QueryString parameter to read a Group ID dynamically.
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue("g"),
        Description("Gets or Sets the QueryString parameter to read a Group ID dynamically.")]
        public string DynamicGroupParameter
        {
            get
            {
                return _dynamicGroupParam;
            }

            set
            {
                // Same handling as DynamicForumParameter: checked by CheckForSpecialChars and
                // stored without marking the control dirty.
                CheckForSpecialChars("DynamicGroupParameter", value);
                _dynamicGroupParam = value;
            }

        }
        /// <summary>
        /// The URL path to the Forum server control Web page. 
        /// </summary>
        [Bindable(true),
        Category("Jallavik"),
        DefaultValue(""),
        Description("The URL path to the Forum server control’s Web page.")]
        public string URLPath
        {
            get
            {
                return _urlpath;
            }
            set
            {
                if (_urlpath != value)
                {
                    _urlpath = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }
		/// <summary>
		/// The maximum number of topics to return.
		/// </summary>
		[Bindable(true),
		Category("Jallavik"),
		DefaultValue(10),
		Description("The maximum number of topics to return.")]
		public int MaxNumber
		{
			get
			{
				return _MaxNumber;
			}
			set
			{
				// A zero or positive value that differs from the current one is stored and
				// triggers a refill. A negative value, for example -5, resets the count to 10
				// without marking the control dirty, so no refetch follows from that alone.
				if(_MaxNumber != value && value > -1)
				{
					 _MaxNumber = value;
					this.SetDirty();
					this.DesignTimeFill();
				}
				else if(value < 0)
				{
					_MaxNumber = 10;
				}
			}
		}
		
		/// <summary>
		/// Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, set the CacheInterval property to 300 (three hundred). 
		/// </summary>
		[Bindable(true), 
		Category("Jallavik"), 
		Description(@"Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, set the CacheInterval property to 300 (three hundred)."), 
		DefaultValue(0)]
		public virtual double CacheInterval
		{
			get
			{
				return _cacheInterval;
			}
			set
			{
				// Changing the interval does not mark the control dirty; it only affects how long
				// the next PutCache keeps the HTML.
				if (_cacheInterval != value)
				{
					_cacheInterval = value;
				}
			}
									
		}
		#endregion
		#endregion
        #region Fill

        private void ReadAll()
		{
            // At design time with no web service, this returns before _DisplayText is replaced, so
            // BuildOutput sees the previous builder or null and falls back to the placeholder.
            if (!CmsConnection.WSExists && this.DesignTime)
            {
                return;
            }
            _DisplayText = new System.Text.StringBuilder();

            //Initialize custom attributes
            Jallavik.Cms.CustomAttributeList forumAttributes = new CustomAttributeList();
            forumAttributes.Add("DynamicGroupParam");
            forumAttributes["DynamicGroupParam"].Value = this._dynamicGroupParam;
            forumAttributes.Add("DynamicForumParam");
            forumAttributes["DynamicForumParam"].Value = this._dynamicForumParam;
            forumAttributes.Add("DynamicThreadParam");
            forumAttributes["DynamicThreadParam"].Value = this._dynamicThreadParam;

            string strReturn = "";
            // Only at runtime; the resolved URL is written back to the field, so later fills and
            // the URLPath getter return it.
            if (!this.DesignTime && _urlpath.Trim().Length == 0)
            {
                _urlpath = this.Context.Request.ServerVariables["URL"];
            }
            // Loads a cached copy into Text or sets it empty; a cache hit skips the fetch below,
            // and BuildOutput then ignores the empty _DisplayText because Text is already filled.
            ReadCacheItem();
            // IsNullOrEmpty also covers a null that comes back from the cache cast.
            if (String.IsNullOrEmpty(this.Text))
            {
                // Any value other than Recent, including an undefined enum value, falls through to
                // the active-topics query.
                switch (_displaymode)
                {
                    case eDisplayMode.Recent:
                        strReturn = this.Connection.GetRecentTopicsString(_BoardID, _MaxNumber, _urlpath, forumAttributes);
                        break;
                    case eDisplayMode.Active:
                    default:
                        strReturn = this.Connection.GetActiveTopicsString(_BoardID, _MaxNumber, _urlpath, forumAttributes);
                        break;
                }
                if (strReturn.Length > 0)
                {
                    // At runtime any non-empty result is used. At design time an empty list,
                    // matched case-insensitively as <ul></ul>, is replaced by the placeholder
                    // title so the designer shows something visible.
                    if (!this.DesignTime || !(strReturn.ToLower() == "<ul></ul>"))
                    {
                        _DisplayText.Append(strReturn);
                    }
                    else
                    {
                        if (this.DesignTime == true)
                        {
                            _DisplayText.Append("Jallavik Active Topics Control").Append(System.Environment.NewLine);
                        }
                    }
                }
                else
                {
                    // At runtime an empty result leaves Text empty, so nothing is cached and the
                    // next fill queries again.
                    if (this.DesignTime == true)
                    {
                        _DisplayText.Append("Jallavik Active Topics Control").Append(System.Environment.NewLine);
                    }
                }
                this.Text = _DisplayText.ToString();
                if (!String.IsNullOrEmpty(this.Text))
                {
                    // Only non-empty HTML is cached, under the key ReadCacheItem just built, for
                    // CacheInterval.
                    if (this.Cache.Cacheable())
                    {
                        this.Cache.PutCache(_identifier, this.Text, this.CacheInterval);
                    }
                }
            }
		}
		#endregion	
        #region Fill
		public override void Fill()
		{
			// Work happens only when the control is dirty and CallBackCheck allows it; SetClean at
			// the end prevents repeated fetches until a setter marks the control dirty again.
			if(this.Dirty && CallBackCheck())
			{
				this._FillCount++;
				ReadAll();
				BuildOutput();
				this.SetClean();
			}
		}
		/// <summary>
		/// Returns the HTML unchanged, so the WrapMe branches in RenderContents and ToString give
		/// identical output.
		/// </summary>
		public override string Wrap(string Html)
		{	
			return Html;
		}
        #endregion

        #region RenderContent
        private void ReadCacheItem()
		{
            // For example, board 5 in Active mode with MaxNumber 10 and the default parameters
            // gives ActiveTopics_5_Active_, then the language, then _10_f_g_t.
            _identifier = GetIdentifier(this.BoardID.ToString(), this.DisplayMode.ToString(), this.Language.ToString());
            // Outside runtime, or when caching is off, Text is reset so ReadAll always fetches
            // fresh data.
            if (this.RunTime && this.Cache.Cacheable())
			{
				try
				{
                    // A missing entry ends up as null, and a wrongly typed entry ends up as an
                    // empty string through the catch; ReadAll treats both as a miss.
                    this.Text = (string)this.Cache.GetCache(_identifier);
				}
                catch
				{
					this.Text = string.Empty;
				}
			}
			else
			{
				this.Text = string.Empty;
			}
		}
		
		private string GetIdentifier(string BoardID, string DisplayMode, string LanguageID)
		{
			// Board, mode, language, count and the three parameter names are joined with
			// underscores, so controls that differ in any of them get separate cache entries.
			return "ActiveTopics_" + BoardID + "_" + DisplayMode + "_" + LanguageID + "_" + this.MaxNumber.ToString() + "_" + this.DynamicForumParameter + "_" + this.DynamicGroupParameter + "_" + this.DynamicThreadParameter;
		}        

		protected override void RenderContents(HtmlTextWriter writer)
		{
			try
			{
				// Records whether Text was blank before Fill; if so, the freshly filled Text is
				// cleared through ClearText after writing, so it is not kept past this render.
				bool BoolClear = false;		
				if(this.Text.Trim() == string.Empty)
				{
					BoolClear = true;
				}	
				this.Fill();
				// A hidden control writes the DesignTimeParse output with the board ID instead of
				// the topics.
				if(this.Hide == false)
				{
					if(WrapMe)
					{
						writer.Write(this.Wrap(this.Text));
					}
					else
					{
						writer.Write(this.Text);
					}
				}
				else
				{
					writer.Write(this.DesignTimeParse("Active Topics[BoardID = " + _BoardID.ToString() + "]"));
				}
				
				if(BoolClear == true)
				{
					this.ClearText();
				}		
				base.RenderContents(writer);
			}
			catch (System.Exception e)
			{
				// Any failure in filling or writing outputs ErrorNotice and keeps the exception
				// text in _Error, so page rendering does not break.
				writer.Write(this.ErrorNotice);
				this._Error = e.ToString();
			}
		}
		protected override void BuildOutput()
	    {
			// Acts only while Text is blank, for example when the fetch returned nothing or
			// ReadAll returned early at design time.
			if(this.Text.Trim() == string.Empty)
			{				
				try
				{
					// _DisplayText may still be null here after an early return from ReadAll; the
					// NullReferenceException handler turns that case into the placeholder.
					string tempSpotlight = _DisplayText.ToString();
					if(tempSpotlight.Trim() != string.Empty)
					{
					
						this.Text = tempSpotlight;
					}
                    // In the designer a blank result is replaced by the board placeholder; at
                    // runtime Text stays blank and nothing visible is written.
                    if (!this.RunTime)
                    {
                        if (tempSpotlight.Trim() != string.Empty)
                        {
                            this.Text = tempSpotlight;
                        }
                        else
                        {
                            this.Text = DesignTimeParse("Active Topics[BoardID = " + _BoardID.ToString() + "]");
                        }
                    }
                }
                catch (WsDneException)
                {
                    this.Text = DesignTimeParse("Active Topics[BoardID = " + _BoardID.ToString() + "]");
                }
                catch (System.NullReferenceException)
                {
                    this.Text = DesignTimeParse("Active Topics[BoardID = " + _BoardID.ToString() + "]");
                }
                catch (System.Exception ex)
                {
                    // Any other failure shows the placeholder marked with Error and keeps the
                    // details in _Error.
                    this.Text = DesignTimeParse("Active Topics[BoardID = " + _BoardID.ToString() + "] - Error");
                    this._Error = ex.ToString();
                }
            }
		}
        #endregion
        #region ToString
		public override string ToString()
		{
			// Returns the same HTML that RenderContents writes, without calling Fill.
			if(WrapMe)
			{
				return this.Wrap(this.Text);
			}
			else
			{
				return this.Text;
			}
		}
		#endregion

        #region Public

        #region Constructors
        /// <summary>
        /// All state comes from the field initializers; nothing else is set up here.
        /// </summary>
        public ActiveTopics()
        {
        }
        #endregion
        #endregion
	}
	#region DefaultForumUITypeEditor
    public class DefaultForumUITypeEditor : UITypeEditor
    {
        /// <summary>
        /// Offers a modal dialog only when the designer supplies an object being edited; otherwise
        /// the base style applies.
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
        /// <summary>
        /// Opens a CmsExplorer dialog in Blog display, seeded with the current value. The selection
        /// replaces the value only when the dialog returns OK; a missing context, provider or
        /// instance returns the value unchanged.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {


            if ((context != null) && (provider != null))
            {


                if (context.Instance != null)
                {
                    // A fixed language value is passed to the explorer; no per-user language is
                    // read here.
                    int langCookieVal = 1033;
                    DisplayType display = DisplayType.Blog;
                    CmsExplorer ectm = new CmsExplorer(display, value, langCookieVal);

                    if (ectm.ShowDialog() == DialogResult.OK)
                    {
                        value = ectm.GetSelectedBlog();
                    }
                    // The dialog is disposed after both OK and cancel, before the value is
                    // returned.
                    ectm.Dispose();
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
	#region DynamicBoardIDTypeConverter
	internal class DynamicBoardIDTypeConverter : DynamicParameterTypeConverter
	{
		public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			// Fixed list of query string names offered in the designer for a dynamic board ID; the
			// first entry is empty.
			return new System.ComponentModel.TypeConverter.StandardValuesCollection(new string[]{"", "None - Use Default", "boardid", "id"});
		}
	}
	#endregion
	#region ForumLinkConverter
	internal class ForumLinkConverter : DynamicParameterTypeConverter
	{
		public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			// Offers only these two fixed choices in the designer.
			return new System.ComponentModel.TypeConverter.StandardValuesCollection(new string[]{"Use Default", "(Custom Link)"});
		}
	}
	#endregion
}
