/*
 * Models the editor's context menus, one per element name, and writes them in two forms: XML
 * through an XmlWriter and a JavaScript array literal through a JavaScriptWriter. ContextMenu
 * holds the upper-cased element name, an enabled flag and its tools. ContextMenuCollection accepts
 * only ContextMenu items and writes each one in list order inside a single wrapper. FromXml fills
 * in only the menu's own fields, so Tools stays empty until tools are added to it.
 */
using System;
using System.Collections;
using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// The tools of the context menu shown for one kind of element (forElement, e.g. "TABLE").
	/// </summary>
	public class ContextMenu
	{
		private string _forElement = String.Empty;
		private bool _isEnabled = true;
		private ToolCollection _tools = new ToolCollection();

		public string ForElement
		{
			get { return _forElement; }
			// A null value becomes empty and the name is upper-cased, so "table" and "TABLE" give
			// the same ForElement.
			set { _forElement = (value ?? "").ToUpper(); }
		}

		public bool IsEnabled
		{
			get { return _isEnabled; }
			set { _isEnabled = value; }
		}

		public ToolCollection Tools
		{
			get { return _tools; }
		}

		internal void WriteTo(XmlWriter writer)
		{
			writer.WriteStartElement("contextMenu");
			writer.WriteAttributeString("forElement", ForElement);
			// The attribute is written only for a disabled menu, as "False" from bool.ToString(),
			// so an enabled menu writes just forElement.
			if (!IsEnabled)
			{
				writer.WriteAttributeString("enabled", IsEnabled.ToString());
			}
			Tools.WriteTo(writer);
			writer.WriteEndElement();
		}

		/// <summary>
		/// Written as ['TABLE',true,[tools]].
		/// </summary>
		internal void WriteTo(JavaScriptWriter writer)
		{
			// The flag is written as lowercase text because bool.ToString() gives "True" and
			// "False", which are not script literals.
			writer.Write("['{0}',{1},", ForElement, IsEnabled ? "true" : "false");
			Tools.WriteTo(writer);
			writer.Write("]");
		}

		/// <summary>
		/// Reads the menu's own attributes; ToolsFileReader adds its tools.
		/// </summary>
		internal static ContextMenu FromXml(XmlNode node)
		{
			ContextMenu contextMenu = new ContextMenu();
			for (int i = 0; i < node.Attributes.Count; i++)
			{
				XmlAttribute attribute = node.Attributes[i];
				// Attribute names match in any case, and both "enabled" and "isenabled" set the
				// flag. Other attributes are ignored, and bool.Parse throws on any value other
				// than true or false.
				switch (attribute.Name.ToLower())
				{
					case "forelement":
						contextMenu.ForElement = attribute.Value;
						break;
					case "enabled":
					case "isenabled":
						contextMenu.IsEnabled = bool.Parse(attribute.Value);
						break;
				}
			}
			return contextMenu;
		}
	}

	[Serializable]
	public class ContextMenuCollection : CollectionBase
	{
		public ContextMenu this[int index]
		{
			get { return (ContextMenu)List[index]; }
		}

		public virtual void Add(ContextMenu contextMenu)
		{
			List.Add(contextMenu);
		}

		protected override void OnValidate(object value)
		{
			base.OnValidate(value);
			if (!(value is ContextMenu))
			{
				throw new ArgumentException("Collection only supports ContextMenu objects.");
			}
		}

		internal void WriteTo(XmlWriter writer)
		{
			writer.WriteStartElement("contextMenus");
			for (int i = 0; i < Count; i++)
			{
				this[i].WriteTo(writer);
			}
			writer.WriteEndElement();
		}

		internal void WriteTo(JavaScriptWriter writer)
		{
			writer.Write("[");
			for (int i = 0; i < Count; i++)
			{
				// A comma goes before every item but the first, so an empty collection writes
				// "[]".
				if (i > 0) writer.Write(",");
				this[i].WriteTo(writer);
			}
			writer.Write("]");
		}
	}
}
