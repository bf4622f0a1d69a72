/*
 * Separator tool with type code "S" and an empty command name; XML output adds separator="true"
 * and JavaScript output is ['S'].
 */
using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	public class ToolbarSeparator : Tool
	{
		public ToolbarSeparator() : base("S")
		{
		}

		internal override void WriteTo(XmlWriter writer)
		{
			WriteStartElement(writer);
			writer.WriteAttributeString("separator", "true");
			WriteEndElement(writer);
		}

		internal override void WriteTo(JavaScriptWriter writer)
		{
			WriteToolStart(writer);
			WriteToolEnd(writer);
		}
	}
}
