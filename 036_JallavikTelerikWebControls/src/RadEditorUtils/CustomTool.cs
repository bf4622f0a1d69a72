using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// A tool of type "custom" in the tools file: the page's script supplies it, so the server
	/// writes only its command name.
	/// </summary>
	public class CustomTool : Tool
	{
		public CustomTool(string commandName) : base("CUSTOM", commandName)
		{
		}

		internal override void WriteTo(XmlWriter writer)
		{
			WriteStartElement(writer);
			WriteEndElement(writer);
		}

		internal override void WriteTo(JavaScriptWriter writer)
		{
			WriteToolStart(writer);
			WriteAttribute(writer, CommandName);
			WriteToolEnd(writer);
		}
	}

	/// <summary>
	/// The table of a drop-down tool drawn with its text; it carries the width of the text part,
	/// written as the toolWidth attribute for the client script that sizes the drop-down.
	/// </summary>
	public class ToolbarTable : System.Web.UI.HtmlControls.HtmlTable
	{
		private int _toolWidth;

		public int ToolWidth
		{
			get { return _toolWidth; }
			set { _toolWidth = value; }
		}

		protected override void RenderAttributes(System.Web.UI.HtmlTextWriter writer)
		{
			if (_toolWidth > 0)
			{
				Attributes["toolWidth"] = _toolWidth.ToString();
			}
			base.RenderAttributes(writer);
		}
	}
}
