using Jallavik.Cms.Common;
using System;

namespace Jallavik.Cms
{
    /// <summary>
    /// Object holds community group object request data.
    /// </summary>
    [Serializable]
    public class CommunityGroupObjectRequest :SortRequest
    {
        /// <summary>
        /// Group and object ids start at zero; callers must set the ones their query needs.
        /// </summary>
        private long m_intGroupId;
        private long m_intObjectId;
        /// <summary>
        /// The object type defaults to Content and the status to Approved, so an unchanged request
        /// targets approved content only.
        /// </summary>
        private EkEnumeration.TaxonomyItemType m_eObjectType = EkEnumeration.TaxonomyItemType.Content;
        private EkEnumeration.DirectoryItemStatus m_eObjectStatus = EkEnumeration.DirectoryItemStatus.Approved;
        /// <summary>
        /// Search text defined used to filter results on
        /// </summary>
        private string m_strSearchText = string.Empty;
        /// <summary>
        /// Search field defines which database field to filter the search text on
        /// </summary>
        private string m_strSearchField = string.Empty;

        /// <summary>
        /// An int, while GroupId and ObjectId are long; the setter stores the value with no
        /// widening or range check.
        /// </summary>
        private int inttaxonomyId;
        public long GroupId
        {
            get
            {
                return m_intGroupId;
            }
            set
            {
                m_intGroupId = value;
            }
        }

        public long ObjectId
        {
            get
            {
                return m_intObjectId;
            }
            set
            {
                m_intObjectId = value;
            }
        }

        public EkEnumeration.TaxonomyItemType ObjectType
        {
            get
            {
                return m_eObjectType;
            }
            set
            {
                m_eObjectType = value;
            }
        }

        /// <summary>
        /// Search text defined used to filter results on
        /// </summary>
        public string SearchText
        {
            get
            {
                return m_strSearchText;
            }
            set
            {
                m_strSearchText = value;
            }
        }
        /// <summary>
        /// Search field defines which database field to filter the search text on
        /// </summary>
        public string SearchField
        {
            get
            {
                return m_strSearchField;
            }
            set
            {
                m_strSearchField = value;
            }
        }    

        public EkEnumeration.DirectoryItemStatus ObjectStatus
        {
            get
            {
                return m_eObjectStatus;
            }
            set
            {
                m_eObjectStatus = value;
            }
        }


        /// <summary>
        /// Exposed as an int, unlike the long group and object ids above.
        /// </summary>
        public int TaxonomyId
        {
            get { return inttaxonomyId; }
            set { inttaxonomyId = value; }
        }
    }
}
