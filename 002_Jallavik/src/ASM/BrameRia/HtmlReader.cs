/*
 * Reads HTML through the SGML reader and drops namespace-prefixed elements.
 */
using System;
using System.IO;
using System.Xml;

namespace Jallavik.ASM.BrameRia
{
    using Jallavik.ASM.Sgml;

    public class HtmlReader : SgmlReader
    {
        public HtmlReader(TextReader reader)
        {
            this.InputStream = reader;
            this.DocType = "HTML";
        }

        public HtmlReader(string content)
        {
            this.InputStream = new StringReader(content);
            this.DocType = "HTML";
        }

        public override bool Read()
        {
            bool r = base.Read();
            // A colon after the first character marks a prefixed name like "o:p"; Skip moves past
            // that element and its children, and true is still returned.
            if (r && this.NodeType == XmlNodeType.Element && this.Name.IndexOf(':') > 0)
            {
                this.Skip();
            }

            return r;
        }
    }
}
