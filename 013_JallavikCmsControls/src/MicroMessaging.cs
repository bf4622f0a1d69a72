/*
 * Renders a user's micro messages (short status posts) and their replies. The messages are loaded
 * according to Mode and shown either as built-in HTML or through an XSLT over XML built from the
 * same data. OnInit registers the scripts and the per-control client functions. Each client
 * function sends a query-string-style argument list back through the ASP.NET callback.
 * RaiseCallbackEvent carries out the requested action, such as posting, replying, deleting,
 * searching, or opening or closing replies. It then forces Fill, which runs ReadAll and
 * BuildOutput to rebuild Text. Fields such as searchTab, messageId, pageindex and the reply and
 * search lists carry one request's state from the callback handler into the rendering methods.
 */
#region

using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml;
using System.Xml.Xsl;

using Jallavik.Cms;
using Jallavik.Cms.API;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.ToolBar;

#endregion

namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Web part and client-callback handler. Text holds the rendered markup, and it is rebuilt only
	/// when it is empty, so anything that wants fresh output must clear Text first.
	/// </summary>
	[DefaultProperty ("DefaultObjectID"), ToolboxData ("<{0}:MicroMessaging runat=server></{0}:MicroMessaging>") ]
	public class MicroMessaging : EkXsltWebPart, ICallbackEventHandler
	{
		/// <summary>
		/// Selects the renderer: "None" renders nothing, "Builtin" (compared case-insensitively)
		/// uses the hand-built HTML, and any other non-empty value is treated as an XSLT and goes
		/// through CreateXml.
		/// </summary>
		private string _DisplayXslt = string.Empty;
		#region Interfaces
		/// <summary>
		/// Signature a host page supplies through CustomSpamMethod; returning true marks the posted
		/// message as spam and skips the requested action.
		/// </summary>
		public delegate bool CustomSpamControlHandler(MicroMessageData data);
		#endregion
		#region Private Fields
		string m_Css;
		/// <summary>
		/// Content language saved by SetContentLanguage so ResetContentLanguage can restore it;
		/// zero means nothing was saved.
		/// </summary>
		private int m_LangIDBak = 0;
		private long _ObjectId;
		private bool _EnablePaging = false;
		private string _ObjectParameter = string.Empty;
		private NameValueCollection PostBackData;
		/// <summary>
		/// Encoded markup returned to the browser by GetCallbackResult, after any error markup.
		/// </summary>
		private string _callbackresult = "";
		/// <summary>
		/// Cache key computed by IsCached; ReadAll stores into the cache under this key, so
		/// IsCached must have run first in the same request.
		/// </summary>
		private string _identifier = string.Empty;
		string _templateUserProfile = string.Empty;
		private string _profileParamName = "id";
		protected string _controlname = "MicroMessaging";
		private string _templateMessage = string.Empty;
		private bool WrapMe = true;
		private string avatarPath = string.Empty;
		private string username = string.Empty;
		/// <summary>
		/// JavaScript-escaped copy of the current message's raw text, taken before links are
		/// inserted, for the reply button's onclick.
		/// </summary>
		private string CommentForReply = string.Empty;
		string workareaProfileTemplate = string.Empty;
		/// <summary>
		/// Page requested by the client and passed to the data calls; _currentPage below is the
		/// value shown in the "page X of Y" text, and the callback keeps the two equal.
		/// </summary>
		int pageindex = 1;
		/// <summary>
		/// Set by RaiseCallbackEvent so Fill rebuilds the output during a callback even when the
		/// dirty or callback check would skip it.
		/// </summary>
		private bool _ExecuteFillOnCallBack = false;
		private PagingInfo _Page;
		int _currentPage = 1;
		private int _MaxNumber = 10;
		private Jallavik.Cms.Common.EkEnumeration.MicroMessageMode _mode;
		private Jallavik.Cms.Common.EkEnumeration.MicroMessageSpamControlType _SpamControlType;
		private int _SpamTimeSpan;
		private bool IsFullTextSearchInstalled = false;
		private List<MicroMessageData> _microMsgData;
		private int _maxSearchResults = 10;
		string SearchText = string.Empty;
		/// <summary>
		/// Becomes true after the first CreateXml, so later calls do not trigger Fill again when no
		/// data was loaded.
		/// </summary>
		private bool HasCalledCreateXml = false;
		private List<MicroMessageData> _replyMicroMessage;
		/// <summary>
		/// Id of the message whose replies are loaded in _replyMicroMessage. The built-in view
		/// renders reply lists and the "close replies" link only for this message.
		/// </summary>
		private long messageId;
		private bool EnableSearchPaging = false;
		private List<MicroMessageData> _searchMicroMessage;
		/// <summary>
		/// True while the client is showing the search tab; it switches the list to search results
		/// and hides delete links.
		/// </summary>
		bool searchTab = false;
		/// <summary>
		/// Set after a reply is stored, so the replied-to message shows a success note.
		/// </summary>
		bool replySuccess = false;
		private CustomSpamControlHandler _CustomSpamControlHandler;
		/// <summary>
		/// Hidden input markup that carries the current page index back to the client; the client
		/// functions read it to add __ecmcurrentpage to later requests.
		/// </summary>
		private string hdnPageIndex = "";
		#endregion

		#region Constructors
		public MicroMessaging()
		{
			// "Builtin" makes BuildOutput use GetDefaultDisplayString until a different XSLT is
			// assigned.
			_DisplayXslt = "Builtin";
			m_Css = "Use Default";
		}
		#endregion

		#region Properties

		#region MaxResults

		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(10),
		Description("The maximum number of results to fetch. If set to zero, there is no limit."),
		PersonalizableAttribute()
		]
		public int MaxResults
		{
			get
			{
				return _MaxNumber;
			}
			set
			{
				// Negative values and unchanged values are ignored; a real change marks the
				// control dirty and refreshes the designer view.
				if (_MaxNumber != value && value >= 0)
				{
					_MaxNumber = value;
					SetDirty();
					DesignTimeFill();
				}
			}
		}
		#endregion

		#region Stylesheet

		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue("Use Default"),
		Description("Sets the Css for the control. Select either 'Use Default', 'None', or enter a path to a custom Css file. The location can be relative or absolute."),
		TypeConverter(typeof(CssTypeConverter)),
		PersonalizableAttribute()
		]
		public string Stylesheet
		{
			get
			{
				return m_Css;
			}
			set
			{
				m_Css = value;
				SetDirty();
			}
		}
		#endregion

		#region DynamicObjectParameter
		/// <summary>
		/// Gets or sets the Querystring parameter to read an object id dynamically
		/// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
		Description("Gets or sets the Querystring parameter to read a object ID dynamically. To use the default object ID, leave blank."),
		DefaultValue(""),
		TypeConverter(typeof(DynamicContentIDTypeConverter)),
		PersonalizableAttribute()
		]
		public string DynamicObjectParameter
		{
			get { return _ObjectParameter; }
			set
			{
				// The name is validated before it is stored, because it is used as a query-string
				// key in GetObjectIdParameter and compared in Static.
				this.CheckForSpecialChars("DynamicObjectParameter", value);
				_ObjectParameter = value;
				SetDirty();
			}
		}
		#endregion

		#region CacheInterval
		[
		Bindable(true),
		Category("Jallavik"),
		Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
		DefaultValue(0),
		PersonalizableAttribute()
		]
		public virtual double CacheInterval
		{
			get { return _CacheInterval; }
			set
			{
				// Seconds to keep fetched lists in the cache; ReadAll only caches when paging is
				// off.
				if (_CacheInterval != value)
				{
					_CacheInterval = value;
					SetDirty();
					DesignTimeFill();
				}
			}
		}
		#endregion

		#region EnablePaging
		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(false),
		Description("Enables paging if total records exceeds MaxResult value. This property, in conjunction with the MaxResults property, lets site visitors view an unlimited number of document items while controlling the amount of screen space. To accomplish this, the display is limited to the number set in the MaxResults property. If you set this property to true, and the number of items exceeds the MaxResults number, navigation aids appear below the last item."),
		PersonalizableAttribute()
		]
		public bool EnablePaging
		{
			get { return _EnablePaging; }
			set
			{
				if (_EnablePaging != value)
				{
					_EnablePaging = value;
					SetDirty();
					DesignTimeFill();
				}
			}
		}
		#endregion

		#region DisplayXslt

		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue("Builtin"),
		Description("The Xslt to use to render the control (optional)"),
		TypeConverter(typeof(XsltMicroMessagingTypeConverter)),
		PersonalizableAttribute()
		]
		public override string DisplayXslt
		{
			get { return _DisplayXslt; }
			set
			{
				// Changing the renderer marks the control dirty so the next Fill rebuilds Text
				// with the new choice.
				if (_DisplayXslt != value)
				{
					SetDirty();
					_DisplayXslt = value;
					DesignTimeFill();
				}
			}
		}
		#endregion

		#region DefaultObjectID

		/// <summary>
		/// The default object ID for this control to use when there is no matching dynamic parameter value passed.
		/// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
		Description("The default object ID for this control to use when there is no matching dynamic parameter value passed."),
		DefaultValue(0)
		]
		public long DefaultObjectID
		{
			get { return _ObjectId; }
			set
			{
				// Zero makes ObjectID fall back to the current user, so a blank control shows the
				// viewer's own messages.
				if (_ObjectId != value)
				{
					SetDirty();
					_ObjectId = value;
					DesignTimeFill();
				}
			}
		}
		#endregion

		#region User Profile Template

		/// <summary>
		/// URL to launch when  display name of a user is clicked
		/// </summary>
		[Category ("Jallavik"), Description("The URL to launch a new window with, when a member clicks the display-name shown in the messages' browse users screen (used to get more information on a potential message recipient). Optional."), TypeConverter(typeof(string)), DefaultValue("") ]
		public string TemplateUserProfile
		{
			get { return _templateUserProfile; }
			set
			{
				_templateUserProfile = value;
				SetDirty();
			}
		}
		#endregion

		#region ProfileParamName

		/// <summary>
		/// Profile Param Name
		/// </summary>
		[Category ("Jallavik"), Description("The parameter name to pass on the querystring to the profile and location pages, which will be set to the ID of the user that was clicked on."), TypeConverter(typeof(string)), DefaultValue("id") ]
		public string ProfileParamName
		{
			get { return _profileParamName; }
			set
			{
				_profileParamName = value;
				SetDirty();
			}
		}
		#endregion

		#region Mode
		/// <summary>
		/// Mode of the MicroMessaging control
		/// </summary>
		[Bindable(true), Category("Jallavik"), Description("Select the mode in which the control is to be displayed. Choices are: Status,and TimeLine."), DefaultValue(EkEnumeration.MicroMessageMode.Status) ]
		public Jallavik.Cms.Common.EkEnumeration.MicroMessageMode Mode
		{
			// Drives ReadAll's data call: Status loads a user's list, Friends a colleague list,
			// Message a single message, and any other value the timeline; GetDefaultDisplayString
			// also uses it for the tab label.
			get { return _mode; }
			set
			{
				_mode = value;
				SetDirty();
			}
		}
		#endregion

		#region MessageTemplate

		/// <summary>
		/// Path of message 
		/// </summary>
		[Category ("Jallavik"), Description("The URL to launch a new window with only the message, when a member clicks the time lapse for any message(used to get URL for a single message). Optional."), TypeConverter(typeof(string)), DefaultValue("") ]
		public string TemplateMessage
		{
			get { return _templateMessage; }
			set
			{
				_templateMessage = value;
				SetDirty();
			}
		}
		#endregion

		#region SpamControlType 
		/// <summary>
		/// Spam Control Type
		/// </summary>
		[Bindable(true), Category("Jallavik"), Description("This property prevents spamming of the micro messaging control."), DefaultValue(EkEnumeration.MicroMessageSpamControlType.None) ]
		public Jallavik.Cms.Common.EkEnumeration.MicroMessageSpamControlType SpamControlType
		{
			get { return _SpamControlType; }
			set
			{
				// Custom routes the spam check to the delegate set through CustomSpamMethod; other
				// values go to Connection.IsMicroMessageSpam together with SpamTimeSpan.
				_SpamControlType = value;
				SetDirty();
			}
		}
		#endregion

		#region SpamTimeSpan
		/// <summary>
		/// Spam Control Time
		/// </summary>
		[Bindable(true), Category("Jallavik"), Description("This property sets the time for spam control in seconds."), DefaultValue(0) ]
		public int SpamTimeSpan
		{
			// Passed to Connection.IsMicroMessageSpam along with the spam type for every callback
			// that carries message text.
			get { return _SpamTimeSpan; }
			set
			{
				_SpamTimeSpan = value;
				SetDirty();
			}
		}
		#endregion
		/// <summary>
		/// The maximum number of results to fetch from search results.
		/// </summary>
		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(10),
		Description("The maximum number of search results to fetch. If set to zero, there is no limit."),
		PersonalizableAttribute()
		]
		public int MaxSearchResults
		{
			get
			{
				return _maxSearchResults;
			}
			set
			{
				// Used as RecordsPerPage in GetSearchResults; negative and unchanged values are
				// ignored, as in MaxResults.
				if (_maxSearchResults != value && value >= 0)
				{
					_maxSearchResults = value;
					SetDirty();
					DesignTimeFill();
				}
			}
		}
		#endregion
		#region Helpers
		protected void SetContentLanguage()
		{
			// Switches the API to the control's own language only when one is set, saving the
			// previous language first so ResetContentLanguage can put it back.
			if (0 != this.LanguageID)
			{
				this.m_LangIDBak = Connection.api.ContentLanguage;
				Connection.api.ContentLanguage = this.LanguageID;
			}
			else
			{
				Connection.api.ContentLanguage = Connection.api.ContentLanguage;
				// With no control language, the support API is aligned to the main API's current
				// language so both fetch in the same language.
				Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
			}
		}

		protected void ResetContentLanguage()
		{
			// Restores only when SetContentLanguage saved a value, that is when LanguageID was
			// non-zero.
			if (0 != this.m_LangIDBak)
			{
				Connection.api.ContentLanguage = this.m_LangIDBak;
			}
		}

		protected long ObjectID
		{
			get
			{
				// Resolution order: at design time, the configured default. With no dynamic
				// parameter, the default, or the current user when the default is zero. Otherwise
				// the query-string value, then the default, then the current user.
				if (DesignTime)
				{
					return DefaultObjectID;
				}
				if (Static)
				{
					if (this.DefaultObjectID == 0)
					{
						return Connection.UserID();
					}
					else
					{
						return this.DefaultObjectID;
					}
				}
				else
				{
					// Returns zero when the query-string value cannot be converted, or when the
					// parameter is absent and the viewer is anonymous; both cases then fall back
					// to the default or the current user.
					long id = this.GetObjectIdParameter();
					if (id == 0)
					{
						if (this.DefaultObjectID == 0)
						{
							return Connection.UserID();
						}
						return this.DefaultObjectID;
					}
					else
					{
						return id;
					}
				}
			}
		}

		private string GetIdentifier()
		{
			// Key made of object, mode, viewing user and language, for example
			// "micromessage_42_Status_7_1033". The key carries no page number, which is why
			// ReadAll skips the cache when paging is on.
			return "micromessage_" + ObjectID + "_" + Mode + "_" + Connection.api.UserId + "_" + LanguageID;
		}

		protected override bool IsCached()
		{
			bool cached = false;
			// Side effect: the key is stored for ReadAll's later PutCache call.
			_identifier = GetIdentifier();

			if (Jallavik.Cms.Controls.Cache.GetCache(_identifier) != null)
			{
				cached = true;
			}
			return cached;
		}

		protected void ReadAll()
		{
			// Nothing is fetched at design time; the designer output comes from BuildOutput's
			// placeholder instead.
			if (!(DesignTime))
			{
				this.SetContentLanguage();

				if (RunTime && !EnablePaging)
				{
					// A cache hit fills _microMsgData, so the fetch below is skipped; the cache is
					// read only when paging is off, since the key has no page.
					if (IsCached() && Jallavik.Cms.Controls.Cache.Cacheable(false))
					{
						_microMsgData = (List<MicroMessageData>)Jallavik.Cms.Controls.Cache.GetCache(_identifier);
					}
				}
				// The fetch is also skipped when a callback has already loaded search results. In
				// that case _microMsgData stays null until GetDefaultDisplayString replaces it
				// with the search list.
				if (_microMsgData == null && _searchMicroMessage == null)
				{
					string s = Connection.api.AppPath;
					// A fresh PagingInfo sized by MaxResults; the data calls fill in its total
					// pages, which BuildOutput later uses for page links.
					_Page = new PagingInfo(MaxResults);

					_Page.CurrentPage = pageindex;
					if (Jallavik.Cms.Common.EkEnumeration.MicroMessageMode.Status == this.Mode)
					{
						_microMsgData = Connection.GetUserList(_Page, ObjectID);
					}
					else if (Jallavik.Cms.Common.EkEnumeration.MicroMessageMode.Friends == this.Mode)
					{
						_microMsgData = Connection.GetColleagueList(_Page, ObjectID);
					}
					else if (Jallavik.Cms.Common.EkEnumeration.MicroMessageMode.Message == this.Mode)
					{
						// Message mode shows one message, so ObjectID is read as a message id here
						// rather than a user id, and the result is wrapped in a one-item list.
						MicroMessageData message = Connection.GetMicroMessage(ObjectID);
						_microMsgData = new List<MicroMessageData>();
						_microMsgData.Add(message);
					}
					else
					{
						_microMsgData = Connection.GetTimeLineList(_Page, ObjectID);
					}

					if (RunTime && !EnablePaging)
					{
						if (_microMsgData != null && Jallavik.Cms.Controls.Cache.Cacheable(false))
						{
							// Stored under the key that IsCached set earlier in this method, for
							// CacheInterval seconds.
							Jallavik.Cms.Controls.Cache.PutCache(_identifier, _microMsgData, CacheInterval);
						}
					}
				}
				this.ResetContentLanguage();
			}
		}
		private long GetObjectIdParameter()
		{
			try
			{
				// An absent parameter yields the current user's id. A non-numeric value throws
				// inside Convert and is reported as zero by the catch below.
				if (Page.Request.QueryString[this.DynamicObjectParameter] != null)
				{
					return Convert.ToInt64(Page.Request.QueryString[this.DynamicObjectParameter]);
				}
				else
				{
					return Connection.api.UserId;
				}
			}
			catch
			{
				return 0;
			}
		}
		protected bool Static
		{
			get
			{
				// The control counts as static when DynamicObjectParameter is blank or equals the
				// second standard value offered by DynamicContentIDTypeConverter; ObjectID then
				// ignores the query string.
				DynamicContentIDTypeConverter dcConverter = new DynamicContentIDTypeConverter();
				System.ComponentModel.TypeConverter.StandardValuesCollection svc = new System.ComponentModel.TypeConverter.StandardValuesCollection(dcConverter.GetStandardValues());
				if (svc[1].ToString() == this.DynamicObjectParameter.Trim() || this.DynamicObjectParameter.Trim() == string.Empty)
				{
					return true;
				}
				return false;
			}
		}
		#endregion

		#region Methods

		#region Render

		protected override void OnInit(EventArgs e)
		{
			DoInitFill = false;
			// Scripts are registered only on full runtime requests; callbacks return markup alone,
			// so registering during them is skipped.
			if (RunTime && !(Page.IsCallback))
			{
				JS.RegisterJS(this, JS.ManagedScript.JallavikJS);
				// Register Common Computer Defined JS
				JS.RegisterJSInclude(this, CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");
				JS.RegisterJSInclude(this, Connection.GetApplicationPath() + "java/Community/MicroMessage.js", "JallavikMicroMessageJs");
				RegisterCSS(Stylesheet, "MicroMessaging", Connection.GetApplicationPath() + "csslib/MicroMessaging/microMessaging.css");
				JS.RegisterJS(this, JS.ManagedScript.EB_COOKIE);
				Jallavik.Cms.API.Css.RegisterCss(this, Jallavik.Cms.API.Css.ManagedStyleSheet.JallavikCSS);

				StringBuilder builder = new StringBuilder();
				// Passes localized labels to the client initializer and sets the reply alert text,
				// keyed by ClientID so each instance gets its own setup.
				builder.Append("Jallavik.MicroMessage.Init('" + ClientID + "', '" + Connection.GetMessage("generic status") + "', '" + Connection.GetMessage("generic max character") + "', '" + Connection.GetMessage("generic cancel") + "', '" + Connection.GetMessage("lbl reply") + "');Jallavik.MicroMessage.replyAlertresource='" + Connection.GetMessage("js err reply") + "';");
				JS.RegisterJSBlock(this, builder.ToString(), "MicroMessageInitJS_" + this.ClientID);

				// Client reference that sends "args" to RaiseCallbackEvent and hands the returned
				// markup to IAjax.DisplayResult, or any error to IAjax.DisplayError.
				string callRef = Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
				StringBuilder js = new StringBuilder();
				// Each client function prefixes the fixed context (for example
				// "control=ID&__ecmmsgaction...") to the form arguments, so RaiseCallbackEvent
				// receives one query string.
				js.Append("window._LoadMicroMessageList" + this.ClientID + " = function(args,context){args=context+\"&\"+args;" + callRef + "}\n ");
				// Deletion asks for confirmation first. It then appends the page index from the
				// hidden "_pageindex" input, defaulting to 1, so the server rebuilds the page the
				// user is on.
				js.Append("window._DeleteMicroMessageEntry" + this.ClientID + " = function(args,context){var answer =\"\";answer=confirm(\"" + String.Format(GetMsg("js:Are you sure you want to delete this post", "Are you sure you want to delete this message?")) + "\");if(answer){var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + callRef + "} else {return false;}}\n");
				// Blocks empty posts with an alert. The update button is disabled before sending,
				// so it is not clicked twice while the callback is running.
				js.Append("window._ValidateMsg = function(uniqueid,context){var sName = 'ContributionText' + uniqueid;var iNameLen=document.getElementById(sName).value;if(iNameLen.length>0){var bUpdateBtn = document.getElementById(\"UpdateBtn" + this.ClientID + "\");bUpdateBtn.disabled=true;_LoadMicroMessageList" + this.ClientID + "(IAjax.getArguements(),context);}else{alert(\"" + Connection.api.EkMsgRef.GetMessage("js status empty") + "\");return false;}}\n ");
				// Search text is trimmed on the client before the emptiness check, so a query of
				// spaces only is rejected.
				js.Append("window._ValidateSearchMsg = function(uniqueid,context){var sName = 'SearchText' + uniqueid;var iNameLen=document.getElementById(sName).value; iNameLen = $jallavik.trim(iNameLen);if(iNameLen.length>0){var bSearchBtn = document.getElementById(\"SearchBtn" + this.ClientID + "\");bSearchBtn.disabled=true;_LoadMicroMessageList" + this.ClientID + "(IAjax.getArguements(),context);}else{alert(\"" + Connection.api.EkMsgRef.GetMessage("js search text empty") + "\");return false;}}\n ");
				js.Append("window._PostReplyMicroMessage" + this.ClientID + " = function(args,context){var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + callRef + "}\n ");
				js.Append("window._GetReplyMessages" + this.ClientID + " = function(args,context){$jallavik('.ekMicroMsgReplyText').empty();var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + callRef + "}\n ");
				js.Append("window._CloseReplyMessages" + this.ClientID + " = function(args,context){var pageIndx=\"1\";if (document.getElementById(\"" + this.ClientID + "_pageindex\") != null ) {pageIndx = document.getElementById(\"" + this.ClientID + "_pageindex\").value; args=args+\"&__ecmcurrentpage=\"+pageIndx; }args=context+\"&\"+args;" + callRef + "}\n ");
				JS.RegisterJSBlock(this, js.ToString(), this.ClientID + "_JS");
			}
			base.OnInit(e);

		}

		public override void Fill()
		{
			// When the licence lacks the feature, the message goes into Text in the designer or
			// into _Error at runtime. Dirty is cleared so no data is loaded.
			if (!Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.MicroMessagingUI, RunTime))
			{
				if (DesignTime)
				{
					Text = String.Format(Connection.GetMessage("feature locked error"));
				}
				else
				{
					_Error = String.Format(Connection.GetMessage("feature locked error"));
				}
				Dirty = false;
				return;
			}
			// Runs the load-and-build pass when the control is dirty and the callback check
			// passes, or when a callback has forced it.
			if ((Dirty && CallBackCheck()) || _ExecuteFillOnCallBack)
			{
				_FillCount += 1;
				ReadAll();
				BuildOutput();
				SetClean();
			}
		}

		public override string Wrap(string Html)
		{
			string returnHtml;
			if (RunTime)
			{
				try
				{
					// At runtime the markup is placed inside the API's toolbar menu, titled by
					// host, URL and control ids. Any failure while building the menu returns the
					// markup unwrapped.
					EkWebMenu mnuView = (EkWebMenu)Connection.api.CreateToolbarObj();

					mnuView.MenuContent.Append(Html);
					mnuView.ObjectInformation.ObjectTitle = Context.Request.ServerVariables["HTTP_HOST"] + Context.Request.ServerVariables["URL"] + this.ClientID + this.ID;
					mnuView.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;

					mnuView.DisplayType.DisplayType = mnuView.DisplayType.ContentRating;
					returnHtml = mnuView.Render().ToString();
				}
				catch
				{
					returnHtml = Html;
				}
			}
			else
			{
				return Html;
			}
			return returnHtml;
		}


		protected override void Render(HtmlTextWriter writer)
		{
			base.Render(writer);
		}
		protected string URLLinkFormat(Match m)
		{
			string sMatch = m.ToString();
			string word = "";
			// The regex match may start with the whitespace that preceded the URL. That character
			// is removed before building the anchor and then put back in front, so the text keeps
			// its spacing.
			string leading_char = sMatch.Substring(0, 1);

			string leading_pattern = "[ \\t\\r\\n]";
			if (Regex.IsMatch(leading_char, leading_pattern))
			{
				sMatch = sMatch.Substring(1);
			}
			else
			{
				leading_char = "";
			}
			// The anchor opens the link in a new window through onclick, and the URL doubles as
			// the visible text and the title.
			word = String.Format("<a href=\"{0}\" title=\"{0}\" class=\"EkForceWrap\" onclick=\"window.open(this.href); return false;\">{0}</a>", sMatch);
			return (leading_char + word);
		}
		protected string EmailAddressFormat(Match m)
		{
			string sMatch = m.ToString();
			string word = "";
			// Same leading-whitespace handling as URLLinkFormat, producing a mailto anchor
			// instead.
			string leading_char = sMatch.Substring(0, 1);

			string leading_pattern = "[ \\t\\r\\n]";
			if (Regex.IsMatch(leading_char, leading_pattern))
			{
				sMatch = sMatch.Substring(1);
			}
			else
			{
				leading_char = "";
			}
			word = String.Format("<a href=\"mailto:{0}\" title=\"{0}\" class=\"EkForceWrap\">{0}</a>", sMatch);
			return (leading_char + word);
		}
		protected string ConvertURLs(string stringIn)
		{
			//pattern for finding url/email address in the input
			Regex URLRegex = new Regex(@"(^|[ \t\r\n])((ftp|http|https|file):\/\/(([A-Za-z0-9$_.+!#*(),;/?:@&~=-])|%[A-Fa-f0-9]{2}){2,}(#([a-zA-Z0-9][a-zA-Z0-9$_.+!#*(),;/?:@&~=%-]*))?(([A-Za-z0-9$_+!#*();/?:~-])|%[A-Fa-f0-9]{2}))", RegexOptions.IgnoreCase);
			Regex EmailRegex = new Regex(@"(^|[ \t\r\n])[A-Za-z0-9!#-'\*\+\-\/=\?\^_`\{-~]+(\.[A-Za-z0-9!#-'\*\+\-\/=\?\^_`\{-~]+)*@[A-Za-z0-9!#-'\*\+\-\/=\?\^_`\{-~]+(\.[A-Za-z0-9!#-'\*\+\-\/=\?\^_`\{-~]+)*", RegexOptions.IgnoreCase);
			MatchEvaluator myEvaluator = new MatchEvaluator(URLLinkFormat);
			MatchEvaluator myEmailEvaluator = new MatchEvaluator(EmailAddressFormat);
			// URLs are linked first and email addresses second. The email pattern also needs
			// start-of-text or whitespace before it, which keeps it from matching inside anchor
			// attributes such as href="...".
			string postImageFormatString = URLRegex.Replace(stringIn, myEvaluator);
			postImageFormatString = EmailRegex.Replace(postImageFormatString, myEmailEvaluator);
			return postImageFormatString;
		}
		/// <summary>
		/// RenderContents() handles the main control output
		/// </summary>
		/// <param name="writer"></param>
		protected override void RenderContents(HtmlTextWriter writer)
		{
			try
			{
				// Records whether Text was empty before Fill, so text generated in this render is
				// cleared afterwards and the next render builds again.
				bool blnClearText = false;
				if (Text.Trim() == string.Empty)
				{
					blnClearText = true;
				}

				Fill();
				if (!Hide)
				{
					if (this.Text.Trim().Length > 0)
					{
						writer.Write(Text);
					}
				}

				// Emulating control clearing after RunTime mode
				if (blnClearText)
					ClearText();

				base.RenderContents(writer);
			}
			catch (Exception Err)
			{
				// Any failure during render writes the standard error notice instead of partial
				// markup and keeps the exception text in _Error.
				writer.Write(ErrorNotice);
				_Error = Err.ToString();
			}
		}
		#endregion

		#region BuildOutput
		/// <summary>
		/// Builds the control's output
		/// </summary>
		protected override void BuildOutput()
		{
			Title = " ";
			if (DesignTime)
			{
				// The designer shows a parsed placeholder naming the control and its default
				// object id instead of real data.
				Text = DesignTimeParse(_controlname + "[ObjectID=" + DefaultObjectID.ToString() + "]");
			}
			else
			{
				// Output is built only once per empty Text. RaiseCallbackEvent clears Text before
				// it re-fills for another page.
				if (Text.Trim() == string.Empty)
				{
					try
					{
						if (DisplayXslt != "None")
						{
							// An empty DisplayXslt matches neither branch, so only paging markup
							// can follow.
							if ((DisplayXslt != "") && (DisplayXslt.ToLower() != "Builtin".ToLower()))
							{
								CreateXml();
								Text = Text + GetDisplayString();
							}
							else if (DisplayXslt.ToLower() == "Builtin".ToLower())
							{
								// The workarea profile template is the last fallback AddMessage
								// uses for user links.
								workareaProfileTemplate = Connection.GetWorkareaProfileTemplate("user");
								Text = Text + GetDefaultDisplayString();
							}
						}
						// Normal paging needs output and EnablePaging. Search paging is set by
						// GetSearchResults only when the results span more than one page.
						if ((Text.Length > 0) && (EnablePaging) && !(searchTab))
						{
							Text = Text + "<div id=\"ekMicroMessagingPaging" + ClientID + "\" class=\"ekMicroMessagePaging\">\r\n";
							Text = Text + Paging() + "\r\n";
							// Page links call the control's load function. The table wrapper that
							// AddPageLink adds is removed so the links sit inside the
							// ekPageControl div.
							Text = Text + "<div class=\"ekPageControl\">\r\n" + AddPageLink("", _Page.TotalPages, _currentPage, ClientID, "_LoadMicroMessageList" + ClientID, "").Replace("<table><tr><td></td></tr><tr><td>", "").Replace("</td></tr></table>", "") + "\r\n</div>\r\n";
							Text = Text + "</div>\r\n";
						}
						else if ((searchTab) && (EnableSearchPaging))
						{
							Text = Text + "<div id=\"ekMicroMessagingPaging" + ClientID + "\" class=\"ekMicroMessagePaging\">\r\n";
							Text = Text + Paging() + "\r\n";
							// The extra action argument makes a page link repeat the search
							// instead of loading the normal list.
							Text = Text + "<div class=\"ekPageControl\">\r\n" + AddPageLink("", _Page.TotalPages, _currentPage, ClientID, "_LoadMicroMessageList" + ClientID, "&amp;__ecmmsgaction" + ClientID + "=searchmicromessage").Replace("<table><tr><td></td></tr><tr><td>", "").Replace("</td></tr></table>", "") + "\r\n</div>\r\n";
							Text = Text + "</div>\r\n";
						}
					}
					catch (WsDneException)
					{
					}
					catch (NullReferenceException)
					{
					}
					catch (Exception ex)
					{
						_Error = ex.ToString();
					}
				}
			}
		}
		#endregion

		#region ToString

		/// <summary>
		/// Returns a  string that represents the Text property.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return Text;
		}
		#endregion

		#region CreateXml

		/// <summary>
		/// CreateXml - Builds the Xml document from the loaded micro messages
		/// </summary>
		protected override void CreateXml()
		{
			// Loads the data through Fill when nothing is loaded yet, but only on the first call.
			if ((!DesignTime) && (_microMsgData == null) && (!(HasCalledCreateXml)))
			{
				Fill();
			}
			try
			{
				// The document is built only while _Doc is empty, so a document already built or
				// assigned through XmlDoc is reused.
				if (_microMsgData != null && _microMsgData.Count > 0 && _Doc.InnerXml == "")
				{
					StringBuilder sb = new StringBuilder();
					sb.Append("<MicroMessage>");

					foreach (MicroMessageData data in _microMsgData)
					{
						sb.Append("<entry>");

						sb.Append("<AllowDelete>" + data.AllowDelete.ToString() + "</AllowDelete>");
						// Dates are converted from UTC to the viewing user's time zone before they
						// go into the XML.
						sb.Append("<DateCreated>" + EkFunctions.ConvertDateTimeUtcToClient(data.DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateCreated>");
						sb.Append("<DateModified>" + EkFunctions.ConvertDateTimeUtcToClient(data.DateModified, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateModified>");
						sb.Append("<Id>" + data.Id + "</Id>");
						sb.Append("<MessageText>" + data.MessageText + "</MessageText>");

						sb.Append("<User>");
						sb.Append("<Avatar>" + data.UserAvatar + "</Avatar>");
						sb.Append("<EmailAddress>" + data.UserEmailAddress + "</EmailAddress>");
						sb.Append("<FirstName>" + data.UserFirstName + "</FirstName>");
						sb.Append("<LastName>" + data.UserLastname + "</LastName>");
						sb.Append("<Id>" + data.UserId + "</Id>");
						sb.Append("<UserName>" + data.UserName + "</UserName>");
						// Display names are HTML-encoded before insertion; DisplayName fills both
						// DisplayName and DisplayUserName.
						sb.Append("<DisplayName>" + HttpUtility.HtmlEncode(data.DisplayName) + "</DisplayName>");
						sb.Append("<DisplayUserName>" + HttpUtility.HtmlEncode(data.DisplayName) + "</DisplayUserName>");
						sb.Append("</User>");
						// The client calls are stored as text, so an XSLT can place delete and
						// expand actions; the same "control=" and action arguments are used as in
						// the built-in view.
						sb.Append("<DeleteEntryJS>\"_DeleteMicroMessageEntry" + ClientID + "(IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=deletemessage&amp;__ecmid=" + data.Id + "' )</DeleteEntryJS>");
						sb.Append("<ExpandRepliesJS>\"_GetReplyMessages" + ClientID + "(IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=getreplymessage&amp;__ecmid=" + data.Id + "' )</ExpandRepliesJS>");

						// Reply elements are added only to messages flagged as having replies, and
						// they are filled from the reply list loaded by the callback.
						if (data.HasReplies)
						{
							sb.Append("<Reply>");
							if (_replyMicroMessage != null)
							{
								foreach (MicroMessageData reply in _replyMicroMessage)
								{
									sb.Append("<Replies>");
									sb.Append("<UserAvatar>" + reply.UserAvatar + "</UserAvatar>");
									sb.Append("<UserDisplayName>" + HttpUtility.HtmlEncode(reply.DisplayName) + "</UserDisplayName>");
									sb.Append("<DateCreated>" + EkFunctions.ConvertDateTimeUtcToClient(reply.DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone) + "</DateCreated>");
									sb.Append("<MessageText>" + reply.MessageText + "</MessageText>");
									sb.Append("<DeleteEntryJS>\"_DeleteMicroMessageEntry" + ClientID + "(IAjax.getArguements(),'control=" + ClientID + "&amp;__ecmmsgaction" + ClientID + "=deletemessage&amp;__ecmid=" + reply.Id + "' )</DeleteEntryJS>");
									sb.Append("</Replies>");
								}
							}
							sb.Append("</Reply>");
						}

						sb.Append("</entry>");
					}

					sb.Append("</MicroMessage>");
					_Doc.InnerXml = sb.ToString();
				}
			}
			catch (Exception Ex)
			{
				// A failure while building leaves _Doc as it was and keeps the message in _Error;
				// the finally block still marks CreateXml as called.
				_Error = Ex.Message;
			}
			finally
			{
				HasCalledCreateXml = true;
			}
		}

		/// <summary>
		/// XmlDoc - XmlDoc used to read / write
		/// to internal XmlDocument. Read is requested xml, Write overwrites current
		/// Xml document. Used, for example if you want to use CLL to read xml from
		/// some CMS location, manipulate it and then rewrite it ala this setter.
		/// </summary>
		public override XmlDocument XmlDoc
		{
			get
			{
				// In the designer an empty document is loaded from empty.xml, so designer tools
				// have XML to work with.
				if (DesignTime == true)
				{
					if (_Doc.InnerXml.Trim().Length == 0)
						_Doc.Load(Connection.GetApplicationPath() + "/empty.xml");
				}
				else
				{
					CreateXml();
				}
				return _Doc;
			}
			set
			{
				// Assigning a document marks the control dirty. Because the document is non-empty,
				// CreateXml then keeps it instead of rebuilding.
				SetDirty();
				_Doc = value;
			}
		}
		#endregion CreateXml

		private string GetDefaultDisplayString()
		{
			StringBuilder buffer = new StringBuilder();

			string groupName = string.Empty;
			this.IsFullTextSearchInstalled = Connection.IsFullTextSearchInstalled();
			// The input area (tabs, post box and search box) appears only for a logged-in user
			// viewing their own messages in a mode other than Message.
			if (Connection.api.UserId > 0 && Jallavik.Cms.Common.EkEnumeration.MicroMessageMode.Message != this.Mode && this.ObjectID == Connection.api.UserId)
			{
				buffer.AppendLine();
				buffer.AppendLine("<div class=\"EkMicroMessageTabs\">");


				if (Jallavik.Cms.Common.EkEnumeration.MicroMessageMode.Friends == this.Mode)
				{
					groupName = Connection.api.EkMsgRef.GetMessage("lbl friends");
				}
				else if (Jallavik.Cms.Common.EkEnumeration.MicroMessageMode.TimeLine == this.Mode)
				{
					groupName = Connection.api.EkMsgRef.GetMessage("generic timeline");
				}
				else
				{
					groupName = Connection.api.EkMsgRef.GetMessage("generic user");
				}
				// Tabs appear only with full-text search. The active tab follows searchTab, and
				// the general tab reloads page 1 of the normal list from the search view.
				if (this.IsFullTextSearchInstalled)//If Full Text Search Installed
				{
					buffer.AppendLine("<ul class=\"EkMicroMessagetabs\">");
					if (searchTab)
					{
						buffer.AppendLine("<li id=\"dvGeneralTab" + this.ClientID + "\" ><a href=\"#\" alt=\"" + groupName + "\"  onclick=\"_LoadMicroMessageList" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmcurrentpage=1');return false;\">" + groupName + "</a></li>");
						buffer.AppendLine("<li id=\"dvSearchTab" + this.ClientID + "\" class=\"active\"><a href=\"#\" class=\"active\" alt=\"" + Connection.api.EkMsgRef.GetMessage("generic search") + "\" onclick=\"return Jallavik.MicroMessage.ShowSearch('" + this.ClientID + "','Search');\">" + Connection.api.EkMsgRef.GetMessage("generic search") + "</a></li>");
					}
					else
					{
						buffer.AppendLine("<li id=\"dvGeneralTab" + this.ClientID + "\" class=\"active\"><a href=\"#\" alt=\"" + groupName + "\" class=\"active\" onclick=\"return Jallavik.MicroMessage.ShowSearch('" + this.ClientID + "','NonSearch');\">" + groupName + "</a></li>");
						buffer.AppendLine("<li id=\"dvSearchTab" + this.ClientID + "\"><a href=\"#\" alt=\"" + Connection.api.EkMsgRef.GetMessage("generic search") + "\" onclick=\"return Jallavik.MicroMessage.ShowSearch('" + this.ClientID + "','Search');return false;\">" + Connection.api.EkMsgRef.GetMessage("generic search") + "</a></li>");
					}
					buffer.AppendLine("</ul>");
				}
				buffer.AppendLine("</div>");
				buffer.AppendLine("<div class=\"EkMicroMessageInput\">");
				// AddComment and AddSearch both render; which panel is hidden depends on whether
				// search results were loaded.
				buffer.AppendLine(this.AddComment());
				if (IsFullTextSearchInstalled)
				{
					buffer.AppendLine(this.AddSearch());
				}
				buffer.AppendLine("</div>");
				buffer.AppendLine();
			}
			// Anonymous viewers see the list only in TimeLine mode. In every other case this
			// method returns only the input area or an empty string.
			if (Connection.api.UserId > 0 || Jallavik.Cms.Common.EkEnumeration.MicroMessageMode.TimeLine == this.Mode)
			{
				buffer.AppendLine("<div id=\"EkMicroMessageDisplay" + this.ClientID + "\" name =\"EkMicroMessageDisplay" + this.ClientID + "\" class=\"EkMicroMessageDisplay\">");
				if (searchTab)
				{
					// Search mode shows a no-results note for an empty result list, then renders
					// the search list in place of the normal data.
					if (_searchMicroMessage.Count == 0)
					{
						buffer.AppendLine("<div class=\"MicroMessageNoSearchResults\">" + Connection.api.EkMsgRef.GetMessage("generic no search results found") + "</div>");
					}
					_microMsgData = _searchMicroMessage;
				}
				if (_microMsgData.Count != 0)
				{
					buffer.AppendLine("<ul>");
					buffer.AppendLine();
					foreach (MicroMessageData item in _microMsgData)
					{
						if (item != null)
						{
							buffer.AppendLine("<li class=\"ekMicroMessage\">");

							buffer.AppendLine();
							buffer.AppendLine("<a name=\"MicroMessage_" + item.Id + "\" id=\"MicroMessage_" + item.Id + "\" ></a>");
							buffer.AppendLine();
							buffer.AppendLine(this.AddMessage(item, null));

							if (item.HasReplies == true)
							{

								// The message whose replies are loaded gets a "close replies"
								// link; every other message gets an "open replies" link that
								// fetches them.
								if (item.Id == messageId && _replyMicroMessage != null)
								{
									buffer.AppendLine("<a class=\"ekMicroMsgCloseReplies\" href=\"#\" alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl replies") + "\" onclick=\"_CloseReplyMessages" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=closereplymessage&amp;searchTab" + this.ClientID + "=" + this.searchTab.ToString() + "&amp;__ecmid=" + item.Id + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("lbl replies") + " (" + item.ReplyCount + ")</a>");
								}
								else
								{
									buffer.AppendLine("<a class=\"ekMicroMsgOpenReplies\" href=\"#MicroMessage_" + item.Id + "\" alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl replies") + "\" onclick=\"_GetReplyMessages" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=getreplymessage&amp;searchTab" + this.ClientID + "=" + this.searchTab.ToString() + "&amp;__ecmid=" + item.Id + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("lbl replies") + " (" + item.ReplyCount + ")</a>");
									if (replySuccess && item.Id == messageId)
									{
										buffer.AppendLine("<div class=\"ekReplySuccess\">" + Connection.api.EkMsgRef.GetMessage("msg reply success") + "</div>");
									}
								}

								buffer.AppendLine("<ul class=\"ekMicroMsgReplyText\">");
								if (_replyMicroMessage != null)
								{
									foreach (MicroMessageData reply in _replyMicroMessage)
									{
										if (reply != null)
										{
											// The loaded replies belong to a single message, so
											// they are written only under that message.
											if (item.Id == messageId)
											{
												buffer.AppendLine("<li class=\"ekMicroMessageReplies\">");
												buffer.AppendLine(this.AddMessage(reply, item));
												buffer.AppendLine("</li>");
											}
										}
									}
								}
								buffer.AppendLine("</ul>");
							}

							// Closes the "message" div that AddMessage opens and leaves open.
							buffer.AppendLine("</div>");
							buffer.AppendLine("</li>");

							buffer.AppendLine();
						}
					}
					buffer.AppendLine("</ul>");
					buffer.AppendLine();
				}
				buffer.AppendLine("</div>");
			}

			return buffer.ToString();
		}

		private string AddMessage(MicroMessageData item, MicroMessageData parentitem)
		{
			StringBuilder itemBuffer = new StringBuilder();

			itemBuffer.AppendLine("<div class=\"avatar\">");
			itemBuffer.AppendLine();

			// Messages without an avatar get the default member image from the application path.
			if (item.UserAvatar == string.Empty)
			{
				this.avatarPath = Connection.GetApplicationPath() + "images/application/member_default.gif";
			}
			else
			{
				this.avatarPath = item.UserAvatar;
			}
			// Link target order: TemplateUserProfile, then the user's URL alias, then the workarea
			// profile template; if none applies, the avatar is shown without a link.
			if (TemplateUserProfile != null && TemplateUserProfile.Length > 0)
			{
				itemBuffer.AppendLine("<a href=\"" + Connection.api.SitePath + TemplateUserProfile + GetProfileParamName(TemplateUserProfile) + "=" + item.UserId + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\"><img alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\" class=\"avatar\" src=\"" + this.avatarPath + "\" /></a>");
			}
			else if (GetUserAlias(item.UserId) != string.Empty)
			{
				string alias = GetUserAlias(item.UserId);
				itemBuffer.Append("<a href=\"" + Connection.api.SitePath + alias + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\"><img alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\" class=\"avatar\" src=\"" + this.avatarPath + "\" /></a>");
			}
			else if (workareaProfileTemplate != string.Empty)
			{
				itemBuffer.Append("<a href=\"" + Connection.api.SitePath + workareaProfileTemplate + GetProfileParamName(workareaProfileTemplate) + "=" + item.UserId + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\"><img alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\" class=\"avatar\" src=\"" + this.avatarPath + "\" /></a>");
			}
			else
			{
				itemBuffer.AppendLine("<img alt=\"" + Connection.api.EkMsgRef.GetMessage("lbl avatar") + "\"class=\"avatar\" src=\"" + this.avatarPath + "\" />");
			}

			itemBuffer.AppendLine();
			itemBuffer.AppendLine("</div>");
			itemBuffer.AppendLine();
			itemBuffer.AppendLine("<div class=\"message\">");
			itemBuffer.AppendLine();

			// The reply text is taken from the raw message, with newlines turned into <br />,
			// before link conversion below rewrites item.MessageText in place.
			CommentForReply = item.MessageText.Replace("\n", "<br />").Replace("\r", "");
			CommentForReply = JS.EscapeAndEncode(CommentForReply);

			item.MessageText = this.ConvertURLs(item.MessageText);

			// Name fallback: display name, then user name, then first and last name; each is
			// HTML-encoded.
			if (item.DisplayName == string.Empty)
			{
				if (item.UserName == string.Empty)
				{
					this.username = HttpUtility.HtmlEncode(item.UserFirstName + " " + item.UserLastname);
				}
				else
				{
					this.username = HttpUtility.HtmlEncode(item.UserName);
				}
			}
			else
			{
				this.username = HttpUtility.HtmlEncode(item.DisplayName);
			}

			itemBuffer.AppendLine("<p class=\"body\">");
			itemBuffer.AppendLine("<span class=\"username\">");

			if (TemplateUserProfile != null && TemplateUserProfile.Length > 0)
			{
				itemBuffer.AppendLine("<a href=\"" + Connection.api.SitePath + TemplateUserProfile + GetProfileParamName(TemplateUserProfile) + "=" + item.UserId + "\">" + this.username + "</a>");
			}
			else if (GetUserAlias(item.UserId) != string.Empty)
			{
				string alias = GetUserAlias(item.UserId);
				itemBuffer.Append("<a href=\"" + Connection.api.SitePath + alias + "\">" + this.username + "</a>");
			}
			else if (workareaProfileTemplate != string.Empty)
			{
				itemBuffer.Append("<a href=\"" + Connection.api.SitePath + workareaProfileTemplate + GetProfileParamName(workareaProfileTemplate) + "=" + item.UserId + "\">" + this.username + "</a>");
			}
			else
			{
				itemBuffer.AppendLine(this.username);
			}
			itemBuffer.AppendLine("<span class=\"colon\">:</span>");
			itemBuffer.AppendLine("</span>");
			itemBuffer.AppendLine();
			// Newlines become <br /> tags and carriage returns are dropped, so both line-break
			// styles display the same way.
			itemBuffer.AppendLine(item.MessageText.Replace("\n", "<br />").Replace("\r", ""));
			itemBuffer.AppendLine("</p>");
			itemBuffer.AppendLine("<div class=\"metaData\">");
			itemBuffer.AppendLine();
			itemBuffer.AppendLine("<span class=\"time\">");

			// With TemplateMessage set, the relative time links to that page, with the message id
			// in the ProfileParamName parameter.
			if (TemplateMessage != null && TemplateMessage.Length > 0)
			{
				itemBuffer.AppendLine("<a href=\"" + Connection.api.SitePath + TemplateMessage + GetProfileParamName(TemplateMessage) + "=" + item.Id + "\">" + item.TimeLapse + "</a>");
			}
			else
			{
				itemBuffer.AppendLine(item.TimeLapse);
			}

			itemBuffer.AppendLine("</span>");
			itemBuffer.AppendLine();
			itemBuffer.AppendLine("</div>");
			itemBuffer.AppendLine();
			itemBuffer.AppendLine("<ul class=\"commands\">");

			// Delete is offered for the viewer's own messages or those flagged deletable, and
			// never in search view. Replies carry their parent id so the handler can reload that
			// parent's reply list.
			if (item.UserId == Connection.api.UserId || item.AllowDelete == true)
			{
				if (!searchTab)
				{
					if (parentitem != null)
					{
						itemBuffer.AppendLine("<li class=\"ekDeleteMessage\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("generic delete message") + "\" href=\"#\" onclick=\"_DeleteMicroMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=deletemessage&amp;__ecmid=" + item.Id + "&amp;__parentmessageid=" + parentitem.Id + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("generic delete title") + "</a></li>");
					}
					else
					{
						itemBuffer.AppendLine("<li class=\"ekDeleteMessage\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("generic delete message") + "\" href=\"#\" onclick=\"_DeleteMicroMessageEntry" + this.ClientID + "(IAjax.getArguements(),'control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=deletemessage&amp;__ecmid=" + item.Id + "' );return false;\">" + Connection.api.EkMsgRef.GetMessage("generic delete title") + "</a></li>");
					}
				}
			}
			if (Connection.api.UserId != 0)
			{
				// Reply is offered only for top-level messages. The client call receives the
				// escaped message text, the search state and the search text, so a reply made from
				// search view returns to the same results.
				if (parentitem == null && item.ParentMessageId == 0)
				{
					itemBuffer.AppendLine("<li class=\"ekReplyMessage\"><a title=\"" + Connection.api.EkMsgRef.GetMessage("lbl reply") + "\" href=\"#\"  onclick=\"return Jallavik.MicroMessage.SetReply('" + this.ClientID + "'," + item.Id + ",'" + this.CommentForReply + "','" + this.searchTab.ToString() + "','" + Jallavik.Cms.API.JS.EscapeAndEncode(this.SearchText) + "');\">" + Connection.api.EkMsgRef.GetMessage("lbl reply") + "</a></li>");
				}
				else if ( parentitem == null && searchTab && (item.ParentMessageId != 0) && TemplateMessage != null && TemplateMessage.Length > 0)
				{
					itemBuffer.AppendLine("<li class=\"ekReplyToMessageText\">" + Connection.api.EkMsgRef.GetMessage("lbl in reply to") + " <a title=\"" + Connection.api.EkMsgRef.GetMessage("lbl in reply to") + " " + Connection.api.EkMsgRef.GetMessage("generic message") + "\" href=\"" + Connection.api.SitePath + TemplateMessage + GetProfileParamName(TemplateMessage) + "=" + item.ParentMessageId + "\">" + Connection.api.EkMsgRef.GetMessage("generic message") + "</a></li>");
				}
			}
			itemBuffer.AppendLine("</ul>");

			return itemBuffer.ToString();
		}

		private string AddComment()
		{
			StringBuilder builder = new StringBuilder();

			// The post box is hidden when search results are loaded, so the search panel shows in
			// its place.
			if (_searchMicroMessage == null)
			{
				builder.AppendLine("<div id=\"EkMicroMessageInput" + this.ClientID + "\" name=\"EkMicroMessageInput" + this.ClientID + "\" class=\"AddComment\">");
			}
			else
			{
				builder.AppendLine("<div id=\"EkMicroMessageInput" + this.ClientID + "\" name=\"EkMicroMessageInput" + this.ClientID + "\" style=\"display: none;\" class=\"AddComment\">");
			}
			builder.AppendLine("<div class=\"userInput\">");
			// The textarea id ends with ClientID, matching the name _ValidateMsg reads and the key
			// RaiseCallbackEvent looks up.
			builder.AppendLine("  <textarea id=\"ContributionText" + this.ClientID + "\" autocomplete=\"off\" name=\"ContributionText" + this.ClientID + "\" class=\"ContributionText\" maxlength=\"2000\" rows=\"0\" cols=\"0\"></textarea>");
			builder.AppendLine("  <h6>" + Connection.api.EkMsgRef.GetMessage("generic max character") + "</h6>");
			builder.AppendLine("</div>");
			builder.AppendLine("<input type=\"button\" id=\"UpdateBtn" + this.ClientID + "\" value=\"" + Connection.api.EkMsgRef.GetMessage("lbl updatestatus") + "\" onclick=\" _ValidateMsg('" + this.ClientID + "','control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=savemicromessage');return false;\" />");
			builder.AppendLine("</div>");

			builder.AppendLine();

			return builder.ToString();
		}

		private string AddSearch()
		{
			StringBuilder builder = new StringBuilder();

			// The opposite of AddComment: hidden until search results exist. The last search text
			// is written back, encoded, into the box.
			if (_searchMicroMessage == null)
			{
				builder.AppendLine("<div id=\"EkMicroMessageSearch" + this.ClientID + "\" name=\"EkMicroMessageSearch" + this.ClientID + "\"  style=\"display: none;\" class=\"MicroMessageSearch\">");
			}
			else
			{
				builder.AppendLine("<div id=\"EkMicroMessageSearch" + this.ClientID + "\" name=\"EkMicroMessageSearch" + this.ClientID + "\"  class=\"MicroMessageSearch\">");
			}

			builder.AppendLine("<div class=\"userSearch\">");
			// Pressing Enter in the search box clicks the search button, so the search goes
			// through _ValidateSearchMsg.
			builder.AppendLine("  <textarea id=\"SearchText" + this.ClientID + "\" autocomplete=\"off\" name=\"SearchText" + this.ClientID + "\" class=\"ContributionText\" maxlength=\"2000\"  rows=\"0\" cols=\"0\" onKeyDown=\"if(event.keyCode ==13) document.getElementById('SearchBtn" + this.ClientID + "').click()\" >" + HttpUtility.HtmlEncode(this.SearchText) + "</textarea>");
			builder.AppendLine("</div>");
			builder.AppendLine("<input type=\"button\" id=\"SearchBtn" + this.ClientID + "\" value=\"" + Connection.api.EkMsgRef.GetMessage("generic search") + "\" onclick=\" _ValidateSearchMsg('" + this.ClientID + "','control=" + this.ClientID + "&amp;__ecmmsgaction" + this.ClientID + "=searchmicromessage');return false;\" />");
			builder.AppendLine("</div>");

			return builder.ToString();
		}

		private string Paging()
		{
			StringBuilder builder = new StringBuilder();

			// Zero values become 1, so an empty result reads "page 1 of 1"; the total is corrected
			// on _Page itself, which later page-link code also reads.
			if (_currentPage == 0)
			{
				_currentPage = 1;
			}
			if (_Page.TotalPages == 0)
			{
				_Page.TotalPages = 1;
			}

			builder.AppendLine("<h4>" + Connection.api.EkMsgRef.GetMessage("page lbl") + "&nbsp;" + _currentPage + "&nbsp;" + Connection.api.EkMsgRef.GetMessage("lbl of") + "&nbsp;" + _Page.TotalPages + "</h4>");

			return builder.ToString();
		}

		private string GetProfileParamName(string profileUrl)
		{
			string param = string.Empty;
			// Chooses the separator from the template: "profile.aspx" with "id" gives
			// "profile.aspx?id=", and "profile.aspx?a=1" gives "profile.aspx?a=1&id=".
			if (profileUrl.Contains("?"))
			{
				param = "&" + ProfileParamName;
			}
			else
			{
				param = "?" + ProfileParamName;
			}
			return param;
		}

		private string GetMsg(string resourcestring, string dfltstring)
		{
			// The designer has no message resources, so the supplied default text is returned
			// there.
			if (DesignTime)
			{
				return dfltstring;
			}
			return Connection.api.EkMsgRef.GetMessage(resourcestring);
		}
		private string SetPageIndex(int pageIndex)
		{
			// Writes the page index held in the field into the hidden input the client functions
			// read.
			return "<input type=\"hidden\" id=\"" + this.ClientID + "_pageindex\" value=\"" + this.pageindex + "\" />";
		}


		private void GetSearchResults(string searchText)
		{
			// Search uses its own PagingInfo, sized by MaxSearchResults. It replaces _Page, so
			// BuildOutput's page links reflect the search totals.
			_Page = new PagingInfo();
			_Page.CurrentPage = pageindex;
			_Page.RecordsPerPage = this.MaxSearchResults;

			if (searchText != string.Empty)
			{
				_searchMicroMessage = Connection.GetSearchList(_Page, searchText);
				// The text is kept for AddSearch to redisplay and for reply links to send back.
				this.SearchText = string.Empty;
                this.SearchText = searchText;
				if (_Page.TotalPages > 1)
					this.EnableSearchPaging = true;
			}
			else
			{
				// An empty query gives an empty list rather than null, which still switches the
				// view into search mode with the no-results note.
				_searchMicroMessage = new List<Jallavik.Cms.MicroMessageData>();
			}
		}

		private string GetUserAlias(long userId)
		{
			string alias = "";

			AliasSettings aliasSettings = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasSettingsManager().Get();

			// An alias is looked up only when both URL aliasing and user aliasing are on;
			// otherwise, or with no alias found, the result is empty.
			if (aliasSettings.IsAliasingEnabled && aliasSettings.IsUserAliasingEnabled)
			{
				AliasData alias1 = new Jallavik.Cms.Framework.Settings.UrlAliasing.AliasManager().GetAlias(userId, 0, Jallavik.Cms.Common.EkEnumeration.TargetType.User);
				if (alias1 != null && !string.IsNullOrEmpty(alias1.Alias))
				{
					alias = alias1.Alias;
				}
			}
			return alias;
		}

		public string GetCallbackResult()
		{
			// Error markup set during the callback is returned in front of the encoded output.
			return this._Error + this._callbackresult;
		}
		public void RaiseCallbackEvent(string eventArgs)
		{
			_callbackresult = "";
			PostBackData = new NameValueCollection();
			// The client sends form values and context as one query string; the keys carry the
			// ClientID suffix so several controls can share a page.
			PostBackData = HttpUtility.ParseQueryString(eventArgs);
			string newText = string.Empty;
			string searchString = string.Empty;
			bool spamFlag = false;

			if (PostBackData["ContributionText" + this.ClientID] != null)
			{
				newText = PostBackData["ContributionText" + this.ClientID];
			}
			// Reply text takes precedence over post text when both arrive.
			if (PostBackData["ReplyContributionText" + this.ClientID] != null)
			{
				newText = PostBackData["ReplyContributionText" + this.ClientID];
			}
			// A search term is read only when no message text was sent, so a post or reply is
			// never mistaken for a search.
			if (PostBackData["SearchText" + this.ClientID] != null && newText == string.Empty)
			{
				searchString = PostBackData["SearchText" + this.ClientID];
			}
			if (PostBackData["searchTab" + this.ClientID] != null)
			{
				// Matches the "True" that bool.ToString writes into the reply links.
				if (PostBackData["searchTab" + this.ClientID] == "True")
				{
					searchTab = true;
				}
				else
				{
					searchTab = false;
				}
			}

			//Remove multiple spaces
			Regex oRegex = new Regex(@"\x20+");
			// Runs of spaces collapse to one and the text is trimmed. Spaces after newlines are
			// removed, and then repeated line breaks are merged. For example, "hi
			// there\r\n\r\nbye" becomes "hi there\r\nbye" outside Firefox.
			newText = oRegex.Replace(newText, " ").Trim();
			newText = newText.Replace("\n ", "\n");
			//Collapse repeated line breaks
			if(System.Web.HttpContext.Current.Request.Browser.Type.ToLower().IndexOf("firefox") != -1)
			{
				Regex regx = new Regex(@"(\n)+");
				newText = regx.Replace(newText, "\n");
			}
			else
			{
				Regex regx = new Regex(@"(\r\n)+");
				newText = regx.Replace(newText, "\r\n");
			}
			
			if (searchString != string.Empty)
			{
				searchString = oRegex.Replace(searchString, " ").Trim();
				searchString = Jallavik.Cms.Common.EkFunctions.RemoveHTML(searchString);
			}

			MicroMessageData microMessageText = new MicroMessageData();
			// HTML is removed from posts and from search terms before they are used.
			newText = Jallavik.Cms.Common.EkFunctions.RemoveHTML(newText);

			microMessageText.MessageText = newText;
			microMessageText.UserId = Connection.api.UserId;

			// A missing page argument converts to zero. Paging later shows that as page 1.
			_currentPage = Convert.ToInt32(PostBackData["__ecmcurrentpage"]);
			this.pageindex = _currentPage;
			// This local holds the target id from __ecmid; the field this.messageId is set
			// separately and means the message whose replies are open.
			long messageId = Convert.ToInt64(PostBackData["__ecmid"]);
			string action = PostBackData["__ecmmsgaction" + this.ClientID];
			// Forces Fill to rebuild even though this is a callback.
			this._ExecuteFillOnCallBack = true;

			if (PostBackData["messageId"] != null)
			{
				// A parent id is attached only for replies; other actions ignore the messageId
				// argument here.
				if (action == "replymessage")
				{
					microMessageText.ParentMessageId = Convert.ToInt64(PostBackData["messageId"]);
				}
			}

			// Requests without text skip the spam check, so delete, search and reply browsing are
			// never flagged. A Custom check with text requires CustomSpamMethod to have been
			// called first.
			if (microMessageText.MessageText != string.Empty)
			{
				if (SpamControlType == EkEnumeration.MicroMessageSpamControlType.Custom)
				{
					spamFlag = _CustomSpamControlHandler(microMessageText);
				}
				else
				{
					spamFlag = Connection.IsMicroMessageSpam(SpamControlType, SpamTimeSpan, microMessageText);
				}
			}

			if (!spamFlag)
			{
				switch (action)
				{
					case "savemicromessage":
						// Anonymous posts are rejected with localized error markup; errors from
						// the save call are also returned as markup instead of being thrown.
						if (Connection.api.UserId == 0)
						{
							this._Error = "<div class=\"ekCommentError\">" + Connection.api.EkMsgRef.GetMessage("login to add comments msg") + "</div>";
						}
						else
						{
							try
							{
								Connection.AddMicroMessage(microMessageText);
							}
							catch (Exception ex)
							{
								this._Error = "<div class=\"ekCommentError\">" + ex.Message.ToString() + "</div>";
							}
						}
						break;
					case "deletemessage":

						if (PostBackData["__parentmessageid"] != null)
						{
							// When a reply is deleted, the parent becomes the message with open
							// replies. Its reply list is reloaded after the delete, so the view
							// stays expanded.
							this.messageId = Convert.ToInt64(PostBackData["__parentmessageid"]);
							Connection.DeleteMicroMessage(messageId);
							this._replyMicroMessage = Connection.GetMicroMessageReplyList(this.messageId);
						}
						else
						{
							Connection.DeleteMicroMessage(messageId);
						}

						hdnPageIndex = SetPageIndex(this.pageindex);
						break;
					case "replymessage":
						try
						{
							// The reply goes to the message in the messageId field. On success the
							// built-in view shows the reply note beside that message, and in
							// search view the results are fetched again.
							this.messageId = Convert.ToInt64(PostBackData["messageId"]);
							Connection.AddMicroMessageReply(this.messageId, microMessageText.MessageText);
							replySuccess = true;
							if (searchTab)
							{
								GetSearchResults(PostBackData["SearchText" + this.ClientID]);
							}
						}
						catch (Exception ex)
						{
							this._Error = "<div class=\"ekCommentError\">" + ex.Message.ToString() + "</div>";
						}

						hdnPageIndex = SetPageIndex(this.pageindex);
						break;
					case "getreplymessage":
						try
						{
							// Loads the replies and records which message they belong to, so
							// rendering shows them open under that message.
							_replyMicroMessage = Connection.GetMicroMessageReplyList(messageId);
							this.messageId = messageId;
							if (searchTab)
							{
								GetSearchResults(searchString);
							}
						}
						catch (Exception ex)
						{
							this._Error = "<div class=\"ekCommentError\">" + ex.Message.ToString() + "</div>";
						}

						hdnPageIndex = SetPageIndex(this.pageindex);
						break;
					case "closereplymessage":
						try
						{
							// Closing only leaves the reply list unloaded, which makes every
							// message show the open link again; search results are reloaded so
							// search view stays in place.
							if (searchTab)
							{
								GetSearchResults(searchString);
							}
						}
						catch (Exception ex)
						{
							this._Error = "<div class=\"ekCommentError\">" + ex.Message.ToString() + "</div>";
						}

						hdnPageIndex = SetPageIndex(this.pageindex);
						break;
					case "searchmicromessage":
						try
						{
							GetSearchResults(searchString);
							// The flag is set after the search so the rebuilt output shows the
							// search tab and panel.
							searchTab = true;

						}
						catch (Exception ex)
						{
							this._Error = "<div class=\"ekCommentError\">" + ex.Message.ToString() + "</div>";
						}

						hdnPageIndex = SetPageIndex(this.pageindex);
						break;
					default:
						hdnPageIndex = SetPageIndex(this.pageindex);
						break;
				}
			}
			else
			{
				// Flagged messages are not saved. The fixed error is returned, and search view is
				// refilled so the client keeps its results.
				this._Error = "<div class=\"ekCommentError\">This Message is flagged for Spam.</div>";
				if (searchTab)
				{
					GetSearchResults(PostBackData["SearchText" + this.ClientID]);
				}
			}

			Fill();

			// An empty page, for example after deleting the only message on page 3, steps back one
			// page. Clearing the list and Text makes Fill fetch and build page 2.
			if (_microMsgData.Count < 1)
			{
				eventArgs = eventArgs.Replace("__ecmcurrentpage=" + Convert.ToString(_currentPage), "__ecmcurrentpage=" + Convert.ToString(_currentPage - 1));
				PostBackData = HttpUtility.ParseQueryString(eventArgs);
				if (this.pageindex > 1)
				{
					this.pageindex--;
					this._currentPage--;
					this._microMsgData = null;
					this.Text = "";
					Fill();
				}
			}

			// The output and the hidden page index are URL-encoded for the client-side display
			// handler.
			this._callbackresult = Markup.UrlEncode(this.Text) + Markup.UrlEncode(this.hdnPageIndex);
			this.callbackwrap = false;

		}
		public void CustomSpamMethod(CustomSpamControlHandler MethodAddress)
		{
			// Registers the host's spam check, which RaiseCallbackEvent calls when SpamControlType
			// is Custom.
			_CustomSpamControlHandler = MethodAddress;
		}
		#endregion
	}
}
