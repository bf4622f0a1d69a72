namespace Jallavik.Cms.CampaignManagement
{
    using System;
    using Jallavik.Cms.Common;
    
    /// <summary>
    /// Fixes the sort field type to CallToActionProperty for the generic criteria below.
    /// </summary>
    [Serializable]
    public class CallToActionCriteria : CallToActionCriteria<CallToActionProperty>
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public CallToActionCriteria()
        {
        }

        /// <summary>
        /// Constructor that allows the caller to specify the SortField and SortOrder
        /// </summary>
        /// <param name="orderByField">Field to sort criteria</param>
        /// <param name="orderByDirection">Sort Criteria</param>
        public CallToActionCriteria(CallToActionProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
        }
    }

    /// <summary>
    /// Generic base so other property enums can reuse call to action criteria; it only passes the
    /// sort arguments on.
    /// </summary>
    [Serializable]
    public class CallToActionCriteria<T> : Criteria<T>
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public CallToActionCriteria()
        {
        }

        /// <summary>
        /// Constructor that allows the caller to specify the SortField and SortOrder
        /// </summary>
        /// <param name="orderByField">Field to sort criteria</param>
        /// <param name="orderByDirection">Sort Criteria</param>
        public CallToActionCriteria(T orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
        }
    }
}
