/*
 * Adds two free-form text settings, a sort order and a sort direction, to PageRequestData. Both
 * start as empty strings rather than null, and nothing here checks their content.
 */
namespace Jallavik.Cms
{
    using System;

    [Serializable()]
    public class SortRequest : PageRequestData
    {
        private string m_strSortOrder = string.Empty;
        private string m_strSortDirection = string.Empty;

        #region Properties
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
        #endregion
    }
}
