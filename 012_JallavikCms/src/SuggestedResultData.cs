/*
 * Carries one suggested search result: the content it points to with its language, title, quick
 * link, summary, go-live and end dates and folder, plus the keyword id, search order, term name
 * and term type it was matched through, and a modification date. The properties read and write
 * their fields directly, with no checks between dates or ids.
 */
using System;
namespace Jallavik.Cms
{
    /// <summary>
    /// Data returned by a suggested search
    /// </summary>
    [Serializable()]
    public class SuggestedResultData
    {
        /// <summary>
        /// SuggestedResultData
        /// </summary>
       public SuggestedResultData() { }


        /// <summary>
        /// Without initializers, numeric fields start at 0 and strings at null until set.
        /// </summary>
        private long m_ContentID;
        private int m_ContentLanguage;
        private string m_Title;
        private string m_QuickLink;
        private string m_Summary;
        /// <summary>
        /// GoLiveDate and EndDate are stored independently; nothing here checks that EndDate falls
        /// after GoLiveDate.
        /// </summary>
        private DateTime m_GoLiveDate;
        private DateTime m_EndDate;        
        private long m_FolderID;
        /// <summary>
        /// ID and KeywordID are Guid values while ContentID and FolderID are long, so the record
        /// mixes two id schemes.
        /// </summary>
        private Guid m_ID;
        private Guid m_KeywordID;
        private int m_SearchOrder;
        private string m_TermName;
        /// <summary>
        /// This field backs the property named Type, not one named TermType.
        /// </summary>
        private Jallavik.Cms.Common.TermType m_TermType;
        /// <summary>
        /// With no initializer, DateModified reads DateTime.MinValue until set, like the other
        /// dates.
        /// </summary>
        private DateTime m_DateModified;



        /// <summary>
        /// ContentID
        /// </summary>
        public long ContentID
        {
            get { return m_ContentID; }
            set { m_ContentID = value; }
        }


        /// <summary>
        /// FolderID
        /// </summary>
        public long FolderID
        {
            get { return m_FolderID; }
            set { m_FolderID = value; }
        }

        /// <summary>
        /// ID
        /// </summary>
        public Guid ID
        {
            get { return m_ID; }
            set { m_ID = value; }
        }

        /// <summary>
        /// ContentLanguage
        /// </summary>
        public int ContentLanguage
        {
            get { return m_ContentLanguage; }
            set { m_ContentLanguage = value; }
        }

        /// <summary>
        /// Title
        /// </summary>
        public string Title
        {
            get { return m_Title; }
            set { m_Title = value; }
        }

        /// <summary>
        /// Summary
        /// </summary>
        public string Summary
        {
            get { return m_Summary; }
            set { m_Summary = value; }
        }

        /// <summary>
        /// QuickLink
        /// </summary>
        public string QuickLink
        {
            // Kept as a plain string; no check is made that it forms a valid link.
            get { return m_QuickLink; }
            set { m_QuickLink = value; }
        }

        /// <summary>
        /// GoLiveDate
        /// </summary>
        public DateTime GoLiveDate
        {
            get { return m_GoLiveDate; }
            set { m_GoLiveDate = value; }
        }

        /// <summary>
        /// EndDate
        /// </summary>
        public DateTime EndDate
        {
            get { return m_EndDate; }
            set { m_EndDate = value; }
        }

        /// <summary>
        /// KeywordID
        /// </summary>
        public Guid KeywordID
        {
            get { return m_KeywordID; }
            set { m_KeywordID = value; }
        }

        /// <summary>
        /// SearchOrder
        /// </summary>
        public int SearchOrder
        {
            // Stored as given; this class does no sorting by it.
            get { return m_SearchOrder; }
            set { m_SearchOrder = value; }
        }

        /// <summary>
        /// TermName
        /// </summary>
        public string TermName
        {
            get { return m_TermName; }
            set { m_TermName = value; }
        }

        /// <summary>
        /// Type
        /// </summary>
        public Jallavik.Cms.Common.TermType Type
        {
            get { return m_TermType; }
            set { m_TermType = value; }
        }
        /// <summary>
        /// DateModified
        /// </summary>        
        public DateTime DateModified
        {
            get { return m_DateModified; }
            set { m_DateModified = value; }
        }
    }
}
