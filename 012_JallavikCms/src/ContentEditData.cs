/*
 * Extends the content record with per-edit values: a save counter, size limits for content and
 * summary, the status at edit time, and two flags. Every member is a plain field-backed property
 * with no checks, so any range rules on the limits or the counter are left to callers.
 */
using System;

namespace Jallavik.Cms
{
    /// <summary>
    /// Holds content data used for editing content.
    /// </summary>
    [Serializable]
    public class ContentEditData : ContentData
    {
        private int m_intNoOfSaves;
        private string m_strPath = "";
        private string m_strCurrentStatus = "";
        private int m_intMaxContentSize;
        private int m_intMaxSummarySize;
        private bool m_lockedContentLink = false;
        /// <summary>
        /// Starts true, so a new edit object reports a changed file until a caller sets it false;
        /// LockedContentLink, by contrast, starts false.
        /// </summary>
        private bool m_fileChanged = true;

        public int NoOfSaves
        {
            get
            {
                return m_intNoOfSaves;
            }
            set
            {
                m_intNoOfSaves = value;
            }
        }

        /// <summary>
        /// Stored as given; zero or negative limits are not rejected here.
        /// </summary>
        public int MaxContentSize
        {
            get
            {
                return m_intMaxContentSize;
            }
            set
            {
                m_intMaxContentSize = value;
            }
        }
        public int MaxSummarySize
        {
            get
            {
                return m_intMaxSummarySize;
            }
            set
            {
                m_intMaxSummarySize = value;
            }
        }
        public string CurrentStatus
        {
            get
            {
                return m_strCurrentStatus;
            }
            set
            {
                m_strCurrentStatus = value;
            }
        }

        public bool LockedContentLink
        {
            get
            {
                return m_lockedContentLink;
            }
            set
            {
                m_lockedContentLink = value;
            }
        }
        public bool FileChanged
        {
            get
            {
                return m_fileChanged;
            }
            set
            {
                m_fileChanged = value;
            }
        }
    }
}
