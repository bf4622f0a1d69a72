namespace Jallavik.Cms
{
    using System;

    /// <summary>
    /// Carries id lists as plain strings; nothing here parses or checks their format, so callers
    /// and consumers must agree on it.
    /// </summary>
    [Serializable()]
    public class TaxonomySyncRequest : TaxonomyBaseRequest
    {
        #region Members
        /// <summary>
        /// Both lists start as null, not as empty strings, so readers must handle null when a list
        /// was never set.
        /// </summary>
        private string m_intSyncData;
        private string m_intSyncRecursive;
        #endregion

        #region Properties
        /// <summary>
        /// Used to assign a taxonomy category to a content block.
        /// </summary>
        public string SyncIdList
        {
            get
            {
                return m_intSyncData;
            }
            set
            {
                m_intSyncData = value;
            }
        }
        /// <summary>
        /// Used to assign a taxonomy category to all the content blocks linked 
        /// recursively via the SyncedContent Block Widget
        /// </summary>
        public string SyncRecursiveIdList
        {
            get
            {
                return m_intSyncRecursive;
            }
            set
            {
                m_intSyncRecursive = value;
            }
        }
        #endregion
	
    }
}
