// Stand-in for the TidyNet library (a .NET port of HTML Tidy that no package registry serves).
// Tidy.Parse reads HTML with the served HtmlAgilityPack and writes it back as well-formed XHTML:
// lower-case names, quoted and escaped attribute values, closed and self-closed elements, numeric
// entities, no names XML can't hold (Word's o:p and the like). A fragment stays a fragment and a
// document a document. The parser's complaints come back as warnings in the message collection.
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using HtmlAgilityPack;

namespace TidyNet
{
    public enum CharEncoding { Raw, ASCII, Latin1, UTF8 }

    public enum DocType { Omit, Auto, Strict, Loose }

    public enum MessageLevel { Info, Warning, Error }

    /// <summary>The settings callers give before Parse.</summary>
    public class TidyOptions
    {
        public CharEncoding CharEncoding { get; set; } = CharEncoding.ASCII;
        /// <summary>
        /// Strict and Loose add no DOCTYPE here, where Tidy writes the matching one; a DOCTYPE read
        /// from the input is kept unless this is Omit.
        /// </summary>
        public DocType DocType { get; set; } = DocType.Auto;
        public bool RawOut { get; set; }
        /// <summary>
        /// Never read, so no generator meta element is added, as Tidy adds when this is on.
        /// </summary>
        public bool TidyMark { get; set; } = true;
        /// <summary>
        /// Never read, nor is MakeClean: Tidy's clean-up of Word markup and of presentational tags
        /// into CSS classes is not done; only names XML can't hold are unwrapped.
        /// </summary>
        public bool Word2000 { get; set; }
        public bool QuoteNbsp { get; set; } = true;
        /// <summary>
        /// Never read: ampersands are always written as &amp;amp;, while Tidy leaves bare ones when
        /// this is off.
        /// </summary>
        public bool QuoteAmpersand { get; set; } = true;
        public bool NumEntities { get; set; }
        public bool QuoteMarks { get; set; }
        public bool Xhtml { get; set; }
        public bool XmlOut { get; set; }
        public bool MakeClean { get; set; }
        public bool DropEmptyParas { get; set; }
        public bool DropFontTags { get; set; }
        public bool LogicalEmphasis { get; set; }
    }

    public class TidyMessage
    {
        public TidyMessage(int line, int column, MessageLevel level, string message)
        {
            Line = line;
            Column = column;
            Level = level;
            Message = message;
        }

        public int Line { get; }
        public int Column { get; }
        public MessageLevel Level { get; }
        public string Message { get; }

        public override string ToString()
        {
            return string.Format("line {0} column {1} - {2}: {3}", Line, Column, Level, Message);
        }
    }

    public class TidyMessageCollection : CollectionBase
    {
        public int Errors { get; private set; }
        public int Warnings { get; private set; }

        public void Add(TidyMessage message)
        {
            if (message.Level == MessageLevel.Error) Errors++;
            if (message.Level == MessageLevel.Warning) Warnings++;
            List.Add(message);
        }

        public override string ToString()
        {
            return string.Join(Environment.NewLine, InnerList.Cast<TidyMessage>());
        }
    }

    public class Tidy
    {
        static readonly string[] VoidElements = { "area", "base", "basefont", "br", "col", "embed", "frame", "hr", "img", "input", "isindex", "link", "meta", "param", "source", "wbr" };
        static readonly Regex XmlName = new Regex("^[A-Za-z_][A-Za-z0-9_.-]*$");

        public TidyOptions Options { get; } = new TidyOptions();

        /// <summary>Reads HTML from input and writes the XHTML to output.</summary>
        public void Parse(Stream input, Stream output, TidyMessageCollection messages)
        {
            var encoding = Options.CharEncoding == CharEncoding.Latin1 ? Encoding.GetEncoding("iso-8859-1") : new UTF8Encoding(false);
            var doc = new HtmlDocument { OptionFixNestedTags = true, OptionAutoCloseOnEnd = true };
            doc.Load(input, encoding);
            // Every complaint is added as a warning, so the collection's Errors count stays zero,
            // while Tidy reports real errors as Error messages.
            foreach (var error in doc.ParseErrors)
                messages.Add(new TidyMessage(error.Line, error.LinePosition, MessageLevel.Warning, error.Reason));

            var text = new StringBuilder();
            // No html, head or body is added around a fragment, which Tidy does unless asked for
            // the body only.
            foreach (var node in doc.DocumentNode.ChildNodes)
                Write(node, text);
            var bytes = encoding.GetBytes(text.ToString());
            output.Write(bytes, 0, bytes.Length);
            output.Flush();
        }

