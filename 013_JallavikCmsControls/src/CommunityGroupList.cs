using System;
using System.IO;
using System.Text;
using System.Web;
using System.Xml;
using System.Drawing;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Jallavik.Cms;
using Jallavik.Cms.Controls;
using Jallavik.Cms.Common;
using Jallavik.Cms.ToolBar;
using Jallavik.Cms.API;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Common.Cache;

namespace Jallavik.Cms.Controls
{
	[DefaultProperty("DefaultUserID"),ToolboxData("<{0}:CommunityGroupList runat=server></{0}:CommunityGroupList>")]
	public class CommunityGroupList :EkXsltWebPart ,ICallbackEventHandler
	{
		private bool _Moderate;
		private string _cssfile = "";
		private string _ControlName = "CommunityGroupList";
		private bool WrapMe = true;
		private CustomAttributeList calCustom = new CustomAttributeList ();
		private NameValueCollection _urlparams = new NameValueCollection ();
		private int m_LangIDBak;
		private string _applpath = "";
		private string _imgpath = "";
		private string _ObjectParameter = string.Empty;
		public enum eDisplayMode
		{
			Newest = 0,
			MostPopular = 1,
			Name = 2,
			MyGroups = 3,
			MyPendingGroups,
			MyInvitedGroups
		}
		private bool _authreq;
		private long _ObjectId;
		private bool _EnablePaging = true;
		private int _LanguageId;
		private MarkupData _markupdata;
		private eDisplayMode _displaymode = eDisplayMode.Name;
		private string _callbackresult = "";
		private string _markupLanguage = "";
		private string _itemlink = "";
		private string _tagTemplate = "";
		private EkWebControl.ItemLinkTargets _itemLinkTarget;
		private EkWebControl.ItemLinkTargets _tagTemplateTarget;
		private int _currentPage = 1;
		private int pageindex = 1;
		private int _PageSize = 10;
		private NameValueCollection PostBackData;
		private bool _ExecuteFillOnCallBack;
		private int _totalpages;
		private int _totalgroups;
		private int _totalinvited;
		private CommunityGroupData[] _CommunityGroups;
		private bool _allowsort = true;
		private bool _allowmysort = true;
		private bool HasCalledCreateXml = false;
		private string hdnPageIndex = "";
		private bool _seccache = false;
		protected bool _secaddcache = false;
		protected bool _canedit;
		protected bool _canadd;
		protected bool _allowcreate = false;
		protected int _avatarwidth = 48;
		protected int _avatarheight = 48;

		#region Constructor

		public CommunityGroupList ()
		{
			base.DisplayXslt = "ListMembersTable";
			_cssfile = "Use Default";
		}

		#endregion

		#region Public Properties

		[Bindable(true), Category("Jallavik"), DefaultValue(false), Description("If the user has proper permissions, shows the Create Group option.")]
		public bool AllowGroupCreation
		{
			get
			{
				return _allowcreate;
			}
			set
			{
				SetDirty ();
				_allowcreate = value;
				DesignTimeFill ();
			}
		}

		[Bindable(true), Category("Jallavik"), DefaultValue(48), Description("Gets or Sets the avatar width. 0 is unlimited.")]
		public int AvatarWidth
		{
			get
			{
				return _avatarwidth;
			}
			set
			{
				SetDirty ();
				_avatarwidth = value;
				DesignTimeFill ();
			}
		}

		[Bindable(true), Category("Jallavik"), DefaultValue(48), Description("Gets or Sets the avatar height. 0 is unlimited.")]
		public int AvatarHeight
		{
			get
			{
				return _avatarheight;
			}
			set
			{
				SetDirty ();
				_avatarheight = value;
				DesignTimeFill ();
			}
		}

