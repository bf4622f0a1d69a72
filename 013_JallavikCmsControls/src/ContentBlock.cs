using System;
using System.Collections;
using System.Collections.Specialized;
using System.Web.UI;
using System.Web;
using System.ComponentModel;
using System.Web.UI.WebControls.WebParts;
using Collection = Microsoft.VisualBasic.Collection;
namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Content Block User Control. Use this control for blocks of
	/// HTML content.
	/// <para>Central class for this code is the "Fill" function. It will call 
	/// the programmer-defined functions that do unique actions for 
	/// multi-paging, aggregating, etc. These functions are defined as "Protected" 
	/// so that a class inheriting from this one can change behavior.</para>
	/// <para>It will most likely have a
	/// call to the BuildOutput function, which sometimes can have a
	/// "Normalize" function to set the output appropriately.</para>
	/// <para>Functions that usually take parameters are defined as public and at least two in number,
	/// one that works external to this object itself by passing in the needed objects, and one
	/// that has no parameters that Fill() can call that will set its local variable and then
	/// call its corresponding public one.</para>
	/// </summary>
	[DefaultProperty("DefaultContentID"), ToolboxData("<{0}:ContentBlock runat=server></{0}:ContentBlock>")]
    public class ContentBlock : Jallavik.Cms.Controls.EkXsltWebPart, IEnumerator, IEnumerable, IListSource, IDataSource, System.Web.UI.ICallbackEventHandler
	{

		#region "Web Part Properties"
		
		/// <summary>
		/// Default Content identification via integer. This is the content block that is returned when no
		/// DynamicParameter is found in the querystring.
		/// </summary>
		[ Bindable(true), 
		Category("Jallavik"),
		Editor(typeof(ContentBlockUITypeEditor), typeof(System.Drawing.Design.UITypeEditor)),
        DefaultValue(0), Description("Gets or Sets the Default ContentID for this Control."),
		Personalizable(), WebBrowsable()]
		public long DefaultContentID
		{
			get
			{
				return _DefaultContentID;
			}

			set
			{
				if ((value != _DefaultContentID) && IsValid(value))
				{
					SetDirty();
					_DefaultContentID = value;
					this.DesignTimeFill();
				}
			}
		}
		protected long _DefaultContentID = 0;

		/// <summary>
		/// If the querystring parameter matches this value, then allow the value that is
		/// in the appropriate querystring placeholder to be valid against this static content block. If
		/// the querystring parameter does not match this value, then normal logic goes unaffected.
		/// This is to allow different types of blocks to be stored on the querystring to restrict what
		/// controls and attempt to read from it, thus reducing possible conflicts.
		/// </summary>
		[ Bindable(true), 
		Category("Jallavik"),
		Description("Gets or Sets the QueryString parameter to read a Content ID dynamically. " +
		"Set to \"Use Default\" if you wish to always display the default ContentID (static.)"),
		TypeConverter(typeof(DynamicContentIDTypeConverter)),
		DefaultValue("None - Use Default"),
		Personalizable(),
		WebBrowsable()]
		public string DynamicParameter
		{
			get
			{
				return _DynamicParameter;
			}

			set
			{
				this.CheckForSpecialChars("DynamicParameter", value);
				_DynamicParameter = value;
			}
		}
		private string _DynamicParameter = "";
		

		/// <summary>
		/// Use this to instruct ContentBlock which XSLT transform to use to 'render' XML Content Blocks
		/// </summary>
		/// <remarks></remarks>
		[ Bindable(true), 
		Category("Jallavik"),
		DefaultValue(""), 
		TypeConverter("DynamicParameterTypeConverter"),
		Description("Use this to specify an XSLT that will override the default display for an XML content block."),
		Personalizable(),
		WebBrowsable()]
		public override string DisplayXslt
		{
			get
			{
				return _Xslt;
			}

			set
			{
				if (_Xslt != value)
				{
					SetDirty();
					_Xslt = value;
					this.DesignTimeFill();
				}
			}
		}


		/// <summary>
		/// flag to retrive analytics data
		/// </summary>
		/// <remarks></remarks>
		[ Bindable(true), 
		Category("Jallavik"),
		DefaultValue(false), 
		Description("If set to true, retrives the analytics data of the content block."),
		Personalizable(),
		WebBrowsable()]
		public bool GetAnalyticsData
		{
			get
			{
				return this._GetAnalyticsData;
			}

			set
			{
				if (this._GetAnalyticsData != value)
				{
					this._GetAnalyticsData = value;
					SetDirty();
					this.DesignTimeFill();
				}
			}
		}
		private bool _GetAnalyticsData = false;


		/// <summary>
		/// Which XSLT displays the content
		/// </summary>
		/// <remarks></remarks>
        [Bindable(true), 
        Category("Jallavik"), 
        Browsable(false),
		DefaultValue(XsltOverride.Default), 
		Description("Use this to specify an XSLT that will override the default display for an XML content block."),
		Obsolete("Specify the display XSLT path in \"DisplayXslt\" property.")]
		public XsltOverride OverrideXslt
		{
			get
			{
				return _OverrideXslt;
			}

			set
			{
				if (_OverrideXslt != value)
				{
					SetDirty();
					_OverrideXslt = value;
					this.DesignTimeFill();
				}
			}
		}
		protected XsltOverride _OverrideXslt = XsltOverride.Default;

		/// <summary>
		/// Sets the amount of time the server control’s data is cached.
		/// </summary>
		/// <value>
		/// The default is 0 (zero). This is the amount of time, in seconds, a
		/// control’s data is cached. For example, if you want to cache the data
		/// for five minutes, you set the CacheInterval property to 300 (three hundred).
		/// Once you have set the CacheInterval property, ASP.NET automatically caches
		/// your control’s data automatically.
		/// </value>
		/// <remarks></remarks>
		[ Bindable(true), 
		Category("Jallavik"), 
		DefaultValue(0), 
		Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
		Personalizable(), 
		WebBrowsable()]
		public virtual double CacheInterval
		{
			get
			{
				return m_CacheInterval;
			}

			set
			{
				if (m_CacheInterval != value)
				{
					m_CacheInterval = value;
				}
			}
		}

		[ Bindable(true), 
		Category("Jallavik WebParts"), 
		Description("WEB PARTS ONLY: Allows a developer to set the starting folder for the personalization/collaboration selection dialog."),
		DefaultValue(0), 
		Editor(typeof(DefaultFolderIDUITypeEditor), typeof(System.Drawing.Design.UITypeEditor)),
		Personalizable(), 
		WebBrowsable()]
		public long StartingFolderID
		{
			get
			{
				return _StartingFolderID;
			}
			set
			{
				_StartingFolderID = value;
			}
		}
		private long _StartingFolderID = 0;
		
		[Bindable(true), 
		Category("Jallavik"), 
		Description("Allows overriding the actual querystring with desired values. For best performance, be sure to set DoInitFill='false' on this controls tag, otherwise the markup may be generated twice."),
		DefaultValue(""), 
		Browsable(false)]
		public string QueryString
		{
			set
			{
				if (!String.IsNullOrEmpty(value))
				{
					_queryStringParms = HttpUtility.ParseQueryString(value);
					// force refill, because we need to apply these parms
					this.Dirty = true;
					Text = string.Empty;
				}
			}
		}
		protected NameValueCollection _queryStringParms;
		
		#endregion

		#region "Construct"		

		/// <summary>
		///  Sets superclass variables to proper values for this class.
		/// </summary>
		/// <remarks></remarks>
		public ContentBlock()
		{
			Title = "Content Block Control";
			Description = "Content Block Control";
			WrapTag = "div";
		}

		#endregion
		#region "Interface Properties"
		[ Browsable(false)]
		public Jallavik.Cms.Common.ContentBase EkItem
		{
			get
			{
				return _Item;
			}
		}

		#endregion
        #region "Refactor"

		/// <summary>
		/// Retrieves the contentID, run-time only
		/// </summary>
		/// <value></value>
		/// <remarks></remarks>
		protected long ContentID
		{
			get
			{
				return GetContentID();
			}
		}
		protected bool Static
		{
			get
			{
				DynamicContentIDTypeConverter conv = new DynamicContentIDTypeConverter();
				TypeConverter.StandardValuesCollection x = new TypeConverter.StandardValuesCollection(conv.GetStandardValues());

				if ((x[1].ToString() == DynamicParameter.Trim()) || (DynamicParameter.Trim() == string.Empty))
				{
					return true;
				}

				return false;
			}
		}
		
		/// <summary>
		/// Sets the current content language
		/// </summary>
		/// <value></value>
		/// <remarks></remarks>
		protected void SetContentLanguage()
		{
			if (LanguageID != 0)
			{
				this.m_LangIDBak = base.api.ContentLanguage;
				base.api.ContentLanguage = LanguageID;
			}
			else
			{
				base.api.ContentLanguage = base.api.ContentLanguage;
				base.apiSupport.ContentLanguage = base.api.ContentLanguage;
			}
		}
		/// <summary>
		/// Resets the content language
		/// </summary>
		/// <value></value>
		/// <remarks></remarks>
		protected void ResetContentLanguage()
		{
			if (this.m_LangIDBak != 0)
			{
				base.api.ContentLanguage = this.m_LangIDBak;
			}
		}
		private int m_LangIDBak = 0;
		private long GetDynamicContentID()
		{
			try
			{
				if (GetQueryStringValue(this.DynamicParameter) != null)
				{
					return Convert.ToInt64(GetQueryStringValue(DynamicParameter));
				}
				else
				{
					return DefaultContentID;
				}
			}
			catch
			{
				return DefaultContentID;
			}
		}
		private bool blnIsForm = false;
		private long GetContentID()
		{
			long z = 0;

			// If we're in edit mode, just return the default content ID
			if (DesignTime)
			{
				return DefaultContentID;
			}

			// If we're using a static content block, just return the default content ID
			if (Static)
			{
				return this.DefaultContentID;
			}

			z = GetContentParameter();

			//if we can't parse the querystring or no matching keyname is found, then just assume we want the default id
			if (z == 0)
			{
				return DefaultContentID;
			}

			return z;
		}
        private long GetContentParameter()
        {
            try
            {
                if (this.DynamicParameter.IndexOf(",") != -1)
                {
                    string[] parameters = this.DynamicParameter.Split(',');
                    if (parameters.Length > 0)
                    {
                        foreach (string parameter in parameters)
                        {
                            if(GetQueryStringValue(parameter) != null)
                            {
                                if (parameter.ToLower() == "ekfrm") { blnIsForm = true; }
                                return Convert.ToInt64(GetQueryStringValue(parameter));
                            }
                        }
                    }
                }
                else if (GetQueryStringValue(this.DynamicParameter) != null)
                {
                    if (DynamicParameter.ToLower() == "ekfrm") { blnIsForm = true; }
                    return Convert.ToInt64(GetQueryStringValue(DynamicParameter));
                }

                return 0;
            }
            catch
            {
                return 0;
            }
        }
		
		private string GetQueryStringValue( string keyName )
		{
			if ( _queryStringParms != null && _queryStringParms[ keyName ] != null )
			{
				// use the override
				return _queryStringParms[keyName];
			}
			else
			{
				// use the querystring
				return Page.Request.QueryString[keyName];
			}
		}
		private string GetSelectedInContextEditor()
		{
			bool control = false;
			string control_value = string.Empty;

			if ( Page.Request.Browser.Platform.IndexOf("Win") == -1 )
			{
				control = true;
			}

			if ( System.Configuration.ConfigurationManager.AppSettings["ek_EditControlWin"] == null || System.Configuration.ConfigurationManager.AppSettings["ek_EditControlMac"] == null )
				throw new NullReferenceException("Please specify both Mac and Windows editors within your web.config. (Keys: ek_EditControlWin, ek_EditControlMac)");

			if ( !control )
			{
				control_value = System.Configuration.ConfigurationManager.AppSettings["ek_EditControlWin"];

				if ( control_value.ToLower() == "userpreferred" )
				{
					if ( base.api.RequestInformationRef.UserEditorType == Jallavik.Cms.Common.EkEnumeration.UserEditorType.Jallavik )
					{
						control_value = "ContentDesigner";
					}
					else
					{
						control_value = "Aloha";
					}
				}
			}
			else
			{
				control_value = System.Configuration.ConfigurationManager.AppSettings["ek_EditControlMac"];
			}

			return control_value;
		}
    	private string _identifier = "";
    	private string GetIdentifier(long ContentID, int LanguageID, bool Preview)
    	{
    		return "contentblock_" + ContentID.ToString() + LanguageID.ToString() + GetIntFromBool(Preview).ToString();
    	}
		private void ReadCachedItem()
		{
			this._identifier = GetIdentifier(this.ContentID, this.LanguageID, this.Preview);
			if ((this.RunTime) && Cache.Cacheable(false) == true)
			{
				try
				{
					this._Item = ((Jallavik.Cms.Common.ContentBase)Cache.GetCache(this._identifier));
				}
				catch
				{
					this._Item = null;
				}
			}
			else
			{
				this._Item = null;
			}
		}

		/// <summary>
		/// Fills the control with the content block.
		/// </summary>
		/// <remarks></remarks>
		public override void Fill()
		{
			if (Dirty == true && CallBackCheck() == true)
			{
				this._FillCount = this._FillCount + 1;

				if (!DesignTime)
				{
					if (this.ContentID == 0)
					{
						return;
					}

					this.SetContentLanguage();
					ReadCachedItem();

					if (this._Item == null)
					{
						Jallavik.Cms.UI.CommonUI.ApiSupport.ContentResult r = base.apiSupport.LoadContent(this.ContentID, base.api.CmsPreview, this.GetAnalyticsData);

						if ((r.Item != null) && System.Convert.ToInt64(r.Item.ContentType) == 102) //Remove the scrolling attribute from HTML form content
						{
							string Textarea = "scrolling=\"yes\"";
							r.Item.Html = System.Text.RegularExpressions.Regex.Replace (r.Item.Html, Textarea, "");
						}
						//-----------------------------------------------------------
						// CHange Asset Links in Preview, since Preview forces the links to hit the "live" folder. 
						//-----------------------------------------------------------

						if (r.Item != null && (r.Item.ContentType == Jallavik.Cms.Common.EkEnumeration.CMSContentType.Assets) && base.api.CmsPreview == true && r.Item.Status.ToString().ToUpper() != "A") //Preview Checked-out/Submitted Asset content
						{
							string UnpublishedPath = base.api.RequestInformationRef.AssetPath + base.api.EkContentRef.GetFolderParentFolderIdRecursive(r.Item.FolderId).Replace(",", "/") + "/" + r.Item.AssetInfo.Id + "." + r.Item.AssetInfo.FileExtension;

							r.Item.Html = r.Item.Html.Replace(UnpublishedPath, base.api.SitePath + "assetmanagement/DownloadAsset.aspx?history=true&ID=" + r.Item.AssetInfo.Id + "&version=" + r.Item.AssetInfo.Version);
						}
						this.ResetContentLanguage();
						if (r.ErrorMessage != string.Empty)
						{
							throw(new Exception(r.ErrorMessage));
						}
						_Item = r.Item;

						// normalize
						this.NormalizeBase(ref _Item);

						//cache the result
						if (this._Item != null && r.Item.IsPrivate == false && Cache.Cacheable(false) == true && (api.RequestInformationRef.PreviewMode == false))
						{
							this.Cache.PutCache(this._identifier, this._Item, this.CacheInterval);
						}
					}

					// create new datasource object and copy
					CreateDataSet();
                    this.CatalogIconImageUrl = base.api.ApplicationPath + "images/application/icon_document.gif";
                    this.TitleIconImageUrl = "";
                    this.Title = this._Item.Title;
				}

				// fill in the output
				BuildOutput();
				SetClean();
			}
		}

		protected void CreateDataSet()
		{
			_Item2.Tables[0].Rows.Clear();
			ContentItem.ContentRow cr = (ContentItem.ContentRow)(_Item2.Tables[0].NewRow());
			cr.DateModified = this._Item.DateModified;
			cr.ID = this._Item.Id;
			cr.Title = this._Item.Title;
			cr.QuickLink = this._Item.QuickLink;
			cr.Teaser = this._Item.Teaser;
			cr.Html = this._Item.Html;
			cr.StartDate = this._Item.StartDate;
			cr.EndDate = this._Item.EndDate;
			cr.LastEditorFname = this._Item.LastEditorFname;
			cr.LastEditorLname = this._Item.LastEditorLname;
			cr.Hyperlink = this._Item.HyperLink;
			cr.DisplayStartDate = this._Item.DisplayStartDate;
			cr.FolderID = this._Item.FolderId;
			cr.ContentStatus = this._Item.ContentStatus;
			cr.Language = this._Item.Language;
			cr.DisplayDateModified = this._Item.DisplayDateModified;
			cr.DisplayEndDate = this._Item.DisplayEndDate;
			cr.EndDateAction = Convert.ToInt32(this._Item.EndDateAction);
            cr.Comment = this._Item.Comment;
			_Item2.Tables[0].Rows.Add(cr);
		}

		/// <summary>
		/// Sees if we can turn on EditInContext.  User has to be logged in so hen return true, else false
		/// </summary>
		private bool EnableWrap()
		{
			bool retVal = false;
			if (this.api.RequestInformationRef.IsMembershipUser == 1)
			{
				try
				{
					retVal = base.contentapi.EkContentRef.IsCommunityFolder(this.EkItem.FolderId);
				}
				catch
				{
				}
			}
			else
			{
				return Connection.IsLoggedIn();
			}
			return retVal;
		}
		#endregion
		#region overridden virtuals
		private bool WrapMe = true;
        private bool bEnableEditInContext = true;
		/// <summary>
		/// Overrides wrap function to only wrap when we need instant-on content writing.
		/// </summary>
		/// <param name="Html"></param>
		/// <returns>string</returns>
		/// <remarks></remarks>
		public override string Wrap(string Html)
		{
            if (this.RunTime)
			{
                try
                {
                    if (api.CmsPreview == false && this.EnableWrap() == true)
                    {
                        // Call base wrapper so we can wrap it up into a smart control
                        Jallavik.Cms.ToolBar.EkWebMenu wm = (Jallavik.Cms.ToolBar.EkWebMenu)api.CreateToolbarObj();
                        Jallavik.Cms.ToolBar.EkWebMenuObjInfo WebMenuObjInfo = wm.ObjectInformation;

                        WebMenuObjInfo.ControlId = base.ClientID;
                        WebMenuObjInfo.ObjectUniqueId = this.UniqueID;
                        if ((EkItem.XMLCollectionID > 0) || (EkItem.PackageDisplayXslt != ""))
                        {
                            WebMenuObjInfo.XMLContent = true;
                        }
                        

                        if (bEnableEditInContext)
                        {

                            for (Control p = this.Parent; p != null; p = p.Parent)
                            {
                                if (p is ContentBlock || p is FormBlock)
                                {
                                    bEnableEditInContext = false;
                                    break;
                                }
                            }
                        }

                         if (bEnableEditInContext)
                         {
                             bEnableEditInContext = (
                               WebMenuObjInfo.XMLContent == false &&
                               SuppressWrapperTags == false &&
                               WebMenuObjInfo.ObjectUniqueId.Length > 0 &&
                               WebMenuObjInfo.ControlId.Length > 0);
                         }


                        if (bEnableEditInContext)
                        {
                            wm.MenuContent.Append("<div class=\"JallavikAjaxLoading\" style=\"display:none;\" align=\"left\"><img src=\"" + api.ApplicationPath + "images/application/loading_big.gif\" alt=\"Loading...\" /></div>");
                        }
                        
                        wm.MenuContent.Append(Html);

                        WebMenuObjInfo.ObjectTitle = this.EkItem.Title;
                        try
                        {
                            WebMenuObjInfo.FolderId = this.EkItem.FolderId;
                        }
                        catch
                        {
                            WebMenuObjInfo.FolderId = 0;
                        }
                        WebMenuObjInfo.ObjectType = Convert.ToInt32(_Item.ContentType).ToString();
                        WebMenuObjInfo.ObjectId = this._Item.Id;
                        WebMenuObjInfo.ObjectStatus = this._Item.ContentStatus;
                        WebMenuObjInfo.ObjectLanguage = this.api.ContentLanguage;

                        //Check the Language ID on the content object vs. what is in the Cookie
                        if (this._Item.Language == Convert.ToInt32(api.GetCookieValue("SiteLanguage")))
                        {
                            WebMenuObjInfo.ObjectLanguage = this._Item.Language;
                        }
                        else if (Convert.ToString(this._Item.Language) != string.Empty)
                        {
                            WebMenuObjInfo.ObjectLanguage = this._Item.Language;
                        }
                        else if (api.EnableMultilingual == 0)
                        {
                            WebMenuObjInfo.ObjectLanguage = api.DefaultContentLanguage;
                        }

                        WebMenuObjInfo.EnableEditInContext = bEnableEditInContext;
                        WebMenuObjInfo.ObjectData = this.GetCallbackState();

                        wm.DisplayType.DisplayType = wm.DisplayType.Content;
                        return wm.Render().ToString();
                    }
                    return Html;
                }
                catch
                {
                }
                return Html;
			}
            else
            {
                return Html;
            }


		}

		/// <summary>
		/// Checks to see if the _Text member variable
		/// is a string--if not, assume that we need to do
		/// a refill of the control with content.
		/// </summary>
		/// <remarks></remarks>
		private bool _clear = false;
		protected void CheckDoFill()
		{
			if (Text == string.Empty)
			{
				_clear = true;
				this.Fill();
			}
		}
		/// <summary>
		/// Wraps output in PARSECONTROL (so we don't have the <cms:imagetransform ... /> markup in the actual html source)
		/// </summary>
		/// <param name="e"></param>
		/// <remarks></remarks>
        private String _parseControlError = "";
    	private bool _parseControlDone = false;
		protected override void OnPreRender(EventArgs e)
		{
            base.OnPreRender(e);

            CheckDoFill();

            if ("Aloha" == this.GetSelectedInContextEditor() && Connection.IsLoggedIn() && !Connection.IsMembershipUser())
            {
                string colorpicker = _appPath + "/FrameworkUI/js/Jallavik/Controls/ZenteTo/Editor/Aloha/lib/vendor/jallavik/ColorPicker/minicolors.js";
                string editorTemplatePath = Jallavik.Cms.Framework.UI.Configuration.UiConfiguration.Configuration.Controls["EditInContext"].Templates["EditInContext"].Path;

                Jallavik.Cms.Framework.UI.Controls.ZenteTo.Editor eic = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Editor();

                string editorPluginResources = eic.GetPluginResources(editorTemplatePath);
                Jallavik.Cms.Framework.UI.JavaScriptResolver.RegisterJavaScriptBlock(this, editorPluginResources, false);
                new Jallavik.Cms.Framework.UI.Package() 
                { 
                    Components = 
                    {
                        Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace,
                        Jallavik.Cms.Framework.UI.JavaScriptResolver.Create(_appPath + "/java/Jallavik.Controls.Editor.Aloha.triggerCallback.js"),
                        Jallavik.Cms.Framework.UI.JavaScriptResolver.Create(colorpicker)
                    } 
                }.Register(this, true);
                eic.ID = "EIC_Body";
                eic.TagName = "div";
                eic.ToolbarConfig = "EditInContext";
                eic.ContentControl.Attributes.Add("data-jallavik-contentBlock-uniqueId", this.UniqueID);
                eic.RegisterResources(this);
            }

			this._parseControlError = "";
			this._parseControlDone = false;

			try
			{
				string fillIn = Text;
				if (fillIn.Contains("<cms:"))
				{
					// Limit parsing of nested content blocks
					int count = 0;
					for (Control p = this.Parent; p != null; p = p.Parent)
					{
						if (p is ContentBlock || p is FormBlock)
						{
							count++;
						}
					}

					if (count < 3)
					{
						if (WrapMe == true)
						{
							fillIn = this.Wrap(fillIn);
						}

						Control cntrl = this.Page.ParseControl(@"<%@ Register TagPrefix=""cms"" Namespace=""Jallavik.Cms.Controls"" Assembly=""Jallavik.Cms.Controls"" %>" + fillIn);
						this.Controls.Add(cntrl);
						this._parseControlDone = true;
					}
				}

                if (fillIn.Contains("jallavik-responsive-imageset"))
                {
                    Jallavik.Cms.API.JS.RegisterJS(this, base.api.ApplicationPath + "FrameworkUI/js/Jallavik/Controls/ZenteTo/Editor/Aloha/lib/vendor/jallavik/jquerypicture/jquery-picture-min.js", "ResponsiveImageSetJS");
                    Jallavik.Cms.API.JS.RegisterJSBlock(this, "$jallavik('.jallavik-responsive-imageset').picture();$jallavik('.jallavik-responsive-imageset img').css('max-width','100%');", "InitResponsiveImageSet");
               }
			}
			catch (Exception ex)
			{
				this._Error = ex.ToString();
				this._parseControlError = "<div class=\"ParseControlException\" style=\"display:none\"></div>";
			}
		}

		/// <summary>
		/// Renders the content block output.
		/// </summary>
		/// <param name="writer"></param>
		/// <remarks></remarks>
		protected override void RenderContents(HtmlTextWriter writer)
		{
            try
            {
                CheckDoFill();
                
            
                if (this.Hide == false)
                {
                    string result = this.Text;
                    if (WrapMe == true && this._parseControlDone == false)
                    {
                        result = this.Wrap(result);
                    }
                    if (this._parseControlError != "")
                    {
                        writer.Write(this._parseControlError);
                    }
                    if (this._parseControlDone == false)
                    {
                        writer.Write(result);
                    }
                }
                else
                {
                    writer.Write(DesignTimeParse("ContentBlock[ID=" + this.DefaultContentID + "]"));
                }

                if (_clear == true)
                {
                    ClearText();
                }

                base.RenderContents(writer);
            }
            catch(Exception ex)
            {
                writer.Write(ErrorNotice);
                this._Error = ex.ToString();
            }
                
            
            
		}
		
        /// <summary>
        /// Retrieves the content via NextGenContentBlock
        /// </summary>
        /// <remarks></remarks>
        protected Jallavik.Cms.Common.ContentBase _Item = new Jallavik.Cms.Common.ContentBase();
        protected override void BuildOutput()
        {
            // handle overrides
            if (this.Text.Trim() == string.Empty && this.Dirty)
            {
                try
                {
                    string xml;
                    string displayXslt = "";
                    if (this.DisplayXslt.Trim() != string.Empty)
                    {
                        displayXslt = this.DisplayXslt.Trim();
                    }
                    int OverrideNumber = Convert.ToInt32(this._OverrideXslt);

                    try
                    {
                        // For edit mode, just show the HTML for speed
                        if (DesignTime)
                        {
                            xml = Connection.ShowContentBlockEx(ContentID, "", OverrideNumber, LanguageID);

                            int i = 0;
                            i = xml.IndexOf("<div id=\"MediaPlaceholder-panel\"");
                            if (i > -1)
                            {
                                xml = xml.Substring(i);
                                i = xml.IndexOf("</div>");
                                xml = xml.Replace(xml.Substring(i), "") + "<img src=\"" + this.GetAppSetting("WSPath").Replace("ServerControlWS.asmx", this.GetAppSetting("ek_appImagePath") + "thumb_media.gif") + "\" style=\"width:100%;height:100%\" /></div>";
                            }
                        }
                        else
                        {
                            SetContentLanguage();

                            if (displayXslt.IndexOf("http://") == -1 && displayXslt.IndexOf("https://") == -1)
                            {
                                try
                                {
                                    if (displayXslt.Trim().Length > 0)
                                    {
                                        displayXslt = this.Page.Server.MapPath(displayXslt);
                                    }
                                }
                                catch
                                {
                                }
                            }
                
                            xml = "";
                            if (_Item.Id > 0)
                            {
                                xml = Connection.api.ecmNextGenContentBlock(ref _Item, displayXslt, OverrideNumber);
                            }
                        }
                    }
                    catch
                    {
                        xml = this.DesignTimeParse("ContentBlock[ID=" + this.DefaultContentID + "]");
                    }

                    long FormID = this.GetContentParameter();
                    if (FormID != 0 && blnIsForm == true)
                    {
                        this.WrapMe = false;
                        FormBlock fb = new FormBlock();
                        fb.Page = this.Page;
                        fb.DefaultFormID = FormID;
                        fb.Fill();
                        xml = fb.ToString();
                    }

                    if (xml.Trim() == string.Empty)
                    {
                        this.Text = this.DesignTimeParse("ContentBlock[ID=" + this.DefaultContentID + "]");
                    }
                    else
                    {
                        // need to cleanup the preview code if previewing
                        if ((this.RunTime) && base.api.RequestInformationRef.PreviewMode == false)
                        {
                            // Need to cleanup the old previewer output here
                            xml = xml.Replace("<table><tr height=30><td></td><td></td><td></td></tr><tr><td>&nbsp;</td><td width=100%><!-- &lt;script language=javascript&gt;var DMSPath =", "<!--");
                            xml = xml.Replace("<table width=\"100%\" height=\"100%\">\r\n<tr><td>\r\n<div style=\"height:500px; width:1px; float:right\"></div>\r\n", "");
                            xml = xml.Replace("<div style=\"height:1px; width:550px; clear:both; overflow:hidden\"></div>\r\n</td></tr>\r\n</table></td><td>&nbsp;</td></tr><tr height=30><td></td><td></td><td></td></tr></table>", "");
                        }
                        this.Text = System.Text.RegularExpressions.Regex.Replace(xml, "(src|href)=['\"]\\S+['\"]", delegate(System.Text.RegularExpressions.Match m) { return HttpUtility.HtmlDecode(m.Value);}, System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                        
                    }
                }
                catch (WsDneException)
                {
                    this.Text = this.DesignTimeParse("ContentBlock[ID=" + this.DefaultContentID + "]");
                }
                catch (NullReferenceException)
                {
                    this.Text = this.DesignTimeParse("ContentBlock[ID=" + this.DefaultContentID + "]");
                }
                catch (Exception ex)
                {
                    this.Text = this.DesignTimeParse("ContentBlock[ID=" + this.DefaultContentID + "] - error occured");
                    this._Error = ex.ToString();
                }
            }
            else
            {
                bEnableEditInContext = false;
            }
    	}
		
		#endregion
		#region ToString
	    /// <summary>
	    /// Gives the html output of the control.
	    /// </summary>
	    /// <returns>string</returns>
	    /// <remarks></remarks>
	    public override string ToString()
	    {
	        if (this.WrapMe == true)
	        {
	            return this.Wrap(this.Text);
	        }

	        return this.Text;
	    }

	    #region metadata
	    /// <summary>
	    /// Returns the metadata collection for this content block
	    /// </summary>
	    /// <returns>CustomAttributeList</returns>
	    /// <remarks></remarks>
	    public Jallavik.Cms.CustomAttributeList GetMetaData()
	    {
	        long ContentID = this.GetContentID();
	        return Connection.GetContentMetadata(ContentID);
	    }
	    #endregion

        /// <summary>
        /// Gets the result of the callback event that targets this control.
        /// </summary>
        /// <returns>The result of the callback.</returns>
        public string GetCallbackResult()
        {
            return Jallavik.Cms.Framework.UI.Html.GetCallbackResult(this);
        }

        /// <summary>
        /// Processes a callback event that targets this control.
        /// </summary>
        /// <param name="eventArgument">A string that represents an event argument to pass to the event handler.</param>
        public virtual void RaiseCallbackEvent(string eventArgument)
	    {
            // Callback event init stuff
            var ContentAPI = new Jallavik.Cms.ContentAPI();
            var CommonApi = new Jallavik.Cms.CommonApi();

            // Common local variables
            Jallavik.Cms.UI.CommonUI.ApiSupport.ContentResult result;
            string resultContent = "";

            // Get the post data
            NameValueCollection jsonData = HttpUtility.ParseQueryString(eventArgument);

            // Set the ContentId and LanguageId
            string jsonContentId = jsonData["contentId"];
            if (!string.IsNullOrEmpty(jsonContentId))
            {
                DefaultContentID = Convert.ToInt64(jsonContentId);
            }

            string jsonLanguageId = jsonData["languageId"];
            if (!string.IsNullOrEmpty(jsonLanguageId))
            {
                LanguageID = Convert.ToInt32(jsonLanguageId);
            }

            // What type of request are we processing?
            string command = jsonData["command"];

            try
            {
                switch (command)
                {
                    case "edit":

                        var edit_editor = this.GetSelectedInContextEditor();
                        var edit_width = Convert.ToInt32(jsonData["width"]);
                        var edit_height = Convert.ToInt32(jsonData["height"]);

                        // This shouldn't fail since the only way to get here is with valid ids by definition of the UI
                        if (this.IsValid(this.ContentID))
                        {
                            // Attach any necessary library code
                            if (edit_editor == "ContentDesigner")
                            {
                                var content = CommonApi.EkContentRef.GetContentForEditing(this.ContentID);


                                // Checkout the content
                                string htmlContent = string.Empty;
                                string htmlTeaser = string.Empty;

                                try
                                {
                                    // in the staging environment, we have input links in the eweb format, convert it to local before editing
                                    if (this.api.RequestInformationRef.IsStaging && content != null)
                                    {
                                        var siteApi = new Jallavik.Cms.Site.EkSite(this.api.RequestInformationRef);
                                        // in staging convert specialized eweb links to their local site url's before editing.
                                        htmlContent = content.Html;
                                        htmlTeaser = content.Teaser;
                                        Jallavik.Cms.Common.EkFunctions.RevertLinks(ref htmlContent, ref htmlTeaser, siteApi.GetMultiSiteList(true));
                                        content.Html = htmlContent;
                                        content.Teaser = htmlTeaser;
                                    }
                                }
                                catch
                                {
                                }

                                int userLanguageId_WAI = this.api.RequestInformationRef.UserCulture;
                                Jallavik.Cms.SiteAPI sapi = new Jallavik.Cms.SiteAPI();

                                // Fix the language encoding
                                Jallavik.Cms.LanguageData ld = sapi.GetLanguageById(userLanguageId_WAI);

                                // Load some settings
                                Jallavik.Cms.SettingsData settings = sapi.GetSiteVariables(this.api.RequestInformationRef.UserId);

                                // Set the accessibility check settings
                                Jallavik.ContentDesigner.ContentDesigner.AccessibilityCheck ckMode = Jallavik.ContentDesigner.ContentDesigner.AccessibilityCheck.None;
                                if ("2" == settings.Accessibility)
                                {
                                    // AAA
                                    ckMode = Jallavik.ContentDesigner.ContentDesigner.AccessibilityCheck.AAA;
                                }
                                else if ("1" == settings.Accessibility)
                                {
                                    // AA
                                    ckMode = Jallavik.ContentDesigner.ContentDesigner.AccessibilityCheck.AA;
                                }
                                else if ("0" == settings.Accessibility)
                                {
                                    // normal
                                    ckMode = Jallavik.ContentDesigner.ContentDesigner.AccessibilityCheck.None;
                                }

                                // Set the temporary marker from a webconfig setting or default to show markers
                                bool showTemporaryMarker = true;
                                if (System.Configuration.ConfigurationManager.AppSettings["ek_ShowTemporaryMarkers"] != null)
                                {
                                    Boolean.TryParse(System.Configuration.ConfigurationManager.AppSettings["ek_ShowTemporaryMarkers"].ToString(), out showTemporaryMarker);
                                }

                                Jallavik.Cms.PermissionData perms = ContentAPI.LoadPermissions(content.FolderId, "folder", Jallavik.Cms.ContentAPI.PermissionResultType.Folder);

                                Jallavik.ContentDesigner.ContentDesigner openedEditor = new Jallavik.ContentDesigner.ContentDesigner();
                                openedEditor.ID = "ContentDesigner";
                                openedEditor.FolderId = content.FolderId;
                                openedEditor.SkinID = "EditInContext";
                                openedEditor.CssFiles = new string[] { this.api.SitePath + content.StyleSheet };
                                openedEditor.LibraryAllowed = perms.IsReadOnlyLib;
                                openedEditor.CanModifyImg = perms.CanAddToImageLib;
                                openedEditor.ToolsFile = this.api.ApplicationPath + "ContentDesigner/configurations/InterfaceEditInContext.aspx";
                                openedEditor.ShowSubmitCancelButtons = false;
                                openedEditor.AllowScripts = true;
                                openedEditor.ShowHtmlMode = false;
                                openedEditor.ShowPreviewMode = false;
                                openedEditor.EnableViewState = false;
                                openedEditor.Language = ld.XmlLang;
                                openedEditor.UserLanguage = userLanguageId_WAI;
                                openedEditor.ContentLanguage = this.LanguageID;
                                openedEditor.AccessChecks = ckMode;
                                openedEditor.StripFormattingOnPaste = this.MSWordFilterOptions(settings);
                                openedEditor.ShowTemporaryMarkers = showTemporaryMarker;
                                openedEditor.ScriptLocation = this.api.ApplicationPath + "ContentDesigner/";
                                openedEditor.ScriptResourceLocation = this.api.ApplicationPath + "java/";
                                openedEditor.SkinsPath = this.api.ApplicationPath + "csslib/";
                                openedEditor.Skin = "Editor";
                                openedEditor.ToolbarView = Jallavik.ContentDesigner.ContentDesigner.ToolbarVisibility.Aligns;
                                openedEditor.Width = new System.Web.UI.WebControls.Unit(edit_width, System.Web.UI.WebControls.UnitType.Pixel);
                                openedEditor.Height = new System.Web.UI.WebControls.Unit(edit_height, System.Web.UI.WebControls.UnitType.Pixel);
                                openedEditor.Content = content.Html;
                                openedEditor.OnClientLoad = "Jallavik.ContentDesignerInContext.OnClientLoad";

                                Jallavik.Cms.Framework.UI.Html.Add(this, openedEditor);
                            }
                            else if (edit_editor == "Aloha")
                            {
                                var content = CommonApi.EkContentRef.GetContentForEditing(this.ContentID);


                                // Checkout the content
                                string htmlContent = string.Empty;
                                string htmlTeaser = string.Empty;
                                bool alohaJSToLoad = false;

                                Jallavik.Cms.SiteAPI sapi = new Jallavik.Cms.SiteAPI();

                                try
                                {
                                    // in the staging environment, we have input links in the eweb format, convert it to local before editing
                                    if (this.api.RequestInformationRef.IsStaging && content != null)
                                    {
                                        var siteApi = new Jallavik.Cms.Site.EkSite(this.api.RequestInformationRef);
                                        // in staging convert specialized eweb links to their local site url's before editing.
                                        htmlContent = content.Html;
                                        htmlTeaser = content.Teaser;
                                        Jallavik.Cms.Common.EkFunctions.RevertLinks(ref htmlContent, ref htmlTeaser, siteApi.GetMultiSiteList(true));
                                        content.Html = htmlContent;
                                        content.Teaser = htmlTeaser;
                                    }
                                    alohaJSToLoad = !Convert.ToBoolean(jsonData["previouslyLoaded"]);

                                    // Load some settings
                                    Jallavik.Cms.SettingsData settings = sapi.GetSiteVariables(this.api.RequestInformationRef.UserId, true);

                                    

                                    var aloha_eic = new Jallavik.Cms.Framework.UI.Controls.ZenteTo.Editor();
                                    aloha_eic.ID = "EIC_Body";
                                    aloha_eic.TagName = "div";
                                    aloha_eic.ContentID = content.Id;
                                    aloha_eic.ContentLanguage = this.LanguageID;
                                    aloha_eic.FolderID = content.FolderId;
                                    aloha_eic.InnerHtml = content.Html;
                                    aloha_eic.DisableImageResize = settings.DisableImageResize;
                                    aloha_eic.ToolbarConfig = "EditInContext";
                                    aloha_eic.ContentControl.Attributes.Add("data-jallavik-contentBlock-uniqueId", this.UniqueID);
                                    aloha_eic.LoadAlohaJS = alohaJSToLoad;
                                    aloha_eic.RenderContent(this);
                                }
                                catch
                                {
                                }

                                // Fix the language encoding
                                int setId = this.api.RequestInformationRef.UserCulture;
                                sapi.GetLanguageById(setId);

                                // Load some settings
                                sapi.GetSiteVariables(this.api.RequestInformationRef.UserId);
                            }
                        }
                        else
                            throw new ArgumentOutOfRangeException("Invalid Content ID: " + this.ContentID);
                        break;


                    case "save":


                        // Include the htmlContent
                        resultContent = jsonData["content"];

                        // Fill the content values into a collection
                        Microsoft.VisualBasic.Collection content2 =  CommonApi.EkContentRef.GetContentByIDv2_0(this.ContentID);

                        // Remove the old html value
                        content2.Remove("ContentHtml");


                        // Convert the html from javascript
                        resultContent = Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.EditorBase.ConvertJSForPublish(resultContent);

                        content2.Add(resultContent, "ContentHtml");


                        // Write to database
                        CommonApi.EkContentRef.SaveContentv2_0(content2);

                        // Checkin for unlock
                        CommonApi.EkContentRef.CheckIn(this.ContentID);

                        // Use submit to preserve approvals
                        CommonApi.EkContentRef.SubmitForPublicationv2_0(this.ContentID, System.Convert.ToInt64(content2["FolderID"]));

                        // Reload the content item
                        result = apiSupport.LoadContent(this.ContentID, this.api.CmsPreview);
                        this._Item = result.Item;

                        // Callback data
                        this.SaveCallbackState();

                        // Finish callback event
                        resultContent = this.Wrap(result.Item.Html);
                        Jallavik.Cms.Framework.UI.Html.Add(this, resultContent);
                        break;

                    case "cancel":

                        // Reload the content item
                        result = apiSupport.LoadContent(this.ContentID, this.api.CmsPreview);
                        this._Item = result.Item;

                        // Callback data
                        this.SaveCallbackState();

                        // Undo checkout
                        ContentAPI.UndoCheckoutById(this.ContentID);

                        // Finish callback event
                        resultContent = this.Wrap(result.Item.Html);
                        Jallavik.Cms.Framework.UI.Html.Add(this, resultContent);

                        break;

                    default:
                        throw new ArgumentOutOfRangeException("Unknown command: " + command);
                }

            }
            catch (Exception ex)
            {
                Jallavik.Cms.API.JS.RegisterJSBlock(this, "alert('" + Jallavik.Cms.API.JS.Escape(ex.Message) + "');", "ExceptionEditInContext");

                // Attempt to restore the displayed content
                try
                {
                    // Reload the content item
                    result = apiSupport.LoadContent(this.ContentID, this.api.CmsPreview);
                    this._Item = result.Item;

                    // Finish callback event
                    resultContent = this.Wrap(result.Item.Html);
                    Jallavik.Cms.Framework.UI.Html.Add(this, resultContent);
                }
                catch
                {
                }
            }
        
	    }

        /// <summary>
        /// Ensure changes to inline content are preseved
        /// </summary>
        public void SaveCallbackState()
        {
            this.CallbackData = "{ contentId: '" + this.DefaultContentID.ToString() + "', languageId: " + this.LanguageID.ToString() + " }";
        }

        private string GetCallbackState()
        {
            if (!string.IsNullOrEmpty(this.CallbackData))
            {
                return this.CallbackData;
            }

            return "{ contentId: '" + this.GetContentID().ToString() + "', languageId: " + this.LanguageID.ToString() + " }";
        }

		#endregion	
		
		#region IEnumerator

		/// <summary>
		/// Performs index operation.
		/// </summary>
		/// <remarks></remarks>
		public void Reset()
		{
			index = 0;
		}

		/// <summary>
		/// Performs current content block operation--ties to object result set.
		/// </summary>
		/// <value></value>
		/// <remarks></remarks>
		[ Browsable(false)]
		public object Current
		{
			get
			{
				if (Count > 0)
				{
					return _Item2.Tables[0].Rows[index];
				}
				else
				{
					return string.Empty;
				}
			}
		}

		/// <summary>
		/// Moves to next item
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public bool MoveNext()
		{
			index++;
			return (index < Count);
		}
		private ContentItem _Item2 = new ContentItem();
		#endregion
		
		#region ICollections
		private int index = -1;

		/// <summary>
		/// Is synchronized? (BOILERPLATE CODE)
		/// </summary>
		/// <value></value>
		/// <remarks></remarks>
		[ Browsable(false)]
		public bool IsSynchronized
		{
			get
			{
				return _Item2.Tables[0].Rows.IsSynchronized;
			}
		}

		/// <summary>
		/// Count of Datarows
		/// </summary>
		/// <value></value>
		/// <remarks></remarks>
		[ Browsable(false)]
		public int Count
		{
			get
			{
				try
				{
					return _Item2.Tables[0].Rows.Count;
				}
				catch
				{
					return 0;
				}
			}
		}

		/// <summary>
		/// CopyTo
		/// </summary>
		/// <param name="array"></param>
		/// <param name="i"></param>
		/// <remarks></remarks>
		public void CopyTo(Array array, int i)
		{
			_Item2.Tables[0].Rows.CopyTo(array, i);
		}

		/// <summary>
		/// SyncRoot
		/// </summary>
		/// <value></value>
		/// <remarks></remarks>
		[ Browsable(false)]
		public object SyncRoot
		{
			get
			{
				return _Item2.Tables[0].Rows.SyncRoot;
			}
		}

		/// <summary>
		/// Gets enumerator
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public IEnumerator GetEnumerator()
		{
			return _Item2.Tables[0].Rows.GetEnumerator();
		}

		/// <summary>
		/// Retrieves items from the collection
		/// </summary>
		/// <param name="i"></param>
		/// <value></value>
		/// <remarks></remarks>
		public ContentItem.ContentRow this[int i]
		{
			get
			{
				return(ContentItem.ContentRow)(_Item2.Tables[0].Rows[i]);
			}
		}
		#endregion
		#region Listeners

		/// <summary>
		/// Flag for Lists
		/// </summary>
		/// <value></value>
		/// <remarks></remarks>
		public bool ContainsListCollection
		{
			get
			{
				return ((IListSource)_Item2.Tables[0]).ContainsListCollection;
			}
		}

		/// <summary>
		/// Returns list
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public System.Collections.IList GetList()
		{
			return ((IListSource)_Item2.Tables[0]).GetList();
		}

		#endregion

		#region TransformData

        private string _Xslt = string.Empty; 

        #endregion
  
		#region IDataSource

		/// <summary>
		/// (BOILERPLATE CODE)
		/// </summary>
		/// <param name="viewName"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		DataSourceView IDataSource.GetView(string viewName)
		{
			if (_dsv == null)
			{
				_dsv = new EkDataSourceView(this, this.ID, _Item2);
			}

			return _dsv;
		}  

		/// <summary>
		/// (BOILERPLATE CODE)
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		ICollection IDataSource.GetViewNames()
		{
			System.Collections.ArrayList c = new System.Collections.ArrayList(1);
			c.Add("ContentResults");
			return c;
		}

		/// <summary>
		/// BOILERPLATE CODE
		/// </summary>
		/// <value></value>
		/// <remarks></remarks>
		event EventHandler IDataSource.DataSourceChanged
		{
			add
			{
				Events.AddHandler(_OnDataSourceChanged,value);
			}
			remove
			{
				Events.RemoveHandler(_OnDataSourceChanged,value);
			}
		}
  
		private static Object _OnDataSourceChanged = new Object();
		#endregion

	}
}
