using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Web;
using System.Web.Hosting;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml;
using Jallavik.Cms.API;
using Jallavik.Telerik.WebControls.Ide.Common.RadEditor;
using Jallavik.Telerik.WebControls.RadEditorConfigUtils;
using Jallavik.Telerik.WebControls.RadEditorUtils;

namespace Jallavik.Telerik.WebControls
{
	/// <summary>
	/// The rich-text editor server control. Its toolbars, modules, lists (fonts, colors, classes,
	/// snippets, links, ...), dialog parameters and context menus come from the tools file
	/// (ToolsFile), its properties may also come from a configuration file (ConfigFile), and its
	/// client files (scripts, skins, localization) from RadControlsDir + "Editor/". The content
	/// is written encoded (ContentEncoder) into a textarea named after the control's UniqueID and
	/// read back from the post.
	/// </summary>
	[ParseChildren(true), PersistChildren(false), DefaultProperty("Html")]
	public class RadEditor : Jallavik.Telerik.RadEditorUtils.RadControl, IPostBackDataHandler, IPostBackEventHandler
	{
		#region Tools file data (read and written by ToolsFileReader and ToolsFileWriter)
		internal LinkTree _rootLink = new LinkTree();
		internal ToolbarCollection _toolbars = new ToolbarCollection();
		internal ModuleCollection _modules = new ModuleCollection();
		internal DialogParameterCollection _dialogParameters = new DialogParameterCollection();
		internal StringCollection _fontNames = new StringCollection();
		internal IntCollection _fontSizes = new IntCollection();
		internal StringCollection _realFontSizes = new StringCollection();
		internal SymbolCollection _symbols = new SymbolCollection();
		internal StringCollection _colors = new StringCollection();
		internal KeyValueCollection _paragraphs = new KeyValueCollection();
		internal KeyValueCollection _snippets = new KeyValueCollection();
		internal KeyValueCollection _cssClasses = new KeyValueCollection();
		internal KeyValueCollection _languages = new KeyValueCollection();
		internal ContextMenuCollection _contextMenus = new ContextMenuCollection();
		#endregion

		/// <summary>
		/// Set when an enabled toolbar holds the AjaxSpellCheck tool. The spell checker control
		/// itself (_ajaxSpell) belongs to the spell-check assembly, which no part of this build holds,
		/// so it is rendered only where one has been given.
		/// </summary>
		internal bool _ajaxSpellCheckerEnabled;
		internal Control _ajaxSpell;

		private string _postbackErrorMessage = String.Empty;
		private string _htmlBeforePostback;
		private bool _filesLoaded;

		public event EventHandler TextChanged;

		#region Properties

		/// <summary>
		/// The editor's content (HTML).
		/// </summary>
		public string Html
		{
			get { return (string)ViewState["Html"] ?? String.Empty; }
			set { ViewState["Html"] = value; }
		}

		private T Get<T>(string name, T defaultValue)
		{
			object value = ViewState[name];
			return value == null ? defaultValue : (T)value;
		}

		public string ToolsFile
		{
			get { return Get("ToolsFile", String.Empty); }
			set { ViewState["ToolsFile"] = value; }
		}

		public string ConfigFile
		{
			get { return Get("ConfigFile", String.Empty); }
			set { ViewState["ConfigFile"] = value; }
		}

		public string Skin
		{
			get { return Get("Skin", "Default"); }
			set { ViewState["Skin"] = value; }
		}

		public string Language
		{
			get { return Get("Language", "en-US"); }
			set { ViewState["Language"] = value; }
		}

		/// <summary>
		/// False shows the content with an edit image that posts back to make it editable.
		/// </summary>
		public bool Editable
		{
			get { return Get("Editable", true); }
			set { ViewState["Editable"] = value; }
		}

		/// <summary>
		/// False shows the content only.
		/// </summary>
		public bool HasPermission
		{
			get { return Get("HasPermission", true); }
			set { ViewState["HasPermission"] = value; }
		}

		public bool RenderAsTextArea
		{
			get { return Get("RenderAsTextArea", false); }
			set { ViewState["RenderAsTextArea"] = value; }
		}

