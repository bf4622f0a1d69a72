/*
 * Hands out XmlSerializer instances cached in the ASP.NET HttpRuntime cache, and uses them to turn
 * objects into XML strings and back. Every public path goes through one of the two
 * GetXmlSerializer methods. Each appends ColumnDataSerialize to the caller's extra types,
 * fingerprints the type set and the construction options, and looks up the prefix plus
 * fingerprint. On a miss it builds the serializer and inserts it. The Serialize and Deserialize
 * helpers only choose a writer or reader, and they treat a null type array as no extra types.
 */
using Jallavik.Cms.PageBuilder;
using System;
using System.Collections.Generic;
using System.IO;
using System.Web;
using System.Xml;
using System.Xml.Serialization;

namespace Jallavik.Cms.Widget.Serialization
{
    /// <summary />
    public class PBXmlSerializer 
    { 	
        /// <summary>
        /// Every cache key is this prefix followed by a fingerprint.
        /// </summary>
        private static string CachePrefix = "PageBuilderSerializers-"; 

        /// <summary>
        /// The empty namespace writes no characters. So this key matches the one the five-argument
        /// lookup gets when it is called with null overrides, a null root and a null or empty
        /// namespace.
        /// </summary>
        private static string GetFingerprint(Type baseType, Type[] additionalTypes) 
        { 
            return GetFingerprint(baseType, additionalTypes, null, null, String.Empty); 
        } 

        /// <summary>
        /// Writes the assembly-qualified names of the base type and then the sorted extra types
        /// into one stream, adds the optional parts, and hashes the result. Example: base T with
        /// extras [B, A] or [A, B] both write T, A, B, so both calls share one cache entry.
        /// </summary>
        private static string GetFingerprint(Type baseType, Type[] additionalTypes, XmlAttributeOverrides overrides, XmlRootAttribute rootAttribute, string defaultNamespace) 
        { 
            List<Type> types = new List<Type>(); 
            // With no extra types, only the base type's name is written.
            if (additionalTypes != null) 
            { 
                types.AddRange(additionalTypes); 
                // Ensure we are cache friendly by normalizing the order of the input types
                types.Sort((l, r) => l.AssemblyQualifiedName.CompareTo(r.AssemblyQualifiedName)); 
            } 
            // Force the base type to be the first on the list for the fingerprint
            types.Insert(0, baseType); 

            using (MemoryStream stream = new MemoryStream()) 
            { 
                using (StreamWriter writer = new StreamWriter(stream)) 
                { 
                    foreach (Type type in types) 
                    { 
                        writer.Write(type.AssemblyQualifiedName); 
                    } 
                    // Only the hash code of the overrides object goes into the key, not its
                    // contents.
                    if (overrides != null)
                    { 
                        writer.Write(overrides.GetHashCode().ToString()); 
                    } 
                    if (rootAttribute != null) 
                    { 
                        // The four root settings are joined with commas. A null ElementName or
                        // Namespace adds empty text.
                        writer.Write(rootAttribute.DataType + "," + rootAttribute.ElementName + "," + rootAttribute.Namespace + "," + rootAttribute.IsNullable.ToString()); 
                    } 
                    // Null adds nothing, and String.Empty adds no characters either.
                    if (defaultNamespace != null) 
                    { 
                        writer.Write(defaultNamespace); 
                    } 
                    // Flush moves the buffered text into the stream before the stream is rewound
                    // and handed to the hash.
                    writer.Flush(); 
                    stream.Position = 0; 
                    // The hash bytes are Base64-encoded so the key is plain text.
                    return Convert.ToBase64String(Jallavik.Cms.Common.EkFunctions.GetXXHashBytes(stream)); 
                } 
            } 
        } 

        /// <summary />
        public static XmlSerializer GetXmlSerializer<type>() 
        { 
            // Null means no extra types beyond ColumnDataSerialize.
            return GetXmlSerializer<type>(null); 
        } 

        /// <summary />
        public static XmlSerializer GetXmlSerializer<type>(Type[] additionalTypes) 
        { 
            // The array is copied into a new list, so appending does not change the caller's
            // array.
            List<Type> additionalTypesList = new List<Type>(); 
            if (additionalTypes != null) 
            { 
                additionalTypesList = new List<Type>(additionalTypes); 
            } 
            // Always add the ColumnDataSerialize type or exported page designs will fail to import with a generic object error 
            additionalTypesList.Add(typeof(ColumnDataSerialize)); 
            additionalTypes = additionalTypesList.ToArray(); 

            // ColumnDataSerialize is now in the array and is sorted in like any other extra type.
            // A caller who already passed it has it written twice, which gives a different key.
            string fingerprint = GetFingerprint(typeof(type), additionalTypes); 
            // An empty fingerprint skips the cache and returns a serializer for object, not for
            // the requested type.
            if (fingerprint == String.Empty) 
            { 
                // the type is something we want to avoid caching and reusing 
                return new XmlSerializer(typeof(object)); 
            } 
            else 
            { 
                // The "as" cast yields null both for a missing key and for an entry that is not an
                // XmlSerializer. Either case rebuilds the serializer.
                XmlSerializer result = HttpRuntime.Cache[CachePrefix + fingerprint] as XmlSerializer; 
                if (result == null) 
                { 
                    if (additionalTypes != null && additionalTypes.Length != 0) 
                    { 
                        // Extra types let the serializer handle instances of them where a member
                        // is declared as a base type or as object.
                        result = new XmlSerializer(typeof(type), additionalTypes); 
                    } 
                    else 
                    { 
                        result = new XmlSerializer(typeof(type)); 
                    } 
                    // Insert replaces any entry under the key. If two requests miss at the same
                    // time, both build a serializer and the later insert stays cached.
                    HttpRuntime.Cache.Insert(CachePrefix + fingerprint, result); 
                } 
                return result; 
            } 
        } 

