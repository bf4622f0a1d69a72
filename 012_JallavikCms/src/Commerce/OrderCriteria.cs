namespace Jallavik.Cms.Commerce
{
    #region Using

    using System;
    using System.Runtime.Serialization;

    #endregion

    /// <summary>
    /// Search criteria for orders.
    /// </summary>
    [Serializable]
    [DataContract]
    public class OrderCriteria : Common.Criteria<OrderProperty>
    {
        #region Constructors

        #region public OrderCriteria()
        /// <summary>
        /// Initializes a new instance of the <see cref="OrderCriteria"/> class.
        /// </summary>
        public OrderCriteria()
            : this(OrderProperty.Id, Common.EkEnumeration.OrderByDirection.Ascending)
        {
        }
        #endregion

        #region public OrderCriteria(OrderProperty orderByField, Common.EkEnumeration.OrderByDirection orderByDirection)
        /// <summary>
        /// Initializes a new instance of the <see cref="OrderCriteria"/> class.
        /// </summary>
        /// <param name="orderByField">Order by field.</param>
        /// <param name="orderByDirection">Ascending or descending.</param>
        public OrderCriteria(OrderProperty orderByField, Common.EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
        #endregion

        #endregion
    }
}
