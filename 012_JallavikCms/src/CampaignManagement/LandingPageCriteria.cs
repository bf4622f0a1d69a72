namespace Jallavik.Cms.CampaignManagement
{
    using System;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.CampaignManagement;

    /// <summary>
    /// Fixes the sort field type to LandingPageProperty for the generic criteria below.
    /// </summary>
    [Serializable]
    public class LandingPageCriteria : LandingPageCriteria<LandingPageProperty>
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public LandingPageCriteria()
        {
        }

        /// <summary>
        /// Constructor that allows the caller to specify the SortField and SortOrder
        /// </summary>
        /// <param name="orderByField">Field to sort criteria</param>
        /// <param name="orderByDirection">Sort Criteria</param>
        public LandingPageCriteria(LandingPageProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
        }
    }

    /// <summary>
    /// Generic base so other property enums can reuse landing page criteria; it only passes the
    /// sort arguments on.
    /// </summary>
    [Serializable]
    public class LandingPageCriteria<T> : Criteria<T>
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public LandingPageCriteria()
        {
        }

        /// <summary>
        /// Constructor that allows the caller to specify the SortField and SortOrder
        /// </summary>
        /// <param name="orderByField">Field to sort criteria</param>
        /// <param name="orderByDirection">Sort Criteria</param>
        public LandingPageCriteria(T orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
        }
    }
}
