/*
 * Serializes objects to XML strings, XML files and DataContract files, and deep-clones objects
 * through a binary serialize/deserialize round trip. File names are prefixed with the host name
 * and the matching read methods apply the same prefix; the DataContract files live in a cache
 * folder beside the executing assembly. Reads from that folder fall back to a new instance of the
 * type when the file is missing or unreadable.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using System.Xml;
using System.Runtime.Serialization;
using System.Reflection;
using Jallavik.WindowsServices.Common;

namespace Jallavik.FileSync.Common
{
	public static class ObjectSerializer
	{
		static string _folderName;

		static ObjectSerializer()
		{
			// Builds the cache folder path once per process, with a trailing separator so file
			// names can be appended directly; a failure to create the folder is ignored here.
			_folderName = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\cache\\";
			try
			{
				if (!Directory.Exists(_folderName)) Directory.CreateDirectory(_folderName);
			}
			catch { }
		}
		public static T DeepClone<T>(T instance) where T : class
		{
			byte[] copy = BinaryObjectSerializer<T>.Serialize(instance);
			return BinaryObjectSerializer<T>.Deserialize(copy);
		}
		/// <summary>
		/// Prefixes with the host name: "state.xml" becomes "&lt;host&gt;.state.xml".
		/// </summary>
		private static string GetUniqueFileName(string filename)
		{
			return ServiceConfiguration.GetHostName() + "." + filename;
		}
		public static string SerializeToXml(object input)
		{
			using (StringWriter textWriter = new StringWriter())
			{
				XmlWriterSettings settings = new XmlWriterSettings();
				// Omits the XML declaration and, through the empty prefix/namespace pair below,
				// the default xmlns attributes, so the result is a bare indented element.
				settings.OmitXmlDeclaration = true;
				settings.Indent = true;
				settings.NewLineOnAttributes = false;
				using (XmlWriter xmlWriter = XmlWriter.Create(textWriter, settings))
				{
					XmlSerializer serializer = new XmlSerializer(input.GetType());
					XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
					ns.Add("", "");
					serializer.Serialize(xmlWriter, input, ns);
				}
				return textWriter.GetStringBuilder().ToString();
			}
		}
		public static void SerializeToXmlFile<T>(string filename, T statefulObject) where T : class, new()
		{
			// SerializingXml stays true for the whole write and is reset in finally even if
			// serialization throws.
			SerializingXml = true;
			try
			{
				string name = Path.GetFileName(filename);
				string uniqueName = GetUniqueFileName(name);
				filename = filename.Replace(name, uniqueName);

				XmlSerializer serializer = new XmlSerializer(typeof(T));
				using (TextWriter textWriter = new StreamWriter(filename, false))
				{
					try
					{
						serializer.Serialize(textWriter, statefulObject);
					}
					finally
					{
						textWriter.Flush();
						textWriter.Close();
					}
				}
			}
			finally
			{
				SerializingXml = false;
			}
		}

		/// <summary>
		/// Applies the same host prefix as SerializeToXmlFile, so it reads what that method wrote
		/// for the same path.
		/// </summary>
		public static T DeSerializeObjectFromXmlFile<T>(string filename) where T : class, new()
		{
			string name = Path.GetFileName(filename);
			string uniqueName = GetUniqueFileName(name);
			filename = filename.Replace(name, uniqueName);

			XmlSerializer serializer = new XmlSerializer(typeof(T));
			using (TextReader textReader = new StreamReader(filename))
			{
				try
				{
					T result = serializer.Deserialize(textReader) as T;
					return result;
				}
				finally
				{
					textReader.Close();
				}
			}
		}
		/// <summary>
		/// Reads the path exactly as given, for files not written with the host prefix.
		/// </summary>
		public static T DeSerializeObjectFromXmlFileWithoutNameChange<T>(string filename) where T : class, new()
		{
			XmlSerializer serializer = new XmlSerializer(typeof(T));
			using (TextReader textReader = new StreamReader(filename))
			{
				try
				{
					T result = serializer.Deserialize(textReader) as T;
					return result;
				}
				finally
				{
					textReader.Close();
				}
			}
		}
		/// <summary>
		/// The file holds DataContractSerializer XML; realFileName skips the host prefix. An
		/// existing file is overwritten, and on any failure a partial file is deleted and the
		/// exception is swallowed.
		/// </summary>
		public static void SerializeToBinaryFile<T>(string filename, T statefulObject, bool realFileName = false) where T : class, new()
		{
			if (!realFileName)
			{
				filename = GetUniqueFileName(filename);
			}

			try
			{
				using (Stream stream = File.Open(_folderName + filename, FileMode.Create))
				{
					DataContractSerializer serializer = new DataContractSerializer(typeof(T));

					try
					{
						serializer.WriteObject(stream, statefulObject);
					}
					finally
					{
						stream.Flush();
						stream.Close();
					}
				}
			}
			catch
			{
				if (File.Exists(_folderName + filename)) File.Delete(_folderName + filename);
			}
		}

        public static bool SerializingXml { get; set; }

		public static T DeSerializeObjectFromBinaryFile<T>(string filename, bool realFileName = false) where T : class, new()
		{
			if (!realFileName)
			{
				filename = GetUniqueFileName(filename);
			}

			// Never returns null: a missing file, a failed read (which also deletes the file) or a
			// null result each yield a fresh instance from Activator.CreateInstance.
			if (!File.Exists(_folderName + filename))
				return Activator.CreateInstance<T>();
			else
			{
				T result = default(T);
				try
				{
					using (Stream stream = File.Open(_folderName + filename, FileMode.Open))
					{
						DataContractSerializer serializer = new DataContractSerializer(typeof(T));
						try
						{
							if (stream.CanSeek)
								stream.Position = 0;
							result = serializer.ReadObject(stream) as T;
						}
						finally
						{
							stream.Flush();
							stream.Close();
						}
					}
				}
				catch
				{
					if (File.Exists(_folderName + filename)) File.Delete(_folderName + filename);
				}

				if (result == default(T))
					result = Activator.CreateInstance<T>();

				return result;
			}
		}

		
	}
}
