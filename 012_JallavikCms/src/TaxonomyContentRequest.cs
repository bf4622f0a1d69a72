/*
 * Carries the inputs of one request that ties a content item to taxonomies: a content id, the
 * taxonomy ids as a single string, a folder id and a language id, with no logic of its own.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable]
    public class TaxonomyContentRequest
    {
        #region Properties

        private long m_intContentId = 0;
        public long ContentId
        {
            get
            {
                return m_intContentId;
            }
            set
            {
                m_intContentId = value;
            }
        }

        private string m_strTaxonomyIds = "";
        public string TaxonomyList
        {
            get
            {
                return m_strTaxonomyIds;
            }
            set
            {
                m_strTaxonomyIds = value;
            }
        }

        /// <summary>
        /// FolderID and LanguageId start at -1, while ContentId starts at 0 and TaxonomyList at "",
        /// so a caller that never sets the folder or language sends -1 rather than 0.
        /// </summary>
        private long m_intFolderId = -1;
        public long FolderID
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

        private int m_languageId = -1;
        public int LanguageId { 
            get
            {
                return m_languageId;
            }
            set
            {
                m_languageId = value;
            }
        }

        #endregion
    }
}
