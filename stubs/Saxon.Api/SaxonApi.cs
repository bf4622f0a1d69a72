// Stand-in for the Saxon-HE 9 .NET API (Saxon.Api), which no package registry serves.
// It offers the types and members that 042's EkXml.SaxonTransform calls and hands the work
// to System.Xml.Xsl.XslCompiledTransform, so it runs XSLT 1.0 stylesheets only: initial
// modes, initial templates and xsl:result-document (XSLT 2.0) are not carried out.
using System;
using System.Collections;
using System.IO;
using System.Xml;
using System.Xml.XPath;
using System.Xml.Xsl;

namespace Saxon.Api
{
    /// <summary>Entry point: makes document builders and XSLT compilers.</summary>
    public class Processor
    {
        public DocumentBuilder NewDocumentBuilder() { return new DocumentBuilder(); }
        public XsltCompiler NewXsltCompiler() { return new XsltCompiler(); }
        /// <summary>The version of this stand-in, and of the XSLT engine it hands the work to.</summary>
        public string ProductVersion { get { return "stand-in (System.Xml.Xsl.XslCompiledTransform " + typeof(XslCompiledTransform).Assembly.GetName().Version + ")"; } }
    }

    /// <summary>Builds source trees from a URI or a reader.</summary>
    public class DocumentBuilder
    {
        public XdmNode Build(Uri uri)
        {
            var doc = new XmlDocument { PreserveWhitespace = true, XmlResolver = new XmlUrlResolver() };
            doc.Load(uri.AbsoluteUri);
            return new XdmNode(doc);
        }

        public XdmNode Build(XmlReader reader)
        {
            var doc = new XmlDocument { PreserveWhitespace = true };
            doc.Load(reader);
            return new XdmNode(doc);
        }
    }

    /// <summary>A value that can be passed as a stylesheet parameter.</summary>
    public abstract class XdmValue
    {
        internal abstract object Value { get; }
    }

    /// <summary>A node of a source tree.</summary>
    public class XdmNode : XdmValue
    {
        private readonly XmlNode node;
        public XdmNode(XmlNode node) { this.node = node; }
        internal XmlNode Node { get { return node; } }
        internal override object Value { get { return node.CreateNavigator(); } }
    }

    /// <summary>A single atomic value (string, integer, decimal, float, double or boolean).</summary>
    public class XdmAtomicValue : XdmValue
    {
        private readonly object value;
        public XdmAtomicValue(string value) { this.value = value; }
        public XdmAtomicValue(long value) { this.value = (double)value; }
        public XdmAtomicValue(decimal value) { this.value = (double)value; }
        public XdmAtomicValue(float value) { this.value = (double)value; }
        public XdmAtomicValue(double value) { this.value = value; }
        public XdmAtomicValue(bool value) { this.value = value; }
        internal override object Value { get { return value; } }
    }

    /// <summary>A qualified name.</summary>
    public class QName
    {
        public QName(XmlQualifiedName name) { Name = name; }
        public XmlQualifiedName Name { get; private set; }
        public string LocalName { get { return Name.Name; } }
        public string Uri { get { return Name.Namespace; } }
    }

    /// <summary>A compile-time error of a stylesheet.</summary>
    public class StaticError : Exception
    {
        public StaticError(string message, int lineNumber, Exception inner) : base(message, inner) { LineNumber = lineNumber; }
        public int LineNumber { get; private set; }
    }

    /// <summary>A run-time error of a transformation.</summary>
    public class DynamicError : Exception
    {
        public DynamicError(string message, int lineNumber, Exception inner) : base(message, inner) { LineNumber = lineNumber; }
        public int LineNumber { get; private set; }
    }

    /// <summary>Compiles stylesheets. Errors are added to ErrorList as StaticError.</summary>
    public class XsltCompiler
    {
        public IList ErrorList { get; set; }
        public Uri BaseUri { get; set; }

        public XsltExecutable Compile(Uri uri)
        {
            return Compile(() =>
            {
                var xslt = new XslCompiledTransform();
                xslt.Load(uri.AbsoluteUri, new XsltSettings(true, false), new XmlUrlResolver());
                return xslt;
            });
        }