        void Write(HtmlNode node, StringBuilder text)
        {
            switch (node.NodeType)
            {
                case HtmlNodeType.Text:
                    var raw = ((HtmlTextNode)node).Text;
                    if (node.ParentNode != null && (node.ParentNode.Name == "script" || node.ParentNode.Name == "style"))
                        text.Append(raw.IndexOfAny(new[] { '<', '&' }) < 0 || raw.Contains("<![CDATA[") ? raw : "<![CDATA[" + raw.Replace("]]>", "]]]]><![CDATA[>") + "]]>");
                    else
                        text.Append(Escape(HtmlEntity.DeEntitize(raw), false));
                    break;
                case HtmlNodeType.Comment:
                    var comment = ((HtmlCommentNode)node).Comment;
                    if (comment.StartsWith("<!DOCTYPE", StringComparison.OrdinalIgnoreCase))
                    {
                        if (Options.DocType != DocType.Omit) text.Append(comment);
                    }
                    else if (comment.StartsWith("<!--"))
                    {
                        var body = comment.Substring(4, Math.Max(0, comment.Length - 7));
                        text.Append("<!--").Append(body.Replace("--", "- -").TrimEnd('-')).Append("-->");
                    }
                    break;
                case HtmlNodeType.Element:
                    WriteElement(node, text);
                    break;
            }
        }

        void WriteElement(HtmlNode node, StringBuilder text)
        {
            string name = node.Name.ToLowerInvariant();
            if (Options.LogicalEmphasis && name == "i") name = "em";
            if (Options.LogicalEmphasis && name == "b") name = "strong";
            bool unwrap = !XmlName.IsMatch(name) || (Options.DropFontTags && name == "font");
            if (Options.DropEmptyParas && name == "p" && node.InnerText.Trim().Length == 0 && !node.HasChildNodes) return;
            if (unwrap)
            {
                foreach (var child in node.ChildNodes) Write(child, text);
                return;
            }

            text.Append('<').Append(name);
            var seen = new System.Collections.Generic.HashSet<string>();
            foreach (var attribute in node.Attributes)
            {
                string attributeName = attribute.Name.ToLowerInvariant();
                if (!(XmlName.IsMatch(attributeName) || attributeName == "xml:lang") || !seen.Add(attributeName)) continue;
                string value = attribute.Value == null || (attribute.Value.Length == 0 && attribute.QuoteType == AttributeValueQuote.None) ? attributeName : HtmlEntity.DeEntitize(attribute.Value);
                text.Append(' ').Append(attributeName).Append("=\"").Append(Escape(value, true)).Append('"');
            }
            if (Array.IndexOf(VoidElements, name) >= 0)
            {
                text.Append(" />");
                return;
            }
            text.Append('>');
            foreach (var child in node.ChildNodes) Write(child, text);
            text.Append("</").Append(name).Append('>');
        }

        string Escape(string value, bool attribute)
        {
            var text = new StringBuilder(value.Length);
            for (int i = 0; i < value.Length; i++)
            {
                char c = value[i];
                if (char.IsHighSurrogate(c) && i + 1 < value.Length && (Options.NumEntities || Options.CharEncoding == CharEncoding.ASCII))
                    text.Append("&#").Append(char.ConvertToUtf32(c, value[++i])).Append(';');
                else if (c == '&') text.Append("&amp;");
                else if (c == '<') text.Append("&lt;");
                else if (c == '>') text.Append("&gt;");
                else if (c == '"' && (attribute || Options.QuoteMarks)) text.Append("&quot;");
                else if (c == '\u00a0' && Options.QuoteNbsp) text.Append("&#160;");
                else if (c > 127 && (Options.NumEntities || Options.CharEncoding == CharEncoding.ASCII)) text.Append("&#").Append((int)c).Append(';');
                else if (c < 32 && c != '\t' && c != '\n' && c != '\r') continue;
                else text.Append(c);
            }
            return text.ToString();
        }
    }
}
