/*
 * Shows a document workspace, held as a taxonomy, for either a user or a group, on top of the
 * Directory control. The id to load comes from DefaultObjectID, or from the query-string key named
 * by DynamicParameter when that is set. OnInit fixes several base settings and registers scripts
 * and styles. Fill calls ReadAll, which works out the workspace taxonomy id, loads it through
 * Connection, caches it and passes display settings to the base class before BuildOutput. Setters
 * that change the target mark the control dirty, so the next Fill reloads.
 */
using System;
using System.Web;

using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

using System.ComponentModel;
using System.IO;
using System.Text.RegularExpressions;
using Jallavik.Cms;
using Jallavik.Cms.API;
using Jallavik.Cms.Common;
using Newtonsoft.Json;

namespace Jallavik.Cms.Controls
{
	[ToolboxData("<{0}:CommunityDocuments runat=server></{0}:CommunityDocuments>"), DefaultProperty("DefaultObjectID")]
	public class CommunityDocuments : Directory
	{
		/// <summary>
		/// Backing value for DefaultObjectID; 0 means unset, and at run time GetUserID replaces 0
		/// with the current user's id.
		/// </summary>
		protected long _ObjectID = 0;
		protected long _DefaultGroupID;
		protected long _userid = 0;
		protected string m_Stylesheet = "User Default";
		protected CommunityDocumentsObjectType _ObjectType;
		/// <summary>
		/// These three values are copied into the base class's dynamic content fields at the end of
		/// ReadAll.
		/// </summary>
		private string m_DynamicContentTemplate = "";
		private int m_DynamicContentBoxWidth = 790;
		private int m_DynamicContentBoxHeight = 520;
		/// <summary>
		/// Used only to build the design-time placeholder text in ReadAll.
		/// </summary>
		private string _ControlName = "Community Documents";
		public CommunityDocuments()
			: base()
		{
			// The member menu is switched on here and stays on, because the MemberMenuActive
			// setter ignores the value it is given.
			IncludeIcons = true;
			MemberMenuActive = true;
		}

