using System;

namespace Jallavik.Cms
{
    /// <summary>
    /// Defines an object that will contain the parameters used for search operations that 
    /// will return flag information.
    /// </summary>
    [Serializable()]
    public class FlagRequest : SortRequest
    {
        /// <summary>
        /// Top and the dates default to 0 and DateTime.MinValue; the code that runs the search
        /// decides whether those mean "no limit".
        /// </summary>
        private int m_intTop;
        private DateTime m_dtStartDate;
        private DateTime m_dtEndDate;
        private long m_intObjectId;
        private int m_intObjectLanguage;
        /// <summary>
        /// -1 means no folder is chosen; 0 stays a distinct value.
        /// </summary>
        private long m_intFolderId = -1;

        /// <summary>
        /// Gets or sets the number of records to return. 
        /// </summary>
        public int Top
        {
            get { return (this.m_intTop); }
            set { this.m_intTop = value; }
        }

        /// <summary>
        /// A DateTime to define an opening date range for a date range search.
        /// </summary>
        public DateTime StartDate
        {
            get { return (this.m_dtStartDate); }
            set { this.m_dtStartDate = value; }
        }
        /// <summary>
        /// A DateTime to define an ending date range for a date range search.
        /// </summary>
        public DateTime EndDate
        {
            get { return (this.m_dtEndDate); }
            set { this.m_dtEndDate = value; }
        }
        /// <summary>
        /// Used to specify the ID of an object to limit the search to just one object.
        /// </summary>
        public long ObjectId
        {
            get { return (this.m_intObjectId); }
            set { this.m_intObjectId = value; }
        }
        /// <summary>
        /// Used to specify the Language id of an object to limit the search to just objects of a certain language.
        /// </summary>
        public int LanguageId
        {
            get { return (this.m_intObjectLanguage); }
            set { this.m_intObjectLanguage = value; }
        }
        /// <summary>
        /// Specify folder to limit the scope to  specific folder.
        /// </summary>
        public long FolderId
        {
            get { return (this.m_intFolderId); }
            set { this.m_intFolderId = value; }
        }
    }
}
