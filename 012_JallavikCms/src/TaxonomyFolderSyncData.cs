/*
 * Holds one pairing of a taxonomy in one language with a folder, along with that folder's title
 * and type, as plain properties with no logic or checks.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable]
    public class TaxonomyFolderSyncData
    {
        #region Properties

        private long m_intTaxonomyId;
        private int m_intTaxononomyLanguage;
        /// <summary>
        /// Backs FolderId; the field name differs from the property name, so search for FolderId
        /// when tracing uses.
        /// </summary>
        private long m_intTaxonomySyncFolder;
        /// <summary>
        /// FolderTitle starts as "" and the numeric fields start at 0 until set.
        /// </summary>
        private string m_strFolderTitle = "";
        private long m_intFolderType;

        public long TaxonomyId
        {
            get
            {
                return m_intTaxonomyId;
            }
            set
            {
                m_intTaxonomyId = value;
            }
        }

        public int TaxonomyLanguage
        {
            get
            {
                return m_intTaxononomyLanguage;
            }
            set
            {
                m_intTaxononomyLanguage = value;
            }
        }

        public long FolderId
        {
            get
            {
                return m_intTaxonomySyncFolder;
            }
            set
            {
                m_intTaxonomySyncFolder = value;
            }
        }

        public string FolderTitle
        {
            get
            {
                return m_strFolderTitle;
            }
            set
            {
                m_strFolderTitle = value;
            }
        }

        public long FolderType
        {
            get
            {
                return m_intFolderType;
            }
            set
            {
                m_intFolderType = value;
            }
        }

        #endregion

    }
}
