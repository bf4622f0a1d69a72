/*
 * An XML-serializable object tree for a search query packet, with a QueryPacket root holding one
 * Query that groups context, paging, property, sort, refinement and spell-check settings.
 * QueryPacket.ToXml runs XmlSerializer over the whole tree and returns indented XML with no
 * declaration, every element in the urn:Microsoft.Search.Query namespace. Members that reference
 * other objects start out null, and the serializer leaves out null elements, so only the parts a
 * caller has set appear in the output. MSSearchProvider.FullTextQuery reads the query text,
 * language, range, stemming and implicit-AND values from this tree.
 */
using System;
using System.Collections.Generic;
using System.IO;

using System.Xml;
using System.Xml.Serialization;

namespace Jallavik.Cms.Search.MSCommon
{
    #region MSQueryPacket

    [Serializable]
    [XmlRoot("QueryPacket")]
    public class QueryPacket
    {
        [XmlElement("Query")]
        public Query Query { get; set; }

        /// <summary>
        /// Serializes this packet and everything under it into one string through a StringWriter
        /// wrapped by an XmlWriter.
        /// </summary>
        public string ToXml()
        {
            string xml;

            // The namespace given here becomes the default namespace for every element the
            // serializer writes for this type.
            XmlSerializer serializer = new XmlSerializer(typeof(QueryPacket), "urn:Microsoft.Search.Query");

            using (StringWriter stringWriter = new StringWriter())
            {
                // With OmitXmlDeclaration set, the output starts directly at the QueryPacket root
                // element with no <?xml ...?> line. Indent puts each child element on its own
                // line.
                using (XmlWriter xmlWriter = XmlWriter.Create(stringWriter, new XmlWriterSettings { OmitXmlDeclaration = true, Indent = true }))
                {
                    // Mapping the empty prefix to the query namespace makes it the default xmlns,
                    // giving <QueryPacket xmlns="urn:Microsoft.Search.Query"> with no generated
                    // prefix on the child elements.
                    XmlSerializerNamespaces namespaces = new XmlSerializerNamespaces();
                    namespaces.Add("", "urn:Microsoft.Search.Query");

                    serializer.Serialize(xmlWriter, this, namespaces);

                    xml = stringWriter.ToString();
                }
            }

            return xml;
        }
    }

    public class Query
    {
        /// <summary>
        /// The boolean flags and the spell-check mode get their starting values here. QueryId, the
        /// lists, Context, Range and the other object members stay null and are left out of the XML
        /// until they are set.
        /// </summary>
        public Query()
        {
            //Defaults ftom Microsoft Default QueryPacket
            IncludeReleventResults = true;
            IncludeSpecialTermResults = true;
            EnableStemming = true;
            IgnoreAllNoiseQuery = true;
            TrimDuplicates = true;
            PreQuerySuggestions = true;
            EnableSpellCheck = SpellcheckMode.Suggest;
            ImplicitAndBehavior = false;
        }

        public string QueryId { get; set; }

        [XmlArray("SupportedFormats")]
        [XmlArrayItem("Format")]
        public List<string> SupportedFormats { get; set; }

        [XmlElement("Context")]
        public QueryPacketContext Context { get; set; }

        [XmlElement("UserContext")]
        public UserContext UserContext { get; set; }

        [XmlElement("Range")]
        public QueryPacketRange Range { get; set; }

        [XmlArray("Properties")]
        [XmlArrayItem("Property")]
        public List<Property> Properties { get; set; }

        [XmlArray("SortByProperties")]
        [XmlArrayItem("SortByProperty")]
        public List<QueryPacketProperty> SortByProperties { get; set; }

        [XmlElement("ResultProvider")]
        public string ResultProvider { get; set; }

        [XmlElement("EnableStemming")]
        public bool EnableStemming { get; set; }

        [XmlElement("ImplicitAndBehavior")]
        public bool ImplicitAndBehavior { get; set; }

