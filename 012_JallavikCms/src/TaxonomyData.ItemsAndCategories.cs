/*
 * Extends the taxonomy node with its children: an array of item records and an array of nested
 * TaxonomyData nodes, which lets one object hold a whole subtree, plus a folder id and a
 * configuration list. TaxonomyXml turns the whole object, children included, into an XML string
 * through XmlSerializer and keeps that string for later reads.
 */
using Jallavik.Cms.Common;
using System;

namespace Jallavik.Cms
{
    [Serializable]
    public class TaxonomyData : TaxonomyBaseData
    {
        #region Constructors

        /// <summary>
        /// Creates the configuration list up front so callers can add to TaxonomyConfigurations at
        /// once; TaxonomyItems and Taxonomy get no such start and stay null until assigned.
        /// </summary>
        public TaxonomyData() : base()
        {
            TaxonomyConfigurations = new System.Collections.Generic.List<Jallavik.Cms.Common.EkEnumeration.TaxonomyConfiguration>();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Specifies how the Taxonomy should be configured.
        /// </summary>
        public System.Collections.Generic.List<Jallavik.Cms.Common.EkEnumeration.TaxonomyConfiguration> TaxonomyConfigurations { get; set; }

        private TaxonomyItemData[] m_objTaxonomyItems;
        public TaxonomyItemData[] TaxonomyItems
        {
            get
            {
                return m_objTaxonomyItems;
            }
            set
            {
                m_objTaxonomyItems = value;
            }
        }
        private TaxonomyData[] m_objCategory;
        public TaxonomyData[] Taxonomy
        {
            get
            {
                return m_objCategory;
            }
            set
            {
                m_objCategory = value;
            }
        }
        /// <summary>
        /// Cache for TaxonomyXml. Once it holds text, later reads return that text even if the
        /// object has changed since.
        /// </summary>
        private string m_strXml = string.Empty;
        /// <summary>
        /// FolderId starts at -1, not 0.
        /// </summary>
        private long m_intFolderId = -1;
        public long FolderId
        {
            get
            {
                return m_intFolderId;
            }
            set
            {
                m_intFolderId = value;
            }
        }
        /// <summary>
        /// Marked XmlIgnore so the generated XML never contains this property itself.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore()]
        public string TaxonomyXml
        {
            get
            {
                try
                {
                    // Builds the XML only when nothing is cached. The Base64 encode and decode
                    // leave the bytes unchanged, so the stored string is the UTF-8 text of the
                    // serialized XML.
                    if ((m_strXml == null) || string.IsNullOrEmpty(m_strXml))
                    {
                        System.IO.MemoryStream ms1 = new System.IO.MemoryStream();
                        byte[] byteArray = null;
                        System.Text.UTF8Encoding t = new System.Text.UTF8Encoding();
                        System.Xml.Serialization.XmlSerializer x = new System.Xml.Serialization.XmlSerializer(typeof(TaxonomyData));
                        x.Serialize(ms1, this);
                        byteArray = ms1.ToArray();
                        m_strXml = Convert.ToBase64String(byteArray, 0, byteArray.Length);
                        m_strXml = t.GetString(Convert.FromBase64String(m_strXml));
                    }
                }
                catch
                {
                    // Any failure while serializing leaves the cache empty, so the getter returns
                    // "" and tries again on the next read.
                    m_strXml = "";
                }

                return m_strXml;
            }
        }

        #endregion
    }
}
