/*
 * Carries a taxonomy id and an IsTranslated flag for a request that lists taxonomy languages. It
 * has no base class and holds only these two values, which start at 0 and false.
 */
namespace Jallavik.Cms
{
    using System;

    /// <summary>
    /// Request object used when retrieving a list of taxonomy languages
    /// </summary>
    [Serializable()]
    public class TaxonomyLanguageRequest
    {
        #region Members

        private long m_intTaxonomyId = 0;
        private bool m_bTranslated = false;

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

        public bool IsTranslated
        {
            get
            {
                return m_bTranslated;
            }
            set
            {
                m_bTranslated = value;
            }
        }
        #endregion
    }
}
