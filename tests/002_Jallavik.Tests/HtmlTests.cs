/*
 * Tests HtmlReader and HtmlWriter by copying a parsed HTML string node by node into an XmlWriter
 * over a StringBuilder, then comparing the builder's text with the expected markup.
 */
using System.IO;
using System.Text;
using System.Xml;
using Xunit;

namespace Jallavik.ASM.BrameRia.Tests
{
    /// <summary>HtmlReader and HtmlWriter as the WebDAV folder's HTML upload cleans a page with them.</summary>
    public class HtmlTests
    {
        /// <summary>
        /// The first Read puts the reader on its first node. Each WriteNode call writes that node
        /// with its subtree and moves the reader past it, so the loop ends at EOF. Flush comes
        /// before the builder is read because the writer can buffer.
        /// </summary>
        private static string Copy(HtmlReader reader, XmlWriter writer, StringBuilder output)
        {
            reader.Read();
            while (!reader.EOF)
            {
                writer.WriteNode(reader, true);
            }
            writer.Flush();
            return output.ToString();
        }

        [Fact]
        public void MalformedHtmlIsReadAsXml()
        {
            var output = new StringBuilder();
            var writer = XmlWriter.Create(output, new XmlWriterSettings { OmitXmlDeclaration = true, ConformanceLevel = ConformanceLevel.Fragment });
            string xml = Copy(new HtmlReader("<P CLASS=intro>One<br>two &amp; <b>three</P><p>four &nbsp;<o:p>Word's</o:p><img src=a.png>"), writer, output);

            // Expected result: tag and attribute names are lower-cased and unquoted values are
            // quoted. The open b is closed inside its p, empty elements are self-closed, and
            // &nbsp; becomes U+00A0. The o:p element is dropped with its text, and everything sits
            // under one html root.
            Assert.Equal("<html><p class=\"intro\">One<br />two &amp; <b>three</b></p><p>four \u00a0<img src=\"a.png\" /></p></html>", xml);
            // LoadXml throws if the copy is not well-formed XML.
            new XmlDocument().LoadXml(xml);
        }

        [Fact]
        public void TheFilteringWriterKeepsTheAllowedTagsAndAttributesOnly()
        {
            var output = new StringBuilder();
            var writer = new HtmlWriter(output) { FilterOutput = true };
            string xml = Copy(new HtmlReader(new StringReader("<div style=\"x\" class=c><font face=Arial color=red>Hi</font>\r\n<!-- note --><section>Text</section></div>")), writer, output);

            // The filter drops the style and face attributes, the comment and the line break, and
            // writes section as dd.
            Assert.Equal("<div class=\"c\"><font color=\"red\">Hi</font><dd>Text</dd></div>", xml);
        }
    }
}
