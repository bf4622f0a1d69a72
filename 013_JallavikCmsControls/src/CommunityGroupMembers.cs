/*
 * Renders the member list of one community group in one of three modes: current members, pending
 * join requests or invitations. A normal request runs Fill, then ReadAll, then BuildOutput.
 * ReadAll takes page one from the application cache or queries Connection, with the content
 * language switched only while it reads. BuildOutput either feeds the XML from CreateXml through
 * an XSLT or writes a fixed HTML table, then adds paging links and replaces [[...]] tokens. OnInit
 * registers client functions per instance that send checked row ids back through the ASP.NET
 * callback, and RaiseCallbackEvent applies the action, refills and passes the encoded HTML to
 * GetCallbackResult.
 */
namespace Jallavik.Cms.Controls
{
	using System;
	using Jallavik.Cms;
	using System.Collections.Generic;
	using System.Collections.Specialized;
	using System.ComponentModel;
	using System.Text;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls.WebParts;
	using Jallavik.Cms.Controls;
	using Jallavik.Cms.Common;

	[DefaultProperty("DefaultCommunityGroupID")]
	[ToolboxData("<{0}:CommunityGroupMembers runat=server></{0}:CommunityGroupMembers>")]
	public class CommunityGroupMembers : EkXsltWebPart, ICallbackEventHandler
	{
		/// <summary>
		/// Only read when BuildOutput replaces the [[mod]] token, which receives the negation of
		/// this flag as "True" or "False".
		/// </summary>
		private bool _Moderate;
		/// <summary>
		/// Content language saved by SetContentLanguage so that ResetContentLanguage can restore it
		/// after ReadAll; 0 means nothing was saved and nothing is restored.
		/// </summary>
		private int m_LangIDBak;
		/// <summary>
		/// Only read when BuildOutput writes its bool text into the [[authreq]] token.
		/// </summary>
		private bool _authreq;
		private long _ObjectId = 0;
		private MarkupData _markupdata;
		/// <summary>
		/// Written by name into the target attribute of member links through Enum.GetName.
		/// </summary>
		private EkWebControl.ItemLinkTargets _itemLinkTarget;
		/// <summary>
		/// Arguments passed to Markup.ReadMarkup: the parsed callback arguments during a callback,
		/// otherwise the request parameters that ReadAll fills in.
		/// </summary>
		private NameValueCollection PostBackData;
		/// <summary>
		/// Set by RaiseCallbackEvent so that Fill rebuilds during a callback even when the dirty
		/// check would skip it.
		/// </summary>
		private bool _ExecuteFillOnCallBack;
		/// <summary>
		/// Page count, item count for the current mode, and the current page of users. ReadAll
		/// fills them together from the cache or from Connection, and every renderer reads them.
		/// </summary>
		private int _totalpages;
		private int _totalusers;
		private DirectoryUserData[] _Members;
		/// <summary>
		/// Set in the finally block of CreateXml so that later calls do not run Fill again when
		/// there are still no members.
		/// </summary>
		private bool HasCalledCreateXml;
		/// <summary>
		/// Current display mode, changed by the DisplayMode property and by the __sort value in
		/// callbacks. It picks the query in ReadAll and is part of the cache key.
		/// </summary>
		private eDisplayMode _showdirectory;
		/// <summary>
		/// _seccache marks _canedit as already computed, so CanEdit asks Connection only once per
		/// instance.
		/// </summary>
		private bool _seccache;
		private bool _canedit;
		/// <summary>
		/// Group administrators, fetched only when CanEdit is true. Rows whose id is in this list
		/// never get a selection checkbox.
		/// </summary>
		private List<UserData> _groupAdmins;
		/// <summary>
		/// Count shown next to the Pending Members link. In Invitations mode it comes from the
		/// pending query that runs before the invitation query.
		/// </summary>
		private int _totalpending;
		private string _cssfile = "";
		private string _ControlName = "CommunityGroupMembers";
		private bool WrapMe = true;
		private CustomAttributeList calCustom = new CustomAttributeList();
		private NameValueCollection _urlparams = new NameValueCollection();
		private string _applpath = "";
		private string _imgpath = "";
		private string _ObjectParameter = string.Empty;
		private bool _EnablePaging = true;
		/// <summary>
		/// HTML returned to the client by GetCallbackResult. RaiseCallbackEvent resets and rebuilds
		/// it on every callback.
		/// </summary>
		private string _callbackresult = "";
		private string _itemlink = "";
		/// <summary>
		/// One-based page number passed to every Connection query. Only page 1 is cached.
		/// </summary>
		private int _currentPage = 1;
		private int _MaxNumber = 10;
		/// <summary>
		/// pageindex mirrors _currentPage during a callback and drives the step back when a page
		/// comes back empty. hdnPageIndex is the hidden input appended to the callback result by
		/// the default action.
		/// </summary>
		private int pageindex = 1;
		private string hdnPageIndex = "";
		private System.Drawing.Color _graphBarColor = System.Drawing.Color.LightBlue;
		private int _avatarwidth = 48;
		private int _avatarheight = 48;
		private string _markupLanguage = "";
		/// <summary>
		/// Cache key that GetIdentifier builds on its first call and reuses afterwards.
		/// </summary>
		private string _identifier = string.Empty;
		/// <summary>
		/// Seconds that a page-one result stays in the application cache. Values of 0 or less mean
		/// ReadAll never writes to the cache.
		/// </summary>
		private double _cacheInterval;

		/// <summary>
		/// Starts with the ListMembersTable name, which BuildOutput treats as a request for the
		/// built-in HTML table rather than a real transform.
		/// </summary>
		public CommunityGroupMembers()
		{
			base.DisplayXslt = "ListMembersTable";
			_cssfile = "Use Default";
		}

		[Bindable(true)]
		[Category("Jallavik")]
		[DefaultValue(48)]
		[Description("Gets or Sets the avatar width. 0 is unlimited.")]
		public int AvatarWidth
		{
			get
			{
				return _avatarwidth;
			}
			// Marks the control dirty before DesignTimeFill so the designer preview rebuilds with
			// the new size. A value of 0 leaves the width attribute out of the img tag and leaves
			// the avatarWidth XML element empty.
			set
			{
				SetDirty();
				_avatarwidth = value;
				DesignTimeFill();
			}
		}

		[Bindable(true)]
		[Category("Jallavik")]
		[DefaultValue(48)]
		[Description("Gets or Sets the avatar height. 0 is unlimited.")]
		public int AvatarHeight
		{
			get
			{
				return _avatarheight;
			}
			// Same flow as AvatarWidth: 0 drops the height attribute and empties the avatarHeight
			// element.
			set
			{
				SetDirty();
				_avatarheight = value;
				DesignTimeFill();
			}
		}

		[Bindable(true)]
		[Category("Jallavik")]
		[DefaultValue(eDisplayMode.Members)]
		[Description("This property enables the user to show the community members list either with the Members or Pending members display mode")]
		public eDisplayMode DisplayMode
		{
			get
			{
				return _showdirectory;
			}
			// The mode selects which Connection query ReadAll runs and is part of the cache key,
			// so each mode is cached separately.
			set
			{
				SetDirty();
				_showdirectory = value;
				DesignTimeFill();
			}
		}

