// Stand-in for Jallavik.ASM.SgmlReaderDll, the asset server's fork of the SGML reader (no package
// registry serves it). SgmlReader reads HTML from InputStream with the served HtmlAgilityPack and
// hands it out as XML through XmlReader: unclosed and misnested elements closed, entities decoded,
// attributes XML can't hold dropped (invalid or prefixed names, xmlns), a fragment or text outside
// a single root put under an "html" element. An element with a prefix (Word's o:p) keeps its name.
using System;
using System.IO;
using System.Xml;
using HtmlAgilityPack;

namespace Jallavik.ASM.Sgml
{
    public class SgmlReader : XmlReader
    {
        private XmlReader reader;
        private XmlNameTable nameTable = new NameTable();

        /// <summary>The HTML to read.</summary>
        public TextReader InputStream { get; set; }

        /// <summary>The document type; "HTML" is the one read here.</summary>
        public string DocType { get; set; }

        public override bool Read()
        {
            if (reader == null)
            {
                reader = new XmlNodeReader(Load());
            }
            return reader.Read();
        }

        private XmlDocument Load()
        {
            var html = new HtmlDocument { OptionFixNestedTags = true };
            html.Load(InputStream ?? TextReader.Null);

            var document = new XmlDocument(nameTable) { PreserveWhitespace = true };
            XmlNode root = document;
            if (!HasSingleRoot(html.DocumentNode))
            {
                root = document.AppendChild(document.CreateElement("html"));
            }
            Append(document, root, html.DocumentNode);
            return document;
        }

        private static bool HasSingleRoot(HtmlNode node)
        {
            int elements = 0;
            foreach (HtmlNode child in node.ChildNodes)
            {
                if (child.NodeType == HtmlNodeType.Element && IsName(child.Name))
                {
                    elements++;
                }
                else if (child.NodeType == HtmlNodeType.Text && !string.IsNullOrWhiteSpace(child.InnerText))
                {
                    return false;
                }
            }
            return elements == 1;
        }

        private static bool IsName(string name)
        {
            try
            {
                XmlConvert.VerifyName(name);
                return true;
            }
            catch (XmlException)
            {
                return false;
            }
        }

        private static void Append(XmlDocument document, XmlNode parent, HtmlNode node)
        {
            foreach (HtmlNode child in node.ChildNodes)
            {
                switch (child.NodeType)
                {
                    case HtmlNodeType.Element:
                        if (!IsName(child.Name))
                        {
                            Append(document, parent, child);
                            break;
                        }
                        int colon = child.Name.IndexOf(':');
                        XmlElement element = colon > 0
                            ? document.CreateElement(child.Name.Substring(0, colon), child.Name.Substring(colon + 1), "urn:x-prefix:" + child.Name.Substring(0, colon))
                            : document.CreateElement(child.Name);
                        foreach (HtmlAttribute attribute in child.Attributes)
                        {
                            string name = attribute.Name.ToLowerInvariant();
                            if (IsName(name) && name.IndexOf(':') < 0 && name != "xmlns" && !element.HasAttribute(name))
                            {
                                element.SetAttribute(name, HtmlEntity.DeEntitize(attribute.Value ?? ""));
                            }
                        }
                        parent.AppendChild(element);
                        Append(document, element, child);
                        break;
                    case HtmlNodeType.Text:
                        string text = child.ParentNode.Name == "script" || child.ParentNode.Name == "style" ? child.InnerText : HtmlEntity.DeEntitize(child.InnerText);
                        if (parent is XmlDocument)
                        {
                            break;
                        }
                        parent.AppendChild(string.IsNullOrWhiteSpace(text) ? (XmlNode)document.CreateWhitespace(text) : document.CreateTextNode(text));
                        break;
                    case HtmlNodeType.Comment:
                        string comment = ((HtmlCommentNode)child).Comment;
                        if (comment.StartsWith("<!--", StringComparison.Ordinal))
                        {
                            comment = comment.Substring(4);
                            comment = comment.EndsWith("-->", StringComparison.Ordinal) ? comment.Substring(0, comment.Length - 3) : comment;
                            parent.AppendChild(document.CreateComment(comment.Replace("--", "- -").TrimEnd('-')));
                        }
                        break;
                }
            }
        }

        public override int AttributeCount => reader == null ? 0 : reader.AttributeCount;
        public override string BaseURI => reader == null ? "" : reader.BaseURI;
        public override int Depth => reader == null ? 0 : reader.Depth;
        public override bool EOF => reader != null && reader.EOF;
        public override bool IsEmptyElement => reader != null && reader.IsEmptyElement;
        public override string LocalName => reader == null ? "" : reader.LocalName;
        public override string Name => reader == null ? "" : reader.Name;
        public override XmlNameTable NameTable => nameTable;
        public override string NamespaceURI => reader == null ? "" : reader.NamespaceURI;
        public override XmlNodeType NodeType => reader == null ? XmlNodeType.None : reader.NodeType;
        public override string Prefix => reader == null ? "" : reader.Prefix;
        public override ReadState ReadState => reader == null ? ReadState.Initial : reader.ReadState;
        public override string Value => reader == null ? "" : reader.Value;
        public override bool HasValue => reader != null && reader.HasValue;
        public override bool IsDefault => reader != null && reader.IsDefault;
        public override string GetAttribute(int i) => reader.GetAttribute(i);
        public override string GetAttribute(string name) => reader?.GetAttribute(name);
        public override string GetAttribute(string name, string namespaceURI) => reader?.GetAttribute(name, namespaceURI);
        public override string LookupNamespace(string prefix) => reader?.LookupNamespace(prefix);
        public override bool MoveToAttribute(string name) => reader != null && reader.MoveToAttribute(name);
        public override bool MoveToAttribute(string name, string ns) => reader != null && reader.MoveToAttribute(name, ns);
        public override bool MoveToElement() => reader != null && reader.MoveToElement();
        public override bool MoveToFirstAttribute() => reader != null && reader.MoveToFirstAttribute();
        public override bool MoveToNextAttribute() => reader != null && reader.MoveToNextAttribute();
        public override bool ReadAttributeValue() => reader != null && reader.ReadAttributeValue();
        public override void ResolveEntity() => reader?.ResolveEntity();
        public override void Skip() => reader?.Skip();

        public override void Close()
        {
            reader?.Close();
            InputStream?.Close();
        }
    }
}
