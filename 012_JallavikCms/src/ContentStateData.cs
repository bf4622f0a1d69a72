/*
 * Extends the content record with a second set of values prefixed Current, such as title, editor
 * names, folder, go-live, end and last-edit dates, comment and meta-complete flag, alongside a
 * previous status and a private-folder flag. These sit next to the inherited ContentData
 * properties with no link between them: each Current property reads and writes only its own field,
 * so assigning one never changes its inherited counterpart or the reverse. Dates here are held
 * only as strings, with a display string stored beside each raw one.
 */
using System;


namespace Jallavik.Cms
{
    /// <summary>
    /// Object holds data for the current instance of content.
    /// </summary>
    [Serializable]
    public class ContentStateData : ContentData
    {
        /// <summary>
        /// Each string field starts empty rather than null, so callers can concatenate or compare
        /// them without a null check until something assigns null.
        /// </summary>
        private string m_strCurrentTitle = "";
        private string m_strCurrentEditorFName = "";
        private string m_strCurrentEditorLName = "";
        private string m_strPreviousStatus = "";
        private long m_intCurrentFolderId;
        private string m_strCurrentGoLive = "";
        private string m_strCurrentDisplayGoLive = "";
        private string m_strCurrentEndDate = "";
        private string m_strCurrentDisplayEndDate = "";
        private bool m_bCurrentMetaComplete;
        /// <summary>
        /// Numeric ids and the bool flags start at zero and false.
        /// </summary>
        private long m_CurrentUserId;
        private string m_strCurrentLastEditDate = "";
        private string m_strCurrentDisplayLastEditDate = "";
        private string m_strCurrentComment = "";
        private bool m_bFolderPrivate;

        public string CurrentTitle
        {
            get
            {
                return m_strCurrentTitle;
            }
            set
            {
                m_strCurrentTitle = value;
            }
        }
        public string CurrentDisplayEndDate
        {
            get
            {
                return m_strCurrentDisplayEndDate;
            }
            set
            {
                m_strCurrentDisplayEndDate = value;
            }
        }
        public string CurrentEndDate
        {
            get
            {
                return m_strCurrentEndDate;
            }
            set
            {
                m_strCurrentEndDate = value;
            }
        }
        public string CurrentEditorFirstName
        {
            get
            {
                return m_strCurrentEditorFName;
            }
            set
            {
                m_strCurrentEditorFName = value;
            }
        }
        public string CurrentEditorLastName
        {
            get
            {
                return m_strCurrentEditorLName;
            }
            set
            {
                m_strCurrentEditorLName = value;
            }
        }
        public string PreviousStatus
        {
            get
            {
                return m_strPreviousStatus;
            }
            set
            {
                m_strPreviousStatus = value;
            }
        }
        public long CurrentFolderId
        {
            get
            {
                return m_intCurrentFolderId;
            }
            set
            {
                m_intCurrentFolderId = value;
            }
        }
        /// <summary>
        /// Kept as raw text with no parsing; unlike the inherited GoLiveDate there is no DateTime
        /// form of this value.
        /// </summary>
        public string CurrentGoLive
        {
            get
            {
                return m_strCurrentGoLive;
            }
            set
            {
                m_strCurrentGoLive = value;
            }
        }
        public string CurrentDisplayGoLive
        {
            get
            {
                return m_strCurrentDisplayGoLive;
            }
            set
            {
                m_strCurrentDisplayGoLive = value;
            }
        }
        /// <summary>
        /// Setting this does not clear the cached DateModified in ContentData, which only the
        /// inherited LastEditDate setter resets; DateModified keeps parsing LastEditDate, not this
        /// value.
        /// </summary>
        public string CurrentLastEditDate
        {
            get
            {
                return m_strCurrentLastEditDate;
            }
            set
            {
                m_strCurrentLastEditDate = value;
            }
        }
        public string CurrentDisplayLastEditDate
        {
            get
            {
                return m_strCurrentDisplayLastEditDate;
            }
            set
            {
                m_strCurrentDisplayLastEditDate = value;
            }
        }
        /// <summary>
        /// Independent of the inherited IsMetaComplete; the two flags can disagree.
        /// </summary>
        public bool CurrentMetaComplete
        {
            get
            {
                return m_bCurrentMetaComplete;
            }
            set
            {
                m_bCurrentMetaComplete = value;
            }
        }
        public long CurrentUserId
        {
            get
            {
                return m_CurrentUserId;
            }
            set
            {
                m_CurrentUserId = value;
            }
        }
        public string CurrentComment
        {
            get
            {
                return m_strCurrentComment;
            }
            set
            {
                m_strCurrentComment = value;
            }
        }
        /// <summary>
        /// Reads and writes only its own flag; nothing in this class derives it from
        /// CurrentFolderId or FolderId.
        /// </summary>
        public bool IsFolderPrivate
        {
            get
            {
                return m_bFolderPrivate;
            }
            set
            {
                m_bFolderPrivate = value;
            }
        }

    }
}