		[Bindable(true)]
		[Category("Jallavik")]
		[DefaultValue("")]
		[Description("Enter name of a markup file that manages the display of this server control.")]
		public string MarkupLanguage
		{
			get
			{
				return _markupLanguage;
			}
			set
			{
				SetDirty();
				_markupLanguage = value;
				DesignTimeFill();
			}
		}

		[Bindable(true)]
		[Category("Jallavik")]
		[DefaultValue("Use Default")]
		[TypeConverter(typeof(CssTypeConverter))]
		[Description("Sets the Css for the control.  Select either 'Use Default', 'None', or enter a path to a custom Css file.")]
		[Personalizable]
		public string Stylesheet
		{
			get
			{
				return _cssfile;
			}
			// This setter does not mark the control dirty. The value is read by RegisterCssTag
			// during OnInit.
			set
			{
				_cssfile = value;
			}
		}

		[Bindable(true)]
		[Category("Jallavik")]
		[DefaultValue(10)]
		[Description("The maximum number of users to fetch per page. If set to zero, there is no limit.")]
		[Personalizable]
		public int MaxResults
		{
			get
			{
				return _MaxNumber;
			}
			// Negative and unchanged values are ignored, so setting -5 keeps the old page size and
			// skips the refill. A value of 0 is accepted and passed through as the page size to
			// every Connection query; it is also part of the cache key.
			set
			{
				if (_MaxNumber != value && value >= 0)
				{
					_MaxNumber = value;
					SetDirty();
					DesignTimeFill();
				}
			}
		}

		[Bindable(true)]
		[Category("Jallavik")]
		[DefaultValue("")]
		[TypeConverter(typeof(DynamicContentIDTypeConverter))]
		[Description("Checks the QueryString for this value and uses that value when specified. Leave blank to always use the default community group ID.")]
		[Personalizable]
		public string DynamicParameter
		{
			get
			{
				return _ObjectParameter;
			}
			// CheckForSpecialChars sees the value before it is stored.
			// GetCommunityGroupIDParameter later looks this name up in the query string, and a
			// blank name makes the control Static.
			set
			{
				CheckForSpecialChars("DynamicParameter", value);
				_ObjectParameter = value;
			}
		}

		[Bindable(true)]
		[Category("Jallavik")]
		[Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred).")]
		[DefaultValue(0)]
		[Personalizable]
		public virtual double CacheInterval
		{
			get
			{
				return _cacheInterval;
			}
			// Only a real change marks the control dirty and refills the preview. ReadAll writes
			// to the cache only when this value is above 0.
			set
			{
				if (_cacheInterval != value)
				{
					_cacheInterval = value;
					SetDirty();
					DesignTimeFill();
				}
			}
		}

		[Bindable(true)]
		[Category("Jallavik")]
		[DefaultValue(EkWebControl.ItemLinkTargets._self)]
		[Description("The target attribute of the link.")]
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

		[Bindable(true)]
		[Category("Jallavik")]
		[DefaultValue("")]
		[Description("The user link. {0} is the user ID and {1} is the user displayname.")]
		public string Link
		{
			get
			{
				return _itemlink;
			}
			// Used as a string.Format pattern with the member Id as {0} and DisplayName as {1}. An
			// empty pattern makes the default table fall back to the member's URL alias.
			set
			{
				_itemlink = value;
			}
		}

		[Bindable(true)]
		[Category("Jallavik")]
		[Description("The Xslt to use to render the control (optional)")]
		[TypeConverter(typeof(XsltCommunityGroupMembersDataTypeConverter))]
		[DefaultValue("ListMembersTable")]
		[Personalizable]
		public override string DisplayXslt
		{
			get
			{
				return base.DisplayXslt;
			}
			// Changing the name only marks the control dirty when it differs. Names other than the
			// two built-in table names send BuildOutput down the XML and XSLT path.
			set
			{
				if (base.DisplayXslt != value)
				{
					SetDirty();
					base.DisplayXslt = value;
					DesignTimeFill();
				}
			}
		}

		[Bindable(true)]
		[Category("Jallavik")]
		[DefaultValue(0)]
		[Description("The ID for the community group that the control will use.")]
		public long DefaultCommunityGroupID
		{
			get
			{
				return (_ObjectId);
			}
			// Fallback group used in the designer, when the control is Static, or when the query
			// string gives no usable id.
			set
			{
				if (_ObjectId != value)
				{
					SetDirty();
					_ObjectId = value;
					DesignTimeFill();
				}
			}
		}

		/// <summary>
		/// When the control has its own LanguageID, the current API language is saved in
		/// m_LangIDBak and replaced for the duration of ReadAll. Otherwise the support API is set
		/// to the main API's language so that both use the same language.
		/// </summary>
		protected void SetContentLanguage()
		{
			if (LanguageID != 0)
			{
				m_LangIDBak = Connection.api.ContentLanguage;
				Connection.api.ContentLanguage = LanguageID;
				return;
			}
			Connection.api.ContentLanguage = Connection.api.ContentLanguage;
			Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
		}

		/// <summary>
		/// Only page one outside preview can come from the cache, which matches the write condition
		/// in ReadAll. Any failure while unpacking, such as a missing key or a failed unboxing of a
		/// total, is caught and leaves _Members null so ReadAll queries Connection instead. A
		/// cached null admin list keeps whatever _groupAdmins already held.
		/// </summary>
		private void ReadCacheItem()
		{
			if (!Preview && _currentPage == 1)
			{
				try
				{
					Dictionary<string, object> cached = Jallavik.Cms.Common.Cache.ApplicationCache.Get<Dictionary<string, object>>(GetIdentifier());
					if (cached != null)
					{
						_Members = cached["_Members"] as DirectoryUserData[];
						_totalpages = (int)cached["this._totalpages"];
						_totalpending = (int)cached["this._totalpending"];
						_totalusers = (int)cached["this._totalusers"];
						List<UserData> admins = null;
						if (cached["this._groupAdmins"] != null)
						{
							admins = cached["this._groupAdmins"] as List<UserData>;
						}
						if (admins != null)
						{
							_groupAdmins = admins;
						}
					}
					else
					{
						_Members = null;
					}
				}
				catch
				{
					_Members = null;
				}
			}
			else
			{
				_Members = null;
			}
		}

		/// <summary>
		/// For group 42 in Members mode, language 1033, 10 per page on page 1, the key begins
		/// "CommunityGroupMembers_42_Members_1033_10_1_ " followed by the number GetIntFromBool
		/// returns for Preview. Once built, the key stays in _identifier for the rest of the
		/// instance's life, even if mode or page change later.
		/// </summary>
		private string GetIdentifier()
		{
			if (string.IsNullOrEmpty(_identifier))
			{
				_identifier = "CommunityGroupMembers_" + CommunityGroupID + "_" + DisplayMode + "_" + LanguageID + "_" + _MaxNumber.ToString() + "_" + _currentPage.ToString() + "_ " + GetIntFromBool(Preview);
			}
			return _identifier;
		}

		/// <summary>
		/// Restores the language saved by SetContentLanguage. It does nothing when no language was
		/// saved.
		/// </summary>
		protected void ResetContentLanguage()
		{
			if (m_LangIDBak != 0)
			{
				Connection.api.ContentLanguage = m_LangIDBak;
			}
		}

