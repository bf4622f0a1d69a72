using System;
using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// Command button written with type "B". Subclasses reuse its attribute order and add fields
	/// after it.
	/// </summary>
	public class ToolbarButton : Tool
	{
		private string		_shortcut = String.Empty;
		private bool		_showIcon = true;
		private bool        _showText;
		private ToolsTextPosition _textPosition;
		private string		_iconUrl = String.Empty;

		public string Shortcut
		{
			get
			{
				return _shortcut;
			}
			set
			{
				_shortcut = value;
			}
		}

		public bool ShowText
		{
			get
			{
				// text cannot be hidden for the zoom, insertcustomlink, fontsize, fontname, realfontsize and applyclass commands
				switch (CommandName)
				{
					case "Zoom":
					case "InsertCustomLink":
					case "FontSize":
					case "FontName":
					case "RealFontSize":
					case "ApplyClass":
						return true;
					default:
						return _showText;
				}
			}
			set
			{
				_showText = value;
			}
		}

		public bool ShowIcon
		{
			get
			{
				// icons are never shown for the zoom, insertcustomlink, fontsize, fontname, realfontsize, applyclass and formatblock commands
				switch (CommandName)
				{
					case "Zoom":
					case "InsertCustomLink":
					case "FontSize":
					case "FontName":
					case "RealFontSize":
					case "ApplyClass":
					case "FormatBlock":
						return false;
					default:
						return _showIcon;
				}
			}
			set
			{
				_showIcon = value;
			}
		}

		public ToolsTextPosition TextPosition
		{
			get
			{
				return _textPosition;
			}
			set
			{
				_textPosition = value;
			}
		}

		public string IconUrl
		{
			get
			{
				return _iconUrl;
			}
			set
			{
				_iconUrl = value;
			}
		}

		/// <summary>
		/// Constructor which allows the developer to specify the name, enabled state and visiblity 
		/// state of the ToolbarButton.
		/// </summary>
		/// <param name="commandName">The command associated with this ToolbarButton.</param>
		/// <param name="isEnabled">If false, this toolbar will not be rendered.</param>
		public ToolbarButton(string commandName, bool isEnabled, bool isVisible) : base("B", commandName, isEnabled, isVisible)
		{
		}

		/// <summary>
		/// Constructor which allows the developer to specify the name and enabled state of the toolbar.
		/// </summary>
		/// <param name="commandName">The command associated with this ToolbarButton.</param>
		/// <param name="isEnabled">If false, this toolbar will not be rendered.</param>
		public ToolbarButton(string commandName, bool isEnabled) : this(commandName, isEnabled, true) {}

		/// <summary>
		/// Constructor which allows the developer to specify the commandname of the ToolbarButton.
		/// </summary>
		/// <param name="commandName">The command associated with this ToolbarButton.</param>
		public ToolbarButton(string commandName) : this(commandName, true, true) {}

		/// <summary>
		/// Lets subclasses give their own type code.
		/// </summary>
		protected ToolbarButton(string type, string commandName, bool isEnabled, bool isVisible) : base(type, commandName, isEnabled, isVisible)
		{
		}

		internal override void WriteTo(XmlWriter writer)
		{
			WriteStartElement(writer);
			WriteAttributes(writer);
			WriteEndElement(writer);
		}

		internal virtual void WriteAttributes(XmlWriter writer)
		{
			if (String.Empty != Shortcut) 
			{
				writer.WriteAttributeString("shortcut", Shortcut);
			}

			if (ShowText) 
			{
				writer.WriteAttributeString("showText", ShowText.ToString());
			}

			if (!ShowIcon) 
			{
				writer.WriteAttributeString("showIcon", ShowIcon.ToString());
			}
			// The text position is written every time. Its default is the enum's zero value, not
			// Toolbar's Right.
			writer.WriteAttributeString("textPosition", TextPosition.ToString());

			if (String.Empty != IconUrl) 
			{
				writer.WriteAttributeString("iconUrl", IconUrl);
			}		
		}

		internal override void WriteTo(JavaScriptWriter writer)
		{
			WriteToolStart(writer);
			WriteAttributes(writer);
			WriteToolEnd(writer);
		}

		internal virtual void WriteAttributes(JavaScriptWriter writer)
		{
			// This order is read by position on the client. Subclasses add their fields after
			// IconUrl.
			WriteAttribute(writer, CommandName);
			WriteAttribute(writer, Shortcut);
			WriteAttribute(writer, ShowText);
			WriteAttribute(writer, ShowIcon);
			WriteAttribute(writer, TextPosition.ToString().ToLower());
			WriteAttributePath(writer, IconUrl);
		}
	}
}