        [XmlElement("TrimDuplicates")]
        public bool TrimDuplicates { get; set; }

        [XmlElement("IncludeSpecialTermResults")]
        public bool IncludeSpecialTermResults { get; set; }

        [XmlElement("IgnoreAllNoiseQuery")]
        public bool IgnoreAllNoiseQuery { get; set; }

        [XmlElement("IncludeReleventResults")]
        public bool IncludeReleventResults { get; set; }

        [XmlElement("IncludeRefinementResults")]
        public IncludeRefinementResults IncludeRefinementResults { get; set; }

        [XmlElement("EnableSpellCheck")]
        public SpellcheckMode EnableSpellCheck { get; set; }

        /// <summary>
        /// XmlIgnore takes precedence over XmlElement, so this flag is never written to the XML.
        /// Its default of true is visible only to code.
        /// </summary>
        [XmlElement("PreQuerySuggestions")]
        [XmlIgnore]
        public bool PreQuerySuggestions { get; set; }
    }

    [Serializable]
    public class QueryPacketContext
    {
        [XmlElement("QueryText")]
        public QueryText QueryText { get; set; }

        [XmlElement("OriginatorContext")]
        public string OriginatorContext { get; set; }
    }

    [Serializable]
    public class QueryText
    {
        /// <summary>
        /// The default "en-us" does not parse as an integer, so FullTextQuery leaves the request
        /// locale unset unless Language is replaced with a positive number.
        /// </summary>
        public QueryText()
        {
            Language = "en-us";
        }

        [XmlAttribute("type")]
        public string Type { get; set; }

        [XmlAttribute("language")]
        public string Language { get; set; }

        /// <summary>
        /// XmlText writes Content as the element's text, so Type "x" with Content "cats" becomes
        /// &lt;QueryText type="x" language="en-us"&gt;cats&lt;/QueryText&gt;.
        /// </summary>
        [XmlText]
        public string Content { get; set; }
    }

    [Serializable]
    public class QueryPacketRange
    {
        [XmlElement("StartAt")]
        public int StartAt { get; set; }

        [XmlElement("Count")]
        public int Count { get; set; }
    }

    [Serializable]
    public class QueryPacketProperty
    {
        [XmlAttribute("name")]
        public string Name { get; set; }

        [XmlAttribute("direction")]
        public string Direction { get; set; }
    }

    [Serializable]
    public class Property
    {
        [XmlAttribute("name")]
        public string Name { get; set; }
    }

    [Serializable]
    public class UserContext
    {
        [XmlAttribute("includeuserprofile")]
        public bool IncludeUserProfile { get; set; }

        /// <summary>
        /// Exposes the string in UserContextDataContent to the serializer as a CDATA node. The
        /// getter builds a new throwaway XmlDocument on each call only to create that node. The
        /// setter keeps just the node's text, or null when given null.
        /// </summary>
        [XmlElement("UserContextData")]
        public XmlCDataSection UserContextData
        {
            get
            {
                XmlDocument ownerDocument = new XmlDocument();

                return ownerDocument.CreateCDataSection(UserContextDataContent);
            }
            set
            {
                UserContextDataContent = value == null ? null : value.Value;
            }
        }

        /// <summary>
        /// Holds the actual data. It is ignored by the serializer and reaches the XML only through
        /// the CDATA wrapper above.
        /// </summary>
        [XmlIgnore]
        public string UserContextDataContent { get; set; }
    }

    [Serializable]
    public class IncludeRefinementResults
    {
        public IncludeRefinementResults()
        {
            // A refinement block is written with a cap of 100 unless a caller changes it.
            MaxShallowRefinementHits = 100;
        }

        [XmlArray("Refiners")]
        [XmlArrayItem("Refiner")]
        public List<string> Refiners { get; set; }

        [XmlElement("MaxShallowRefinementHits")]
        public Int32 MaxShallowRefinementHits { get; set; }
    }

    #endregion
}
