/*
 * XML round-trip helpers for derived configuration classes. Serialize turns an object into an XML
 * string with XmlSerializer, and Deserialize reads such a string back into the same type.
 */
namespace Jallavik.Cms.Search
{
    using System.IO;
    using System.Text;
    using System.Xml.Serialization;

    public class ExtendedConfiguration
    {
        #region Methods

        protected static string Serialize<T>(T data) where T : class
        {
            var sb = new StringBuilder();
            using (var writer = new StringWriter(sb))
            {
                var xmlSerializer = new XmlSerializer(typeof(T));
                var namespaces = new XmlSerializerNamespaces();
                // Mapping the empty prefix to the empty namespace keeps XmlSerializer from adding
                // xmlns:xsi and xmlns:xsd declarations to the root element.
                namespaces.Add(string.Empty, string.Empty);
                xmlSerializer.Serialize(writer, data, namespaces);
            }

            return sb.ToString();
        }

        protected static T Deserialize<T>(string xml) where T : class
        {
            T configurationDocument = null;
            using (var strReader = new StringReader(xml))
            {
                var xmlSerializer = new XmlSerializer(typeof(T));
                // The as cast returns null rather than throwing when the result is not a T.
                configurationDocument = xmlSerializer.Deserialize(strReader) as T;
            }

            return configurationDocument;
        }

        #endregion Methods
    }
}
