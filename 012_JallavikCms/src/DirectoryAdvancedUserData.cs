/*
 * Extends DirectoryData into a tree: each node holds an array of child nodes and an array of
 * DirectoryUserData items. ToString serializes the node, with its children, to XML text. That text
 * is cached in m_strXml, which this class uses but does not declare.
 */
namespace Jallavik.Cms
{
    using System;
    using System.Collections.Generic;
    using System.Text;
    using System.Xml.Serialization;
    using System.IO;
    /// <summary>
    /// Recursive Class to contain Directory information for users
    /// </summary>
    [Serializable()]
    public class DirectoryAdvancedUserData : DirectoryData
    {
        #region Member Variables
        /// <summary>
        /// Both arrays start empty rather than null, so they serialize and iterate without null
        /// checks until a setter stores null.
        /// </summary>
        DirectoryAdvancedUserData[] m_objSubDirectory = ((List<DirectoryAdvancedUserData>)(new List<DirectoryAdvancedUserData>())).ToArray();
        DirectoryUserData[] m_objDirectoryItems = ((List<DirectoryUserData>)(new List<DirectoryUserData>())).ToArray();
        #endregion
        #region Properties
        /// <summary>
        /// Property to get/set subdirectories
        /// </summary>
        public DirectoryAdvancedUserData[] SubDirectory
        {
            get
            {
                return m_objSubDirectory;
            }
            set
            {
                m_objSubDirectory = value;
            }
        }
        /// <summary>
        /// Property to get/set Directory items
        /// </summary>
        public DirectoryUserData[] DirectoryItems
        {
            get
            {
                return m_objDirectoryItems;
            }
            set
            {
                m_objDirectoryItems = value;
            }
        }
        #endregion
        #region Methods
        /// <summary>
        /// Method to create the XML for this class
        /// </summary>
        /// <returns>String - XML</returns>
        public override string ToString()
        {
            //Use Reflections to generate XML
            try
            {
                // Once m_strXml holds text it is returned unchanged, so edits to the node after
                // the first call are not reflected.
                if (string.IsNullOrEmpty(m_strXml))
                {
                    MemoryStream o = new MemoryStream();
                    Byte[] arData = null;
                    UTF8Encoding enc = new UTF8Encoding();
                    XmlSerializer xs = new XmlSerializer(typeof(DirectoryAdvancedUserData));
                    xs.Serialize(o, this);
                    arData = o.ToArray();
                    // Encoding to Base64 and decoding straight back leaves the bytes unchanged, so
                    // the result is the UTF-8 text of the serialized XML.
                    m_strXml = System.Convert.ToBase64String(arData, 0, arData.Length);
                    m_strXml = enc.GetString(System.Convert.FromBase64String(m_strXml));
                }
            }
            catch
            {
                // A failure yields an empty string, which leaves the cache unset so the next call
                // tries again.
                m_strXml = string.Empty;
            }
            return m_strXml;
        }

        #endregion
    }
}
