namespace Jallavik.Cms
{
    using System;
    /// <summary>
    /// This is a request object used when retrieving a workspace user collection
    /// </summary>
    [Serializable()]
    public class WorkSpaceUserRequest : TaxonomyRequest
    {
        #region Members

        /// <summary>
        /// The same value is exposed as UserId; it starts at 0, so a request that never sets it
        /// carries a zero id rather than null.
        /// </summary>
        private long m_intWSId = 0;

        #endregion

        #region Properties

        public long UserId
        {
            get
            {
                return m_intWSId;
            }
            set
            {
                m_intWSId = value;
            }
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Sort, paging and taxonomy fields come from the base classes and keep their own defaults.
        /// </summary>
        public WorkSpaceUserRequest()
            : base()
        {
        }

        #endregion
    }
}
