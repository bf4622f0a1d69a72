/*
 * Acts as the root of the link hierarchy. In XML it writes its children inside one links element
 * without writing itself; in script it hands off to the child collection.
 */
using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	public class LinkTree : Link
	{
		
		public LinkTree() : base("Root", "Root")
		{
		}
		
		internal override void WriteTo(XmlWriter writer)
		{
			writer.WriteStartElement("links");

			for (int i =0; i < ChildLinks.Count; i++)
			{
				ChildLinks[i].WriteTo(writer);
			}
			writer.WriteEndElement();
		}

		internal override void WriteTo(JavaScriptWriter writer)
		{
			ChildLinks.WriteTo(writer);
		}
	}
}
