/*
 * Bundles a filter id, filter type, sort order and wanted state for content reports, with plain
 * get/set access and no checks.
 */
using System;

namespace Jallavik.Cms
{
    [Serializable]
    public class ContentReportData
    {
        /// <summary>
        /// None of the fields has an initializer, so a new instance has FilterID 0 and each enum
        /// field at its value 0. A caller must set all four to get anything other than those
        /// defaults.
        /// </summary>
        private int m_FilterID;
        private Common.EkEnumeration.FilterType m_FilterType;
        private Common.EkEnumeration.ContentReportsOrderBy m_OrderBy;
        private Common.EkEnumeration.StateWanted m_StateWanted;

        public int FilterID
        {
            get
            {
                return m_FilterID;
            }
            set
            {
                m_FilterID = value;
            }
        }
        public Common.EkEnumeration.FilterType FilterType
        {
            get
            {
                return m_FilterType;
            }
            set
            {
                m_FilterType = value;
            }
        }
        public Common.EkEnumeration.ContentReportsOrderBy OrderBy
        {
            get
            {
                return m_OrderBy;
            }
            set
            {
                m_OrderBy = value;
            }
        }

        public Common.EkEnumeration.StateWanted StateWanted
        {
            get
            {
                return m_StateWanted;
            }
            set
            {
                m_StateWanted = value;
            }
        }

    } 
}
