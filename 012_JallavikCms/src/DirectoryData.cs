/*
 * Holds one directory node as public fields, including its parent, depth level, template and
 * whether the template is inherited, and renders them as XML by overriding ToString. The XML is
 * built with XmlSerializer on first use and cached in a protected field, so later field changes do
 * not show up in ToString unless that field is cleared again.
 */
using System;
using System.Text;
using System.IO;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
    /// <summary>
    /// Object holds directory data.
    /// </summary>
    [Serializable]
    public class DirectoryData
    {
        public long DirectoryId;
        public int DirectoryLanguage = 1033;
        public string DirectoryName = string.Empty;
        public string DirectoryDescription = string.Empty;
        public string DirectoryPath = string.Empty;
        public int DirectoryType;
        public long DirectoryParentId;
        public int DirectoryLevel = 1;
        public bool HasSubDirectory = false;
        public int ItemCount = 0;
        public long TemplateId = 0;
        public string TemplateName = string.Empty;
        public bool InheritTemplate = false;
        public long InheritTemplateFrom = 0;
        public DateTime DirectoryCreatedDate;
        public string DirectoryIDPath = string.Empty;
        public string DirectoryImage = "";

        /// <summary>
        /// Empty means not yet built; XmlSerializer writes only public members, so this protected
        /// cache is not part of its own output.
        /// </summary>
        protected string m_strXml = string.Empty;

        /// <summary>
        /// Returns an XML representation of this object.
        /// </summary>
        /// <returns>XML that represents this object</returns>
        public override string ToString()
        {
            try
            {
                if (string.IsNullOrEmpty(m_strXml))
                {
                    MemoryStream binaryStream = new MemoryStream();
                    byte[] bytes = null;
                    UTF8Encoding encoding = new UTF8Encoding();

                    XmlSerializer serializer = new XmlSerializer(typeof(DirectoryData));
                    serializer.Serialize(binaryStream, this);
                    bytes = binaryStream.ToArray();
                    m_strXml = Convert.ToBase64String(bytes, 0, bytes.Length);
                    m_strXml = encoding.GetString(Convert.FromBase64String(m_strXml));
                }
            }
            catch
            {
                // On failure the cache stays empty, so the next call retries serialization.
                m_strXml = string.Empty;
            }

            return m_strXml;
        }
    }
}
