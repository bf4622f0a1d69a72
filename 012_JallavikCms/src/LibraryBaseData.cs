using System;
using System.ComponentModel;

namespace Jallavik.Cms
{
    /// <summary>
    /// This object defines the properties associated with external files in the library.
    /// </summary>
    [Serializable]
    public class LibraryBaseData : CmsData<LibraryBaseData>
    {
    #region Variables
        private long m_intId;
        private int m_intTypeId;
        private string m_strTitle = "";
        private string m_strType = "";
        /// <summary>
        /// -1 means no language has been set.
        /// </summary>
        private int m_intLanguageId = -1;
        private string m_strFileName = "";
        private string m_strStagingFileName = "";
        /// <summary>
        /// Null until assigned; large files travel inside this object when it is serialized.
        /// </summary>
        private byte[] m_File;
        private LibraryType m_libraryType;
    #endregion
    #region Properties

        /// <summary>
        /// Gets or sets the external file id.
        /// </summary>
        public override long Id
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
        /// Gets or sets the type of external file {image, file}...
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public int TypeId
        {
            // TypeId, LibraryType and Type form one trio. Setting either of the first two rewrites
            // the other two, so they stay in step.
            get
            {
                return (m_intTypeId);
            }
            set
            {
                m_intTypeId = value;
                // The cast never checks the value. An int with no matching LibraryType member is
                // still stored.
                m_libraryType = (LibraryType)value;
                // Type gets the number as text (for example "2"), while the LibraryType setter
                // stores the enum name. So Type's format depends on which setter ran last.
                m_strType = value.ToString();
            }
        }

        /// <summary>
        /// Setting Type alone does not change TypeId or LibraryType, which can leave the three out
        /// of step.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string Type
        {
            get
            {
                return (m_strType);
            }
            set
            {
                m_strType = value;
            }
        }

        /// <summary>
        /// Gets or sets the language id
        /// </summary>
        public int LanguageId
        {
            get
            {
                return (m_intLanguageId);
            }
            set
            {
                m_intLanguageId = value;
            }
        }
        /// <summary>
        /// Gets or sets the title.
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
        /// Gets or sets the filename for the external file.
        /// </summary>
        public string FileName
        {
            get
            {
                return (m_strFileName);
            }
            set
            {
                m_strFileName = value;
            }
        }
        /// <summary>
        ///Gets or sets the Staging filename
        /// </summary>
        public string StagingFileName
        {
            get
            {
                return(m_strStagingFileName);
            }
            set
            {
                m_strStagingFileName = value;
            }
        }
        /// <summary>
        /// Gets and sets the bytes of the library item.
        /// </summary>
        public byte[] File
        {
            get
            {
                return m_File;
            }
            set
            {
                m_File = value;
            }
        }

        /// <summary>
        /// Gets and sets the library type of the library item.
        /// </summary>
        public LibraryType LibraryType
        {
            get
            {
                return m_libraryType;
            }
            set
            {
                m_libraryType = value;
                m_intTypeId = (int)value;
                // Stores the enum name, or the number as text when the value has no named member.
                m_strType = value.ToString();
            }
        }
    #endregion
    }
}