		public bool ShowSubmitCancelButtons
		{
			get { return Get("ShowSubmitCancelButtons", false); }
			set { ViewState["ShowSubmitCancelButtons"] = value; }
		}

		public bool ShowHtmlMode
		{
			get { return Get("ShowHtmlMode", true); }
			set { ViewState["ShowHtmlMode"] = value; }
		}

		public bool ShowPreviewMode
		{
			get { return Get("ShowPreviewMode", false); }
			set { ViewState["ShowPreviewMode"] = value; }
		}

		/// <summary>
		/// True draws the toolbars on the server; false leaves them to the client script, which
		/// builds them from the toolbars' script form.
		/// </summary>
		public bool EnableServerSideRendering
		{
			get { return Get("EnableServerSideRendering", true); }
			set { ViewState["EnableServerSideRendering"] = value; }
		}

		public EditorToolbarMode ToolbarMode
		{
			get { return Get("ToolbarMode", EditorToolbarMode.Default); }
			set { ViewState["ToolbarMode"] = value; }
		}

		public EditorStripFormattingOptions StripFormattingOptions
		{
			get { return Get("StripFormattingOptions", EditorStripFormattingOptions.None); }
			set { ViewState["StripFormattingOptions"] = value; }
		}

		/// <summary>
		/// The page first shown in the content frame.
		/// </summary>
		public string ContentIframeSrc
		{
			get { return Get("ContentIframeSrc", "about:blank"); }
			set { ViewState["ContentIframeSrc"] = value; }
		}

		public ToolbarCollection Toolbars
		{
			get { return _toolbars; }
		}

		public KeyValueCollection Snippets
		{
			get { return _snippets; }
		}

		/// <summary>
		/// The editor's folder as the browser reaches it, ending with "/".
		/// </summary>
		internal string EditorUrl
		{
			get { return FixPath(RadControlsDir) + "Editor/"; }
		}

		public string ScriptsUrl
		{
			get { return EditorUrl + "Scripts/"; }
		}

		public string SkinUrl
		{
			get { return EditorUrl + "Skins/" + Skin + "/"; }
		}

		internal bool IsDesignMode
		{
			get { return DesignMode; }
		}

		private string UserAgent
		{
			get { return (Context == null ? null : Context.Request.UserAgent) ?? String.Empty; }
		}

		public bool IsIe
		{
			get { return UserAgent.Contains("MSIE ") || UserAgent.Contains("Trident/"); }
		}

		/// <summary>
		/// Internet Explorer and the Gecko, WebKit and Opera browsers get the rich editor; other
		/// clients (and requests without a user agent) get a plain text area.
		/// </summary>
		public bool IsSupportedBrowser
		{
			get
			{
				return IsDesignMode || IsIe || UserAgent.Contains("Gecko") || UserAgent.Contains("AppleWebKit") || UserAgent.Contains("Opera");
			}
		}

		/// <summary>
		/// The spell checker offers a choice of language when the tools file lists more than one.
		/// </summary>
		internal bool IsMultiLanguageSpellChecker
		{
			get { return _languages.Count > 1; }
		}

		#endregion

		#region Paths

		internal string FixPath(string path)
		{
			return Utility.FixPath(path);
		}

		internal string GetImageUrl(string relativeUrl)
		{
			return SkinUrl + relativeUrl;
		}

		/// <summary>
		/// In the designer a path is taken relative to the web project's folder; in a web
		/// application through the request; elsewhere (outside a web application) it is a file path.
		/// </summary>
		internal override string MapPath(string url)
		{
			if (IsDesignMode)
			{
				return Path.Combine(ProjectManagement.GetProjectFolder(Site), url.TrimStart('~', '/').Replace('/', Path.DirectorySeparatorChar));
			}
			if (HostingEnvironment.IsHosted && Context != null)
			{
				return Context.Request.MapPath(url);
			}
			return url;
		}

		#endregion

		#region Tools and configuration files

