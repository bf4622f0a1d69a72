using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    /// <summary>
    /// This object defines the properties associated with external files in the library.
    /// </summary>
    [Serializable]
    public class LibraryData : LibraryBaseData
    {
    #region Variables

        private string m_strEditorFirstName = "";
        private string m_strEditorLastName = "";
        private string m_strLastEditDate = "";
        private string m_strDisplayDate = "";
        private string m_strDisplayLastEditDate = "";
        private string m_strFolderName = "";
        private long m_intUserId;
        private DateTime m_dtDateCreated;
        private long m_intParentId;
        private long m_intContentId;
        private int m_intRelative;
        /// <summary>
        /// -1 means the content type has not been set; 0 can be a real value.
        /// </summary>
        private int m_intContentType = -1;
        private EkEnumeration.CMSContentSubtype m_intContentSubType;
        private bool m_isPrivate;
        private string m_strTeaser = "";
        /// <summary>
        /// The MetaData and Taxonomies arrays stay null until they are assigned, so callers must
        /// check for null before iterating.
        /// </summary>
        private ContentMetaData[] m_objMetaData;
        private TaxonomyBaseData[] m_objTaxData;
        /// <summary>
        /// Starts at 0 unless set.
        /// </summary>
        private long m_originalId ;
        /// <summary>
        /// Searchable is false unless set.
        /// </summary>
        private bool b_searchable = false;
    #endregion

    #region Properties

        /// <summary>
        /// Gets or sets the Folder name
        /// </summary>
        public string FolderName
        {
            get
            {
                return (m_strFolderName);
            }
            set
            {
                m_strFolderName = value;
            }
        }
    
        /// <summary>
        /// Gets or sets the users first name.
        /// </summary>
        public string EditorFirstName
        {
            get
            {
                return (m_strEditorFirstName);
            }
            set
            {
                m_strEditorFirstName = value;
            }
        }
        /// <summary>
        /// Gets or sets the users last name
        /// </summary>
        public string EditorLastName
        {
            get
            {
                return (m_strEditorLastName);
            }
            set
            {
                m_strEditorLastName = value;
            }
        }
        /// <summary>
        /// Gets or sets the user id
        /// </summary>
        public long UserId
        {
            get
            {
                return (m_intUserId);
            }
            set
            {
                m_intUserId = value;
            }
        }
        /// <summary>
        /// Gets or sets the date last updated
        /// </summary>
        public string LastEditDate
        {
            get
            {
                return (m_strLastEditDate);
            }
            set
            {
                m_strLastEditDate = value;
            }
        }
        /// <summary>
        /// Gets the Last Edit date in a display format
        /// </summary>
        public string DisplayLastEditDate
        {
            get
            {
                return (m_strDisplayLastEditDate);
            }
            set
            {
                m_strDisplayLastEditDate = value;
            }
        }
        /// <summary>
        /// Gets or sets the date the external file was created
        /// </summary>
        public DateTime DateCreated
        {
            get
            {
                return (m_dtDateCreated);
            }
            set
            {
                m_dtDateCreated = value;
            }
        }
        /// <summary>
        /// Gets the Date Created in a display format
        /// </summary>
        public string DisplayDateCreated
        {
            get
            {
                return (m_strDisplayDate);
            }
            set
            {
                m_strDisplayDate = value;
            }
        }
        /// <summary>
        /// Gets the content id associated with the 
        /// external file.
        /// </summary>
        public long ContentId
        {
            get
            {
                return (m_intContentId);
            }
            set
            {
                m_intContentId = value;
            }
        }
        /// <summary>
        /// Gets or sets the parent id.
        /// </summary>
        public long ParentId
        {
            get
            {
                return (m_intParentId);
            }
            set
            {
                m_intParentId = value;
            }
        }
        /// <summary>
        /// Gets or sets the relative value
        /// </summary>
        public int Relative
        {
            get
            {
                return (m_intRelative);
            }
            set
            {
                m_intRelative = value;
            }
        }
        /// <summary>
        /// Gets or sets the ContentType of the file.
        /// </summary>
        public int ContentType
        {
            get
            {
                return m_intContentType;
            }
            set
            {
                m_intContentType = value;
            }
        }
        /// <summary>
        /// Gets or sets the Content Type of the library item,
        /// i.e., Report, Report - Microsoft Excel, Report - Google Doc Viewer
        /// </summary>
        public EkEnumeration.CMSContentSubtype ContentSubType
        {
            get
            {
                return (m_intContentSubType);
            }
            set
            {
                m_intContentSubType = value;
            }
        }
        /// <summary>
        /// Gets or sets whether the external file allows private
        /// access or not.
        /// </summary>
        public bool IsPrivate
        {
            get
            {
                return (m_isPrivate);
            }
            set
            {
                m_isPrivate = value;
            }
        }
        /// <summary>
        /// Gets teaser
        /// </summary>
        public string Teaser
        {
            get
            {
                return (m_strTeaser);
            }
            set
            {
                m_strTeaser = value;
            }
        }
        /// <summary>
        /// Gets the meta data for the external file.
        /// </summary>
        public ContentMetaData[] MetaData
        {
            get
            {
                return (m_objMetaData);
            }
            set
            {
                m_objMetaData = value;
            }
        }
        /// <summary>
        /// Gets the taxonomy data for the external file.
        /// </summary>
        public TaxonomyBaseData[] Taxonomies
        {
            get
            {
                return (m_objTaxData);
            }
            set
            {
                m_objTaxData = value;
            }
        }
        /// <summary>
        /// Gets/Sets the ID of the item that is being localized.
        /// Read only-not accurate when editing in a relationship.
        /// </summary>
        public long OriginalLibraryId
        {
            get
            {
                return (m_originalId);
            }
            set
            {
                m_originalId = value;
            }
        }

        /// <summary>
        /// Html contents of web page library items.
        /// </summary>
        public string Html
        {
            // Auto-property with no default, so it is null unless set.
            get;
            set;
        }

        public bool Searchable
        {
            get { return b_searchable; }
            set { b_searchable = value; }
        }
    #endregion
    }
}