        public XsltExecutable Compile(XmlReader reader)
        {
            return Compile(() =>
            {
                var xslt = new XslCompiledTransform();
                xslt.Load(reader, new XsltSettings(true, false), new XmlUrlResolver());
                return xslt;
            });
        }

        private XsltExecutable Compile(Func<XslCompiledTransform> load)
        {
            try
            {
                return new XsltExecutable(load());
            }
            catch (XsltException ex)
            {
                var error = new StaticError(ex.Message, ex.LineNumber, ex);
                if (ErrorList != null) ErrorList.Add(error);
                throw error;
            }
        }
    }

    /// <summary>A compiled stylesheet.</summary>
    public class XsltExecutable
    {
        private readonly XslCompiledTransform transform;
        internal XsltExecutable(XslCompiledTransform transform) { this.transform = transform; }
        public XsltTransformer Load() { return new XsltTransformer(transform); }
    }

    /// <summary>Handles the documents a stylesheet writes with xsl:result-document.</summary>
    public interface IResultDocumentHandler
    {
        XmlDestination HandleResultDocument(string href, Uri baseUri);
    }

    /// <summary>Where a transformation's result goes.</summary>
    public abstract class XmlDestination
    {
        internal abstract void Write(XslCompiledTransform transform, XPathNavigator input, XsltArgumentList args, XmlResolver resolver);
        public virtual void Close() { }
    }

    /// <summary>Writes the result as text to a TextWriter, as the stylesheet's xsl:output says.</summary>
    public class Serializer : XmlDestination
    {
        private TextWriter writer;
        public void SetOutputWriter(TextWriter textWriter) { writer = textWriter; }

        internal override void Write(XslCompiledTransform transform, XPathNavigator input, XsltArgumentList args, XmlResolver resolver)
        {
            var settings = transform.OutputSettings != null ? transform.OutputSettings.Clone() : new XmlWriterSettings();
            settings.CloseOutput = false;
            settings.ConformanceLevel = ConformanceLevel.Auto;
            using (var xw = XmlWriter.Create(writer, settings))
            {
                transform.Transform(input, args, xw, resolver);
            }
        }

        public override void Close()
        {
            if (writer != null) writer.Flush();
        }
    }

    /// <summary>Builds the result as an XmlDocument.</summary>
    public class DomDestination : XmlDestination
    {
        public DomDestination() { XmlDocument = new XmlDocument(); }
        public XmlDocument XmlDocument { get; set; }

        internal override void Write(XslCompiledTransform transform, XPathNavigator input, XsltArgumentList args, XmlResolver resolver)
        {
            var doc = new XmlDocument();
            using (var xw = doc.CreateNavigator().AppendChild())
            {
                transform.Transform(input, args, xw, resolver);
            }
            XmlDocument = doc;
        }
    }

    /// <summary>Runs a compiled stylesheet on a source node.</summary>
    public class XsltTransformer
    {
        private readonly XslCompiledTransform transform;
        private readonly XsltArgumentList arguments = new XsltArgumentList();

        internal XsltTransformer(XslCompiledTransform transform) { this.transform = transform; }

        public XmlResolver InputXmlResolver { get; set; }
        public IResultDocumentHandler ResultDocumentHandler { get; set; }
        public XdmNode InitialContextNode { get; set; }
        public QName InitialMode { get; set; }
        public QName InitialTemplate { get; set; }

        public void SetParameter(QName name, XdmValue value)
        {
            arguments.RemoveParam(name.LocalName, name.Uri ?? string.Empty);
            arguments.AddParam(name.LocalName, name.Uri ?? string.Empty, value.Value);
        }

        public void Run(XmlDestination destination)
        {
            XPathNavigator input = InitialContextNode != null ? InitialContextNode.Node.CreateNavigator() : new XmlDocument().CreateNavigator();
            try
            {
                destination.Write(transform, input, arguments, InputXmlResolver);
            }
            catch (XsltException ex)
            {
                throw new DynamicError(ex.Message, ex.LineNumber, ex);
            }
        }
    }
}