		/// <summary>
		/// Reads the configuration file, then the tools file (which the configuration may name),
		/// once per request.
		/// </summary>
		private void LoadFiles()
		{
			if (_filesLoaded)
			{
				return;
			}
			_filesLoaded = true;
			if (ConfigFile.Length > 0)
			{
				LoadConfigFile(MapPath(ConfigFile));
			}
			if (ToolsFile.Length > 0)
			{
				new ToolsFileReader(this).Load(MapPath(ToolsFile));
			}
		}

		/// <summary>
		/// Sets the editor's properties from &lt;configuration&gt;&lt;property name="Skin"&gt;Office&lt;/property&gt;...:
		/// each value is converted to the property's type (StripFormattingOptions by name, without
		/// regard to case); names of no property are ignored.
		/// </summary>
		private void LoadConfigFile(string fileName)
		{
			XmlDocument document = new XmlDocument();
			document.XmlResolver = null;
			document.Load(fileName);
			PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(this);
			foreach (XmlNode node in document.SelectNodes("configuration/property"))
			{
				XmlAttribute nameAttribute = node.Attributes["name"];
				if (nameAttribute == null)
				{
					continue;
				}
				if (String.Compare(nameAttribute.Value, "StripFormattingOptions", StringComparison.OrdinalIgnoreCase) == 0)
				{
					StripFormattingOptions = ConfigReaderUtils.GetStripFormattingOptionsFromString(node.InnerText);
					continue;
				}
				PropertyDescriptor property = properties.Find(nameAttribute.Value, true);
				if (property != null && !property.IsReadOnly)
				{
					property.SetValue(this, property.Converter.ConvertFromInvariantString(node.InnerText));
				}
			}
		}

		#endregion

		#region Lifecycle and scripts

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			LoadFiles();
		}

		/// <summary>
		/// Each toolbar's DOM id: the editor's client id, "Toolbar" and its index.
		/// </summary>
		private void SetToolbarIds()
		{
			for (int i = 0; i < _toolbars.Count; i++)
			{
				_toolbars[i].Id = ClientID + "Toolbar" + i;
			}
		}

		protected override void OnPreRender(EventArgs e)
		{
			base.OnPreRender(e);
			LoadFiles();
			SetToolbarIds();
			_ajaxSpellCheckerEnabled = false;
			foreach (Toolbar toolbar in _toolbars)
			{
				Tool tool = toolbar.Tools["AjaxSpellCheck"];
				_ajaxSpellCheckerEnabled |= toolbar.IsEnabled && tool != null && tool.IsEnabled;
			}
			if (IsDesignMode || !HasPermission || !Editable)
			{
				return;
			}
			if (RenderAsTextArea || !IsSupportedBrowser)
			{
				RegisterScripts(new string[] { "ControlUtils.js" });
				return;
			}
			RegisterScripts(RadEditorJavascriptFiles.MainFilesCompressedScripts);
			if (_modules.Count > 0)
			{
				RegisterScripts(RadEditorJavascriptFiles.ModuleFilesCompressedScripts);
			}
			if (ToolbarMode != EditorToolbarMode.Default)
			{
				RegisterScripts(RadEditorJavascriptFiles.DockingFilesCompressedScripts);
			}
			LocalizationBuilder localization = GetLocalizationBuilder();
			Page.ClientScript.RegisterClientScriptBlock(typeof(RadEditor), localization.LocalizationObjectId, localization.ToString(), true);
			Page.ClientScript.RegisterStartupScript(typeof(RadEditor), ClientID, GetClientSettingsScript(localization.LocalizationObjectId), true);
		}

		/// <summary>
		/// Registers each script of the editor's Scripts folder once per page, "ControlUtils.js"
		/// under the key "RadEditorControlUtilsScript".
		/// </summary>
		private void RegisterScripts(string[] files)
		{
			foreach (string file in files)
			{
				JS.RegisterJSInclude(this, ScriptsUrl + file, "RadEditor" + Path.GetFileNameWithoutExtension(file) + "Script");
			}
		}

