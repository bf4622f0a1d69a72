using System.IO;
using System.Xml.Serialization;

namespace Jallavik.Cloud.Common
{
    /// <summary>Turns the cloud's request and configuration objects into XML and back.</summary>
    public static class Serializer
    {
        public static string Serialize<T>(T value)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(T));
            using (StringWriter writer = new StringWriter())
            {
                serializer.Serialize(writer, value);
                return writer.ToString();
            }
        }

        public static T Deserialize<T>(string xml)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(T));
            using (StringReader reader = new StringReader(xml))
            {
                return (T)serializer.Deserialize(reader);
            }
        }
    }

    /// <summary>The kind of a message written to the console log.</summary>
    public enum ConsoleMessageType
    {
        Error = 0,
    }
}
