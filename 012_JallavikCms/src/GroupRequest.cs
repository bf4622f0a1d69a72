/*
 * Carries the filter and sort settings for a group query, added to what it inherits from
 * PageRequestData. The group id and numeric group type both start at -1, while sort order, sort
 * direction and search text start as empty strings rather than null.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable()]
    public class GroupRequest : PageRequestData
    {
        
		private long m_intGroupId = -1;
        /// <summary>
        /// GroupType is a plain int here rather than the enumeration GroupData uses, so callers
        /// pass the numeric value, and -1 is what a request reports when none was set.
        /// </summary>
        private int m_intGroupType = -1;
        private string m_strSortOrder = "";
        private string m_strSortDirection = "";
        private string m_strSearchText = "";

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

        public int GroupType
        {
            get
            {
                return m_intGroupType;
            }
            set
            {
                m_intGroupType = value;
            }
        }
        
        
        public string SortOrder
        {
            get
            {
                return m_strSortOrder;
            }
            set
            {
                m_strSortOrder = value;
            }
        }

        public string SortDirection
        {
            get
            {
                return m_strSortDirection;
            }
            set
            {
                m_strSortDirection = value;
            }
        }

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
    }
}
