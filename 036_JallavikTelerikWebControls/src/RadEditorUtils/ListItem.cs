/*
 * Holds one drop-down entry (text, value and icon URL, all defaulting to empty) and writes it
 * either as an XML item element or as a three-value JavaScript array.
 */
using System;
using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	public class ListItem
	{
		private string _text = String.Empty;
		private string _value = String.Empty;
		private string _iconUrl = String.Empty;

		public string Text
		{
			get
			{
				return _text;
			}
			set
			{
				_text = value;
			}
		}

		public string Value
		{
			get
			{
				return _value;
			}
			set
			{
				_value = value;
			}
		}

		public string IconUrl
		{
			get
			{
				return _iconUrl ;
			}
			set
			{
				_iconUrl = value;
			}
		}

		public ListItem(string text, string value)
		{
			_text = text;
			_value = value;
		}

		public ListItem(string text) : this(text, String.Empty) {}

		public ListItem() : this(String.Empty, String.Empty) {}

		internal void WriteTo(XmlWriter writer)
		{
			writer.WriteStartElement("item");

			// A property equal to the empty string gets no attribute, so a default-constructed
			// item writes a bare item element.
			if (String.Empty != Text)
			{
				writer.WriteAttributeString("name", Text);
			}

			if (String.Empty != Value)
			{
				writer.WriteAttributeString("value", Value);
			}

			if (String.Empty != IconUrl)
			{
				writer.WriteAttributeString("iconUrl", Utility.FixPath(IconUrl));
			}

			writer.WriteEndElement();
		}

		internal void WriteTo(JavaScriptWriter writer)
		{
			// The order here is value, text, icon path, unlike the XML attribute order, and each
			// value goes into its single-quoted slot as given.
			writer.Write("['{0}','{1}','{2}']", Value, Text, Utility.FixPath(IconUrl));
		}

	}
}
