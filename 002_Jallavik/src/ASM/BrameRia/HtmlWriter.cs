using System;
using System.IO;
using System.Xml;

namespace Jallavik.ASM.BrameRia
{
    /// <summary>
    /// XML writer that, when FilterOutput is set, keeps only allowed tags and attributes. Text is
    /// escaped here and then written raw.
    /// </summary>
    public class HtmlWriter : XmlTextWriter
    {
        #region Filter Properties

        /// <summary>
        /// Filter elements and attributes according
        /// to AllowedTags, ReplacementTag, and AllowedAttributes.
        /// </summary>
        public bool FilterOutput = false;

        /// <summary>
        /// The tags that should be allowed; the default
        /// is to allow all HTML 4 elements.
        /// </summary>
        public string[] AllowedTags = new string[] {
            "html", "head", "title", "base", "link", "meta", "style", "script", "server", "body",
            "frameset", "p", "h1", "h2", "h3", "h4", "h5", "h6", "ul", "ol",
            "dl", "dir", "menu", "pre", "listing", "xmp", "plaintext", "address", "blockquote", "form",
            "isindex", "fieldset", "table", "hr", "div", "multicol", "nosave", "layer", "ilayer", "nolayer",
            "align", "center", "ins", "del", "li", "dt", "dd", "caption", "colgroup", "col",
            "thead", "tfoot", "tbody", "tr", "td", "th", "q", "a", "br", "img",
            "object", "applet", "servlet", "param", "embed", "noembed", "iframe", "frame", "noframes", "noscript",
            "b", "i", "u", "tt", "s", "strike", "big", "small", "sub", "sup",
            "em", "strong", "dfn", "code", "samp", "kbd", "var", "cite", "abbr", "acronym",
            "span", "blink", "nobr", "wbr", "marquee", "bgsound", "comment", "spacer", "keygen", "nolayer",
            "ilayer", "map", "area", "input", "select", "option", "optgroup", "textarea", "label", "legend",
            "button", "basefont", "font", "bdo" };

        /// <summary>
        /// Newlines can keep phrases separated when they shouldn't be,
        /// so the default behavior is to strip them.
        /// </summary>
        public bool RemoveNewlines = true;

        /// <summary>
        /// The replacement for unallowed tags;
        /// the default replacement preserves structure if converting
        /// Word's HTML format, which is the main purpose of this class.
        /// </summary>
        public string ReplacementTag = "dd";

        /// <summary>
        /// The attributes that should be allowed.
        /// </summary>
        public string[] AllowedAttributes = new string[] {
            "class", "href", "target", "border", "src", "align", "width", "height", "color", "size" };

        /// <summary>
        /// In Word's HTML documents, nonbreaking spaces
        /// usually appear three in a row due to treating a single tab
        /// as three spaces; this behavior can be disabled.
        /// </summary>
        public bool ReduceConsecutiveSpace = true;

        #endregion

        #region Specialized Constructors

        public HtmlWriter(TextWriter writer) : base(writer)
        {
            
        }

        public HtmlWriter(System.Text.StringBuilder builder) : base(new StringWriter(builder))
        {
        }

        public HtmlWriter(Stream stream, System.Text.Encoding enc) : base(stream, enc)
        {
        }

        #endregion

        #region Filter Overrides

        public override void WriteString(string text)
        {

            // The no-break space is turned into &nbsp; before escaping, and since "&" is never
            // escaped the entity text passes through. For the same reason literal ampersands in
            // the text are not escaped either.
            text = text.Replace("\u00A0", "&nbsp;");
            text = text.Replace("<![CDATA[", "");
            text = text.Replace("]]>", "");
            // CDATA markers are stripped before "<" and ">" are escaped, so CDATA content comes
            // out as plain escaped text.
            text = text.Replace("<","&lt;");
            text = text.Replace(">","&gt;");
            text = text.Replace("'","&apos;");
            text = text.Replace("\"","&quot;");        
    
            if (this.FilterOutput)
            {
                text = text.Trim();
                if (this.ReduceConsecutiveSpace)
                    text = text.Replace("&nbsp;&nbsp;&nbsp;","&nbsp;");
                if (RemoveNewlines)
                    text = text.Replace(Environment.NewLine," ");
                base.WriteRaw(text);
            }
            else
            {
                base.WriteRaw(text);
            }
        }

        public override void WriteWhitespace(string ws)
        {
            if (!this.FilterOutput)
                base.WriteWhitespace(ws);
        }

        public override void WriteComment(string text)
        {
            if (!this.FilterOutput)
                base.WriteComment (text);
        }
  
        public override void WriteStartElement(string prefix, string localName, string ns)
        {
            if (this.FilterOutput)
            {
                bool ok = false;
                
                // Tags are matched in lower case, and any tag not on the list is written under
                // ReplacementTag with its contents kept.
                string element = localName.ToLower();
                foreach (string tag in AllowedTags)
                {
                    if (tag == element)
                    {
                        ok = true;
                        break;
                    }
                }

                if (!ok)
                    localName = this.ReplacementTag;
            }

            base.WriteStartElement(prefix, localName, ns);
        }

        /// <summary>
        /// These are method overrides from the base class. Makes it
        /// filter attributes for allowed ones only.
        /// </summary>
        /// <param name="reader"></param>
        /// <param name="defattr"></param>
        public override void WriteAttributes(XmlReader reader, bool defattr)
        {
            // Dropped attributes are still read through to the end, so the reader stays in step.
            if (FilterOutput)
            {
                if (reader == null)
                {
                    throw new ArgumentNullException("reader");
                }
                if (reader.NodeType != XmlNodeType.Element && reader.NodeType != XmlNodeType.XmlDeclaration)
                {
                    if (reader.NodeType != XmlNodeType.Attribute)
                    {
                        throw new XmlException("Xml_InvalidPosition");
                    }
                    do {
                        if (defattr || !reader.IsDefault)
                        {
                            
                            // enter core of overridden code
                            bool ok = false;
                            string attr = reader.LocalName.ToLower();
                            foreach(string test in this.AllowedAttributes)
                            {
                                if (test == attr)
                                {
                                    ok = true;
                                    break;
                                }
                            }

                            if (ok)
                            {
                                base.WriteStartAttribute(reader.Prefix, attr, reader.NamespaceURI);
                            }

                            while (reader.ReadAttributeValue())
                            {
                                if (reader.NodeType == XmlNodeType.EntityReference)
                                {
                                    if (ok)
                                    {
                                        base.WriteEntityRef(reader.Name);
                                    }
                                }
                                else if (ok)
                                {
                                    this.WriteString(reader.Value);
                                }
                            }

                            if (ok)
                            {
                                base.WriteEndAttribute();
                            }

                            // end core of overridden code

                        }
                    }
                    while (reader.MoveToNextAttribute());
                }
                else
                {
                    // When positioned on an element, this recurses from the first attribute and
                    // then returns the reader to the element.
                    if (reader.MoveToFirstAttribute())
                    {
                        this.WriteAttributes(reader, defattr);
                        reader.MoveToElement();
                    }
                }
            }
            else
            {
                base.WriteAttributes(reader,defattr);
            }
        }
        #endregion
    }
}
