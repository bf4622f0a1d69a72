/*
 * Loads and saves a rich-text editor's tool configuration as XML and turns tool lists into XML or
 * JavaScript output. ToolsFileReader first clears the editor's internal collections and then fills
 * them from the sections under a root element: colors, paragraphs, links, symbols, fonts, CSS
 * classes, snippets, languages, modules, toolbars, dialog parameters and context menus.
 * ToolsFileWriter writes those same collections back out under the same section names.
 * ToolCollection, ToolbarToolsButton and IntCollection hold typed items and write them as XML
 * elements or JavaScript array literals. ContentEncoder percent-encodes a fixed set of
 * punctuation, IncludeScriptsBuilder gathers .js files under a virtual folder in a stable order,
 * and ScriptFolderDefinition bundles the arguments for such a scan.
 */
using System;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Web;
using System.Web.Hosting;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml;
using System.Xml.XPath;
using System.IO;
using System.Resources;

namespace Jallavik.Telerik.WebControls
{
	namespace RadEditorUtils
	{	public class ToolbarToolsButton : ToolbarDropDownBase
		{
			/// <summary>
			/// Child tools shown by this button. The collection is created along with the object
			/// and has no setter, so callers add items to it directly.
			/// </summary>
			public ToolCollection Tools
			{
				get
				{
					return _tools;
				}
			}

			private ToolCollection _tools = new ToolCollection();
			
			/// <summary>
			/// Passes the type code "TD" to the base class. This matches the "td" alias that
			/// ToolsFileReader.LoadTool maps to this class.
			/// </summary>
			public ToolbarToolsButton(string commandName, bool isEnabled, bool isVisible) : base("TD", commandName, isEnabled, isVisible)
			{
				
			}
			
			/// <summary>
			/// Visibility defaults to true.
			/// </summary>
			public ToolbarToolsButton(string commandName, bool isEnabled) : this(commandName, isEnabled, true)
			{

			}

			/// <summary>
			/// Enabled and visible both default to true.
			/// </summary>
			public ToolbarToolsButton(string commandName) : this(commandName, true, true)
			{

			}

			/// <summary>
			/// The base attributes are written first, then every child tool through
			/// ToolCollection.WriteTo. The XML form includes disabled children.
			/// </summary>
			internal override void WriteAttributes(System.Xml.XmlWriter writer)
			{
				base.WriteAttributes (writer);
				_tools.WriteTo(writer);
			}

			/// <summary>
			/// A separator goes between the base output and the tools array. That array is built by
			/// ToolCollection.WriteTo and leaves out disabled tools.
			/// </summary>
			internal override void WriteAttributes(JavaScriptWriter writer)
			{
				base.WriteAttributes (writer);
				WriteSeparator(writer);
				_tools.WriteTo(writer);
			}
		}
	}
}

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// Typed list of Tool objects built on CollectionBase. Anything added or set through List is
	/// checked by OnValidate.
	/// </summary>
	[Serializable]
	public class ToolCollection : CollectionBase
	{
		public ToolCollection()
		{
		}

		/// <summary>
		/// Copies through InnerList, which does not call OnValidate. Items are taken as they are
		/// from the source collection.
		/// </summary>
		public ToolCollection(ToolCollection coll)
		{
			InnerList.AddRange(coll);
		}

		public Tool this[int index]
		{
			get
			{
				return (Tool) List[index];
			}
			set
			{
				List[index] = value;
			}
		}

		/// <summary>
		/// Lookup by command name. It returns the first match, or null if no tool has that name.
		/// </summary>
		public Tool this[string commandName]
		{
			get
			{
				return FindToolByCommandName(commandName);
			}
		}

		public virtual void Add(Tool tool)
		{
			List.Add(tool);
		}

		public virtual void Remove(Tool tool)
		{
			List.Remove(tool);
		}

		public bool Contains(Tool tool)
		{
			return List.Contains(tool);
		}

		public int IndexOf(Tool tool)
		{
			return List.IndexOf(tool);
		}

		/// <summary>
		/// CollectionBase calls this before an insert, set or remove made through List. The base
		/// check rejects null, and this one rejects any value that is not a Tool.
		/// </summary>
		protected override void OnValidate(object value)
		{
			base.OnValidate(value);

			if (! (value is Tool))
			{
				throw new ArgumentException("Collection only supports Tool objects.");
			}
		}
		
		/// <summary>
		/// Linear scan with case-sensitive string equality. With duplicate names, the tool at the
		/// lowest index wins.
		/// </summary>
		public Tool FindToolByCommandName(string commandName)
		{
			for (int ix = 0; ix < Count; ix++)
			{
				if (this[ix].CommandName == commandName)
				{
					return this[ix];
				}
			}
			
			return null;
		}

		/// <summary>
		/// Writes every tool in index order, whether enabled or not.
		/// </summary>
		internal void WriteTo(System.Xml.XmlWriter writer)
		{
			for (int ix = 0; ix < Count; ix++)
			{
				this[ix].WriteTo(writer);
			}
		}

		/// <summary>
		/// Emits a JavaScript array of the enabled tools only. The comma is written before each
		/// tool after the first one written, so skipped tools leave no stray commas. For [A
		/// enabled, B disabled, C enabled] the output is "[A,C]"; an empty or all-disabled
		/// collection gives "[]".
		/// </summary>
		internal void WriteTo(JavaScriptWriter writer)
		{
			bool wroteOne = false;
			writer.Write("[");
			for (int ix = 0; ix < Count; ix++)
			{
				if (this[ix].IsEnabled)
				{
					if (wroteOne) writer.Write(",");
					this[ix].WriteTo(writer);
					wroteOne = true;
				}
			}
			writer.Write("]");
		}
	}
}

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// Fills a RadEditor's internal collections from a tools XML document. Each Load call replaces
	/// the editor's previous configuration.
	/// </summary>
	internal class ToolsFileReader
	{
		/// <summary>
		/// Editor whose internal collections the loaders write into directly.
		/// </summary>
		private RadEditor _editor;
		
		internal ToolsFileReader(RadEditor editor)
		{
			_editor = editor;
		}

		internal void Load(string fileName)
		{
			XmlDocument xmlDocument = new XmlDocument();
			// With no resolver, external resources referenced by the document are not fetched
			// while it loads.
			xmlDocument.XmlResolver = null;
			xmlDocument.Load(fileName);
			this.Load(xmlDocument);
		}

		/// <summary>
		/// Reset runs first, so loading replaces content instead of appending to it. Languages load
		/// before toolbars and context menus because GetToolTypeByCommandName reads the language
		/// count when it types spell-check tools. A missing section gives a null node, and that
		/// loader returns without changes.
		/// </summary>
		internal void Load(XmlDocument xmlDocument)
		{
			this.ResetEditor();
			this.LoadColors(xmlDocument.SelectSingleNode("root/colors"));
			this.LoadParagraphs(xmlDocument.SelectSingleNode("root/paragraphs"));
			this.LoadLinks(xmlDocument.SelectSingleNode("root/links"));
			this.LoadSymbols(xmlDocument.SelectSingleNode("root/symbols"));
			this.LoadFontNames(xmlDocument.SelectSingleNode("root/fontNames"));
			this.LoadFontSizes(xmlDocument.SelectSingleNode("root/fontSizes"));
			this.LoadRealFontSizes(xmlDocument.SelectSingleNode("root/realFontSizes"));
			this.LoadClasses(xmlDocument.SelectSingleNode("root/classes"));
			this.LoadSnippets(xmlDocument.SelectSingleNode("root/snippets"));
			this.LoadLanguages(xmlDocument.SelectSingleNode("root/languages"));
			this.LoadModules(xmlDocument.SelectSingleNode("root/modules"));
			// SelectNodes is used here instead of SelectSingleNode, so each <tools> element under
			// root becomes its own toolbar, in document order.
			this.LoadToolbars(xmlDocument.SelectNodes("root/tools"));
			this.LoadDialogParameters(xmlDocument.SelectSingleNode("root/dialogParameters"));
			this.LoadContextMenus(xmlDocument.SelectSingleNode("root/contextMenus"));
		}

		private void ResetEditor()
		{
			if (_editor != null)
			{
				_editor._rootLink.Clear();
				_editor._toolbars.Clear();
				_editor._modules.Clear();
				_editor._dialogParameters.Clear();
				_editor._fontNames.Clear();
				_editor._fontSizes.Clear();
				_editor._realFontSizes.Clear();
				_editor._symbols.Clear();
				_editor._colors.Clear();
				_editor._paragraphs.Clear();
				_editor._snippets.Clear();
				_editor._cssClasses.Clear();
				_editor._languages.Clear();
				_editor._contextMenus.Clear();
			}
		}

		private void LoadContextMenus(XmlNode contextMenusNode)
		{
			if (contextMenusNode == null) return;

			XmlNodeList contextMenuNodeList = contextMenusNode.ChildNodes;
				
			for (int ix = 0; ix < contextMenuNodeList.Count; ix ++)
			{
				this.LoadContextMenu(contextMenuNodeList[ix]);
			}
		}

		/// <summary>
		/// Skips text and comment nodes. The menu is added to the editor before its tools are read.
		/// Its tools are loaded with text hidden and position Right unless their own attributes say
		/// otherwise.
		/// </summary>
		private void LoadContextMenu(XmlNode node)
		{
			if (node == null) return;
			if (node.NodeType != XmlNodeType.Element) return;

			ContextMenu contextMenu = ContextMenu.FromXml(node);
				
			_editor._contextMenus.Add(contextMenu);
				
			// Only direct <tool> children are read.
			XmlNodeList toolNodes = node.SelectNodes("tool");
			
			Tool tool = null;
			
			for (int ix = 0; ix < toolNodes.Count; ix ++)
			{
				if ((tool = LoadTool(toolNodes[ix])) != null)
				{
					contextMenu.Tools.Add(tool);
				}
			}
		}

		private void LoadModules(XmlNode modulesNode)
		{
			if (modulesNode == null) return;

			XmlNodeList moduleNodeList = modulesNode.ChildNodes;
			
			for (int ix = 0; ix < moduleNodeList.Count; ix ++)
			{
				// Only element children become modules; whitespace and comments are skipped.
				if (moduleNodeList[ix].NodeType != XmlNodeType.Element)
				{
					continue;
				}
				
				_editor._modules.Add(Module.FromXml(moduleNodeList[ix]));
			}
		}

		private void LoadToolbars(XmlNodeList toolbarList)
		{
			if (toolbarList == null) return;
			
			for (int ix = 0; ix < toolbarList.Count; ix ++)
			{
				LoadToolbar(toolbarList[ix]);
			}
		}

		private void LoadToolbar (XmlNode toolbarNode)
		{
			if (toolbarNode == null) return;
			
			// The default name uses the count before this toolbar is added. The third toolbar
			// without a name attribute becomes "Toolbar 2".
			string name = string.Format ("Toolbar {0}", _editor._toolbars.Count);
			string dockingZone = string.Empty;
			bool isDockable = true;
			bool isEnabled = true;
			bool isRibbon = false;
			bool showToolsText = false;
			ToolsTextPosition toolsTextPosition = ToolsTextPosition.Right;
			string forElement = String.Empty;
						
			for (int ix = 0; ix < toolbarNode.Attributes.Count; ix ++)
			{
				XmlAttribute attribute = toolbarNode.Attributes[ix];

				// Attribute names are matched case-insensitively and several have aliases; unknown
				// attributes are ignored. bool.Parse accepts only true or false in any letter case
				// and throws otherwise. Enum.Parse ignores case but throws on an unknown position
				// name, which stops the whole load.
				switch (attribute.Name.ToLower())
				{
					case "name":
						name = attribute.Value;
						break;
					case "dockingzone":
						dockingZone = attribute.Value;
						break;
					case "enabled":
					case "isenabled":
						isEnabled = bool.Parse(attribute.Value);
						break;
					case "ribbon":
					case "isribbon":
						isRibbon = bool.Parse(attribute.Value);
						break;
					case "dockable":
					case "isdockable":
						isDockable = bool.Parse(attribute.Value);
						break;
					case "showtoolstext":
						showToolsText = bool.Parse(attribute.Value);
						break;
					case "toolstextposition":
						toolsTextPosition = (ToolsTextPosition) Enum.Parse(typeof(ToolsTextPosition), attribute.Value, true);
						break;
					case "forelement":
						forElement = attribute.Value;
						break;
				}
			}

			Toolbar toolbar = new Toolbar(name);

			toolbar.DockingZoneId = dockingZone;
			toolbar.IsEnabled = isEnabled;
			toolbar.IsDockable = isDockable;
			toolbar.ShowToolsText = showToolsText;
			toolbar.ToolsTextPosition = toolsTextPosition;
			toolbar.ForElement = forElement;
			toolbar.IsRibbon = isRibbon;
			
			XmlNodeList toolNodes = toolbarNode.SelectNodes("tool");

			Tool tool = null;
			for (int ix = 0; ix < toolNodes.Count; ix ++)
			{
				// The toolbar's text settings are passed down as defaults that each tool's own
				// attributes can override. A null result means the tool type was not recognised,
				// and that tool is dropped.
				if ((tool = LoadTool(toolNodes[ix], showToolsText, toolsTextPosition)) != null)
				{
					// The zoom tool is kept only when the editor reports IsIe.
					if (tool.CommandName.ToLower() == "zoom" && !this._editor.IsIe) 
					{
					  // skip it
					}
					else
					{
	                  toolbar.Tools.Add(tool);
					}
				}
			}
			
			_editor._toolbars.Add(toolbar);
		}

		/// <summary>
		/// Reads a tool's attributes, settles its type, builds the matching Tool subclass and
		/// copies the settings onto it. The showText and textPosition parameters are defaults that
		/// showtext and textposition attributes replace.
		/// </summary>
		private Tool LoadTool (XmlNode toolNode, bool showText, ToolsTextPosition textPosition)
		{
			if (toolNode == null) return null;
			
			Tool tool = null;
			string name = string.Empty;
			bool isEnabled = true;
			
			string type = "";
			string shortcut = string.Empty;
			bool showIcon = true;
			string iconUrl  = string.Empty;
			int itemsPerRow = 1;
			
			System.Web.UI.WebControls.Unit dropDownWidth = new System.Web.UI.WebControls.Unit("100px");
			System.Web.UI.WebControls.Unit dropDownHeight = new System.Web.UI.WebControls.Unit("100px");
			
			for (int ix = 0; ix < toolNode.Attributes.Count; ix ++)
			{
				XmlAttribute attribute = toolNode.Attributes[ix];
				
				switch (attribute.Name.ToLower())
				{
					case "name":
						name = attribute.Value;
						break;
					// A separator attribute of false leaves the type as it was.
					case "separator":
						if (bool.Parse(attribute.Value))
						{
							type = "separator";
						}
						break;
					case "enabled":
					case "isenabled":
						isEnabled = bool.Parse(attribute.Value);
						break;
					case "visible":
					case "isvisible":
						bool.Parse(attribute.Value);
						break;
					case "type":
						type = attribute.Value.ToLower();
						break;
					case "shortcut":
						shortcut = attribute.Value;
						break;
					case "showtext":
						showText = bool.Parse(attribute.Value);
						break;
					case "showicon":
						showIcon = bool.Parse(attribute.Value);
						break;
					case "textposition":
						textPosition = (ToolsTextPosition) Enum.Parse(typeof(ToolsTextPosition), attribute.Value, true);
						break;
					case "iconurl":
						iconUrl = attribute.Value;
						break;
					case "itemsperrow":
						// A value that cannot be parsed falls back to one item per row instead of
						// failing the load.
						try
						{
							itemsPerRow = int.Parse(attribute.Value);
						}
						catch (Exception)
						{
							itemsPerRow = 1;
						}
						break;
					case "dropdownwidth":
						// Unit throws on a string it cannot parse. Such a value falls back to
						// 100px, the same as the default.
						try
						{
							dropDownWidth = new System.Web.UI.WebControls.Unit(attribute.Value);
						}
						catch (Exception)
						{
							dropDownWidth = new System.Web.UI.WebControls.Unit("100px");
						}
						break;
					case "dropdownheight":
						try
						{
							dropDownHeight = new System.Web.UI.WebControls.Unit(attribute.Value);
						}
						catch (Exception)
						{
							dropDownHeight = new System.Web.UI.WebControls.Unit("100px");
						}
						break;
				}
			}

			// Type is settled in this order: an explicit type or separator attribute, then the
			// command-name table, then the children. <tool name="FontName"> becomes dropdownbutton
			// even if it has <item> children. <tool name="Bold"/> with no children becomes button.
			if ("" == type)
			{
				type = GetToolTypeByCommandName(name);
			}
			
			if ("" == type)
			{
				if (toolNode.SelectNodes("item").Count > 0 )
				{
					type = "dropdown";
				}
				else if (toolNode.SelectNodes("tool").Count > 0 )
				{
					type = "toolsbutton";
				}
				else
				{
					type = "button";
				}
			}

			// Short codes b, d, td, db and s are aliases. An unknown type leaves tool null, and
			// callers skip it.
			switch (type.ToLower())
			{
				case "custom":
					tool = new CustomTool (name);
					break;
				case "b":
				case "button":
					tool = new ToolbarButton(name);
					break;
				case "d":
				case "dropdown":
					// Overrides any showicon attribute for drop-downs.
					showIcon = false;
					tool = new ToolbarDropDown(name);
					ReadDropDownItems ( (ToolbarDropDown) tool , toolNode);
					break;
				case "td":
				case "toolsbutton":
					tool = new ToolbarToolsButton(name);
					ReadButtonTools((ToolbarToolsButton) tool, toolNode);
					break;
				case "db":
				case "dropdownbutton":
					tool = new ToolbarDropDownButton(name);
					break;
				case "s":
				case "separator":
					tool = new ToolbarSeparator();
					break;
				default:
					break;
			}

			if (tool != null)
			{
				tool.IsEnabled = isEnabled;
			}
			
			// Both checks are false for null. A tool can pass both blocks if its class derives
			// from both base types.
			if (tool is ToolbarButton)
			{
				ToolbarButton button = (ToolbarButton) tool;
				button.Shortcut = shortcut;
				button.ShowText = showText;
				button.ShowIcon = showIcon;
				button.TextPosition = textPosition;

				button.IconUrl = iconUrl;
			}
		
			// Drop-down settings are used only by drop-down-based tools, including
			// ToolbarToolsButton.
			if (tool is ToolbarDropDownBase)
			{
				ToolbarDropDownBase dropDown = (ToolbarDropDownBase) tool;
				dropDown.ItemsPerRow = itemsPerRow;
				dropDown.DropDownWidth = dropDownWidth;
				dropDown.DropDownHeight = dropDownHeight;
			}
			
			return tool;
		}
		
		/// <summary>
		/// Used for context-menu tools and tools nested in a tools button. Text is hidden and the
		/// position is Right unless attributes override them.
		/// </summary>
		private Tool LoadTool(XmlNode toolNode)
		{
			return LoadTool (toolNode, false, ToolsTextPosition.Right);
		}

		/// <summary>
		/// Maps command names that need a drop-down button. The name is lowercased with the
		/// invariant culture, so the match ignores case the same way on every server. An empty
		/// string means the command is not in the table.
		/// </summary>
		private string GetToolTypeByCommandName(string commandName)
		{
			switch (commandName.ToLower(System.Globalization.CultureInfo.InvariantCulture))
			{
				case "insertformelement":
				case "formatblock":
				case "applyclass":
				case "fontname":
				case "fontsize":
				case "realfontsize":
				case "insertsymbol":
				case "forecolor":
				case "backcolor":
				case "insertsnippet":
				case "insertcustomlink":
				case "zoom":
				case "formatstripper":
				case "inserttable":
				case "modulemanager":
				case "undo":
				case "redo":
					return "dropdownbutton";
				// Spell-check gets a drop-down button only when at least one language was loaded;
				// otherwise it is a plain button.
				case "spellcheck":
				case "ajaxspellcheck":
					// hide spell check when no language available
					if (_editor._languages.Count > 0)
					{
						return "dropdownbutton";
					}
					else
					{
						return "button";
					}
				default:
					return "";
			}
		}

		/// <summary>
		/// Each &lt;item&gt; becomes a ListItem. Its name attribute gives Text, value gives Value
		/// and iconurl gives IconUrl. A missing attribute leaves that property at its default.
		/// </summary>
		private void ReadDropDownItems (ToolbarDropDown dropDown, XmlNode toolNode)
		{
			XmlNodeList itemList = toolNode.SelectNodes("item");

			for (int ix = 0; ix < itemList.Count; ix ++)
			{
				ListItem item = new ListItem();
				for (int att = 0; att < itemList[ix].Attributes.Count; att ++)
				{
					XmlAttribute attribute = itemList[ix].Attributes[att];
					switch (attribute.Name.ToLower())
					{
						case "name":
							item.Text = attribute.Value;
							break;
						case "value":
							item.Value = attribute.Value;
							break;
						case "iconurl":
							item.IconUrl = attribute.Value;
							break;
					}
				}
				dropDown.Items.Add(item);
			}
		}

		/// <summary>
		/// Nested tools are loaded with default text settings. Any child whose Type is not "B"
		/// throws, which aborts the whole load, and the message names both the parent and the
		/// offending child.
		/// </summary>
		private void ReadButtonTools (ToolbarToolsButton toolsButton, XmlNode parentNode)
		{
			XmlNodeList toolNodes = parentNode.SelectNodes("tool");

			Tool tool = null;
			
			for (int ix = 0; ix < toolNodes.Count; ix ++)
			{
				if ((tool = LoadTool(toolNodes[ix])) != null)
				{
					if ("B" == tool.Type)
					{
						toolsButton.Tools.Add(tool);
					}
					else
					{
						throw new ApplicationException(
							string.Format("Tool '{0}' can only have children that are buttons (ToolbarButton). " + 
							              "Please remove '{1}' from the children collection.", 
							              toolsButton.CommandName, tool.CommandName));
					}
				}
			}
		}

		private void LoadColors (XmlNode colorsNode)
		{
			if (colorsNode == null) return;

			// Each child element contributes its value attribute as one color.
			LoadCollection(colorsNode, _editor._colors, "value");
		}

		private void LoadParagraphs (XmlNode paragraphsNode)
		{
			if (paragraphsNode == null) return;

			// Paragraph formats are stored as name to value pairs; an element missing either
			// attribute is skipped.
			LoadCollection(paragraphsNode, _editor._paragraphs, "name", "value");
		}

		private void LoadLinks (XmlNode linksNode)
		{
			if (linksNode == null) return;

			XmlNodeList linkNodeList = linksNode.ChildNodes;
			for (int ix = 0; ix < linkNodeList.Count; ix ++)
			{
				if (XmlNodeType.Element == linkNodeList[ix].NodeType)
				{
					// Each element child becomes a Link added under the editor's root link.
					_editor._rootLink.Add(Link.FromXml(linkNodeList[ix]));
				}
			}
		}

		private void LoadSymbols (XmlNode symbolsNode)
		{
			if (symbolsNode == null) return;

			XmlNodeList symbolNodeList = symbolsNode.ChildNodes;

			for (int ix = 0; ix < symbolNodeList.Count; ix ++)
			{
				if (XmlNodeType.Element == symbolNodeList[ix].NodeType)
				{
					ReadSymbol(symbolNodeList[ix]);
				}
			}
		}
		
		private void ReadSymbol(XmlNode node)
		{
			if (node == null) return;
			XmlAttribute symbolAttribute = node.Attributes["value"];

			if (symbolAttribute != null) 
			{
				
				string val = symbolAttribute.Value;
				try
				{
					char character;
					if(val.StartsWith("\\u")){
						val = val.Replace("\\u","");
						character=Convert.ToChar(int.Parse(val,System.Globalization.NumberStyles.AllowHexSpecifier));
					}
					else {
						character=char.Parse(val);
					}
					_editor._symbols.Add(character);
				}
				catch(Exception)
				{
				}
				
			}
		}
		
		private void LoadFontNames (XmlNode fontNamesNode)
		{
			if (fontNamesNode == null) return;
			LoadCollection(fontNamesNode, _editor._fontNames, "name");
		}

		private void LoadFontSizes (XmlNode fontSizesNode)
		{
			if (fontSizesNode == null) return;
			
			XmlNodeList fontSizeNodeList = fontSizesNode.ChildNodes;

			for(int ix = 0; ix < fontSizeNodeList.Count; ix++)
			{
				if (XmlNodeType.Element == fontSizeNodeList[ix].NodeType)
				{
					ReadFontSize(fontSizeNodeList[ix]);
				}
			}
		}

		/// <summary>
		/// A missing value attribute skips the element. A non-integer value throws from int.Parse
		/// and is not caught here, so it stops the whole load.
		/// </summary>
		private void ReadFontSize (XmlNode node)
		{
			if (node == null) return;
			XmlAttribute fontSizeAttribute = node.Attributes["value"];

			if (fontSizeAttribute != null) 
			{
				_editor._fontSizes.Add(int.Parse(fontSizeAttribute.Value));
			}
		}


		private void LoadRealFontSizes (XmlNode node)
		{
			if (node == null) return;
			// Real font sizes are kept as strings, taken from each child's value attribute.
			LoadCollection(node, _editor._realFontSizes, "value");
		}

		private void LoadClasses (XmlNode classesNode)
		{
			if (classesNode == null) return;

			LoadCollection(classesNode, _editor._cssClasses, "name", "value");
		}

		/// <summary>
		/// Each named element becomes a ParameterCollection built from its element children and
		/// stored under that name. Elements without a name attribute are ignored.
		/// </summary>
		private void LoadDialogParameters (XmlNode dialogParametersNode)
		{
			if (dialogParametersNode == null) return;

			XmlNodeList dialogNodeList = dialogParametersNode.ChildNodes;
			
			for (int ix = 0; ix < dialogNodeList.Count; ix ++)
			{
				XmlNode dialogNode = dialogNodeList[ix];

				if (XmlNodeType.Element == dialogNode.NodeType)
				{
					XmlAttribute dialogNameAttribute = dialogNode.Attributes["name"];
					
					if (dialogNameAttribute != null)
					{
						ParameterCollection parameterCollection = new ParameterCollection();
					
						XmlNodeList parameterNodeList = dialogNode.ChildNodes; 

						for (int it = 0; it < parameterNodeList.Count; it ++)
						{
							if (XmlNodeType.Element == parameterNodeList[it].NodeType)
							{
								parameterCollection.Add(Parameter.FromXml(parameterNodeList[it]));
							}
						}
						
						_editor._dialogParameters[dialogNameAttribute.Value] = parameterCollection;
					}
				}
			}
		}

		private void LoadSnippets(XmlNode snippetsNode)
		{
			if (snippetsNode == null) return;

			// Only <snippet> children are read. The body is the element's InnerText, so CDATA
			// content comes through as plain text. The writer stores snippets in that CDATA form.
			XmlNodeList snippetNodeList = snippetsNode.SelectNodes("snippet");
			
			for (int ix = 0; ix < snippetNodeList.Count; ix ++)
			{
				XmlNode snippetNode = snippetNodeList[ix];
				XmlAttribute snippetNameAttribute = snippetNode.Attributes["name"];
				
				if (snippetNameAttribute != null)
				{
					_editor._snippets[snippetNameAttribute.Value] = snippetNode.InnerText;
				}
			}
		}
		/// <summary>
		/// Adds the named attribute of each element child in document order. Elements without it
		/// are skipped, and duplicate values are kept.
		/// </summary>
		private void LoadCollection (XmlNode rootNode, StringCollection collection, string attributeName)
		{
			XmlNodeList nodeList = rootNode.ChildNodes;
			for (int ix = 0; ix < nodeList.Count; ix ++)
			{
				XmlNode node = nodeList[ix];
				if (XmlNodeType.Element == node.NodeType)
				{
					XmlAttribute attribute = node.Attributes[attributeName];

					if (attribute != null)
					{
						collection.Add(attribute.Value);
					}
				}
			}
		}

		/// <summary>
		/// Both attributes must be present for an element to be stored under its name.
		/// </summary>
		private void LoadCollection (XmlNode rootNode, KeyValueCollection collection, string nameAttributeName, string valueAttributeName)
		{
			XmlNodeList nodeList = rootNode.ChildNodes;
			for (int ix = 0; ix < nodeList.Count; ix ++)
			{
				XmlNode node = nodeList[ix];
				if (XmlNodeType.Element == node.NodeType)
				{
					XmlAttribute nameAttribute = node.Attributes[nameAttributeName];
					XmlAttribute valueAttribute = node.Attributes[valueAttributeName];

					if (nameAttribute != null && valueAttribute != null)
					{
						collection[nameAttribute.Value] = valueAttribute.Value;
					}
				}
			}
		}

		private void LoadLanguages (XmlNode languagesNode)
		{
			if (languagesNode == null) return;

			// Languages are keyed by code, with the title as the value.
			LoadCollection( languagesNode, _editor._languages, "code", "title" );
		}
	}
}

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{	internal class ToolsFileWriter
	{
		/// <summary>
		/// Source of the collections that are written out.
		/// </summary>
		private RadEditor _editor;
		
		internal ToolsFileWriter(RadEditor editor)
		{
			_editor = editor;
		}

		/// <summary>
		/// Writes a full XML document with a root element. Sections come in a different order than
		/// the reader loads them, which does not matter because the reader finds each section by
		/// element name. Every section is written even when its collection is empty.
		/// </summary>
		internal void WriteTo(XmlWriter writer)
		{
			writer.WriteStartDocument();
			writer.WriteStartElement("root");

			_editor._modules.WriteTo(writer);
			_editor._toolbars.WriteTo( writer);
			_editor._dialogParameters.WriteTo( writer);
			_editor._rootLink.WriteTo(writer);
			_editor._contextMenus.WriteTo(writer);

			WriteTo(writer, _editor._colors, "colors", "color", "value");
			WriteTo(writer, _editor._paragraphs, "paragraphs", "paragraph", "name", "value");
			WriteTo(writer, _editor._fontNames, "fontNames", "font", "name");
			WriteTo(writer, _editor._realFontSizes, "realFontSizes", "size", "value");
			WriteTo(writer, _editor._cssClasses, "classes", "class", "name", "value");
			// Passing no value attribute makes the five-argument WriteTo store each snippet body
			// as CDATA. The reader's InnerText gets that body back.
			WriteTo(writer, _editor._snippets, "snippets", "snippet", "name");
			WriteTo(writer, _editor._languages, "languages", "language", "code", "title");

			WriteSymbols(writer);			
			WriteFontSizes(writer);

			writer.WriteEndElement();
			writer.WriteEndDocument();
		}

		private void WriteSymbols(XmlWriter writer)
		{
			writer.WriteStartElement("symbols");
			for (int ix = 0; ix < _editor._symbols.Count; ix ++)
			{
				writer.WriteStartElement("symbol");
				// Each symbol is written as the character itself. The reader's char.Parse branch
				// accepts that single character back.
				writer.WriteAttributeString("value", _editor._symbols[ix].ToString());
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
		}

		private void WriteFontSizes (XmlWriter writer)
		{
			writer.WriteStartElement("fontSizes");
			for (int ix = 0; ix < _editor._fontSizes.Count; ix ++)
			{
				writer.WriteStartElement("fontSize");
				writer.WriteAttributeString("value", _editor._fontSizes[ix].ToString());
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
		}

		/// <summary>
		/// Writes one element per string, with the string as the given attribute.
		/// </summary>
		private void WriteTo (XmlWriter writer, StringCollection collection, string rootTagName, string tagName, string attribute)
		{
			writer.WriteStartElement(rootTagName);
			for (int ix = 0; ix < collection.Count; ix ++)
			{
				writer.WriteStartElement(tagName);
				writer.WriteAttributeString(attribute, collection[ix]);
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
		}

		private void WriteTo (XmlWriter writer, KeyValueCollection collection, string rootTagName, string tagName, string keyAttribute, string valueAttribute)
		{
			writer.WriteStartElement(rootTagName);
			for (int ix = 0; ix < collection.Count; ix ++)
			{
				writer.WriteStartElement(tagName);
				
				writer.WriteAttributeString(keyAttribute, collection[ix].Key);
				// A null value-attribute name is turned into an empty string by ?? and so takes
				// the CDATA branch. For a snippet named "Sig" with body "<b>x</b>" the output is
				// <snippet name="Sig"><![CDATA[<b>x</b>]]></snippet>.
				if (string.Empty != (valueAttribute ?? "")) 
				{
					writer.WriteAttributeString(valueAttribute, collection[ix].Value);
				}
				else
				{
					writer.WriteCData(collection[ix].Value);
				}

				writer.WriteEndElement();
			}
			writer.WriteEndElement();
		}

		/// <summary>
		/// Overload that writes the values as CDATA element content instead of as an attribute.
		/// </summary>
		private void WriteTo (XmlWriter writer, KeyValueCollection dictionary, string rootTagName, string tagName, string keyAttribute)
		{
			WriteTo (writer, dictionary, rootTagName, tagName, keyAttribute, null);
		}
	}
}

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
    /// <summary>
    /// List of ints whose values must lie inside a bound range.
    /// </summary>
    [Serializable]
	public class IntCollection : CollectionBase
	{
		private int LowerBound
		{
			get { return this._lowerBound; }
			set { this._lowerBound = value; }
		}

		private int UpperBound
		{
			get { return this._upperBound; }
			set { this._upperBound = value; }
		}


		/// <summary>
		/// The field initializers give the full int range. Only the parameterless constructor
		/// narrows it.
		/// </summary>
		private int _lowerBound = int.MinValue;
		private int _upperBound = int.MaxValue;

        /// <summary>
        /// Allowed values are 1 to 7 inclusive.
        /// </summary>
        public IntCollection():base()
		{
			this._lowerBound = 1;
			this._upperBound = 7;
		}

		/// <summary>
		/// This constructor does not set the bounds, so the copy accepts any int. The copied items
		/// go in through InnerList and are not validated.
		/// </summary>
		public IntCollection(IntCollection coll)
		{
			InnerList.AddRange(coll);
		}

		public int this[int index]
		{
			get
			{
				return (int)List[index];
			}
			set
			{
				List[index] = value;
			}
		}

		public virtual void Add(int value)		{
			List.Add(value);
		}

		public virtual void Remove(int value)		{
			List.Remove(value);
		}

		public bool Contains(int value)		{
			return List.Contains(value);
		}

		public int IndexOf(int value)
		{
			return List.IndexOf(value);
		}

		/// <summary>
		/// Runs before inserts and sets made through List. With the default bounds, Add(8) or
		/// Add(0) throws IndexOutOfRangeException with the message "Numbers in range [1-7] are only
		/// allowed.".
		/// </summary>
		protected override void OnValidate(object value)
		{
			base.OnValidate(value);

			if (value is int == false)
			{
				throw new ArgumentException("Collection only supports int objects.");
			}

			int intValue = (int) value;

			if (intValue < _lowerBound || intValue > _upperBound)
			{
				throw new IndexOutOfRangeException(string.Format("Numbers in range [{0}-{1}] are only allowed.", _lowerBound, _upperBound));
			}
		}

		/// <summary>
		/// Writes a JavaScript array such as "[1,3,5]". The comma goes before every item after the
		/// first, and an empty collection gives "[]".
		/// </summary>
		internal void WriteTo(JavaScriptWriter writer)
		{
			writer.Write("[");
			for (int ix = 0; ix < Count; ix ++)
			{
				if (ix > 0) writer.Write(",");
				writer.Write("{0}", this[ix]);
			}
			writer.Write("]");
		}
	}
}

namespace Jallavik.Telerik.WebControls.RadEditorUtils 
{
	/// <summary>
	/// Replaces each of 26 punctuation characters with % followed by its ASCII code in lowercase
	/// hex, and reverses that replacement.
	/// </summary>
	internal class ContentEncoder
	{
		private static char[] _characters;
		private static byte[] _characterBytes;

		static ContentEncoder ()
		{
			_characters = new char[] { '%', '<', '>', '!', '\"',
					'#', '$', '&', '\'', '(', ')', ',', ':', ';', '=', 
					'?', '[', '\\', ']', '^', '`', '{', '|', '}', '~', '+' };
			// Every listed character is ASCII, so each gets exactly one byte and the two arrays
			// line up index for index.
			_characterBytes = System.Text.Encoding.ASCII.GetBytes(_characters);
		}

		/// <summary>
		/// '%' is replaced first, so the percent signs added for later characters are not encoded
		/// again. For example "a&lt;b" becomes "a%3cb" and "%" becomes "%25". Every code is at
		/// least 0x20, so each hex part has two digits.
		/// </summary>
		public static string Encode(string text)
		{	
			for (int ix = 0; ix < _characterBytes.Length; ix ++)
			{
   				text = text.Replace(
					_characters[ix].ToString(), "%" + _characterBytes[ix].ToString("x"));
			}

			return text;
		}

		/// <summary>
		/// Replace is case-sensitive, so only lowercase hex sequences are decoded; "%3C" is left as
		/// is. For example "%253c" has no "%3c" to decode on the '&lt;' pass, then becomes "%3c" on
		/// the final '%' pass, which is exactly what was encoded.
		/// </summary>
		public static string Decode(string text)
		{
			// decode backwards:
			//  %25 => % must be decoded first
			//  %3e => > must not be decoded before < entities, 
			//         otherwise they become malformed before processed

			for (int ix = _characterBytes.Length - 1; ix >= 0; ix --)
			{
   				text = text.Replace(
					"%" + _characterBytes[ix].ToString("x"), _characters[ix].ToString());
			}

			return text;
		}
	}
}

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// Collects the virtual paths of .js files under a folder. Within a folder, files are listed
	/// before its subfolders are visited, each sorted by name, depth first.
	/// </summary>
	public class IncludeScriptsBuilder
	{	private string _dir;
		private System.Web.HttpServerUtility _server;
		private RadEditor _editor;
		private string[] _excludePaths = new string[]{};
		private bool _recursive = true;

		/// <summary>
		/// Paths are mapped through the given HttpServerUtility.
		/// </summary>
		public IncludeScriptsBuilder(HttpServerUtility server, string dir, string[] excludePaths, bool recursive)
		{
			this._dir = dir;
			this._server = server;
			this._editor = null;
			this._excludePaths = excludePaths;
			this._recursive = recursive;
		}
		
		/// <summary>
		/// Paths are mapped through the editor's MapPath.
		/// </summary>
		public IncludeScriptsBuilder(RadEditor editor, string dir, string[] excludePaths, bool recursive)
		{
			this._dir = dir;
			this._server = null;
			this._editor = editor;
			this._excludePaths = excludePaths;
			this._recursive = recursive;
		}

		/// <summary>
		/// Returns a new list on each call, filled with path strings.
		/// </summary>
		public ArrayList GetJavaScriptFiles() 
		{
			ArrayList alScripts = new ArrayList();

			GetJavaScriptFilesRecursive(this._dir, alScripts);

			return alScripts;
		}

		/// <summary>
		/// A trailing slash is trimmed first, so a folder's last name segment and the exclusion
		/// check both see a clean path. A folder whose last segment starts with "_" is skipped
		/// together with everything below it, and this includes the starting folder. Exclusions
		/// must equal the trimmed path, ignoring case.
		/// </summary>
		private void GetJavaScriptFilesRecursive(string dir, ArrayList alScripts) 
		{
			if (dir.EndsWith("/") || dir.EndsWith("\\"))
			{
				dir = dir.Substring(0, dir.Length-1);
			}

			if (System.IO.Path.GetFileName(dir).StartsWith("_"))
			{
				return;
			}

			if (this._excludePaths != null && this._excludePaths.Length > 0)
			{
				foreach (string excludePath in this._excludePaths)
				{
					if (dir.ToLower() == excludePath.ToLower())
					{
						return;
					}
				}
			}

			string dirPath = MapPath(dir);
			if (Directory.Exists(dirPath))
			{
				// IncludeScripts aleatory behavior FIX
				string[] jsFiles = Directory.GetFiles(dirPath, "*.js");
				// GetFiles does not guarantee an order, so sorting keeps the include order the
				// same from run to run.
				Array.Sort(jsFiles);
				for (int ix = 0; ix < jsFiles.Length; ix ++) 
				{
					alScripts.Add(FixPath(jsFiles[ix], dir, dirPath));
				}

				string[] directories = Directory.GetDirectories(dirPath);
				Array.Sort(directories);
				// When recursion is off the loop never runs, and only the starting folder's files
				// are collected.
				for (int ix = 0; ix < directories.Length && this._recursive; ix ++) 
				{	
					GetJavaScriptFilesRecursive(FixPath(directories[ix], dir, dirPath), alScripts);
				}
			}
		}
		
		/// <summary>
		/// Uses the editor when one was given, otherwise the server utility.
		/// </summary>
		private string MapPath(string url)
		{
			if (this._editor != null)
			{
				return this._editor.MapPath(url);
			}
			else
			{
				return this._server.MapPath(url);
			}
		}
		
		/// <summary>
		/// Turns a physical path back into a virtual one. It drops dirPath plus one separator
		/// character and appends the rest to dir, ended by EndWithSlash. With dirPath
		/// "C:\site\Scripts" and the file "C:\site\Scripts\a.js", the remainder "a.js" is appended
		/// after dir.
		/// </summary>
		private string FixPath(string path, string dir, string dirPath)
		{
			return Jallavik.Telerik.RadEditorUtils.RadControl.EndWithSlash(dir) + path.Substring(dirPath.Length + 1);
		}
	}
}

namespace Jallavik.Telerik.WebControls.RadEditorUtils 
{
	public class RadControlsDirNotFoundException : DirectoryNotFoundException
	{
		/// <summary>
		/// The message is fixed, whichever way the exception was created.
		/// </summary>
		public override string Message
		{
			get
			{	
				return "the RadControls folder was not found";
			}
		}

		public RadControlsDirNotFoundException() : base()
		{

		}
	}
}

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// Settings for one script-folder scan: the relative folder, whether to recurse, and the
	/// folders to exclude.
	/// </summary>
	struct ScriptFolderDefinition
	{
		public readonly string RelativeFolderPath;
		public readonly bool Recursive;
		public readonly string[] ExcludeFolders;

		public ScriptFolderDefinition(string relativeFolderPath, bool recursive, string[] excludeFolders)
		{
			this.RelativeFolderPath = relativeFolderPath;
			this.Recursive = recursive;
			this.ExcludeFolders = excludeFolders;
		}

		/// <summary>
		/// Exclusions default to an empty array instead of null.
		/// </summary>
		public ScriptFolderDefinition(string relativeFolderPath, bool recursive)
		{
			this.RelativeFolderPath = relativeFolderPath;
			this.Recursive = recursive;
			this.ExcludeFolders = new string[]{};
		}
	}
}
