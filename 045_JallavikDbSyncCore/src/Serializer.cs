/*
 * Wraps XmlSerializer to turn objects into XML strings and back, and hides every exception from
 * callers.
 */
using System;
using System.IO;
using System.Text;
using System.Xml.Serialization;
using Jallavik.DbSync.Core;

namespace Jallavik.DbSync.Core
{
    public static class Serializer
    {
        public static string Serialize<T>(T t) where T: new()
        {
            StringBuilder stringBuilder = new StringBuilder();
            // Any failure is swallowed, and the result is whatever text was written before it,
            // possibly empty.
            try
            {
                // Built from the static type T, not the runtime type of t.
                XmlSerializer serializer = new XmlSerializer(typeof(T));
                using (StringWriter writer = new StringWriter(stringBuilder))
                {
                    serializer.Serialize(writer, t);
                }
            }
            catch (Exception)
            {
            }
            return stringBuilder.ToString();
        }
        public static T Deserialize<T>(string data) where T : new()
        {
            // The fallback is a new T, or default for value types. It is returned unchanged for
            // null or empty data or when deserialization throws.
            T instance = (typeof(T).IsValueType? default(T) : new T());
            try
            {
                if (!string.IsNullOrEmpty(data))
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(T));
                    using (StringReader reader = new StringReader(data))
                    {
                        instance = (T)serializer.Deserialize(reader);
                    }
                }
            }
            catch (Exception)
            {
            }
            return instance;
        }
    }
}