		/// <summary>
		/// In the designer or in Static mode the query string is ignored. Otherwise, with
		/// DynamicParameter "id", the URL ?id=17 gives 17, while ?id=abc or a missing id gives 0
		/// and falls back to DefaultCommunityGroupID.
		/// </summary>
		protected long CommunityGroupID
		{
			get
			{
				if (DesignTime)
					return DefaultCommunityGroupID;
				if (Static)
					return DefaultCommunityGroupID;
				long groupId = GetCommunityGroupIDParameter();
				if (groupId == 0)
					return DefaultCommunityGroupID;
				return groupId;
			}
		}

		/// <summary>
		/// The language switch wraps both the data read and the markup read, and
		/// ResetContentLanguage runs at the end. Nothing happens at design time, so _Members stays
		/// as it was there.
		/// </summary>
		protected void ReadAll()
		{
			if (!DesignTime)
			{
				SetContentLanguage();
				ReadCacheItem();
				if (_Members == null)
				{
					switch (_showdirectory)
					{
						case eDisplayMode.PendingMembers:
							_Members = Connection.GetPendingCommunityGroupUsers(CommunityGroupID, _currentPage, _MaxNumber, ref _totalpages, ref _totalusers);
							_totalpending = _totalusers;
							break;
						case eDisplayMode.Invitations:
							_Members = Connection.GetPendingCommunityGroupUsers(CommunityGroupID, _currentPage, _MaxNumber, ref _totalpages, ref _totalusers);
							_totalpending = _totalusers;
							// The pending query above runs only to record _totalpending. This
							// second call then replaces _Members, _totalpages and _totalusers with
							// the page of invitations.
							_Members = Connection.GetInvitedUsersForCommunityGroup(CommunityGroupID, _currentPage, _MaxNumber, ref _totalpages, ref _totalusers);
							break;
						default:
							// Only group administrators get the overload that also returns the
							// admin list. Without that list every row is treated as a non-admin
							// when checkboxes are decided.
							if (CanEdit())
							{
								_Members = Connection.GetCommunityGroupUsers(CommunityGroupID, _currentPage, _MaxNumber, ref _totalpages, ref _totalusers, ref _totalpending, ref _groupAdmins);
							}
							else
							{
								_Members = Connection.GetCommunityGroupUsers(CommunityGroupID, _currentPage, _MaxNumber, ref _totalpages, ref _totalusers, ref _totalpending);
							}
							break;
					}
					// The write mirrors ReadCacheItem: only page one, outside preview, with a
					// positive CacheInterval and when the cache layer allows it. The totals and
					// admins are stored together with the members so that a cache hit restores the
					// whole state.
					if (RunTime && !Preview && _currentPage == 1 && _Members != null && Cache.Cacheable(false) && CacheInterval > 0)
					{
						Dictionary<string, object> cacheItem = new Dictionary<string, object>();
						cacheItem.Add("_Members", _Members);
						cacheItem.Add("this._totalpages", _totalpages);
						cacheItem.Add("this._totalpending", _totalpending);
						cacheItem.Add("this._totalusers", _totalusers);
						cacheItem.Add("this._groupAdmins", _groupAdmins);
						Jallavik.Cms.Common.Cache.ApplicationCache.Insert(GetIdentifier(), cacheItem, CacheInterval);
					}
				}
				if (MarkupLanguage.Length > 0)
				{
					// During a callback PostBackData already holds the parsed arguments, so the
					// request parameters are used only on normal requests.
					if (PostBackData == null && RunTime)
					{
						PostBackData = HttpContext.Current.Request.Params;
					}
					_markupdata = Markup.ReadMarkup(MarkupLanguage, "CommunityGroupMembers", this.Page, PostBackData);
				}
				ResetContentLanguage();
			}
		}

		/// <summary>
		/// Returns 0 when the parameter is absent or cannot be converted to a long. Conversion
		/// errors are swallowed, so a malformed URL shows the default group instead of failing.
		/// </summary>
		private long GetCommunityGroupIDParameter()
		{
			try
			{
				if (this.Page.Request.QueryString[DynamicParameter] != null)
				{
					return System.Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
				}
				return 0;
			}
			catch
			{
				return 0;
			}
		}

		/// <summary>
		/// Static when DynamicParameter is blank or equals the second standard value offered by
		/// DynamicContentIDTypeConverter. A new converter and value collection are built on every
		/// read of this property.
		/// </summary>
		protected bool Static
		{
			get
			{
				DynamicContentIDTypeConverter converter = new DynamicContentIDTypeConverter();
				TypeConverter.StandardValuesCollection values = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());
				if (values[1].ToString() == DynamicParameter.Trim() || DynamicParameter.Trim() == string.Empty)
				{
					return true;
				}
				return false;
			}
		}

