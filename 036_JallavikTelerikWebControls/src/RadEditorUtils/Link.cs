/*
 * Builds and writes a tree of custom links, each with a name, an href, an optional target and
 * tooltip, and child links. The XML writer nests each child's link element inside its parent's
 * element. The script writer emits one nested array per link, and LinkCollection separates the
 * children with commas. FromXml builds the tree recursively: it reads a node's attributes, then
 * turns each child element into a child link.
 */
using System;
using System.Collections;
using System.Xml;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// An entry of the custom links tree (the InsertCustomLink tool): a name, an address, a target
	/// and a tooltip, with its child links.
	/// </summary>
	public class Link
	{
		private string _name;
		private string _href;
		/// <summary>
		/// Target and ToolTip start empty, and the XML writer treats empty as not set. Name and
		/// Href hold whatever the constructor was given.
		/// </summary>
		private string _target = String.Empty;
		private string _toolTip = String.Empty;
		private LinkCollection _childLinks = new LinkCollection();

		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}

		public string Href
		{
			get { return _href; }
			set { _href = value; }
		}

		public string Target
		{
			get { return _target; }
			set { _target = value; }
		}

		public string ToolTip
		{
			get { return _toolTip; }
			set { _toolTip = value; }
		}

		public LinkCollection ChildLinks
		{
			get { return _childLinks; }
		}

		public Link(string name, string href)
		{
			_name = name;
			_href = href;
		}

		public void Add(Link link)
		{
			_childLinks.Add(link);
		}

		public void Clear()
		{
			_childLinks.Clear();
		}

		internal virtual void WriteTo(XmlWriter writer)
		{
			writer.WriteStartElement("link");
			writer.WriteAttributeString("name", Name);
			writer.WriteAttributeString("href", Href);
			// An empty target is left out, and reading the XML back through FromXml restores the
			// same empty default.
			if (String.Empty != Target)
			{
				writer.WriteAttributeString("target", Target);
			}
			if (String.Empty != ToolTip)
			{
				writer.WriteAttributeString("tooltip", ToolTip);
			}
			// Children are written before the parent's end tag, so the element nesting follows the
			// tree.
			for (int i = 0; i < ChildLinks.Count; i++)
			{
				ChildLinks[i].WriteTo(writer);
			}
			writer.WriteEndElement();
		}

		/// <summary>
		/// Written as ['name','href','target','tooltip',[children]].
		/// </summary>
		internal virtual void WriteTo(JavaScriptWriter writer)
		{
			// Every field is quoted even when empty, giving '' for a missing target or tooltip.
			// Readers rely on the fixed positions: name 0, href 1, target 2, tooltip 3, children
			// 4.
			writer.Write("['{0}','{1}','{2}','{3}',", Name, Href, Target, ToolTip);
			ChildLinks.WriteTo(writer);
			writer.Write("]");
		}

		/// <summary>
		/// Reads a link element and, recursively, its child link elements.
		/// </summary>
		internal static Link FromXml(XmlNode node)
		{
			// Starts from empty strings, so a node without a name or href attribute yields empty
			// strings rather than null.
			Link link = new Link(String.Empty, String.Empty);
			for (int i = 0; i < node.Attributes.Count; i++)
			{
				XmlAttribute attribute = node.Attributes[i];
				// Names match in any case, so if both "Name" and "name" are present, the later
				// attribute wins.
				switch (attribute.Name.ToLower())
				{
					case "name":
						link.Name = attribute.Value;
						break;
					case "href":
						link.Href = attribute.Value;
						break;
					case "target":
						link.Target = attribute.Value;
						break;
					case "tooltip":
						link.ToolTip = attribute.Value;
						break;
				}
			}
			foreach (XmlNode child in node.ChildNodes)
			{
				// Every element child becomes a link whatever its tag, and text, whitespace and
				// comments are skipped. For example, <link name="a"><link name="b"/></link> gives
				// a with one child b.
				if (child.NodeType == XmlNodeType.Element)
				{
					link.Add(FromXml(child));
				}
			}
			return link;
		}
	}

	[Serializable]
	public class LinkCollection : CollectionBase
	{
		public Link this[int index]
		{
			get { return (Link)List[index]; }
		}

		public virtual void Add(Link link)
		{
			List.Add(link);
		}

		protected override void OnValidate(object value)
		{
			base.OnValidate(value);
			if (!(value is Link))
			{
				throw new ArgumentException("Collection only supports Link objects.");
			}
		}

		internal void WriteTo(JavaScriptWriter writer)
		{
			writer.Write("[");
			for (int i = 0; i < Count; i++)
			{
				// With no children this writes "[]", so every link's array keeps five entries.
				if (i > 0) writer.Write(",");
				this[i].WriteTo(writer);
			}
			writer.Write("]");
		}
	}
}
