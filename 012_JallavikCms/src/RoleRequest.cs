/*
 * Carries role query settings, added to what it inherits from PageRequestData: a role id, a
 * numeric role type, an assigned flag, a sort order and direction, and search text. RoleId and
 * RoleType start at 0 and IsAssigned starts at false.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable()]
    public class RoleRequest : PageRequestData
    {
        private long m_intRoleId;
        private bool m_bAssigned = false;
        /// <summary>
        /// Unlike GroupRequest, these two sort fields have no initializer, so a request that never
        /// sets them returns null from SortOrder and SortDirection, while SearchText returns an
        /// empty string.
        /// </summary>
        private string m_strSortOrder;
        private string m_strSortDirection;
        private string m_strSearchText = "";
        private int m_intRoleType;

        public int RoleType
        {
            get
            {
                return m_intRoleType;
            }
            set
            {
                m_intRoleType = value;
            }
        }        
        
        
        public long RoleId
        {
            get { 
                return m_intRoleId; 
            }
            set
            {
                m_intRoleId = value;
            }
        }

        public bool IsAssigned
        {
            get { 
                return m_bAssigned;
            }
            set
            {
                m_bAssigned = value;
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