		/// <summary>
		/// Turns off the base fill at init, so data is read later in RenderContents or in a
		/// callback. Scripts are registered only on full runtime requests, not during callbacks.
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			DoInitFill = false;
			RegisterCssTag();
			if (RunTime && !this.Page.IsCallback)
			{
				Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJS);
				Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
				// The callback reference sends server responses to IAjax.DisplayResult and errors
				// to IAjax.DisplayError, both of which must come from the ajax.js included above.
				string callbackReference = this.Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
				StringBuilder script = new StringBuilder();
				// Each function name ends with ClientID so that several instances on one page keep
				// separate functions. The load function puts the context string in front of args
				// before it invokes the callback.
				script.Append("window._LoadCommunityGroupMembers" + this.ClientID + " = function(args,context){args=context+\"&\"+args;" + callbackReference + "}\n ");
				// Each selection function gathers every checked checkbox whose id starts with
				// ClientID plus "_i", joins the ids with commas, asks for confirmation and sends
				// them as itemlist. With nothing checked it shows an alert and returns false. The
				// renderers build checkbox ids with the same prefix, so both sides must change
				// together.
				script.Append("window._RemoveMembers" + this.ClientID + "= function(args,context){ var sItemList = ''; var e=document.getElementsByTagName(\"input\"); for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0)) { if (sItemList == \"\") { sItemList = e[i].id; } else { sItemList = sItemList + \",\" + e[i].id; } } } if(sItemList != \"\") { if (confirm(\"" + GetMsg("js: remove these members", "Remove these members?") + "\") == true) { args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + callbackReference + " } } else { alert(\"" + GetMsg("js: alert please select members to remove", "Please select members to remove.") + "\"); return false; } }\n ");
				script.Append("window._ApproveMembers" + this.ClientID + "= function(args,context){ var sItemList = ''; var e=document.getElementsByTagName(\"input\"); for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0)) { if (sItemList == \"\") { sItemList = e[i].id; } else { sItemList = sItemList + \",\" + e[i].id; } } } if(sItemList != \"\") { if (confirm(\"" + GetMsg("js: approve these requests", "Approve these requests?") + "\") == true) { args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + callbackReference + " } } else { alert(\"" + GetMsg("js: alert please select at least one request to approve", "Please select at least one request to approve.") + "\"); return false; } } \n ");
				script.Append("window._DeclineRequests" + this.ClientID + "= function(args,context){ var sItemList = ''; var e=document.getElementsByTagName(\"input\"); for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0)) { if (sItemList == \"\") { sItemList = e[i].id; } else { sItemList = sItemList + \",\" + e[i].id; } } } if(sItemList != \"\") { if (confirm(\"" + GetMsg("js: decline these requests", "Decline these requests?") + "\") == true) { args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + callbackReference + " } } else { alert(\"" + GetMsg("js: alert please select at least one request to decline", "Please select at least one request to decline.") + "\"); return false; } } \n ");
				script.Append("window._DeclineInvites" + this.ClientID + "= function(args,context){ var sItemList = ''; var e=document.getElementsByTagName(\"input\"); for(var i=0; i < e.length; i++) { if (e[i].type == \"checkbox\" && e[i].checked == true && (e[i].id.indexOf(\"" + this.ClientID + "_i\") == 0)) { if (sItemList == \"\") { sItemList = e[i].id; } else { sItemList = sItemList + \",\" + e[i].id; } } } if(sItemList != \"\") { if (confirm(\"" + GetMsg("js cancel invitations", "Cancel these Invitations?") + "\") == true) { args=context+\"&\"+args+\"&itemlist=\"+sItemList;" + callbackReference + " } } else { alert(\"" + GetMsg("js select invitation", "Please select at least one invitation to cancel.") + "\"); return false; } } \n");
				Jallavik.Cms.API.JS.RegisterJSBlock(this, script.ToString(), this.ClientID + "_JS");
			}
			base.OnInit(e);
		}

		/// <summary>
		/// Without the Community feature, the locked message goes to Text in the designer and to
		/// _Error at runtime, and the control is marked clean. Otherwise data is read and output
		/// built when the control is dirty and CallBackCheck allows it, or when a callback forced
		/// the fill.
		/// </summary>
		public override void Fill()
		{
			if (!Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.Community, RunTime))
			{
				if (DesignTime)
				{
					Text = string.Format(Connection.GetMessage("feature locked error"));
				}
				else
				{
					_Error = string.Format(Connection.GetMessage("feature locked error"));
				}
				Dirty = false;
				return;
			}
			if ((Dirty && CallBackCheck()) || _ExecuteFillOnCallBack)
			{
				_FillCount++;
				ReadAll();
				BuildOutput();
				SetClean();
			}
		}

		/// <summary>
		/// At runtime the HTML is placed inside a toolbar menu object titled with host, URL,
		/// ClientID and ID. Any exception on that path returns the HTML unchanged, and at design
		/// time the HTML is returned as it is.
		/// </summary>
		public override string Wrap(string Html)
		{
			string retval;
			ToolBar.EkWebMenu webmenu;

			if (RunTime) {
				try {
					webmenu = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
					webmenu.MenuContent.Append(Html);
					webmenu.ObjectInformation.ObjectTitle = this.Context.Request.ServerVariables["HTTP_HOST"] + this.Context.Request.ServerVariables["URL"]  + this.ClientID + this.ID;
					webmenu.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
					webmenu.DisplayType.DisplayType = webmenu.DisplayType.ContentRating;
					retval = webmenu.Render().ToString();
				}
				catch { 
					retval = Html;
				}
			}
			else {
				return Html;
			}
			return retval;
		}
		
		protected override void Render(HtmlTextWriter writer)
		{
			base.Render(writer);
		}

		/// <summary>
		/// If Text was empty before Fill, the generated text is cleared after it is written, so it
		/// does not stay as the control's Text. When the control is hidden or produced nothing, the
		/// placeholder naming the group id is written instead. Any exception writes ErrorNotice and
		/// traces the details.
		/// </summary>
		protected override void RenderContents(HtmlTextWriter writer)
		{
			try
			{
				bool resetText = false;
				if (Text.Trim() == String.Empty)
				{
					resetText = true;
				}

				Fill();
				if (!Hide && Text.Trim().Length > 0)
				{
					writer.Write(Text);
				}
				else
				{
					writer.Write(DesignTimeParse(_ControlName + "[CommunityGroupID=" + CommunityGroupID.ToString() + "]"));
				}
				if (resetText)
				{
					ClearText();
				}
				base.RenderContents(writer);
			}
			catch (Exception e)
			{
				writer.Write(ErrorNotice);
				System.Diagnostics.Trace.TraceError(e.ToString());
			}
		}

		/// <summary>
		/// Builds only while Text is empty, so a rebuild requires clearing Text first, as
		/// RaiseCallbackEvent does before its second Fill.
		/// </summary>
		protected override void BuildOutput()
		{
			if (Text.Trim() == String.Empty)
			{
				try
				{
					if (DesignTime)
					{
						Text = DesignTimeParse(_ControlName + "[CommunityGroupID=" + CommunityGroupID.ToString() + "]");
						return;
					}
					// Names are compared without regard to case. An empty name, "ListMembersTable"
					// or "ListMembersDiv" selects the built-in table, and any other name goes
					// through CreateXml and GetDisplayString.
					if (DisplayXslt != "" && DisplayXslt.ToLower() != "listmemberstable" && DisplayXslt.ToLower() != "listmembersdiv")
					{
						CreateXml();
						Text = Text + GetDisplayString();
					}
					else
					{
						Text = Text + GetDefaultDisplayString();
					}
					// Paging links wrap the output only when there is more than one page.
					// _callbackresult keeps the paged text from before the token replacement
					// below.
					if (Text.Length > 0 && _EnablePaging)
					{
						Text = AddPersistentPageLink(Text, _totalpages, _currentPage, this.ClientID, "_LoadCommunityGroupMembers" + this.ClientID, "");
						_callbackresult = Text;
					}
					// Tokens in the template or XSLT output are replaced last: [[ekkey]] by
					// ClientID, the two path tokens by _applpath and _imgpath, and [[authreq]] and
					// [[mod]] by bool text.
					Text = Text.Replace("[[ekkey]]", this.ClientID);
					Text = Text.Replace("[[ekapppath]]", _applpath);
					Text = Text.Replace("[[ekimgpath]]", _imgpath);
					Text = Text.Replace("[[authreq]]", _authreq.ToString());
					Text = Text.Replace("[[mod]]", (!_Moderate).ToString());
				}
				catch (WsDneException)
				{
					Text = DesignTimeParse(_ControlName + "[CommunityGroupID=" + CommunityGroupID.ToString() + "]");
				}
				catch (System.NullReferenceException)
				{
					Text = DesignTimeParse(_ControlName + "[CommunityGroupID=" + CommunityGroupID.ToString() + "]");
				}
				catch (Exception e)
				{
					Text = DesignTimeParse(_ControlName + "[CommunityGroupID=" + CommunityGroupID.ToString() + "] - error occured");
					_Error = e.ToString();
				}
			}
		}

		public override string ToString()
		{
			return Text;
		}

		/// <summary>
		/// Builds the document at most once: it does nothing when _Doc already has content or when
		/// there are no members. The first call that finds no members runs Fill to load them.
		/// HasCalledCreateXml is set in finally, even when the build fails, and stops later calls
		/// from running Fill again. Errors keep only their message in _Error.
		/// </summary>
		protected override void CreateXml()
		{
			if (_Members == null && !HasCalledCreateXml)
			{
				Fill();
			}
			try
			{
				if (_Members != null && _Members.Length != 0 && this._Doc.InnerXml == "")
				{
					System.Text.StringBuilder sbNode = new System.Text.StringBuilder();
					sbNode.Append("<root>");
					sbNode.Append("<displayMode>" + _showdirectory.ToString() + "</displayMode>");
					sbNode.Append("<totalUsersForMode>" + _totalusers.ToString() + "</totalUsersForMode>");
					sbNode.Append("<totalPending>" + _totalpending.ToString() + "</totalPending>");
					sbNode.Append("<invitationsTitle>" + Connection.api.EkMsgRef.GetMessage("lbl invitations") + "</invitationsTitle>");
					sbNode.Append("<membersTitle>" + Connection.api.EkMsgRef.GetMessage("lbl members") + "</membersTitle>");
					sbNode.Append("<pendingMembersTitle>" + Connection.api.EkMsgRef.GetMessage("lbl pending members") + "</pendingMembersTitle>");
					sbNode.Append("<canEdit>" + GetBoolString(CanEdit()) + "</canEdit>");
					// Sort actions send the mode as a number, so PendingMembers sends __sort=1,
					// and they reset the page to 1. RaiseCallbackEvent turns the number back into
					// the enum with Enum.Parse.
					sbNode.Append("<sortByMembersOnclickAction>_LoadCommunityGroupMembers" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=changesort&amp;__sort=" + eDisplayMode.Members.GetHashCode().ToString() + "&amp;__ecmcurrentpage=1');return false;\" </sortByMembersOnclickAction>");
					sbNode.Append("<sortByPendingMembersOnclickAction>_LoadCommunityGroupMembers" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=changesort&amp;__sort=" + eDisplayMode.PendingMembers.GetHashCode().ToString() + "&amp;__ecmcurrentpage=1');return false;\" </sortByPendingMembersOnclickAction>");
					sbNode.Append("<sortByInvitationsOnclickAction>_LoadCommunityGroupMembers" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=changesort&amp;__sort=" + eDisplayMode.Invitations.GetHashCode().ToString() + "&amp;__ecmcurrentpage=1');return false;\" </sortByInvitationsOnclickAction>");
					// The remove action is offered whenever the mode has items; approve is offered
					// only in PendingMembers mode.
					sbNode.Append("<showRemoveLink>" + GetBoolString(_totalusers > 0) + "</showRemoveLink>");
					sbNode.Append("<showApproveLink>" + GetBoolString(_totalusers > 0 && _showdirectory == eDisplayMode.PendingMembers) + "</showApproveLink>");
					switch (_showdirectory)
					{
						case eDisplayMode.Members:
							sbNode.Append("<removeOnclickAction>_RemoveMembers" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__sort=" + _showdirectory.GetHashCode().ToString() + "&amp;__ecmmsgaction" + this.ClientID + "=removemembers');return false;\" </removeOnclickAction>");
							sbNode.Append("<removeButtonTitle>" + GetMsg("generic remove", "Remove") + "</removeButtonTitle>");
							break;
						// Pending requests reuse the removemembers action through
						// _DeclineRequests. RaiseCallbackEvent turns it into removing requests
						// because __sort carries PendingMembers.
						case eDisplayMode.PendingMembers:
							sbNode.Append("<approveOnclickAction>_ApproveMembers" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__sort=" + _showdirectory.GetHashCode().ToString() + "&amp;__ecmmsgaction" + this.ClientID + "=approvemembers');return false;\" </approveOnclickAction>");
							sbNode.Append("<approveButtonTitle>" + GetMsg("btn approve", "Approve") + "</approveButtonTitle>");
							sbNode.Append("<removeOnclickAction>_DeclineRequests" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__sort=" + _showdirectory.GetHashCode().ToString() + "&amp;__ecmmsgaction" + this.ClientID + "=removemembers');return false;\" </removeOnclickAction>");
							sbNode.Append("<removeButtonTitle>" + GetMsg("generic remove", "Remove") + "</removeButtonTitle>");
							break;
						case eDisplayMode.Invitations:
							sbNode.Append("<removeOnclickAction>_DeclineInvites" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__sort=" + _showdirectory.GetHashCode().ToString() + "&amp;__ecmmsgaction" + this.ClientID + "=cancelinvite');return false;\" </removeOnclickAction>");
							sbNode.Append("<removeButtonTitle>" + GetMsg("generic remove", "Remove") + "</removeButtonTitle>");
							break;
					}
					string userLink = string.Empty;
					sbNode.Append("<members>");
					foreach (DirectoryUserData member in _Members)
					{
						if (member != null)
						{
							sbNode.Append("<member>");
							// userLink is the Link pattern filled with id and display name. Unlike
							// the default table, there is no alias fallback when it is empty.
							userLink = string.Format(_itemlink, member.Id, member.DisplayName);
							sbNode.Append("<Id>" + member.Id.ToString() + "</Id>");
							sbNode.Append("<firstName>" + EkFunctions.HtmlEncode(member.FirstName.ToString()) + "</firstName>");
							sbNode.Append("<lastName>" + EkFunctions.HtmlEncode(member.LastName.ToString()) + "</lastName>");
							sbNode.Append("<email>" + EkFunctions.HtmlEncode(member.Email.ToString()) + "</email>");
							sbNode.Append("<userLink>" + EkFunctions.HtmlEncode(userLink) + "</userLink>");
							sbNode.Append("<userLinkTarget>" + Enum.GetName(typeof(EkWebControl.ItemLinkTargets), _itemLinkTarget) + "</userLinkTarget>");
							// A checkbox is shown for a non-admin row when the viewer can edit the
							// group or when the row is the logged-in user. An admin's row never
							// gets one, so a group admin viewing their own row sees no checkbox.
							sbNode.Append("<showSelectCheckbox>" + GetBoolString((CanEdit() && !IsUserGroupAdmin(_groupAdmins, member.Id)) || (IsGroupMemberUserLoggedIn(member.Id) && !IsUserGroupAdmin(_groupAdmins, member.Id))) + "</showSelectCheckbox>");
							sbNode.Append("<selectCheckboxId>" + this.ClientID + "_i" + member.Id.ToString() + "</selectCheckboxId>");
							// Members without an avatar get the default image under the
							// application path.
							sbNode.Append("<avatar>" + EkFunctions.HtmlEncode(member.Avatar != "" ? member.Avatar : Connection.GetApplicationPath() + "images/application/member_default.gif") + "</avatar>");
							sbNode.Append("<avatarWidth>" + (_avatarwidth > 0 ? _avatarwidth.ToString() : "") + "</avatarWidth>");
							sbNode.Append("<avatarHeight>" + (_avatarheight > 0 ? _avatarheight.ToString() : "") + "</avatarHeight>");
							sbNode.Append("<displayName>" + EkFunctions.HtmlEncode(member.DisplayName) + "</displayName>");
							// A new user API object is created for each member to read custom
							// properties. Only Title and Extension are copied; all other
							// properties are skipped.
							foreach (CustomAttribute attribute in new Jallavik.Cms.User.EkUser(new CommonApi().RequestInformationRef).GetUserCustomProperties(member.Id))
							{
								switch (attribute.Name)
								{
									case "Title":
										sbNode.Append("<usertitle>" + EkFunctions.HtmlEncode(Convert.ToString(attribute.Value)) + "</usertitle>");
										break;
									case "Extension":
										sbNode.Append("<userextension>" + EkFunctions.HtmlEncode(Convert.ToString(attribute.Value)) + "</userextension>");
										break;
								}
							}
							sbNode.Append("</member>");
						}
					}
					sbNode.Append("</members>");
					// Values of 0 are normalised to 1 so the XML never reports page 1 of 0.
					// showPaging becomes true only from 2 pages on.
					if (_currentPage == 0)
					{
						_currentPage = 1;
					}
					if (_totalpages == 0)
					{
						_totalpages = 1;
					}
					sbNode.Append("<showPaging>" + GetBoolString(_totalpages > 1) + "</showPaging>");
					sbNode.Append("<currentPage>" + _currentPage.ToString() + "</currentPage>");
					sbNode.Append("<totalPages>" + _totalpages.ToString() + "</totalPages>");
					sbNode.Append("<pageTitle>" + GetMsg("page lbl", "Page ") + "</pageTitle>");
					sbNode.Append("<pageOfTitle>" + GetMsg("lbl of", " of ") + "</pageOfTitle>");
					sbNode.Append("</root>");
					this._Doc.LoadXml(sbNode.ToString());
				}
			}
			catch (Exception e)
			{
				_Error = e.Message;
			}
			finally
			{
				HasCalledCreateXml = true;
			}
		}

		public override System.Xml.XmlDocument XmlDoc
		{
			// In the designer the document is discarded and null is returned. At runtime the
			// getter builds the document on demand, and the setter marks the control dirty.
			get
			{
				if (DesignTime)
				{
					_Doc = null;
				}
				else
				{
					CreateXml();
				}
				return _Doc;
			}
			set
			{
				SetDirty();
				_Doc = value;
			}
		}

		/// <summary>
		/// Runtime only. The Stylesheet choice is passed with the default csslib path for
		/// RegisterCSS to resolve.
		/// </summary>
		protected void RegisterCssTag()
		{
			if (RunTime)
			{
				RegisterCSS(Stylesheet, "communitygroupmembers", Connection.GetApplicationPath() + "csslib/communitygroupmembers.css");
			}
		}

		/// <summary>
		/// True only when a user is signed in, the IsLoggedIn permission check passes and the id
		/// matches the current user. An anonymous viewer, with UserID 0, always gets false.
		/// </summary>
		public bool IsGroupMemberUserLoggedIn(long userId)
		{
			return Connection.UserID() > 0 && Connection.IsAllowed(0, 0, PermissionedAction.IsLoggedIn, PermissionedType.Content) && userId == Connection.UserID();
		}

		/// <summary>
		/// A null admin list counts as having no admins. The scan stops at the first matching id.
		/// </summary>
		private bool IsUserGroupAdmin(List<UserData> groupAdmins, long userId)
		{
			bool isAdmin = false;
			if (groupAdmins != null)
			{
				foreach (UserData admin in groupAdmins)
				{
					if (admin.Id == userId)
					{
						return true;
					}
				}
			}
			return isAdmin;
		}

		/// <summary>
		/// Builds the fixed HTML table used when no custom XSLT is chosen. It contains a header
		/// with the mode title and _totalusers, mode links and action links for group
		/// administrators, one row per non-null member, and a footer with the page position.
		/// _Members must be non-null when this runs.
		/// </summary>
		private string GetDefaultDisplayString()
		{
			StringBuilder html = new StringBuilder();
			html.Append("<table border=\"0\" class=\"ekGroupMembersOuterTable\"> ").Append(Environment.NewLine);
			html.Append("\t<tr> ").Append(Environment.NewLine);
			html.Append("\t\t<td width valign=\"middle\" class=\"ekGroupMembersHeaderSpan\"> ").Append(Environment.NewLine);
			html.Append("\t\t\t");
			switch (_showdirectory)
			{
				case eDisplayMode.PendingMembers:
					html.Append(Connection.api.EkMsgRef.GetMessage("lbl pending members"));
					break;
				case eDisplayMode.Invitations:
					html.Append(Connection.api.EkMsgRef.GetMessage("lbl invitations"));
					break;
				default:
					html.Append(Connection.api.EkMsgRef.GetMessage("lbl members"));
					break;
			}
			html.Append(" (").Append(_totalusers.ToString()).Append(") ").Append(Environment.NewLine);
			html.Append("\t\t</td> ").Append(Environment.NewLine);
			html.Append("\t\t</tr> ").Append(Environment.NewLine);
			html.Append("\t\t<tr> ").Append(Environment.NewLine);
			html.Append("\t\t<td align=\"center\" valign=\"middle\" bgcolor=\"white\"> ").Append(Environment.NewLine);
			html.Append("\t\t<table border=\"0\" class=\"ekGroupMembersInnerTable\"> ").Append(Environment.NewLine);
			if (CanEdit())
			{
				html.Append("    <tr> ").Append(Environment.NewLine);
				html.Append("      <td colspan=\"3\" align=\"left\"> ").Append(Environment.NewLine);
				html.Append("<a id=\"lnksortedby1\" href=\"#\" onclick=\"_LoadCommunityGroupMembers" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=changesort&amp;__sort=" + eDisplayMode.Members.GetHashCode().ToString() + "&amp;__ecmcurrentpage=1');return false;\" >" + GetMsg("lbl members", "Members") + "</a>");
				html.Append("&#160;|&#160;");
				html.Append("<a id=\"lnksortedby2\" href=\"#\" onclick=\"_LoadCommunityGroupMembers" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=changesort&amp;__sort=" + eDisplayMode.PendingMembers.GetHashCode().ToString() + "&amp;__ecmcurrentpage=1');return false;\" >" + GetMsg("lbl pending members", "Pending Members") + "(" + _totalpending.ToString() + ")</a>");
				html.Append("&#160;|&#160;");
				html.Append("<a id=\"lnksortedby3\" href=\"#\" onclick=\"_LoadCommunityGroupMembers" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=changesort&amp;__sort=" + eDisplayMode.Invitations.GetHashCode().ToString() + "&amp;__ecmcurrentpage=1');return false;\" >" + GetMsg("lbl invitations", "Invitations") + "</a>");
				html.Append("      </td> ").Append(Environment.NewLine);
				html.Append("    </tr> ").Append(Environment.NewLine);
				// Action links appear only when the current mode has items. Each mode calls its
				// own client function, matching the actions handled in RaiseCallbackEvent.
				if (_totalusers > 0)
				{
					html.Append("    <tr> ").Append(Environment.NewLine);
					html.Append("      <td colspan=\"3\" align=\"left\"> ").Append(Environment.NewLine);
					switch (_showdirectory)
					{
						case eDisplayMode.Members:
							html.Append("        <a id=\"remove\" href=\"#\" onclick=\"_RemoveMembers" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__sort=" + _showdirectory.GetHashCode().ToString() + "&amp;__ecmmsgaction" + this.ClientID + "=removemembers');return false;\" >" + GetMsg("generic remove", "Remove") + "</a>");
							html.Append(" ");
							break;
						case eDisplayMode.PendingMembers:
							html.Append("        <a id=\"remove\" href=\"#\" onclick=\"_ApproveMembers" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__sort=" + _showdirectory.GetHashCode().ToString() + "&amp;__ecmmsgaction" + this.ClientID + "=approvemembers');return false;\">" + GetMsg("btn approve", "Approve") + "</a>");
							html.Append("&#160;|&#160;");
							html.Append("<a id=\"remove\" href=\"#\" onclick=\"_DeclineRequests" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__sort=" + _showdirectory.GetHashCode().ToString() + "&amp;__ecmmsgaction" + this.ClientID + "=removemembers');return false;\">" + GetMsg("generic remove", "Remove") + "</a>");
							html.Append(" ");
							break;
						case eDisplayMode.Invitations:
							html.Append("<a id=\"remove\" href=\"#\" onclick=\"_DeclineInvites" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__sort=" + _showdirectory.GetHashCode().ToString() + "&amp;__ecmmsgaction" + this.ClientID + "=cancelinvite');return false;\">" + GetMsg("generic remove", "Remove") + "</a>");
							html.Append(" ");
							break;
					}
					html.Append("      </td> ").Append(Environment.NewLine);
					html.Append("    </tr> ").Append(Environment.NewLine);
				}
			}
			foreach (DirectoryUserData member in _Members)
			{
				if (member != null)
				{
					// An empty Link pattern yields an empty string, which triggers the URL alias
					// lookup. An empty alias leaves the avatar and name without a link.
					string userLink = string.Format(_itemlink, member.Id, member.DisplayName);
					if (userLink == string.Empty)
					{
						userLink = GetUserAlias(member.Id);
					}
					html.Append("\t\t\t<tr>                 ").Append(Environment.NewLine);
					html.Append("\t\t\t\t<td class=\"ekGroupMembersListCheck\">");
					if (CanEdit() && !IsUserGroupAdmin(_groupAdmins, member.Id))
					{
						// Members with a positive id use it in the checkbox id. Otherwise the
						// encoded email takes its place, so the itemlist sent back can contain
						// emails.
						if (member.Id > 0)
						{
							html.Append("<input type=\"checkbox\" title=\"Check to Select\" id=\"" + this.ClientID + "_i" + member.Id.ToString() + "\" />");
						}
						else
						{
							html.Append("<input type=\"checkbox\" title=\"Check to Select\" id=\"" + this.ClientID + "_i" + EkFunctions.HtmlEncode(member.Email.ToString()) + "\" />");
						}
					}
					html.Append("</td>             ").Append(Environment.NewLine);
					html.Append("\t\t\t\t<td class=\"ekGroupMembersListImage\"> ").Append(Environment.NewLine);
					if (userLink != string.Empty)
					{
						html.Append("\t\t\t\t\t<a href=\"" + EkFunctions.HtmlEncode(Connection.api.SitePath + userLink) + "\" target=\"" + Enum.GetName(typeof(EkWebControl.ItemLinkTargets), _itemLinkTarget) + "\">");
					}
					html.AppendLine("<img alt=\"avatar\" src=\"");
					html.Append(EkFunctions.HtmlEncode(member.Avatar != "" ? member.Avatar : Connection.GetApplicationPath() + "images/application/member_default.gif"));
					html.Append("\"");
					html.Append(" ").Append(_avatarwidth > 0 ? "width=\"" + _avatarwidth + "\"" : "").Append("");
					html.Append(" ").Append(_avatarheight > 0 ? "height=\"" + _avatarheight + "\"" : "").Append("");
					html.Append("/></a> ").Append(Environment.NewLine);
					html.Append("\t\t\t\t</td> ").Append(Environment.NewLine);
					html.Append("\t\t\t\t<td class=\"ekGroupMembersListName\"> ").Append(Environment.NewLine);
					if (userLink != string.Empty)
					{
						html.Append("\t\t\t\t\t<a href=\"" + EkFunctions.HtmlEncode(Connection.api.SitePath + userLink) + "\" target=\"" + Enum.GetName(typeof(EkWebControl.ItemLinkTargets), _itemLinkTarget) + "\"><span class=\"TextBold\">" + EkFunctions.HtmlEncode(member.DisplayName) + "</span></a><br />");
					}
					else if (member.DisplayName.Trim().Length > 0)
					{
						html.AppendLine("<a><span class=\"TextBold\">" + EkFunctions.HtmlEncode(member.DisplayName) + "</span></a><br />");
					}
					else
					{
						html.AppendLine("<a><span class=\"TextBold\">" + EkFunctions.HtmlEncode(member.Email) + "</span></a><br />");
					}
					foreach (CustomAttribute attribute in new Jallavik.Cms.User.EkUser(new CommonApi().RequestInformationRef).GetUserCustomProperties(member.Id))
					{
						switch (attribute.Name)
						{
							case "Title":
								html.AppendLine("<span>" + EkFunctions.HtmlEncode(Convert.ToString(attribute.Value)) + "</span><br />");
								break;
							case "Extension":
								html.AppendLine("<span>" + EkFunctions.HtmlEncode(Convert.ToString(attribute.Value)) + "</span>");
								break;
						}
					}
					html.Append("&nbsp;<br /> ").Append(Environment.NewLine);
					html.Append("\t\t      \t</td>             ").Append(Environment.NewLine);
					html.Append("\t\t\t</tr> ").Append(Environment.NewLine);
				}
			}
			// Same normalisation as in CreateXml. With 5 pages on page 2 the footer reads "Page 2
			// of 5"; a single page shows only a non-breaking space.
			if (_currentPage == 0)
			{
				_currentPage = 1;
			}
			if (_totalpages == 0)
			{
				_totalpages = 1;
			}
			html.Append("\t\t\t<tr> ").Append(Environment.NewLine);
			html.Append("\t\t\t\t<td colspan=\"3\" class=\"ekGroupMembersFooter\">");
			if (_totalpages > 1)
			{
				html.Append(GetMsg("page lbl", "Page "));
				html.Append(_currentPage.ToString() + GetMsg("lbl of", " of ") + _totalpages.ToString() + " ");
			}
			else
			{
				html.Append("&#160;");
			}
			html.Append("</td> ").Append(Environment.NewLine);
			html.Append("\t\t\t</tr> ").Append(Environment.NewLine);
			html.Append("\t\t</table> ").Append(Environment.NewLine);
			html.Append("\t\t</td> ").Append(Environment.NewLine);
			html.Append("\t</tr> ").Append(Environment.NewLine);
			html.Append("</table> ").Append(Environment.NewLine);
			return html.ToString();
		}

		/// <summary>
		/// Asks Connection once whether the current user administers CommunityGroupID and keeps the
		/// answer for the life of the instance. A group id that changes later in the same request
		/// does not refresh it.
		/// </summary>
		public bool CanEdit()
		{
			if (!_seccache)
			{
				_canedit = Connection.CanAdminGroup(Connection.UserID(), CommunityGroupID);
				_seccache = true;
			}
			return _canedit;
		}

		/// <summary>
		/// At design time the supplied default text is returned. At runtime the default is ignored
		/// and the resource text is returned.
		/// </summary>
		private string GetMsg(string resourcestring, string dfltstring)
		{
			if (DesignTime)
			{
				return dfltstring;
			}
			return Connection.api.EkMsgRef.GetMessage(resourcestring);
		}

		/// <summary>
		/// Adds nothing when there is a single page. With 3 pages on page 1, First and Previous are
		/// disabled spans, Next targets page 2 and Last targets page 3. On page 3, Next and Last
		/// are disabled instead. The original text goes in the first table row and the links in the
		/// second.
		/// </summary>
		protected string AddPersistentPageLink(string Text, int TotalPages, int PageIndex, string ControlId, string Function, string CustomParam)
		{
			string result = Text;
			if (TotalPages > 1)
			{
				StringBuilder table = new StringBuilder();
				StringBuilder links = new StringBuilder();
				table.Append("<table>");
				string pageUrl = "";
				// A plain page URL is built only when no script function is given. BuildOutput
				// passes a function name, so its links take the onclick branches.
				if (RunTime && Function.Length == 0)
				{
					pageUrl = this.Page.Request.ServerVariables["PATH_INFO"] + "?" + CustomParam;
				}
				// The current mode number travels with every page link so that the callback keeps
				// the same mode while paging.
				string sort = _showdirectory.GetHashCode().ToString();
				if (PageIndex == 1)
				{
					links.Append("<span class=\"but_first_disable\" id=\"ecmFirst\" >[First]</span>");
					links.Append("\t<span class=\"but_previous_disable\" id=\"ecmPrevious\" >[Previous]</span>");
				}
				else if (Function.Length > 0)
				{
					links.Append("<span id=\"ecmFirst\" class=\"but_first\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=1&amp;__sort=" + sort + "');\">[First]</a></span>");
					links.Append("\t<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=" + (PageIndex - 1) + "&amp__sort=" + sort + "');\">[Previous]</a></span>");
				}
				else
				{
					links.Append("<span id=\"ecmFirst\" class=\"but_first\"><a href=\"" + pageUrl + "&amp;__ecmcurrentpage=1&amp__sort=" + sort + "\">[First]</a></span>");
					links.Append("\t<span id=\"ecmPrevious\" class=\"but_previous\"><a href=\"" + pageUrl + "&amp;__ecmcurrentpage=" + (PageIndex - 1) + "&amp__sort=" + sort + "\">[Previous]</a></span>");
				}
				if (PageIndex == TotalPages)
				{
					links.Append("\t<span class=\"but_next_disable\" id=\"ecmNext\" >[Next]</span>");
					links.Append("\t<span class=\"but_last_disable\" id=\"ecmLast\" >[Last]</span>");
				}
				else if (Function.Length > 0)
				{
					links.Append("\t<span id=\"ecmNext\" class=\"but_next\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "&amp__sort=" + sort + "');\">[Next]</a></span>");
					links.Append("\t<span id=\"ecmLast\" class=\"but_last\"><a href=\"javascript:void(0);\" onclick=\"javascript:" + Function + "(IAjax.getArguements(),'control=" + ControlId + CustomParam + "&amp;__ecmcurrentpage=" + TotalPages + "&amp__sort=" + sort + "');\">[Last]</a></span>");
				}
				else
				{
					links.Append("\t<span id=\"ecmNext\" class=\"but_next\"><a href=\"" + pageUrl + "&amp;__ecmcurrentpage=" + (PageIndex + 1) + "&amp__sort=" + sort + "\">[Next]</a></span>");
					links.Append("\t<span id=\"ecmLast\" class=\"but_last\"><a href=\"" + pageUrl + "&amp;__ecmcurrentpage=" + TotalPages + "&amp__sort=" + sort + "\">[Last]</a></span>");
				}
				table.Append("<tr><td>" + result + "</td></tr>");
				table.Append("<tr><td>");
				table.Append(links.ToString());
				table.Append("</td></tr>");
				table.Append("</table>");
				result = table.ToString();
			}
			return result;
		}

		/// <summary>
		/// Looks up an alias only when both general and user URL aliasing are enabled. It returns
		/// an empty string when aliasing is off or no alias exists.
		/// </summary>
		private string GetUserAlias(long userId)
		{
			string alias = "";
			Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasSettings settings = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasSettingsManager().Get();
			if (settings.IsAliasingEnabled && settings.IsUserAliasingEnabled)
			{
				Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData aliasData = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasManager().GetAlias(userId, 0, EkEnumeration.TargetType.User);
				if (aliasData != null && !string.IsNullOrEmpty(aliasData.Alias))
				{
					alias = aliasData.Alias;
				}
			}
			return alias;
		}

		/// <summary>
		/// ASP.NET calls this after RaiseCallbackEvent. It returns the URL-encoded text and hidden
		/// page field built there.
		/// </summary>
		public string GetCallbackResult()
		{
			return _callbackresult;
		}

		/// <summary>
		/// Parses the callback arguments and reads the action from the key that carries this
		/// ClientID, so other instances ignore it. It then applies the action, forces a fill and
		/// stores the encoded result.
		/// </summary>
		public void RaiseCallbackEvent(string eventArgs)
		{
			_callbackresult = "";
			PostBackData = HttpUtility.ParseQueryString(eventArgs);
			// A missing __ecmcurrentpage converts to 0, which the renderers later show as page 1.
			_currentPage = Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
			pageindex = _currentPage;
			string action = PostBackData["__ecmmsgaction" + this.ClientID];
			_ExecuteFillOnCallBack = true;
			switch (action)
			{
				case "cancelinvite":
					{
						string itemList = PostBackData["itemlist"];
						if (PostBackData["__sort"] != null)
						{
							// Enum.Parse accepts the numeric form sent by the client, so "2"
							// becomes Invitations.
							_showdirectory = (eDisplayMode)Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString());
						}
						// Changes are applied only for group administrators; for anyone else the
						// list is just reloaded.
						if (CanEdit())
						{
							Connection.RemovePersonalFolderItems(0, CommunityGroupID, this.ClientID, itemList, "cancelgroupinvites");
						}
						break;
					}
				case "approvemembers":
					{
						string itemList = PostBackData["itemlist"];
						if (PostBackData["__sort"] != null)
						{
							_showdirectory = (eDisplayMode)Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString());
						}
						if (CanEdit())
						{
							Connection.RemovePersonalFolderItems(0, CommunityGroupID, this.ClientID, itemList, "approvegrouprequests");
						}
						break;
					}
				case "removemembers":
					{
						string itemList = PostBackData["itemlist"];
						if (PostBackData["__sort"] != null)
						{
							_showdirectory = (eDisplayMode)Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString());
						}
						if (CanEdit())
						{
							// In PendingMembers mode the removal declines join requests; in the
							// other modes it removes group members.
							Connection.RemovePersonalFolderItems(0, CommunityGroupID, this.ClientID, itemList, _showdirectory == eDisplayMode.PendingMembers ? "removegrouprequests" : "removegroupmembers");
						}
						break;
					}
				case "changesort":
					_showdirectory = (eDisplayMode)Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString());
					break;
				default:
					if (PostBackData["__sort"] != null)
					{
						_showdirectory = (eDisplayMode)Enum.Parse(typeof(eDisplayMode), PostBackData["__sort"].ToString());
					}
					// The hidden field carries the current page number back to the client with the
					// result.
					hdnPageIndex = "<input type=\"hidden\" id=\"" + this.ClientID + "_pageindex\" value=\"" + pageindex + "\">";
					break;
			}
			// Fill runs here even if the control is not dirty, because _ExecuteFillOnCallBack is
			// set.
			Fill();
			// When the page comes back empty, for example after removing the last member on page
			// 3, the page number is stepped back to 2 in the argument string and in the fields.
			// Text is cleared so BuildOutput runs again, and the list is refilled. On page 1 only
			// the arguments are rewritten.
			if (_Members.Length < 1)
			{
				eventArgs = eventArgs.Replace("__ecmcurrentpage=" + Convert.ToString(_currentPage), "__ecmcurrentpage=" + Convert.ToString(_currentPage - 1));
				PostBackData = HttpUtility.ParseQueryString(eventArgs);
				if (pageindex > 1)
				{
					pageindex--;
					_currentPage--;
					Text = "";
					Fill();
				}
			}
			// Both parts are URL-encoded before they are handed to the client.
			_callbackresult = Markup.UrlEncode(Text) + Markup.UrlEncode(hdnPageIndex);
			callbackwrap = false;
		}

		/// <summary>
		/// These numbers travel in __sort. The links produce them with GetHashCode, and Enum.Parse
		/// reads them back.
		/// </summary>
		public enum eDisplayMode : int
		{
			Members = 0,
			PendingMembers = 1,
			Invitations = 2,
		}
	}
}
