using System.IO;
using System.Runtime.Serialization;
using System.Xml;

namespace Jallavik.Sync.Framework
{
    /// <summary>
    /// Reads data contracts of T back from the XML they were serialized to (a queued job's
    /// parameters).
    /// </summary>
    public static class XmlHelper<T>
    {
        public static T Deserialize(string xml)
        {
            DataContractSerializer serializer = new DataContractSerializer(typeof(T));
            using (XmlReader reader = XmlReader.Create(new StringReader(xml)))
            {
                return (T)serializer.ReadObject(reader);
            }
        }
    }
}
