/*
 * A name/value pair that becomes a parameter element with name and value attributes, or a two-item
 * array ['name','value'] whose strings JavaScriptWriter escapes. FromXml reads the XML form back.
 */
using System;
using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	public class Parameter
	{
		private string _name = string.Empty;
		private string _value = string.Empty;

		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}
		public string Value
		{
			get { return _value; }
			set { _value = value; }
		}

		public Parameter(){;}
		public Parameter(string name, string value)
		{
			Name = name;
			Value = value;
		}

		internal void WriteTo(XmlWriter writer)
		{
			writer.WriteStartElement("parameter");
			writer.WriteAttributeString("name", Name);
			writer.WriteAttributeString("value", Value);
	
			writer.WriteEndElement();
		}

		internal void WriteTo(JavaScriptWriter writer)
		{
			writer.Write("['{0}','{1}']", Name, Value);
		}

		internal static Parameter FromXml(XmlNode node)
		{
			Parameter parameter = new Parameter();
			// Attribute names are matched regardless of case. Others are ignored, and a missing
			// one leaves an empty string.
			for(int i=0;i< node.Attributes.Count;i++)
			{
				XmlAttribute attribute = node.Attributes[i];
				switch (attribute.Name.ToLower())
				{
					case "name":
						parameter.Name= attribute.Value;
						break;
					case "value":
						parameter.Value = attribute.Value;
						break;
				}
			}
			return parameter;
		}
	}
}