		/// <summary>
		/// The tools file data in script form (JavaScriptSerializer's globals) and the editor's own
		/// settings as window["RadEditorSettings" + ClientID], naming its localization object.
		/// </summary>
		internal string GetClientSettingsScript(string localizationObjectId)
		{
			StringBuilder script = new StringBuilder();
			new JavaScriptSerializer(this).WriteTo(script);
			JavaScriptWriter writer = new JavaScriptWriter(script);
			writer.Write("window[\"RadEditorSettings{0}\"] = {{ id:'{0}', language:'{1}', skinUrl:'{2}', scriptsUrl:'{3}', toolbarMode:'{4}', stripFormattingOptions:'{5}', localization:'{6}' }};",
				ClientID, Language, SkinUrl, ScriptsUrl, ToolbarMode.ToString(), StripFormattingOptions.ToString(), localizationObjectId);
			return script.ToString();
		}

		internal LocalizationBuilder GetLocalizationBuilder()
		{
			return new LocalizationBuilder(Language, EditorUrl.TrimEnd('/'), this);
		}

		protected override void Render(HtmlTextWriter writer)
		{
			SetToolbarIds();
			new RadEditorRenderer(this, writer).Render();
		}

		/// <summary>
		/// The wrapper div's class, style (with the width and height) and other attributes; its id
		/// is the renderer's.
		/// </summary>
		internal void AddEditorAttributesToRender(HtmlTextWriter writer)
		{
			if (ControlStyleCreated)
			{
				ControlStyle.AddAttributesToRender(writer, this);
			}
			Attributes.AddAttributes(writer);
		}

		internal void SetSpellProperties(Control spell)
		{
			IAttributeAccessor attributes = spell as IAttributeAccessor;
			if (attributes != null)
			{
				attributes.SetAttribute("editorId", ClientID);
				attributes.SetAttribute("language", _languages.Count > 0 ? _languages[0].Key : Language);
			}
		}

		#endregion

		#region Postback

		internal string GetPostBackEventReference(Control control, string argument)
		{
			return Page.ClientScript.GetPostBackEventReference(control, argument);
		}

		/// <summary>
		/// The script of the Update button, to be placed in a single-quoted literal: its quotes are
		/// escaped.
		/// </summary>
		internal string GetUpdateButtonOnClickFunction()
		{
			return GetPostBackEventReference(this, "RadEditorUpdate").Replace("'", "\\'");
		}

		internal string GetCancelButtonOnClickFunction()
		{
			return GetPostBackEventReference(this, "RadEditorCancel").Replace("'", "\\'");
		}

		/// <summary>
		/// A message above the editor when the last post of its content was refused (request
		/// validation refuses content that was posted without being encoded); else empty.
		/// </summary>
		internal string GetPostbackErrorMessage()
		{
			if (_postbackErrorMessage.Length == 0)
			{
				return String.Empty;
			}
			return String.Format("<div class=\"RadEErrorMessage\">{0}</div>", HttpUtility.HtmlEncode(_postbackErrorMessage));
		}

		/// <summary>
		/// Reads the content back from the field named after UniqueID, decoding it. True when it
		/// changed.
		/// </summary>
		public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
		{
			string posted;
			try
			{
				posted = postCollection[postDataKey];
			}
			catch (HttpRequestValidationException ex)
			{
				_postbackErrorMessage = ex.Message;
				return false;
			}
			if (posted == null)
			{
				return false;
			}
			string html = ContentEncoder.Decode(posted);
			if (html == Html)
			{
				return false;
			}
			_htmlBeforePostback = Html;
			Html = html;
			return true;
		}

		public void RaisePostDataChangedEvent()
		{
			if (TextChanged != null)
			{
				TextChanged(this, EventArgs.Empty);
			}
		}

		/// <summary>
		/// "RadEditorEdit" (the read-only view's edit image) makes the editor editable;
		/// "RadEditorCancel" drops the content posted with it.
		/// </summary>
		public void RaisePostBackEvent(string eventArgument)
		{
			switch (eventArgument)
			{
				case "RadEditorEdit":
					Editable = true;
					break;
				case "RadEditorCancel":
					if (_htmlBeforePostback != null)
					{
						Html = _htmlBeforePostback;
					}
					break;
			}
		}

		#endregion
	}
}
