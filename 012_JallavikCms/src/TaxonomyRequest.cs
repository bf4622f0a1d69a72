/*
 * Carries the options for one taxonomy read request on top of TaxonomyBaseRequest, as plain
 * properties with no logic. The defaults matter to callers who set only a few values: Depth starts
 * at 1 and ReadCount at true. The id list, path and search text start at "", and IncludeItems,
 * Preview, GetAnalyticsData and IncludeDisabledNode start at false.
 */
using Jallavik.Cms.Common;
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
    [Serializable]
    public class TaxonomyRequest : TaxonomyBaseRequest
    {
        #region Properties

        private int m_intDepth = 1;
        private string m_strTaxonomyIdList = string.Empty;
        private string m_strTaxonomyPath = string.Empty;
        private bool m_bCount = true;
        private string m_strSearchTxt = "";
        private bool m_bPreview;
        private bool m_bIncludeItems;

        /// <summary>
        /// Holds the enum's zero value until set.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.TaxonomyItemType m_intTaxonomyItemType;
        /// <summary>
        /// FolderId starts at 0 here, while TaxonomyData and TaxonomyItemData start their folder
        /// ids at -1, so an unset value differs between them.
        /// </summary>
        private long m_intFolderId;
        private bool m_getAnalyticsData;
        private bool m_bIncludeDisabledNode;

        public string TaxonomyPath
        {
            get
            {
                return m_strTaxonomyPath;
            }
            set
            {
                m_strTaxonomyPath = value;
            }
        }

        public string SearchText
        {
            get
            {
                return m_strSearchTxt;
            }
            set
            {
                m_strSearchTxt = value;
            }
        }

        public bool GetAnalyticsData
        {
            get
            {
                return m_getAnalyticsData;
            }
            set
            {
                m_getAnalyticsData = value;
            }
        }

        /// <summary>
        /// TaxonomyIdList is one string, and this class neither splits nor checks it.
        /// </summary>
        public string TaxonomyIdList
        {
            get
            {
                return m_strTaxonomyIdList;
            }
            set
            {
                m_strTaxonomyIdList = value;
            }
        }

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


        public Jallavik.Cms.Common.EkEnumeration.TaxonomyItemType TaxonomyItemType
        {
            get
            {
                return m_intTaxonomyItemType;
            }
            set
            {
                m_intTaxonomyItemType = value;
            }
        }

        public bool IncludeItems
        {
            get
            {
                return m_bIncludeItems;
            }
            set
            {
                m_bIncludeItems = value;
            }
        }

        public bool IncludeDisabledNode
        {
            get
            {
                return m_bIncludeDisabledNode;
            }
            set
            {
                m_bIncludeDisabledNode = value;
            }
        }
        /// <summary>
        /// There is no range check, so any int, including 0 or a negative number, is stored as
        /// given.
        /// </summary>
        public int Depth
        {
            get
            {
                return m_intDepth;
            }
            set
            {
                m_intDepth = value;
            }
        }

        public bool Preview
        {
            get
            {
                return m_bPreview;
            }
            set
            {
                m_bPreview = value;
            }
        }

        public bool ReadCount
        {
            get
            {
                return m_bCount;
            }
            set
            {
                m_bCount = value;
            }
        }

        /// <summary>
        /// Page always reads null and its setter discards the value, so assigning it has no effect;
        /// XmlIgnore keeps it out of serialized XML.
        /// </summary>
        [XmlIgnore()]
        [Obsolete]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public object Page { get { return null; } set { } }

        #endregion
    }
}
