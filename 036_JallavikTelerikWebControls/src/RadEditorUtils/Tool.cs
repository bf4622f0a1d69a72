/*
 * Serves as the abstract base of the toolbar tools, keeping a short type code, a command name and
 * enabled and visible flags. It gives subclasses the pieces to write a tool either as an XML tool
 * element or as a JavaScript array. The JavaScript helpers share the needSeparator flag, so values
 * must go through these helpers in order for commas to land between them.
 */
using System;
using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	public abstract class Tool
	{
		private string  _type;
		private string	_commandName;
		private bool    _isEnabled = true;
		private bool    _isVisible = true;

		/// <summary>
		/// True once a value has been written, so the next value gets a leading comma; subclasses
		/// set it directly after writing nested arrays.
		/// </summary>
		protected bool  needSeparator;

		public string CommandName
		{
			get
			{
				return _commandName;
			}
			set
			{
				_commandName = value;
			}
		}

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

		internal string Type
		{
			get
			{
				return _type;
			}
		}

		protected Tool(string type, string commandName, bool isEnabled, bool isVisible)
		{
			_type = type;
			_commandName = commandName;
			_isEnabled = isEnabled;
			_isVisible = isVisible;
		}

		protected Tool(string type, string commandName, bool isEnabled) : this(type, commandName, isEnabled, true)
		{
		}

		protected Tool(string type, string commandName) : this(type, commandName, true, true)
		{
		}

		protected Tool(string type) : this(type, String.Empty, true, true)
		{
		}

		internal void WriteStartElement(XmlWriter writer)
		{
			writer.WriteStartElement("tool");

			if (String.Empty != CommandName)
			{
				writer.WriteAttributeString("name", CommandName);
			}

			if (String.Empty != Type)
			{
				writer.WriteAttributeString("type", Type);
			}

			if (!IsEnabled) 
			{
				// Only a disabled tool gets this attribute, written as "False" by bool.ToString.
				writer.WriteAttributeString("enabled", IsEnabled.ToString());
			}
		}

		internal void WriteEndElement(XmlWriter writer)
		{
			writer.WriteEndElement();
		}

		internal void WriteStartElement(JavaScriptWriter writer)
		{
			WriteSeparator(writer);
			writer.Write("[");
		}

		internal void WriteEndElement(JavaScriptWriter writer)
		{
			// Because this resets the flag, a following sibling array gets no comma unless the
			// caller sets needSeparator again, as the drop-down item loop does.
			needSeparator = false;
			writer.Write("]");
		}

		internal void WriteSeparator(JavaScriptWriter writer)
		{
			if ( needSeparator )
			{
				writer.Write(",");
			}
			needSeparator = false;
		}

		internal void WriteAttribute(JavaScriptWriter writer, string value)
		{
			WriteSeparator(writer);
			writer.Write("'{0}'", value);
			needSeparator = true;
		}

		internal void WriteAttributePath(JavaScriptWriter writer, string path)
		{
			WriteAttribute(writer, Utility.FixPath(path));
		}

		internal void WriteAttribute(JavaScriptWriter writer, bool value)
		{
			WriteSeparator(writer);
			writer.Write("{0}", (value ? "true" : "false"));
			needSeparator = true;
		}

		internal void WriteAttribute(JavaScriptWriter writer, int value)
		{
			WriteSeparator(writer);
			writer.Write("{0}", value.ToString());
			needSeparator = true;
		}

		internal void WriteToolStart(JavaScriptWriter writer)
		{
			WriteStartElement(writer);
			// The type code comes first in the array, so a separator writes ['S'].
			WriteAttribute(writer, _type);
		}

		internal void WriteToolEnd(JavaScriptWriter writer)
		{
			WriteEndElement(writer);
		}

		internal abstract void WriteTo(XmlWriter writer);

		internal abstract void WriteTo(JavaScriptWriter writer);
	}
}