        /// <summary />
        public static XmlSerializer GetXmlSerializer(Type baseType, XmlAttributeOverrides overrides, Type[] additionalTypes, XmlRootAttribute rootAttribute, string defaultNamespace) 
        { 
            List<Type> additionalTypesList = new List<Type>();
            if (additionalTypes != null) 
            { 
                additionalTypesList = new List<Type>(additionalTypes); 
            } 
            // Always add the ColumnDataSerialize type or exported page designs will fail to import with a generic object error 
            additionalTypesList.Add(typeof(ColumnDataSerialize)); 
            additionalTypes = additionalTypesList.ToArray(); 

            // The types, overrides, root attribute and namespace all go into this key, so calls
            // differing in any of them get their own cached serializer.
            string fingerprint = GetFingerprint(baseType, additionalTypes, overrides, rootAttribute, defaultNamespace); 
            if (fingerprint == String.Empty) 
            { 
                // the type is something we want to avoid caching and reusing 
                return new XmlSerializer(typeof(object)); 
            } 
            else 
            { 
                XmlSerializer result = HttpRuntime.Cache[CachePrefix + fingerprint] as XmlSerializer;
                if (result == null) 
                { 
                    // Overrides, root attribute and namespace are passed through unchanged. Each
                    // combination builds its own serializer on first use.
                    result = new XmlSerializer(baseType, overrides, additionalTypes, rootAttribute, defaultNamespace); 
                    HttpRuntime.Cache.Insert(CachePrefix + fingerprint, result); 
                } 
                return result; 
            } 
        } 

        /// <summary />
        public static string SerializeObject<type>(object toSerialize) 
        { 
            return SerializeObject<type>(null, toSerialize); 
        } 

        /// <summary />
        public static string SerializeObject<type>(Type[] additionalTypes, object toSerialize) 
        { 
            // toSerialize is typed object, but XmlSerializer throws InvalidOperationException if
            // it is neither the generic type nor one of the extra types.
            XmlSerializer serializer = PBXmlSerializer.GetXmlSerializer<type>(additionalTypes);
            System.Text.StringBuilder sb = new System.Text.StringBuilder(); 
            StringWriter sw = new StringWriter(sb); 
            XmlWriterSettings xmlSettings = new XmlWriterSettings(); 
            // The output starts at the root element, with no XML declaration.
            xmlSettings.OmitXmlDeclaration = true; 
            using (XmlWriter xw = XmlWriter.Create(sw, xmlSettings)) 
            { 
                serializer.Serialize(xw, toSerialize); 
                // The StringWriter wrote into sb, so the builder now holds the serialized XML.
                return sb.ToString(); 
            } 
        } 

        /// <summary />
        public static type DeserializeObject<type>(string toDeserialize) 
        { 
            return DeserializeObject<type>(null, toDeserialize); 
        } 

        /// <summary />
        public static type DeserializeObject<type>(Type[] additionalTypes, string toDeserialize) 
        { 
            XmlSerializer serializer = PBXmlSerializer.GetXmlSerializer<type>(additionalTypes); 
            TextReader tr = new StringReader(toDeserialize); 
            // Malformed XML, or a root element that does not match the type, makes Deserialize
            // throw InvalidOperationException.
            return (type)serializer.Deserialize(tr); 
        }

        /// <summary />
        public static type DeserializeObject<type>(Stream toDeserialize)
        { 
            return DeserializeObject<type>(null, toDeserialize); 
        } 

        /// <summary />
        public static type DeserializeObject<type>(Type[] additionalTypes, Stream toDeserialize) 
        { 
            XmlSerializer serializer = PBXmlSerializer.GetXmlSerializer<type>(additionalTypes); 
            // Reading starts at the stream's current position, and the stream is left open for the
            // caller.
            return (type)serializer.Deserialize(toDeserialize); 
        } 

        /// <summary />
        public static type DeserializeObject<type>(TextReader toDeserialize) 
        { 
            return DeserializeObject<type>(null, toDeserialize); 
        } 

        /// <summary />
        public static type DeserializeObject<type>(Type[] additionalTypes, TextReader toDeserialize) 
        { 
            XmlSerializer serializer = PBXmlSerializer.GetXmlSerializer<type>(additionalTypes); 
            // The reader is left open for the caller to dispose.
            return (type)serializer.Deserialize(toDeserialize); 
        } 

        /// <summary />
        public static type DeserializeObject<type>(XmlReader toDeserialize) 
        { 
            return DeserializeObject<type>(null, toDeserialize); 
        } 

        /// <summary />
        public static type DeserializeObject<type>(Type[] additionalTypes, XmlReader toDeserialize) 
        { 
            XmlSerializer serializer = PBXmlSerializer.GetXmlSerializer<type>(additionalTypes); 
            return (type)serializer.Deserialize(toDeserialize); 
        }
    }
}
