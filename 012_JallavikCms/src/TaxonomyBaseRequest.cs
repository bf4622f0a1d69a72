namespace Jallavik.Cms
{
    using System;
    using Jallavik.Cms.Common;

    /// <summary>
    /// This is the base request class that is used for getting a taxonomy or querying a subset of 
    /// taxonomy items.
    /// </summary>
    [Serializable()]
    public class TaxonomyBaseRequest : SortRequest
    {
        #region Members

        /// <summary>
        /// The id starts at 0 and the language and type start at their type defaults, so an unset
        /// request still serializes with zero values.
        /// </summary>
        private long m_intTaxonomyId = 0;
        private int m_intTaxonomyLanguage;
        private Jallavik.Cms.Common.EkEnumeration.TaxonomyType m_intTaxonomyType;

        #endregion

        #region Properties

        public long TaxonomyId
        {
            get
            {
                return m_intTaxonomyId;
            }
            set
            {
                m_intTaxonomyId = value;
            }
        }

        /// <summary>
        /// Used to request a certain language version of a taxonomy or taxonomies
        /// </summary>
        public int TaxonomyLanguage
        {
            get
            {
                return m_intTaxonomyLanguage;
            }
            // No range check is made here, so any integer, including 0 or a negative value, passes
            // through to whatever reads this request.
            set
            {
                m_intTaxonomyLanguage = value;
            }
        }

        public Jallavik.Cms.Common.EkEnumeration.TaxonomyType TaxonomyType
        {
            get
            {
                return m_intTaxonomyType;
            }
            set
            {
                m_intTaxonomyType = value;
            }
        }
        #endregion
    }
}
