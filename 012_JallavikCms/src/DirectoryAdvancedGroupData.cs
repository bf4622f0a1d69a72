/*
 * Extends DirectoryData with a tree of subdirectories and the community groups listed in each, and
 * renders the whole object as XML through ToString. The XML is built once with XmlSerializer and
 * cached in m_strXml; serialization walks the nested SubDirectory arrays, so the text holds the
 * full tree below this node.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.Serialization;
using System.IO;
namespace Jallavik.Cms
{
    /// <summary>
    ///			   DirectoryAdvancedGroupData Class
    ///			   
    /// </summary>								
    [Serializable()]
    public class DirectoryAdvancedGroupData : DirectoryData
    {
        #region voids, functions

        /// <summary>
        /// Jallavik.Cms.DirectoryAdvancedGroupData.ToString
        /// </summary>
        /// <returns>XML representation of this object</returns>
        public override string ToString()
        {
            try
            {
                // Later calls return the cached text even if the tree has changed since; only an
                // empty cache, never built or cleared by a failure, leads to serializing again.
                if (String.IsNullOrEmpty(m_strXml))
                {
                    // instance of a memory stream object.
                    MemoryStream objStream = new MemoryStream();
                    // Instance of a encoding object
                    byte[] b = null;
                    UTF8Encoding enc = new UTF8Encoding();
                    // create an instance of serializer
                    XmlSerializer ser = new XmlSerializer(typeof(DirectoryAdvancedGroupData));
                    // serialize the collection
                    ser.Serialize(objStream, this);
                    // set the array size
                    b = objStream.ToArray();

                    // The Base64 round trip returns the same bytes, which are then read as UTF-8
                    // text.
                    m_strXml = Convert.ToBase64String(b, 0, b.Length);
                    m_strXml = enc.GetString(System.Convert.FromBase64String(m_strXml));
                }
            }
            catch
            {
                // Any serialization error yields an empty string rather than an exception.
                m_strXml = string.Empty;
            }
            return m_strXml;

        }

        #endregion voids, functions

        #region members

        /// <summary>
        /// Both arrays start empty rather than null, so a new node can be walked with foreach
        /// without a null check.
        /// </summary>
        private DirectoryAdvancedGroupData[] m_objSubDirectory = new List<DirectoryAdvancedGroupData>().ToArray();
        private CommunityGroupData[] m_objDirectoryItems = new List<CommunityGroupData>().ToArray();


        #endregion members

        #region properties



        /// <summary>
        /// Jallavik.Cms.DirectoryAdvancedGroupData.SubDirectory
        /// </summary>
        public DirectoryAdvancedGroupData[] SubDirectory
        {
            get { return m_objSubDirectory; }
            set { m_objSubDirectory = value; }
        }



        /// <summary>
        /// Jallavik.Cms.DirectoryAdvancedGroupData.DirectoryItems
        /// </summary>
        public CommunityGroupData[] DirectoryItems
        {
            get { return m_objDirectoryItems; }
            set { m_objDirectoryItems = value; }
        }



        #endregion
    }
}
