using System;

namespace Jallavik.Cms
{
    /// <summary>
    /// This object defines the properties associated with a Discussion Forum Category for a Discussion Board 
    /// </summary>
    [Serializable]
    public class DiscussionCategory
    {
        private long m_iCategoryID;
        private long m_iBoardID;
        private string m_sName = "";
        private int m_iSortOrder;

        /// <summary>
        /// Gets the id of the category.
        /// </summary>
        public long CategoryID
        {
            get { return(m_iCategoryID); }
            set { m_iCategoryID = value; }
        }

        /// <summary>
        /// Get the id of the board where this category is located.
        /// </summary>
        public long BoardID
        {
            get { return(m_iBoardID); }
            set { m_iBoardID = value; }
        }

        /// <summary>
        /// Get the name of the category.
        /// </summary>
        public string Name
        {
            get { return(m_sName); }
            set { m_sName = value; }
        }

        /// <summary>
        /// Get an integer used to determine the sorting order of forums.
        /// </summary>
        public int SortOrder
        {
            // Read-only here. Changes go through SetSortOrder, which checks the value.
            get { return(m_iSortOrder); }
        }

        /// <summary>
        /// Sets an integer used to determine the sorting order of forums.
        /// </summary>
        /// <param name="sortorder"> (int) The desired sort order</param>
        public void SetSortOrder(int sortorder)
        {
            // Values of 0 or less are ignored without an error, and the old order stays, which is
            // 0 on a new object.
            if (sortorder > 0)
            {
                m_iSortOrder = sortorder;
            }
        }
    }
}
