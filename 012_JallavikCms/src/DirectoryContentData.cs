/*
 * Adds to the directory content record a way to render itself as an XML string through
 * XmlSerializer.
 */
using System;
using System.Text;
using System.IO;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
    /// <summary>
    /// Holds content data for data types that are saved in the directory.
    /// </summary>
    [Serializable]
    public class DirectoryContentData : ContentBaseData
    {
        public string ToXmlString()
        {
            string strData = string.Empty;

            try
            {
                // strData was just set empty, so this branch runs on every call and no result is
                // kept between calls.
                if (string.IsNullOrEmpty(strData))
                {
                    MemoryStream binaryStream = new MemoryStream();
                    byte[] bytes = null;
                    UTF8Encoding encoding = new UTF8Encoding();

                    XmlSerializer serializer = new XmlSerializer(typeof(DirectoryContentData));

                    serializer.Serialize(binaryStream, this);
                    bytes = binaryStream.ToArray();
                    // The bytes are Base64-encoded and decoded straight back, so the text returned
                    // is the UTF-8 decoding of the serializer's output.
                    strData = Convert.ToBase64String(bytes, 0, bytes.Length);
                    strData = encoding.GetString(Convert.FromBase64String(strData));
                }
            }
            catch
            {
                // Any exception from serialization turns into an empty string, so an empty result
                // signals failure.
                strData = string.Empty;
            }

            return strData;
        }
    }
}