		/// <summary>
		/// Gets or sets how the server control renders on your page as a whole.
		/// </summary>
		/// <value><see cref="eDisplayMode" /></value>
		[Bindable(true), Category("Jallavik"), DefaultValue(eDisplayMode.Name), Description("The type of community group list you would like to see.")]
		public eDisplayMode DisplayMode
		{
			get
			{
				return _displaymode;
			}
			set
			{
				SetDirty ();
				_displaymode = value;
				DesignTimeFill ();
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether to show the Newest, Most Popular and Group Name sorting options.
		/// </summary>
		/// <value>Set to true to show sorting options.</value>
		[Bindable(true), Category("Jallavik"), DefaultValue(true), Description("For an admin or any user, show the Newest, Most Popular and Group Name sorting options.")]
		public bool ShowSortingOptions
		{
			get
			{
				return _allowsort;
			}
			set
			{
				SetDirty ();
				_allowsort = value;
				DesignTimeFill ();
			}
		}

		/// <summary>
		/// Gets or sets a value indicating whether to show the My Groups, Pending and Invited sorting options.
		/// </summary>
		/// <value>Set to true to show sorting options.</value>
		[Bindable(true), Category("Jallavik"), DefaultValue(true), Description("For an admin or any user, show the My Groups, Pending and Invited sorting options.")]
		public bool ShowMySortingOptions
		{
			get
			{
				return _allowmysort;
			}
			set
			{
				SetDirty ();
				_allowmysort = value;
				DesignTimeFill ();
			}
		}

		/// <summary>
		/// Gets or sets the name of the markup file that manages the display of this server control.
		/// </summary>
		/// <value>The markup file.</value>
		[Bindable(true), Category("Jallavik"), DefaultValue(""), Description("Enter name of a markup file that manages the display of this server control.")]
		public string MarkupLanguage
		{
			get
			{
				return _markupLanguage;
			}
			set
			{
				SetDirty ();
				_markupLanguage = value;
				DesignTimeFill ();
			}
		}
		/// <summary>
		/// The name of the Css file to use for this server control.
		/// </summary>
		/// <value>The cascading style sheet filename.</value>
		[Bindable(true), Category("Jallavik"), DefaultValue("Use Default"), TypeConverter (typeof (CssTypeConverter)), Description("Sets the Css for the control.  Select either 'Use Default', 'None', or enter a path to a custom Css file."), Personalizable ()]
		public string Stylesheet
		{
			get
			{
				return _cssfile;
			}
			set
			{
				_cssfile = value;
			}
		}
		[Bindable(true), Category("Jallavik"), DefaultValue(10), Description("The number of community groups to show per page.If set to zero, there is no limit."), Personalizable ()]
		public int MaxResults
		{
			get
			{
				return _PageSize;
			}
			set
			{
				if (_PageSize != value && value >= 0)
				{
					_PageSize = value;
					SetDirty ();
					DesignTimeFill ();
				}
			}
		}

		/// <summary>
		/// Gets or sets the name of the query string parameter that holds the user ID.
		/// </summary>
		/// <value>The query string parameter name.</value>
		[Bindable(true), Category("Jallavik"), DefaultValue(""), TypeConverter (typeof (DynamicContentIDTypeConverter)), Description("When in DisplayMode is \"MyGroups\" or \"MyPendingGroups\", checks the QueryString for this value and uses that value when specified. Leave blank to always use the default user ID."), Personalizable ()]
		public string DynamicUserParameter
		{
			get
			{
				return _ObjectParameter;
			}
			set
			{
				CheckForSpecialChars ("DynamicUserParameter", value);
				_ObjectParameter = value;
			}
		}

		/// <summary>
		/// Gets or sets the cache interval.
		/// </summary>
		/// <value>The cache interval.</value>
		/// <remarks>This is the amount of time, in seconds, a control's data is cached.
		/// For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (5 minutes x 60 seconds/minute = 300).
		/// The default value is 0 (zero).  This means that the control's data is not cached.</remarks>
		[Bindable(true), Category("Jallavik"), Description(@"Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."), DefaultValue(0), Personalizable ()]
		public virtual double CacheInterval
		{
			get
			{
				return _cacheinterval;
			}
			set
			{
				if (_cacheinterval != value)
				{
					_cacheinterval = value;
					SetDirty ();
					DesignTimeFill ();
				}
			}
		}

		/// <summary>
		/// The target of the community group link
		/// </summary>
		[Bindable(true), Category("Jallavik"), DefaultValue(EkWebControl.ItemLinkTargets._self), Description("The target attribute of the link.")]
		public EkWebControl.ItemLinkTargets LinkTarget
		{
			get
			{
				return _itemLinkTarget;
			}
			set
			{
				_itemLinkTarget = value;
			}
		}

		/// <summary>
		/// The community group link.
		/// </summary>
		[Bindable(true), Category("Jallavik"), DefaultValue(""), Description("The community group link. {0} is the group ID and {1} is the group name.")]
		public string Link
		{
			get
			{
				return _itemlink;
			}
			set
			{
				_itemlink = value;
			}
		}

		/// <summary>
		/// The target of the group tags links
		/// </summary>
		[Bindable(true), Category("Jallavik"), DefaultValue(EkWebControl.ItemLinkTargets._self), Description("The target attribute of the group tag links (_blank, _self, _parent or _top), to select opening in the same window, a popup, etc.")]
		public EkWebControl.ItemLinkTargets TagTemplateTarget
		{
			get
			{
				return _tagTemplateTarget;
			}
			set
			{
				_tagTemplateTarget = value;
				SetDirty ();
			}
		}

		/// <summary>
		/// The template to open and run a community search, when a tag is clicked
		/// </summary>
		[Bindable(true), Category("Jallavik"), DefaultValue(""), TypeConverter (typeof (FavoriteLinkConverter)), Description("The template to open and run a community search, when a tag is clicked (example: CommunitySearch.aspx).")]
		public string TagTemplate
		{
			get
			{
				return _tagTemplate;
			}
			set
			{
				_tagTemplate = value;
				SetDirty ();
			}
		}
		/// <summary>
		/// Gets or sets the Xslt used to render the infomation. (optional)
		/// </summary>
		/// <value>The Xslt file.</value>
		/// <remarks>This overrides the Xslt used to render the control.</remarks>
		[Bindable(true), Category("Jallavik"), Description("The Xslt to use to render the control (optional)"), TypeConverter (typeof (XsltCommunityGroupMembersDataTypeConverter)), DefaultValue("ListMembersTable"), Personalizable ()]
		public override string DisplayXslt
		{
			get
			{
				return base.DisplayXslt;
			}
			set
			{
				if (base.DisplayXslt != value)
				{
					SetDirty ();
					base.DisplayXslt = value;
					DesignTimeFill ();
				}
			}
		}

		/// <summary>
		/// Gets or Sets the DefaultUserID.
		/// </summary>
		[Bindable(true), Category("Jallavik"), DefaultValue(0), Description("When in DisplayMode is \"MyGroups\", the ID for the user that the control will use.")]
		public long DefaultUserID
		{
			get
			{
				return _ObjectId;
			}
			set
			{
				if (_ObjectId != value)
				{
					SetDirty ();
					_ObjectId = value;
					DesignTimeFill ();
				}
			}
		}

		[Bindable(true), Category("Jallavik"), DefaultValue(0), Description(""), Browsable(false)]
		public int LanguageId
		{
			get
			{
				return _LanguageId;
			}
			set
			{
				if (_LanguageId != value)
				{
					SetDirty ();
					_LanguageId = value;
					DesignTimeFill ();
				}
			}
		}
		#endregion

		#region Private and Protected Properties

		protected void SetContentLanguage ()
		{
			if (this.LanguageID != 0)
			{
				this.m_LangIDBak = Connection.api.ContentLanguage;
				Connection.api.ContentLanguage = this.LanguageID;
			}
			else
			{
				Connection.api.ContentLanguage = Connection.api.ContentLanguage;
				Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
			}
		}

		protected void ResetContentLanguage ()
		{
			if (this.m_LangIDBak != 0)
			{
				Connection.api.ContentLanguage = this.m_LangIDBak;
			}
		}

		/// <summary>
		/// Reads all cachable data in this server control
		/// </summary>
		private void ReadCacheItem ()
		{
			if (!this.Preview && _currentPage == 1)
			{
				try
				{
					Dictionary<string, object> cachedData = ApplicationCache.Get<Dictionary<string, object>> (this.GetIdentifier ());
					if (cachedData != null)
					{
						//If the cache contains the markup data, set it...
						this._CommunityGroups = cachedData["_CommunityGroups"] as CommunityGroupData[];
						this._totalpages = (int) cachedData["this._totalpages"];
						this._totalgroups = (int) cachedData["this._totalgroups"];
						this._totalinvited = (int) cachedData["this._totalinvited"];
					}
					else
					{
						//Otherwise, null it out...
						this._CommunityGroups = null;
					}
				}
				catch
				{
					//Null in case the control couldn't read data from cache...
					this._CommunityGroups = null;
				}
			}
			else
			{
				this._CommunityGroups = null;
			}
		}

		private string _identifier = string.Empty;
		private string GetIdentifier ()
		{
			if (string.IsNullOrEmpty (_identifier))
			{
				//Identifier contains the following items, in this order:
				// CommunityGroupList, UserID, DisplayMode, LanguageID, current page, page size, preview flag
				_identifier = "CommunityGroupList_" + this.UserID + "_" + this.DisplayMode + "_" + this.LanguageID + "_" + _currentPage.ToString() + "_" + this._PageSize.ToString() + "_ " + this.GetIntFromBool (this.Preview);
			}

			return _identifier;
		}

		protected long UserID
		{
			get
			{
				if (this.DesignTime)
				{
					return DefaultUserID;
				}
				else if (this.Static)
				{
					if (this.DefaultUserID == 0)
						return Connection.UserID ();
					else
						return this.DefaultUserID;
				}
				else
				{
					long FolderID = this.GetUserIDParameter ();
					if (FolderID == 0)
					{
						if (this.DefaultUserID == 0)
						{
							return Connection.UserID ();
						}
						else
						{
							return this.DefaultUserID;
						}
					}
					else
					{
						return FolderID;
					}
				}
			}
		}

		protected void ReadAll ()
		{
			if (!this.DesignTime)
			{
				this._imgpath = Connection.api.AppImgPath;
				SetContentLanguage ();
				//Try reading our cacheable data...
				ReadCacheItem ();

				//Read user data only if cache doesn't contain it...
				if (_CommunityGroups == null)
				{
					switch (this._displaymode)
					{
						case eDisplayMode.MostPopular:
							_CommunityGroups = Connection.GetMostPopularCommunityGroups (_currentPage, this._PageSize, ref _totalpages, ref _totalgroups, ref _totalinvited);
							break;
						case eDisplayMode.MyGroups:
							_CommunityGroups = Connection.GetCommunityGroupsForUser (UserID, _currentPage, this._PageSize, ref _totalpages, ref _totalgroups, ref _totalinvited);
							break;
						case eDisplayMode.MyInvitedGroups:
							_CommunityGroups = Connection.GetInvitedCommunityGroupsForUser (UserID, _currentPage, this._PageSize, ref _totalpages, ref _totalgroups);
							_totalinvited = _totalgroups;
							break;
						case eDisplayMode.MyPendingGroups:
							_CommunityGroups = Connection.GetPendingCommunityGroupsForUser (UserID, _currentPage, this._PageSize, ref _totalpages, ref _totalgroups, ref _totalinvited);
							break;
						case eDisplayMode.Name:
							_CommunityGroups = Connection.GetAllCommunityGroups (EkEnumeration.CommunityGroupSortBy.Name, EkEnumeration.SortOrder.Asc, _currentPage, this._PageSize, ref _totalpages, ref _totalgroups, ref _totalinvited);
							break;
						case eDisplayMode.Newest:
							_CommunityGroups = Connection.GetAllCommunityGroups (EkEnumeration.CommunityGroupSortBy.Newest, EkEnumeration.SortOrder.Desc, _currentPage, this._PageSize, ref _totalpages, ref _totalgroups, ref _totalinvited);
							break;
					}
					if ((this.RunTime) && (!this.Preview) && (_currentPage == 1))
					{
						if ((_CommunityGroups != null) && (Cache.Cacheable (false)) && (this.CacheInterval > 0))
						{
							Dictionary<string, object> cacheData = new Dictionary<string, object> ();
							cacheData.Add ("_CommunityGroups", _CommunityGroups);
							cacheData.Add ("this._totalpages", _totalpages);
							cacheData.Add ("this._totalgroups", _totalgroups);
							cacheData.Add ("this._totalinvited", _totalinvited);

							ApplicationCache.Insert (GetIdentifier (), (object) cacheData, this.CacheInterval);
						}
					}
				}

				//Reload Markup
				if (this.MarkupLanguage.Length > 0)
				{
					if ((this.PostBackData == null) & (this.RunTime))
					{
						this.PostBackData = HttpContext.Current.Request.Params;
					}
					_markupdata = Markup.ReadMarkup (this.MarkupLanguage, "CommunityGroupMembers", this.Page, this.PostBackData);
				}

				ResetContentLanguage ();
			}
		}

		private long GetUserIDParameter ()
		{
			long _FolderID;

			try
			{
				if (Page.Request.QueryString[this.DynamicUserParameter] != null)
				{
					_FolderID = System.Convert.ToInt64 (Page.Request.QueryString[this.DynamicUserParameter]);
				}
				else
				{
					_FolderID = 0;
				}
			}
			catch
			{
				_FolderID = 0;
			}
			return _FolderID;
		}

		protected bool Static
		{
			get
			{
				DynamicContentIDTypeConverter converter = new DynamicContentIDTypeConverter ();
				TypeConverter.StandardValuesCollection StandardValues = new TypeConverter.StandardValuesCollection (converter.GetStandardValues ());

				if (StandardValues[1].ToString () == DynamicUserParameter.Trim () || DynamicUserParameter.Trim () == string.Empty)
					return true;
				else
					return false;
			}
		}
		#endregion

		#region Events

		protected override void OnInit (EventArgs e)
		{
			DoInitFill = false;
			RegisterCssTag ();
			this.RegisterThickBoxScript ();
			this.RegisterThickBoxCSS ();
			if (this.RunTime && !this.Page.IsCallback)
				JS.RegisterJSInclude (this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");

			base.OnInit (e);
		}
		#endregion

		#region Methods

		/// <summary>
		/// Common method to populate the property and payload of the server control.
		/// </summary>
		public override void Fill ()
		{
			if (!Connection.IsFeatureEnable (Feature.CommunityGroups, RunTime))
			{
				if (DesignTime)
				{
					Text = string.Format (Connection.GetMessage ("feature locked error"));
				}
				else
				{
					_Error = string.Format (Connection.GetMessage ("feature locked error"));
				}
				Dirty = false;
				return;
			}

			if ((Dirty && CallBackCheck ()) || this._ExecuteFillOnCallBack)
			{
				_FillCount++;
				ReadAll ();
				BuildOutput ();
				SetClean ();
			}
		}

		public override string Wrap (string Html)
		{
			string ret;
			EkWebMenu webMenu;
			if (RunTime)
			{
				try
				{
					webMenu = (Jallavik.Cms.ToolBar.EkWebMenu)this.Connection.api.CreateToolbarObj ();
					webMenu.MenuContent.Append (Html);
					webMenu.ObjectInformation.ObjectTitle = Context.Request.ServerVariables["HTTP_HOST"] + Context.Request.ServerVariables["URL"] + this.ClientID + this.ID;
					webMenu.ObjectInformation.ObjectLanguage = this.Connection.api.RequestInformationRef.ContentLanguage;
					webMenu.DisplayType.DisplayType = webMenu.DisplayType.ContentRating;
					ret = webMenu.Render ().ToString ();
				}
				catch (Exception ex)
				{
					ret = Html;
				}
			}
			else
			{
				return Html;
			}
			return ret;
		}

		/// <summary>
		/// Override default render to produce XHTML.
		/// </summary>
		/// <param name="writer">HtmlTextWriter object.</param>
		protected override void Render (HtmlTextWriter writer)
		{
			if (this.RunTime && (!this.Page.IsCallback))
			{
				if ((this._EnablePaging || this.MarkupLanguage != ""))
				{
					string script = this.Page.ClientScript.GetCallbackEventReference (this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
					writer.Write (@"<script type=""text/javascript"" language=""javascript"">  <!-- 
 function _LoadCommunityGroups" + this.ClientID + @"(args,context){args=context+""&""+args;" + script + @"}
 // --> 
  </script>");
					writer.Write (@"<script type=""text/javascript"" language=""javascript"">  <!-- 
 function _LoadCommunityGroupsSort" + this.ClientID + @"(args,context){args=context+""&""+args;" + script + @"}
 // --> 
  </script>");
					writer.Write (@"<script type=""text/javascript"" language=""javascript"">  <!-- 
 function _LeaveGroups" + this.ClientID + @"(args,context) { var sItemList = ''; var e=document.getElementsByTagName(""input""); for(var i=0; i < e.length; i++) { if (e[i].type == ""checkbox"" && e[i].checked == true && (e[i].id.indexOf(""" + this.ClientID + @"_i"") == 0 || e[i].id.indexOf(""" + this.ClientID + @"_i"") == 0)) { if (sItemList == """") { sItemList = e[i].id; } else { sItemList = sItemList + "","" + e[i].id; } } } if(sItemList != """") { if (confirm(""" + this.GetMsg ("js confirm are you sure you want to leave these groups", "Are you sure you want to leave these groups?") + @""") == true) { args=context+""&""+args+""&itemlist=""+sItemList;" + script + @" } } else { alert(""" + this.GetMsg ("js alert please select groups to leave", "Please select groups to leave.") + @"""); return false; } } 
 // --> 
  </script>");
					writer.Write (@"<script type=""text/javascript"" language=""javascript"">  <!-- 
 function _AcceptInv" + this.ClientID + @"(args,context) { var sItemList = ''; var e=document.getElementsByTagName(""input""); for(var i=0; i < e.length; i++) { if (e[i].type == ""checkbox"" && e[i].checked == true && (e[i].id.indexOf(""" + this.ClientID + @"_i"") == 0 || e[i].id.indexOf(""" + this.ClientID + @"_i"") == 0)) { if (sItemList == """") { sItemList = e[i].id; } else { sItemList = sItemList + "","" + e[i].id; } } } if(sItemList != """") { if (confirm(""" + this.GetMsg ("js confirm accept inv", "Accept these Invitations?") + @""") == true) { args=context+""&""+args+""&itemlist=""+sItemList;" + script + @" } } else { alert(""" + this.GetMsg ("js err sel accept inv", "Please select invitations to accept.") + @"""); return false; } } 
 // --> 
  </script>");
					writer.Write (@"<script type=""text/javascript"" language=""javascript"">  <!-- 
 function _DeclineInv" + this.ClientID + @"(args,context) { var sItemList = ''; var e=document.getElementsByTagName(""input""); for(var i=0; i < e.length; i++) { if (e[i].type == ""checkbox"" && e[i].checked == true && (e[i].id.indexOf(""" + this.ClientID + @"_i"") == 0 || e[i].id.indexOf(""" + this.ClientID + @"_i"") == 0)) { if (sItemList == """") { sItemList = e[i].id; } else { sItemList = sItemList + "","" + e[i].id; } } } if(sItemList != """") { if (confirm(""" + this.GetMsg ("js confirm decline inv", "Decline these Invitations?") + @""") == true) { args=context+""&""+args+""&itemlist=""+sItemList;" + script + @" } } else { alert(""" + this.GetMsg ("js err sel decline inv", "Please select invitations to decline.") + @"""); return false; } } 
 // --> 
  </script>");
				}
			}
			base.Render (writer);
		}
		/// <summary>
		/// Sets contents to be displayed at runtime.
		/// </summary>
		/// <param name="writer">Output stream.</param>
		protected override void RenderContents (HtmlTextWriter writer)
		{
			try
			{
				bool wasblank = false;
				if (this.Text.Trim () == string.Empty)
				{
					wasblank = true;
				}
				this.Fill ();
				if ((!this.Hide) && (this.Text.Trim ().Length > 0))
				{
					writer.Write (Text);
				}
				else
				{
					writer.Write (DesignTimeParse (_ControlName + "[UserID=" + this.UserID.ToString () + "]"));
				}
				if (wasblank)
				{
					this.ClearText ();
				}
				base.RenderContents (writer);
			}
			catch (Exception ex)
			{
				writer.Write (this.ErrorNotice);
				writer.Write (ex.ToString ());
			}
		}
		/// <summary>
		/// Builds HTML text to output to the transparent layer.
		/// </summary>
		/// <remarks>
		/// This function builds HTML text strings to be output to the transparent layer 
		/// corresponding to the server control. It writes the string to the <b>Text</b> 
		/// property.
		/// </remarks>
		protected override void BuildOutput ()
		{
			if (Text.Trim () == String.Empty)
			{
				try
				{
					if ((DisplayXslt != "") && (DisplayXslt.ToLower () != "listmemberstable") && (DisplayXslt.ToLower () != "listmembersdiv"))
					{
						CreateXml ();
						Text += GetDisplayString ();
					}
					else
					{
						Text += GetDefaultDisplayString ();
					}
					if ((Text.Length > 0) && (_EnablePaging))
					{
						Text = this.AddPersistentPageLink (Text, _totalpages, _currentPage, this.ClientID, "_LoadCommunityGroups" + this.ClientID, "");
						_callbackresult = Text;
					}
					Text = Text.Replace ("[[ekkey]]", this.ClientID);
					Text = Text.Replace ("[[ekapppath]]", _applpath);
					Text = Text.Replace ("[[ekimgpath]]", _imgpath);
					Text = Text.Replace ("[[authreq]]", _authreq.ToString ());
					Text = Text.Replace ("[[mod]]", (!_Moderate).ToString ());
				}
				catch (WsDneException ex)
				{
					Text = DesignTimeParse (_ControlName + "[UserID=" + this.UserID + "]");
				}
				catch (NullReferenceException ex)
				{
					Text = DesignTimeParse (_ControlName + "[UserID=" + this.UserID + "]");
				}
				catch (Exception ex)
				{
					Text = DesignTimeParse (_ControlName + "[UserID=" + this.UserID + "] - error occured");
					_Error = ex.ToString ();
				}
			}
		}

		/// <summary>
		/// HTML text representation of the server control.
		/// </summary>
		/// <returns>A string of the HTML text.</returns>
		public override string ToString ()
		{
			bool __Wrap = WrapMe;
			return Text;
		}

		/// <summary>
		/// Creates an xml document to pass to the xslt for transformation.
		/// </summary>
		protected override void CreateXml ()
		{
			if ((_CommunityGroups == null) && (!this.HasCalledCreateXml))
			{
				this.Fill ();
			}
			try
			{
				if (_CommunityGroups != null && _CommunityGroups.Length > 0 && _Doc.InnerXml == "")
				{
					StringBuilder sb = new StringBuilder ();
					sb.Append (@"<CommunityGroupData>");
					foreach (CommunityGroupData item in _CommunityGroups)
					{
						sb.Append ("<entry>");
						sb.Append ("<GroupAdmin>");
						sb.Append ("<Avatar>" + item.GroupAdmin.Avatar + "</Avatar>");
						sb.Append ("<DisplayName>" + item.GroupAdmin.DisplayName + "</DisplayName>");
						sb.Append ("<DisplayUserName>" + item.GroupAdmin.DisplayUserName + "</DisplayUserName>");
						sb.Append ("<Domain>" + item.GroupAdmin.Domain + "</Domain>");
						sb.Append ("<Email>" + item.GroupAdmin.Email + "</Email>");
						sb.Append ("<FirstName>" + item.GroupAdmin.FirstName + "</FirstName>");
						sb.Append ("<Id>" + item.GroupAdmin.Id + "</Id>");
						sb.Append ("<LastName>" + item.GroupAdmin.LastName + "</LastName>");
						sb.Append ("<Username>" + item.GroupAdmin.Username + "</Username>");
						sb.Append ("</GroupAdmin>");
						sb.Append ("<GroupAdmins>");
						foreach (UserData ud in item.Admins)
						{
							sb.Append ("<UserData>");
							sb.Append ("<Avatar>" + ud.Avatar + "</Avatar>");
							sb.Append ("<DisplayName>" + ud.DisplayName + "</DisplayName>");
							sb.Append ("<DisplayUserName>" + ud.DisplayUserName + "</DisplayUserName>");
							sb.Append ("<Domain>" + ud.Domain + "</Domain>");
							sb.Append ("<Email>" + ud.Email + "</Email>");
							sb.Append ("<FirstName>" + ud.FirstName + "</FirstName>");
							sb.Append ("<Id>" + ud.Id + "</Id>");
							sb.Append ("<LastName>" + ud.LastName + "</LastName>");
							sb.Append ("<Username>" + ud.Username + "</Username>");
							sb.Append ("</UserData>");
						}
						sb.Append ("</GroupAdmins>");
						sb.Append ("<GroupCategory>" + item.Category + "</GroupCategory>");
						sb.Append ("<datecreated>" + Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient (item.CreatedDate, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone) + "</datecreated>");
						sb.Append ("<GroupEnroll>" + item.Enroll.ToString () + "</GroupEnroll>");
						sb.Append ("<Id>" + item.GroupId + "</Id>");
						sb.Append ("<GroupImage>" + this.NormalizeXml (item.Image) + "</GroupImage>");
						sb.Append ("<GroupLevel>" + item.Level + "</GroupLevel>");
						sb.Append ("<GroupLocation>" + this.NormalizeXml (item.Location) + "</GroupLocation>");
						sb.Append ("<GroupLongDescription>" + this.NormalizeXml (item.LongDescription) + "</GroupLongDescription>");
						sb.Append ("<GroupName>" + item.Name + "</GroupName>");
						sb.Append ("<GroupParentId>" + item.ParentId + "</GroupParentId>");
						sb.Append ("<GroupPath>" + item.Path + "</GroupPath>");
						sb.Append ("<GroupShortDescription>" + this.NormalizeXml (item.ShortDescription) + "</GroupShortDescription>");
						sb.AppendLine ("<GroupAlias>" + GetGroupAlias (item.GroupId) + "</GroupAlias>");
						sb.AppendLine ("<SitePath>" + Connection.api.SitePath + "</SitePath>");
						sb.Append ("<HasSubGroup>" + item.HasSubGroup.ToString () + "</HasSubGroup>");
						sb.Append ("<TotalMember>" + item.TotalMember + "</TotalMember>");
						sb.Append ("</entry>");
					}
					sb.Append (@"</CommunityGroupData>");
					_Doc.LoadXml (sb.ToString ());
				}
			}
			catch (Exception ex)
			{
				_Error = ex.Message;
			}
			finally
			{
				this.HasCalledCreateXml = true;
			}
		}

		/// <summary>
		/// Allows this control to return XmlDoc for data binding.
		/// </summary>
		public override XmlDocument XmlDoc
		{
			get
			{
				if (this.DesignTime)
				{
					if (_Doc.InnerXml.Trim ().Length == 0)
					{
						_Doc.Load (this.Connection.GetApplicationPath () + "/empty.xml");
					}
				}
				else
				{
					CreateXml ();
				}
				return _Doc;
			}
			set
			{
				SetDirty ();
				_Doc = value;
			}
		}

		#endregion

		#region Helpers

		protected void RegisterCssTag ()
		{
			if (this.RunTime)
			{
				RegisterCSS (this.Stylesheet, "communitygroupmembers", this.Connection.GetApplicationPath () + "csslib/communitygroupmembers.css");
			}
		}

		private string GetDefaultDisplayString ()
		{
			StringBuilder sb = new StringBuilder ();

			sb.Append (@"<table class=""ekGroupListOuterTable""> ").Append (Environment.NewLine);
			sb.Append ("\t<tr> ").Append (Environment.NewLine);
			sb.Append ("\t\t<td width valign=\"middle\" class=\"ekGroupListHeaderSpan\"> ").Append (Environment.NewLine);
			sb.Append ("\t\t\t");
			switch (_displaymode)
			{
				case eDisplayMode.MyGroups:
					sb.Append (string.Format (this.Connection.api.EkMsgRef.GetMessage ("lbl my community groups"), _totalgroups.ToString ()));
					break;
				case eDisplayMode.MyPendingGroups:
					sb.Append (string.Format (this.Connection.api.EkMsgRef.GetMessage ("lbl my pending cgroups"), _totalgroups.ToString ()));
					break;
				case eDisplayMode.MostPopular:
					sb.Append (this.Connection.api.EkMsgRef.GetMessage ("lbl most pop cgroups"));
					break;
				case eDisplayMode.Newest:
					sb.Append (this.Connection.api.EkMsgRef.GetMessage ("lbl newest cgroups"));
					break;
				case eDisplayMode.MyInvitedGroups:
					sb.Append (string.Format (this.Connection.api.EkMsgRef.GetMessage ("lbl cgroup invites"), _totalgroups.ToString ()));
					break;
				default:
					sb.Append (this.Connection.api.EkMsgRef.GetMessage ("lbl community groups"));
					break;
			}
			sb.Append (@" ").Append (Environment.NewLine);
			sb.Append ("\t\t</td> ").Append (Environment.NewLine);
			sb.Append ("\t\t</tr> ").Append (Environment.NewLine);
			sb.Append ("\t\t<tr> ").Append (Environment.NewLine);
			sb.Append ("\t\t<td align=\"center\" valign=\"middle\" bgcolor=\"white\"> ").Append (Environment.NewLine);
			sb.Append ("\t\t<table class=\"ekGroupListInnerTable\"> ").Append (Environment.NewLine);
			if ((this._allowsort || this._allowmysort || this._allowcreate))
			{
				sb.Append (@"    <tr> ").Append (Environment.NewLine);
				sb.Append (@"      <td colspan=""4"" align=""left""> ").Append (Environment.NewLine);
				if (this._allowcreate && this.CanAdd ())
				{
					string url = Connection.GetApplicationPath () + "communitygroupaddeditsplash.aspx?thickbox=true&EkTB_iframe=true&height=400&width=500&modal=true";
					sb.Append(@"<a id=""lnksortedby1"" href=""" + url);
					sb.Append (@""" title=""Create Group"" class=""ek_thickbox"" onclick=""ektb_show('','" + url + @"', null);return false;"">" + GetMsg ("lbl create group", "Create Group") + @"</a>");
					sb.Append (@"&#160;|&#160;");
				}
				if (_allowsort && DisplayMode != eDisplayMode.MyGroups && DisplayMode != eDisplayMode.MyPendingGroups && DisplayMode != eDisplayMode.MyInvitedGroups)
				{
					sb.Append (@"<a id=""lnksortedby1"" href=""#"" onclick=""javascript:_LoadCommunityGroupsSort" + this.ClientID + @"(IAjax.getArguements(),'control=" + this.ClientID + @"&amp;__ecmmsgaction" + this.ClientID + @"=changesort&amp;__sort=" + eDisplayMode.Newest.GetHashCode ().ToString () + @"&amp;__ecmcurrentpage=1');return false;"" >" + GetMsg ("lbl newest cgroups", "Newest") + @"</a>");
					sb.Append (@"&#160;|&#160;");
					sb.Append (@"<a id=""lnksortedby2"" href=""#"" onclick=""javascript:_LoadCommunityGroupsSort" + this.ClientID + @"(IAjax.getArguements(),'control=" + this.ClientID + @"&amp;__ecmmsgaction" + this.ClientID + @"=changesort&amp;__sort=" + eDisplayMode.MostPopular.GetHashCode ().ToString () + @"&amp;__ecmcurrentpage=1');return false;"" >" + GetMsg ("lbl most pop cgroups", "Most Popular") + @"</a>");
					sb.Append (@"&#160;|&#160;");
					sb.Append (@"<a id=""lnksortedby3"" href=""#"" onclick=""javascript:_LoadCommunityGroupsSort" + this.ClientID + @"(IAjax.getArguements(),'control=" + this.ClientID + @"&amp;__ecmmsgaction" + this.ClientID + @"=changesort&amp;__sort=" + eDisplayMode.Name.GetHashCode ().ToString () + @"&amp;__ecmcurrentpage=1');return false;"" >" + GetMsg ("lbl community group name", "Group Name") + @"</a>");
					if (_allowmysort && CanEdit ())
						sb.Append (@"&#160;|&#160;");
				}
				if (_allowmysort && CanEdit ())
				{
					if (DisplayMode == eDisplayMode.MyGroups || DisplayMode == eDisplayMode.MyPendingGroups || DisplayMode == eDisplayMode.MyInvitedGroups)
					{
						sb.Append (@"<a id=""lnksortedby4"" href=""#"" onclick=""javascript:_LoadCommunityGroupsSort" + this.ClientID + @"(IAjax.getArguements(),'control=" + this.ClientID + @"&amp;__ecmmsgaction" + this.ClientID + @"=changesort&amp;__sort=" + eDisplayMode.Name.GetHashCode ().ToString () + @"&amp;__ecmcurrentpage=1');return false;"" >" + GetMsg ("lbl all groups", "All Groups") + @"</a>");
						sb.Append (@"&#160;|&#160;");
					}
					sb.Append (@"<a id=""lnksortedby5"" href=""#"" onclick=""javascript:_LoadCommunityGroupsSort" + this.ClientID + @"(IAjax.getArguements(),'control=" + this.ClientID + @"&amp;__ecmmsgaction" + this.ClientID + @"=changesort&amp;__sort=" + eDisplayMode.MyGroups.GetHashCode ().ToString () + @"&amp;__ecmcurrentpage=1');return false;"" >" + GetMsg ("lbl my groups", "My Groups") + @"</a>");

					sb.Append (@"&#160;|&#160;");

					sb.Append (@"<a id=""lnksortedby6"" href=""#"" onclick=""javascript:_LoadCommunityGroupsSort" + this.ClientID + @"(IAjax.getArguements(),'control=" + this.ClientID + @"&amp;__ecmmsgaction" + this.ClientID + @"=changesort&amp;__sort=" + eDisplayMode.MyPendingGroups.GetHashCode ().ToString () + @"&amp;__ecmcurrentpage=1');return false;"" >" + GetMsg ("lbl my pending cgroups no num", "Group Requests") + @"</a>");
					sb.Append (@"&#160;|&#160;");
					sb.Append (@"<a id=""lnksortedby7"" href=""#"" onclick=""javascript:_LoadCommunityGroupsSort" + this.ClientID + @"(IAjax.getArguements(),'control=" + this.ClientID + @"&amp;__ecmmsgaction" + this.ClientID + @"=changesort&amp;__sort=" + eDisplayMode.MyInvitedGroups.GetHashCode ().ToString () + @"&amp;__ecmcurrentpage=1');return false;"" >" + GetMsg ("lbl cgroup invites no num", "Group Invitations") + @" (" + _totalinvited.ToString () + @")</a>");
				}
				sb.Append (@"      </td> ").Append (Environment.NewLine);
				sb.Append (@"    </tr> ").Append (Environment.NewLine);
			}
			if (CanEdit ())
			{
				if (DisplayMode == eDisplayMode.MyGroups || DisplayMode == eDisplayMode.MyInvitedGroups || DisplayMode == eDisplayMode.MyPendingGroups)
				{
					if (_totalgroups > 0)
					{
						sb.Append (@"    <tr> ").Append (Environment.NewLine);
						sb.Append (@"      <td colspan=""4"" align=""left""> ").Append (Environment.NewLine);
						if (DisplayMode == eDisplayMode.MyInvitedGroups)
						{
							sb.Append (@"        <a id=""ekcglaccept"" href=""#"" onclick=""javascript:_AcceptInv" + this.ClientID + @"(IAjax.getArguements(),'control=" + this.ClientID + @"&amp;__ecmmsgaction" + this.ClientID + @"=acceptinv&amp;__sort=" + _displaymode.GetHashCode ().ToString () + @"');return false;"" >" + GetMsg ("lbl accept", "Accept") + @"</a>");
							sb.Append (@"&#160;|&#160;");
							sb.Append (@"<a id=""elcgldecline"" href=""#"" onclick=""javascript:_DeclineInv" + this.ClientID + @"(IAjax.getArguements(),'control=" + this.ClientID + @"&amp;__ecmmsgaction" + this.ClientID + @"=declineinv&amp;__sort=" + _displaymode.GetHashCode ().ToString () + @"');return false;"" >" + GetMsg ("lbl decline", "Decline") + @"</a>");
						}
						else
						{
							foreach (CommunityGroupData item in _CommunityGroups)
							{
								if (this.CanEdit (item.Admins))
								{
									sb.Append (@"        <a id=""remove"" href=""#"" onclick=""javascript:_LeaveGroups" + this.ClientID + @"(IAjax.getArguements(),'control=" + this.ClientID + @"&amp;__ecmmsgaction" + this.ClientID + @"=leavegroups&amp;__sort=" + _displaymode.GetHashCode ().ToString () + @"');return false;"" >");
									sb.Append (_displaymode == eDisplayMode.MyGroups ? this.GetMsg ("lbl leave selected groups", "Leave Selected Groups") : this.GetMsg ("js confirm leave pending cgroup", "Cancel Request to Join"));
									sb.Append (@"        </a>");
									break;
								}
							}
						}
						sb.Append (@"      </td> ").Append (Environment.NewLine);
						sb.Append (@"    </tr> ").Append (Environment.NewLine);
					}
				}
			}
			string itemLinkTarget = Jallavik.Cms.Common.EkFunctions.HtmlEncode (System.Enum.GetName (typeof (EkWebControl.ItemLinkTargets), this.TagTemplateTarget));
			string batemplate = Jallavik.Cms.Common.EkFunctions.HtmlEncode (this.TagTemplate) + ((TagTemplate.Contains ("?")) ? "&" : "?") + "searchgrptag=";

			foreach (CommunityGroupData item in _CommunityGroups)
			{
				if (item != null)
				{
					string groupurl = this._itemlink;
					groupurl = string.Format (groupurl, item.GroupId, item.Name);
					if (groupurl == string.Empty)
					{
						string alias = GetGroupAlias (item.GroupId);
						if (!string.IsNullOrEmpty (alias))
							groupurl = alias;
					}
					sb.Append ("\t\t\t<tr>                 " + Environment.NewLine);
					sb.Append ("\t\t\t\t<td class=\"ekGroupListListCheck\">");
					if ((this.CanEdit () && _displaymode == eDisplayMode.MyInvitedGroups) || (this.CanEdit (item.Admins) && (_displaymode == eDisplayMode.MyGroups || _displaymode == eDisplayMode.MyPendingGroups)))
					{
						sb.Append (@"<input type=""checkbox"" title=""" + GetMsg ("lbl click 2 select", "Click to Select") + @""" id=""" + this.ClientID + @"_i" + item.GroupId.ToString () + "_" + EkEnumeration.CMSObjectTypes.CommunityGroup.GetHashCode ().ToString () + @""" />");
					}
					sb.Append ("</td>             " + Environment.NewLine);
					sb.Append ("\t\t\t\t<td class=\"ekGroupListListImage\"> " + Environment.NewLine);
					if (groupurl != string.Empty)
					{
						sb.Append ("\t\t\t\t\t<a href=\"" + Connection.api.SitePath + groupurl + "\" target=\"" + System.Enum.GetName (typeof (EkWebControl.ItemLinkTargets), _itemLinkTarget) + "\">");
					}
					sb.AppendLine ("<img src=\"");
					if (item.Image != "")
					{
						sb.Append (item.Image);
					}
					else
					{
						sb.Append (_imgpath + "blank_group_list.jpg");
					}
					sb.Append (@"""")
							.Append (" ").Append (this._avatarwidth > 0 ? @"width=""" + _avatarwidth + @"""" : "")
							.Append (" ").Append (this._avatarheight > 0 ? @"height=""" + _avatarheight + @"""" : "")
							.Append (@" /></a> " + Environment.NewLine);
					sb.Append ("\t\t\t\t</td> " + Environment.NewLine);
					sb.Append ("\t\t\t\t<td class=\"ekGroupListListGroupMain\"> " + Environment.NewLine);
					if (groupurl != string.Empty)
					{
						sb.Append ("\t\t\t\t\t<a href=\"" + Connection.api.SitePath + groupurl + "\" target=\"" + System.Enum.GetName (typeof (EkWebControl.ItemLinkTargets), _itemLinkTarget) + "\">").Append (item.Name).Append (@"</a>");
					}
					else
					{
						sb.AppendLine (item.Name);
					}
					sb.AppendLine ("(");
					sb.Append (item.Enroll ? GetMsg ("lbl public", "Public") : GetMsg ("lbl enrollment restricted", "Restricted"));
					sb.Append (@") " + Environment.NewLine);
					sb.Append ("\t\t\t\t\t<br />").Append (item.ShortDescription).Append (@" " + Environment.NewLine);

					sb.Append ("\t\t\t\t\t<br /><span class=\"ekGroupListTagsLabel\">" + GetMsg ("lbl tags", "Tags") + ":</span> <span class=\"ekGroupListTagsList\">");
					string[] tags = item.Tags.Split (',');
					if (tags != null)
					{
						for (int i = 0; i < tags.Length; i++)
						{
							if (i > 0)
							{
								sb.Append (", ");
							}
							if (this.TagTemplate.Trim () != "")
							{
								sb.Append (@"<a href=""" + batemplate + tags[i].Trim () + @""" target=""" + itemLinkTarget + @""">" + Jallavik.Cms.Common.EkFunctions.HtmlEncode (tags[i].Trim ()) + @"</a>");
							}
							else
							{
								sb.Append (Jallavik.Cms.Common.EkFunctions.HtmlEncode (tags[i].Trim ()));
							}
						}
					}

					sb.Append (@"                       </span> " + Environment.NewLine);
					sb.Append ("\t\t\t\t</td> " + Environment.NewLine);
					sb.Append ("\t\t\t\t<td class=\"ekGroupListListGroupInfo\"> " + Environment.NewLine);
					sb.Append ("\t\t\t\t\t<strong>" + GetMsg ("lbl founded", "Founded") + @"</strong> ").Append (Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient (item.CreatedDate, Jallavik.Cms.CommonApi.Current.RequestInformationRef.UserTimeZone).ToShortDateString ()).Append (@" <br /> " + Environment.NewLine);
					sb.Append ("\t\t\t\t\t<strong>" + GetMsg ("lbl members", "Members") + @"</strong> ").Append (item.TotalMember.ToString ()).Append (@" " + Environment.NewLine);
					sb.Append ("\t\t      \t</td>             " + Environment.NewLine);
					sb.Append ("\t\t\t</tr> " + Environment.NewLine);
				}
			}
			if (_currentPage == 0)
			{
				_currentPage = 1;
			}
			if (_totalpages == 0)
			{
				_totalpages = 1;
			}
			sb.Append ("\t\t\t<tr> " + Environment.NewLine);
			sb.Append ("\t\t\t\t<td colspan=\"3\" class=\"ekGroupListFooter\">");

			if (_totalpages > 1)
			{
				sb.Append (GetMsg ("page lbl", "Page "));
				sb.Append (this._currentPage.ToString () + GetMsg ("lbl of", " of ") + _totalpages.ToString () + @" ");
			}
			else
			{
				sb.Append (@"&#160;");
			}
			sb.Append (@"</td> " + Environment.NewLine);
			sb.Append ("\t\t\t</tr> " + Environment.NewLine);
			sb.Append ("\t\t</table> " + Environment.NewLine);
			sb.Append ("\t\t</td> " + Environment.NewLine);
			sb.Append ("\t</tr> " + Environment.NewLine);
			sb.Append (@"</table> " + Environment.NewLine);
			return sb.ToString ();
		}

		protected string AddPersistentPageLink (string Text, int TotalPages, int PageIndex, string ControlId, string Function, string CustomParam)
		{
			string tmpStr = Text;
			if (TotalPages > 1)
			{
				StringBuilder sb = new StringBuilder ();
				StringBuilder strPage = new StringBuilder ();

				sb.Append (@"<table>");

				string qs = "";
				if (RunTime && Function.Length == 0)
				{
					qs = Page.Request.ServerVariables["PATH_INFO"] + "?" + CustomParam;
				}
				if (PageIndex == 1)
				{
					strPage.Append (@"<span class=""but_first_disable"" id=""ecmFirst"" >[First]</span>");
					strPage.Append ("\t<span class=\"but_previous_disable\" id=\"ecmPrevious\" >[Previous]</span>");
				}
				else
				{
					if (Function.Length > 0)
					{
						strPage.Append (@"<span id=""ecmFirst"" class=""but_first""><a href=""javascript:void(0);"" onclick=""javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=1&amp;__sort=" + _displaymode.GetHashCode ().ToString () + @"');"">[First]</a></span>");
						strPage.Append ("\t<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=" + (PageIndex - 1) + "&__sort=" + _displaymode.GetHashCode () + @"');"">[Previous]</a></span>");
					}
					else
					{
						strPage.Append (@"<span id=""ecmFirst"" class=""but_first""><a href=""" + qs + "&amp;__ecmcurrentpage=1&__sort=" + _displaymode.GetHashCode () + @""">[First]</a></span>");
						strPage.Append ("\t<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"" + qs + "&amp;__ecmcurrentpage=" + (PageIndex - 1) + "&__sort=" + _displaymode.GetHashCode () + @""">[Previous]</a></span>");
					}
				}
				if (PageIndex == TotalPages)
				{
					strPage.Append ("\t<span class=\"but_next_disable\" id=\"ecmNext\" >[Next]</span>");
					strPage.Append ("\t<span class=\"but_last_disable\" id=\"ecmLast\" >[Last]</span>");
				}
				else
				{
					if (Function.Length > 0)
					{
						strPage.Append ("\t<span id=\"ecmNext\" class=\"but_next\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "&__sort=" + _displaymode.GetHashCode () + @"');"">[Next]</a></span>");
						strPage.Append ("\t<span id=\"ecmLast\" class=\"but_last\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=" + TotalPages + "&__sort=" + _displaymode.GetHashCode () + @"');"">[Last]</a></span>");
					}
					else
					{
						strPage.Append ("\t<span id=\"ecmNext\" class=\"but_next\"><a href=\"" + qs + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "&__sort=" + _displaymode.GetHashCode () + @""">[Next]</a></span>");
						strPage.Append ("\t<span id=\"ecmLast\" class=\"but_last\"><a href=\"" + qs + "&amp;__ecmcurrentpage=" + (TotalPages) + "&__sort=" + _displaymode.GetHashCode () + @""">[Last]</a></span>");
					}
				}
				sb.Append (@"<tr><td>" + tmpStr + "</td></tr>");
				sb.Append (@"<tr><td>");
				sb.Append (strPage.ToString ());
				sb.Append (@"</td></tr>");
				sb.Append (@"</table>");
				tmpStr = sb.ToString ();
				sb = null;
			}
			return tmpStr;
		}

		public bool CanEdit ()
		{
			if (!_seccache)
			{
				_canedit = (Connection.UserID () > 0) && ((Connection.IsAllowed (0, 0, EkEnumeration.CommunityGroupActions.Join, EkEnumeration.CommunityGroupType.Community) && UserID == Connection.UserID ()) || (Connection.IsAllowed (0, 0, EkEnumeration.CommunityGroupActions.EditGroup, EkEnumeration.CommunityGroupType.Community)));
				_seccache = true;
			}
			return _canedit;
		}

		private bool IsUserGroupAdmin (List<UserData> groupAdmins, long userId)
		{
			bool isMatch = false;
			foreach (UserData ud in groupAdmins)
			{
				if (ud.Id == userId)
					return true;
			}
			return isMatch;
		}
		public bool CanEdit (List<UserData> groupAdmins)
		{
			bool isAllowed = false;
			if (this._canedit)
			{
				if ((this.UserID == Connection.UserID () && !IsUserGroupAdmin (groupAdmins, Connection.UserID ())) || (this.UserID != Connection.UserID () && !IsUserGroupAdmin (groupAdmins, this.UserID)))
				{
					isAllowed = true;
				}
				else
					isAllowed = false;
			}
			return isAllowed;
		}

		public bool CanAdd ()
		{
			if (!_secaddcache)
			{
				_canadd = (this.RunTime) && (Connection.UserID () > 0) && Connection.CanCreateGroups (Connection.UserID ());
				_secaddcache = true;
			}
			return _canadd;
		}

		private string GetMsg (string resourcestring, string dfltstring)
		{
			if (this.DesignTime)
			{
				return dfltstring;
			}
			else
			{
				return Connection.api.EkMsgRef.GetMessage (resourcestring);
			}
		}

		private string GetGroupAlias (long groupId)
		{
			string ret = "";
			Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasSettings _aliasSettings = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasSettingsManager ().Get ();
			if (_aliasSettings.IsAliasingEnabled && _aliasSettings.IsUserAliasingEnabled)
			{
				Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData _alias = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasManager ().GetAlias (groupId, 0, EkEnumeration.TargetType.Community);
				if (_alias != null && !string.IsNullOrEmpty (_alias.Alias))
				{
					ret = _alias.Alias;
				}
			}
			return ret;
		}

		public string GetCallbackResult ()
		{
			return _callbackresult;
		}

		public void RaiseCallbackEvent (string eventArgs)
		{
			_callbackresult = "";
			this.PostBackData = new NameValueCollection ();
			PostBackData = HttpUtility.ParseQueryString (eventArgs);

			this._currentPage = Convert.ToInt32 (PostBackData["__ecmcurrentpage"]);
			pageindex = _currentPage;
			long id = Convert.ToInt64 (PostBackData["__ecmid"]);
			string action = PostBackData["__ecmmsgaction" + this.ClientID];
			this._ExecuteFillOnCallBack = true;
			switch (action)
			{
				case "acceptinv":
					string l = PostBackData["itemlist"];
					this._displaymode = eDisplayMode.MyInvitedGroups;
					Connection.RemovePersonalFolderItems (UserID, id, ClientID, l, "acceptinv");
					break;
				case "declineinv":
					string m = PostBackData["itemlist"];
					this._displaymode = eDisplayMode.MyInvitedGroups;
					Connection.RemovePersonalFolderItems (UserID, id, ClientID, m, "declineinv");
					break;
				case "leavegroups":
					string j = PostBackData["itemlist"];
					if (PostBackData["__sort"] != null)
					{
						this._displaymode = (eDisplayMode) Enum.Parse (typeof (eDisplayMode), PostBackData["__sort"].ToString ());
					}
					if (_displaymode == eDisplayMode.MyPendingGroups)
						Connection.RemovePersonalFolderItems (UserID, id, ClientID, j, "pendinggroup");
					else
						Connection.RemovePersonalFolderItems (UserID, id, ClientID, j, "groups");
					break;
				case "changesort":
					this._displaymode = (eDisplayMode) Enum.Parse (typeof (eDisplayMode), PostBackData["__sort"].ToString ());
					break;
				default:
					if (PostBackData["__sort"] != null)
					{
						this._displaymode = (eDisplayMode) Enum.Parse (typeof (eDisplayMode), PostBackData["__sort"].ToString ());
					}
					hdnPageIndex = "<input type=\"hidden\" id=\"" + this.ClientID + "_pageindex\" value=\"" + pageindex + "\">";
					break;
			}
			Fill ();

			if (_CommunityGroups.Length < 1)
			{
				eventArgs = eventArgs.Replace ("__ecmcurrentpage=" + Convert.ToString (this._currentPage), "__ecmcurrentpage=" + Convert.ToString (this._currentPage - 1));
				PostBackData = HttpUtility.ParseQueryString (eventArgs);
				if (pageindex > 1)
				{
					pageindex = pageindex - 1;
					_currentPage = _currentPage - 1;
					Text = "";
					Fill ();
				}
			}
			_callbackresult = Markup.UrlEncode (Text) + Markup.UrlEncode (hdnPageIndex);
			callbackwrap = false;
		}
		#endregion
	}
}
