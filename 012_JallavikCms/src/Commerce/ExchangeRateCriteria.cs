namespace Jallavik.Cms.Commerce
{
    using Jallavik.Cms.Common;
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Enpapsulates the criteria used to query exchange rates.
    /// </summary>
    /// <remarks>You can add the properties encapsulated by this object to the parent object's (ExchangeRateRequest) CriteriaCollection.</remarks>
    [Serializable]
    [DataContract]
    public class ExchangeRateCriteria : Criteria<ExchangeRateProperty>
    {
        /// <summary>
        /// Initializes a new instance of the ExchangeRateCriteria class.
        /// </summary>
        public ExchangeRateCriteria()
            : this(ExchangeRateProperty.BaseCurrencyId, EkEnumeration.OrderByDirection.Ascending)
        {
        }

        /// <summary>
        /// Initializes a new instance of the ExchangeRateCriteria class.
        /// </summary>
        /// <param name="orderByField">The field by which to order the results.</param>
        /// <param name="orderByDirection">The direction by which to order the results.</param>
        public ExchangeRateCriteria(ExchangeRateProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }
} //Namespace: Jallavik.Cms.Commerce