		[
		Description("Specify the style sheet relative or absolute. Leave blank for default."),
		Category("Jallavik"),
		Bindable(true),
		TypeConverter(typeof(CssTypeConverter)),
		DefaultValue("None - Use Default")
		]
		public string Stylesheet
		{
			get
			{
				return m_Stylesheet;
			}
			set
			{
				m_Stylesheet = value;
			}
		}

		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(0),
		Description("Gets or sets the default object ID for this control. This is the object ID that will be shown if the DynamicParameter property does not get a value.")
		]
		public long DefaultObjectID
		{
			get
			{
				return (_ObjectID);
			}
			set
			{
				// Only a real change marks the control dirty, so setting the same id again does
				// not force a reload.
				if (_ObjectID != value)
				{
					_ObjectID = value;
					SetDirty();
					DesignTimeFill();
				}
			}
		}
		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(790),
		Description("Get or sets the width of dynamic content box. Value should be enter in pixels.")
		]
		public int DynamicContentBoxWidth
		{
			get
			{
				return m_DynamicContentBoxWidth;
			}
			set
			{
				m_DynamicContentBoxWidth = value;
			}
		}
		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(520),
		Description("Get or sets the height of dynamic content box. Value should be in pixels.")
		]
		public int DynamicContentBoxHeight
		{
			get
			{
				return (m_DynamicContentBoxHeight);
			}
			set
			{
				m_DynamicContentBoxHeight = value;
			}
		}

		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(""),
		Description("Get or sets the template of dynamic content. Leave blank to use dynamic box.")
		]
		public string DynamicContentTemplate
		{
			get
			{
				return m_DynamicContentTemplate;
			}
			set
			{
				CheckForSpecialChars("DynamicContentTemplate", value);
				m_DynamicContentTemplate = value;
			}
		}
		[
		Bindable(true),
		Category("Jallavik"),
		DefaultValue(CommunityDocumentsObjectType.User),
		Description("Select the type of object with which this control is associated.")
		]
		public CommunityDocumentsObjectType ObjectType
		{
			get
			{
				return (_ObjectType);
			}
			set
			{
				// Changing the type switches ReadAll between the group branch and the user branch
				// on the next Fill.
				if (_ObjectType != value)
				{
					SetDirty();
					_ObjectType = value;
					DesignTimeFill();
				}
			}
		}
		[
		Category("Jallavik"),
		Description("Inherited from Taxonomy Server Control."),
		Browsable(false)
		]
		public override long AddItemFolderId
		{
			get
			{
				return (base.AddItemFolderId);
			}
			set
			{
				base.AddItemFolderId = value;
			}
		}
		[
		Category("Jallavik"),
		Description("Inherited from Taxonomy Server Control."),
		Browsable(false)
		]
		public override bool MemberMenuActive
		{
			get
			{
				return (base.MemberMenuActive);
			}
			set
			{
				// Stores true whatever value is assigned, so the member menu can't be turned off.
				// The following overrides likewise pin EnableAjax, EnableSearch, Recursive,
				// ShowAllChecked and TaxonomyDepth to fixed values.
				base.MemberMenuActive = true;
			}
		}
		[
		Category("Jallavik"),
		Description("Inherited from Taxonomy Server Control."),
		Browsable(false)
		]
		public override bool EnableAjax
		{
			get
			{
				return (base.EnableAjax);
			}
			set
			{
				base.EnableAjax = true;
			}
		}
		[
		Category("Jallavik"),
		Description("Inherited from Taxonomy Server Control."),
		Browsable(false)
		]
		public override bool EnableSearch
		{
			get
			{
				return (base.EnableSearch);
			}
			set
			{
				base.EnableSearch = false;
			}
		}
		[
		Category("Jallavik"),
		Description("Inherited from Taxonomy Server Control."),
		Browsable(false)
		]
		public override bool Recursive
		{
			get
			{
				return (base.Recursive);
			}
			set
			{
				base.Recursive = true;
			}
		}
		[
		Category("Jallavik"),
		Description("Inherited from Taxonomy Server Control."),
		Browsable(false)
		]
		public override bool ShowAllChecked
		{
			get
			{
				return (base.ShowAllChecked);
			}
			set
			{
				base.ShowAllChecked = true;
			}
		}
		[
		Category("Jallavik"),
		Description("Inherited from Taxonomy Server Control."),
		Browsable(false)
		]
		public override int TaxonomyDepth
		{
			get
			{
				return (base.TaxonomyDepth);
			}
			set
			{
				base.TaxonomyDepth = 1;
			}
		}
		[
		Category("Jallavik"),
		Description("Inherited from Taxonomy Server Control."),
		Browsable(false)
		]
		public override long TaxonomyId
		{
			get
			{
				return base.TaxonomyId;
			}
			set
			{
				base.TaxonomyId = value;
			}
		}
		[Category("Jallavik"),
		Description("Inherited from Taxonomy Server Control."),
		Browsable(false)
		]
		public override bool SuppressWrapperTags
		{
			get
			{
				// Always reports false and never reads the base value.
				return false;
			}
			set
			{
				base.SuppressWrapperTags = false;
			}
		}

		protected long GetID()
		{
			// Picks the group id or the user id to match ObjectType; each property reruns its
			// lookup, including any query-string read.
			if (ObjectType == CommunityDocumentsObjectType.Group)
			{
				return GroupID;
			}
			else
			{
				return (UserID);
			}
		}
		protected long UserID
		{
			get
			{
				return (GetUserID());
			}
		}
		protected long GroupID
		{
			get
			{
				return (GetGroupID());
			}
		}
		protected bool Static
		{
			get
			{
				DynamicContentIDTypeConverter converter = new DynamicContentIDTypeConverter();
				TypeConverter.StandardValuesCollection staticContent = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());
				// True when DynamicParameter is blank or equals the converter's second standard
				// value; in that case the id comes from DefaultObjectID, not the query string.
				return staticContent[1].ToString() == DynamicParameter.Trim() || DynamicParameter.Trim() == string.Empty;
			}
		}
		protected long GetUserID()
		{
			if (!DesignTime)
			{
				// Assigning through the property, not the field, runs SetDirty and DesignTimeFill
				// whenever the current user id differs from 0.
				if (DefaultObjectID == 0)
				{
					DefaultObjectID = Connection.UserID();
				}
				if (!Static)
				{
					return GetDynamicID();
				}
				else
				{
					return DefaultObjectID;
				}
			}
			// At design time no query string or session is used, so the stored default is returned
			// as it is.
			return DefaultObjectID;
		}
		protected long GetGroupID()
		{
			if (!DesignTime)
			{
				if (!Static)
				{
					return GetDynamicID();
				}
				else
				{
					return DefaultObjectID;
				}
			}
			return DefaultObjectID;
		}

		protected long GetDynamicID()
		{
			try
			{
				// Falls back to DefaultObjectID when the key is missing. A value that is not a
				// number, such as "abc", makes Convert.ToInt64 throw; the catch below then returns
				// DefaultObjectID as well.
				if (Page.Request.QueryString[DynamicParameter] != null)
				{
					return (Convert.ToInt64((Page.Request.QueryString[DynamicParameter])));
				}
				else
				{
					return (DefaultObjectID);
				}
			}
			catch
			{
				return (DefaultObjectID);
			}
		}
		protected override void OnInit(EventArgs e)
		{
			// These base settings are forced before base.OnInit runs, so the Directory base class
			// starts up with them whatever the page markup sets.
			base.EnableSearch = false;
			base.EnableAjax = true;
			base.Recursive = true;
			base.ShowAllChecked = true;
			base.TaxonomyDepth = 1;
			ShowCount = true;
			if (RunTime)
			{
				this.RegisterJQueryScript();
				this.RegisterThickBoxScript();
				this.RegisterThickBoxCSS();
				this.RegisterDmsMenuCSS();
				this.RegisterDmsMenuScript();
				Jallavik.Cms.API.JS.RegisterJS(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJS);
				Jallavik.Cms.API.JS.RegisterJS(this, ((CommonApi)Connection.api).AppPath + "java/community/communitydocuments.js", "JallavikCommunityDocumentsJS");
				// "None" registers no stylesheet, "User Default" registers the managed community
				// documents CSS, and any other value is treated as a path.
				if (Stylesheet != "None")
				{
					if (Stylesheet != "User Default")
					{
						string css = ResolveUrl(Stylesheet);
						// Builds a registration key from the resolved URL by replacing "/", "\",
						// ":" and "?" with "_"; for example "/css/docs.css" becomes
						// "_css_docs.css".
						var cssKey = css.Replace("/", "_").Replace("\\", "_").Replace(":", "_").Replace("?", "_");
						// The stylesheet is registered only if the mapped file exists on disk, so
						// a wrong path adds no link and raises no error.
						if (System.IO.File.Exists(System.Web.HttpContext.Current.Server.MapPath(css)))
						{
							RegisterStylesheet(css, cssKey);
						}
					}
					else
					{
						RegisterStylesheet(Jallavik.Cms.API.Css.ManagedStyleSheet.JallavikCommunityDocumentsCSS);
					}
				}
			}
			base.OnInit(e);
		}


		public override void Fill()
		{
			// The data is read and the output rebuilt only when a property change marked the
			// control dirty and CallBackCheck passes; base.Fill runs in every case.
			if (Dirty && CallBackCheck())
			{
				_FillCount++;
				ReadAll();
				BuildOutput();
				SetClean();
			}
			base.Fill();
		}
		/// <summary>
		/// ReadAll Reads all the data from the database.
		///		If you have more than one table of data that you are reading,
		///		have this method call each or create your own method to read the data and call
		///		it here.
		/// </summary>
		protected override void ReadAll()
		{
			// When _type contains "photogallery" (case-insensitive), all of the workspace loading
			// is skipped and only base.ReadAll runs.
			if (_type.ToLower().IndexOf("photogallery") == -1)
			{
				if (!(Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.CommunityDocumentsControl, RunTime)))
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
				long TaxonomyCurrentId = 0;
				int _contentLanguage = Connection.ContentLanguage();

				// A language of -1 at run time falls back to the application's default content
				// language.
				if (_contentLanguage == -1 && !DesignTime)
				{
					_contentLanguage = ((CommonApi)Connection.api).DefaultContentLanguage;
				}

				if (ObjectType == CommunityDocumentsObjectType.Group)
				{
					Connection.GetGroupMemberStatus(GetGroupID());
					Jallavik.Cms.WorkSpaceGroupRequest TaxonomyRequestGroup = new Jallavik.Cms.WorkSpaceGroupRequest();
					TaxonomyRequestGroup.GroupId = GetGroupID();
					// A group id of 0 gives empty output instead of a lookup.
					if (TaxonomyRequestGroup.GroupId == 0)
					{
						Text = "";
						Dirty = false;
						return;
					}
					TaxonomyRequestGroup.Depth = 1;
					TaxonomyRequestGroup.IncludeItems = true;
					TaxonomyRequestGroup.TaxonomyLanguage = _contentLanguage;
					// With no TaxonomyId configured, the id is looked up by the path "\<user
					// id>\Workspace", and the result is stored in TaxonomyId.
					if (TaxonomyId == 0)
					{
						TaxonomyGroupId = GetGroupID();
						TaxonomyCurrentId = GetUserID();
						string groupworskspacepath = "\\" + GetUserID().ToString() + "\\" + "Workspace";
						TaxonomyId = Connection.GetTaxonomyIdByPath(groupworskspacepath, 2);

					}
					else
					{
						TaxonomyCurrentId = TaxonomyId;
					}
					if (RunTime && HttpContext.Current.Request.QueryString["__taxonomyid"] != null)
					{
						// A non-numeric __taxonomyid makes Convert.ToInt64 throw, and nothing in
						// this method catches it.
						long __taxonomyid = Convert.ToInt64(HttpContext.Current.Request.QueryString["__taxonomyid"]);
						if (__taxonomyid != TaxonomyCurrentId)
						{
							TaxonomyCurrentId = __taxonomyid;
						}
					}
					else
					{
						// TaxonomyId returns base.TaxonomyId, so this takes the id just resolved.
						// For example, if the path lookup gave 57, TaxonomyCurrentId becomes 57
						// here, replacing the value set above.
						TaxonomyCurrentId = base.TaxonomyId;
					}
					//If the taxonomy id is zero its not yea set the workspace.
					if (TaxonomyCurrentId == 0)
					{
						Text = string.Format(Connection.GetMessage("msg no group workspace"));
						Dirty = false;
						return;
					}
					_communityDocumentsObjcetType = CommunityDocumentsObjectType.Group;
					if (base.TaxonomyUserId == 0 && base.TaxonomyGroupId == 0)
					{
						Text = string.Format(Connection.GetMessage("msg no group workspace"));
						Dirty = false;
						return;
					}
					TaxonomyRequestGroup.TaxonomyLanguage = _contentLanguage;
					// On a callback the request is aimed at the folder chosen above; otherwise
					// GetWorkspaceGroupData is told true instead.
					if (CallBackCheck())
					{
						TaxonomyRequestGroup.TaxonomyId = TaxonomyCurrentId;
						GetWorkspaceGroupData(ref TaxonomyRequestGroup, false);
					}
					else
					{
						GetWorkspaceGroupData(ref TaxonomyRequestGroup, true);
					}
					TaxonomyRequestGroup.SortOrder = this.ItemSortOrder.ToString();
					TaxonomyRequestGroup.SortDirection = this.SortDirection.ToString();

					_taxonomydata = Connection.LoadTaxonomy(ref TaxonomyRequestGroup);
					if (_taxonomydata == null || _taxonomydata.TaxonomyId == 0)
					{
						// _communityDocumentsObjcetType was set to Group a few lines earlier, so
						// in this branch the group message is the one shown.
						if (_communityDocumentsObjcetType == CommunityDocumentsObjectType.Group)
						{
							Text = string.Format(Connection.GetMessage("msg no group workspace"), "");
						}
						else
						{
							Text = string.Format(Connection.GetMessage("msg no user workspace"), "");
						}
						Dirty = false;
						return;
					}
					// Paging totals come from the request object, which LoadTaxonomy receives by
					// ref.
					_totalPages = TaxonomyRequestGroup.TotalPages;
					_totalRecords = TaxonomyRequestGroup.RecordsAffected;
				}
				else // load user taxonomy
				{
					Jallavik.Cms.WorkSpaceUserRequest TaxonomyRequestUser = new Jallavik.Cms.WorkSpaceUserRequest();
					// TaxonomyUserId is set from the resolved user id, so the check further down
					// against zero user and group ids fails only when that id is 0.
					TaxonomyRequestUser.UserId = GetUserID();
					TaxonomyRequestUser.Depth = 1;
					TaxonomyRequestUser.IncludeItems = true;
					TaxonomyRequestUser.TaxonomyLanguage = _contentLanguage;
					TaxonomyUserId = TaxonomyRequestUser.UserId;
					if (TaxonomyId == 0)
					{
						TaxonomyCurrentId = GetUserID();
						string workspacepath = string.Empty;
						workspacepath = "\\" + GetUserID().ToString() + "\\" + "Workspace";
						TaxonomyId = Connection.GetTaxonomyIdByPath(workspacepath, 1);
					}
					else
					{
						TaxonomyCurrentId = TaxonomyId;
					}
					if (RunTime && HttpContext.Current.Request.QueryString["__taxonomyid"] != null)
					{
						long __taxonomyid = Convert.ToInt64(HttpContext.Current.Request.QueryString["__taxonomyid"]);
						if (__taxonomyid != TaxonomyCurrentId)
						{
							TaxonomyCurrentId = __taxonomyid;
						}
					}
					else
					{
						TaxonomyCurrentId = base.TaxonomyId;
					}
					//If the taxonomy id is zero its not yet set the workspace.
					if (TaxonomyCurrentId == 0)
					{

						Text = string.Format(Connection.GetMessage("msg no user workspace"), Connection.UserName());
						Dirty = false;
						return;
					}

					// At design time the workspace is not loaded; a placeholder such as "Community
					// Documents[UserID=5]" is shown instead.
					if (TaxonomyCurrentId != 0 && DesignTime)
					{
						Text = DesignTimeParse(_ControlName + "[UserID=" + UserID + "]");
						Dirty = false;
						return;
					}
					_communityDocumentsObjcetType = CommunityDocumentsObjectType.User;
					if (base.TaxonomyUserId == 0 && base.TaxonomyGroupId == 0)
					{
						Text = string.Format(Connection.GetMessage("msg no user workspace"), Connection.UserName());
						Dirty = false;
						return;
					}
					// GetWorkspaceUserData runs before the language, target id and sort settings
					// are applied, so those values override anything it set on the request.
					GetWorkspaceUserData(ref TaxonomyRequestUser);
					TaxonomyRequestUser.TaxonomyLanguage = _contentLanguage;
					if (CallBackCheck())
					{
						TaxonomyRequestUser.TaxonomyId = TaxonomyCurrentId;
					}
					TaxonomyRequestUser.SortOrder = this.ItemSortOrder.ToString();
					TaxonomyRequestUser.SortDirection = this.SortDirection.ToString();
					_taxonomydata = Connection.LoadTaxonomy(ref TaxonomyRequestUser);
					if (_taxonomydata == null || _taxonomydata.TaxonomyId == 0)
					{
						Text = string.Format(Connection.GetMessage("msg no user workspace"), Connection.UserName());
						Dirty = false;
						return;
					}
					_totalPages = TaxonomyRequestUser.TotalPages;
					_totalRecords = TaxonomyRequestUser.RecordsAffected;
				}
				if (Cache.Cacheable())
				{
					// The loaded taxonomy is cached under _identifier for CacheInterval when
					// caching is allowed.
					Cache.PutCache(_identifier, _taxonomydata, CacheInterval);
				}
				base.TaxonomyId = TaxonomyId;
				base.EnableSearch = false;
				DynamicParameter = DynamicParameter;
				base.ShowAllChecked = true;

				_type = this.GetType().ToString();
				// These copies hand this control's size and template settings to the base class
				// fields used when output is built.
				_DynamicContentBoxHeight = m_DynamicContentBoxHeight;
				_DynamicContentBoxWidth = m_DynamicContentBoxWidth;
				_DynamicContentTemplate = m_DynamicContentTemplate;
				if (DisplayXslt == "" && MarkupLanguage == "")
				{
					// The bundled CommunityDocuments.ekml template is used only when neither an
					// XSLT nor a markup file has been set.
					MarkupLanguage = ((CommonApi)Connection.api).ApplicationPath + @"template/CommunityDocuments/CommunityDocuments.ekml";
				}

			}
			base.ReadAll();
		}
	}
}
