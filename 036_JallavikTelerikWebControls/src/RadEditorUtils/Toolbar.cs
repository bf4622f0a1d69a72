using System;
using System.Xml;
using System.Web;
using System.Web.UI.WebControls;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// Named group of tools that can be written out as XML or as a script array.
	/// </summary>
	public class Toolbar 
	{
		private string _name;
		private string _dockingZoneId;
		private bool _isDockable;
		private bool _isEnabled;
		private bool _showToolsText;
		private string _forElement;
		private string _id;
		private bool _isRibbon;

		private ToolsTextPosition _toolsTextPosition = ToolsTextPosition.Right;

		/// <summary>
		/// The collection of tools for this toolbar.
		/// </summary>
		private ToolCollection _tools = new ToolCollection();

		/// <summary>
		/// Represents the DOM id of this toolbar.
		/// </summary>
		internal string Id
		{
			get
			{
				return _id;
			}
			set
			{
				_id = value;
			}
		}

		/// <summary>
		/// The name of this toolbar.
		/// </summary>
		public string Name
		{
			get
			{
				return _name;
			}
			set
			{
				_name = value;
			}
		}

		/// <summary>
		/// The DOM id of the docking zone.  The toolbar is initially placed in its parent's docking zone with this name.
		/// </summary>
		public string DockingZoneId
		{
			get
			{
				return _dockingZoneId;
			}
			set
			{
				_dockingZoneId = value;
			}
		}

		/// <summary>
		/// IsDockable is used to determine whether or not this toolbar can be docked in another docking zone or if it can be undocked to become floating overtop of the content area.
		/// </summary>
		public bool IsDockable
		{
			get
			{
				return _isDockable;
			}
			set
			{
				_isDockable = value;
			}
		}

		/// <summary>
		/// Specifies that this is a Ribbon tool bar.
		/// </summary>
		public bool IsRibbon
		{
			get
			{
				return _isRibbon;
			}
			set
			{
				_isRibbon = value;
			}
		}


		/// <summary>
		/// A toolbar that is not enabled will not be rendered.
		/// </summary>
		public bool IsEnabled
		{
			get
			{
				return _isEnabled;
			}
			set
			{
				_isEnabled = value;
			}
		}

		/// <summary>
		/// Gets a collection of Toolbar tools.  The tools that are displayed in a Toolbar are determined by the elements in this collection.
		/// </summary>
		public ToolCollection Tools
		{
			get
			{
				return _tools;
			}
		}

		/// <summary>
		/// When ShowToolsText is set to true, the tools in the toolbar will have their text displayed.
		/// When ShowToolsText is set to false, the tools in the toolbar will have their text hidden.
		/// </summary>
		public bool ShowToolsText
		{
			get
			{
				return _showToolsText;
			}
			// Pushes the value to the tools present now. Tools added later keep their own setting.
			set
			{
				_showToolsText = value;
				for (int i = 0; i < Tools.Count; i++)
				{
					if (Tools[i] is ToolbarButton)
					{
						((ToolbarButton)Tools[i]).ShowText = _showToolsText;
					}
					else if (Tools[i] is ToolbarDropDown)
					{
						((ToolbarDropDown)Tools[i]).ShowText = _showToolsText;
					}
				}
			}
		}

		/// <summary>
		/// Sets and gets the ToolsTextPosition property which determines the location of the text relative to the icon of the each tool.
		/// </summary>
		public ToolsTextPosition ToolsTextPosition
		{
			get
			{
				return _toolsTextPosition;
			}
			// Like ShowToolsText, this only changes the tools already in the collection.
			set
			{
				_toolsTextPosition = value;
				for (int i = 0; i < Tools.Count; i++)
				{
					if (Tools[i] is ToolbarButton)
					{
						((ToolbarButton)Tools[i]).TextPosition = _toolsTextPosition;
					}
					else if (Tools[i] is ToolbarDropDown)
					{
						((ToolbarDropDown)Tools[i]).TextPosition = _toolsTextPosition;
					}
				}
			}
		}

		/// <summary>
		/// Gets and sets the DocumentElement value used as a parameter for executing commands on specific element elements
		/// </summary>
		public string ForElement
		{
			get
			{
				return _forElement;
			}
			set
			{
				// Null becomes empty and the rest is upper-cased, e.g. "td" becomes "TD". Because
				// of this, XML writing never meets a null here.
				_forElement = (value ?? "").ToUpper();
			}
		}

		/// <summary>
		/// Constructor which allows the developer to specify the name, docking zone id, and enabled state of the toolbar.
		/// </summary>
		/// <param name="name">Name of the toolbar.</param>
		/// <param name="dockingZoneId">The DOM id of the docking zone in which to place this toolbar.</param>
		/// <param name="isEnabled">If false, this toolbar will not be rendered.</param>
		public Toolbar(string name, string dockingZoneId, bool isEnabled)
		{
			_name = name;
			_dockingZoneId = dockingZoneId;
			_isEnabled = isEnabled;
			// New toolbars are dockable unless this is later changed.
			_isDockable = true;
		}
		/// <summary>
		/// Constructor which allows the developer to specify the name of the toolbar.
		/// The resulting toolbar will be enabled.
		/// </summary>
		/// <param name="name">Name of the toolbar.</param>
		public Toolbar(string name) : this(name, "", true) {}

		/// <summary>
		/// Writes the Toolbar's data to the specified XmlWriter.  This is used to generate the XML which is passed to any RadEditor instance.
		/// </summary>
		/// <param name="writer">The writer to which the Toolbar's data should be written.</param>
		internal void WriteTo(XmlWriter writer)
		{
			writer.WriteStartElement("tools");
			writer.WriteAttributeString("name", Name);

			// Id is never set by a constructor. When it is null, the reference check passes and
			// the attribute is written with an empty value.
			if (String.Empty != Id)
			{
				writer.WriteAttributeString("id", Id);
			}

			if (String.Empty != DockingZoneId)
			{
				writer.WriteAttributeString("dockingZone", DockingZoneId);
			}

			if (!IsDockable) 
			{
				writer.WriteAttributeString("dockable", IsDockable.ToString());
			}

			if (IsRibbon)
			{
				writer.WriteAttributeString("ribbon", IsRibbon.ToString());
			}

			if (!IsEnabled) 
			{
				writer.WriteAttributeString("enabled", IsEnabled.ToString());
			}

			if (ShowToolsText) 
			{
				writer.WriteAttributeString("showToolsText", ShowToolsText.ToString());
			}

			// Always written, even at its default of Right.
			writer.WriteAttributeString("toolsTextPosition", ToolsTextPosition.ToString());

			if (String.Empty != ForElement) 
			{
				writer.WriteAttributeString("forElement", ForElement);
			}

			//Write out all of the childnodes
			Tools.WriteTo(writer);
			writer.WriteEndElement();
		}

		internal void WriteTo(JavaScriptWriter writer)
		{
			writer.Write("[");
			// The field order is fixed and is read by position on the client: id, name, docking
			// zone, dockable, forElement, ribbon. The trailing comma comes before the tools.
			writer.Write("'{0}','{1}','{2}',{3},'{4}',{5},",
				Id, Name,
				DockingZoneId,
				(IsDockable ? "true" : "false"),
				ForElement,
				(IsRibbon ? "true" : "false")
				);

			//Write out all of the childnodes
			Tools.WriteTo(writer);
			writer.Write("]");
		}
	}
}
