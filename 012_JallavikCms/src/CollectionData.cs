using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace  Jallavik.Cms
{
    #region CollectionCriteria

    /// <summary>
    /// Criteria for querying content collections
    /// </summary>
    [Serializable()]
    [DataContract]
    public class CollectionCriteria : Criteria<ContentCollectionProperty>
    {
        /// <summary>
        /// The default constructor for the CollectionCriteria class.
        /// </summary>
        public CollectionCriteria()
        {
        }

        public CollectionCriteria(ContentCollectionProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }
    #endregion
#if DEFINED_IN_042 // CollectionBaseData and CollectionListData: 042 (Jallavik.Cms.Common) builds this copy
    #region CollectionBaseData
    /// <summary>
    /// Represents the basic definition of a content collection.
    /// </summary>
    [Serializable()]
    public class CollectionBaseData
    {
        #region Members
        private long m_intId = 0;
        private string m_strTitle = "";
        private string m_strDescription = "";
        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets the collection's ID.
        /// </summary>
        public long Id
        {
            get
            {
                return (m_intId);
            }
            set
            {
                m_intId = value;
            }
        }
        /// <summary>
        /// Gets or sets the title of the collection.
        /// </summary>
        public string Title
        {
            get
            {
                return (m_strTitle);
            }
            set
            {
                m_strTitle = value;
            }
        }
        /// <summary>
        /// Gets or sets the description of the collection.
        /// </summary>
        public string Description
        {
            get
            {
                return m_strDescription;
            }
            set
            {
                m_strDescription = value;
            }
        }
        #endregion Properties
    }
    #endregion
    #region CollectionListData
    /// <summary>
    /// Represents a content collection with its folder, template and status.
    /// </summary>
    [Serializable()]
    public class CollectionListData : CollectionBaseData
    {
        #region Members
        private long m_intFolderId = 0;
        /// <summary>
        /// Despite the int-style prefix, these hold strings.
        /// </summary>
        private string m_intTemplate = "";
        private string m_intFolderPath = "";
        /// <summary>
        /// New collections default to status "A".
        /// </summary>
        private string m_Status = "A";
        private bool m_approvalRequired = false;
        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets the ID of the collection's folder.
        /// </summary>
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
        /// Gets or sets the template that renders the display of the collection.
        /// </summary>
        public string Template
        {
            get
            {
                return m_intTemplate;
            }
            set
            {
                m_intTemplate = value;
            }
        }
        /// <summary>
        /// Gets or sets the folder path the collection uses when adding new items.
        /// </summary>
        public string FolderPath
        {
            get
            {
                return m_intFolderPath;
            }
            set
            {
                m_intFolderPath = value;
            }
        }

        /// <summary>
        /// Gets or sets the status code for the collection.
        /// </summary>
        public string Status
        {
            get
            {
                return m_Status;
            }
            set
            {
                m_Status = value;
            }
        }

        /// <summary>
        /// Gets or sets whether this collection needs to be approved before the changes will show on the content
        /// </summary>
        public bool ApprovalRequired
        {
            get
            {
                return m_approvalRequired;
            }
            set
            {
                m_approvalRequired = value;
            }
        }
        #endregion Properties
    }
    #endregion
#endif
}
