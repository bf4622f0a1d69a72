namespace Jallavik.Cms.Commerce
{
    #region Using

    using System;
    using System.Runtime.Serialization;

    #endregion

    /// <summary>
    /// Search criteria for coupons.
    /// </summary>
    [Serializable]
    [DataContract]
    public class CouponCriteria : Common.Criteria<CouponProperty>
    {
        #region Constructors

        #region public CouponCriteria()
        /// <summary>
        /// Initializes a new instance of the <see cref="CouponCriteria"/> class.
        /// </summary>
        public CouponCriteria()
            : this(CouponProperty.Id, Common.EkEnumeration.OrderByDirection.Ascending)
        {
        }
        #endregion

        #region public CouponCriteria(CouponProperty orderByField, Common.EkEnumeration.OrderByDirection orderByDirection)
        /// <summary>
        /// Initializes a new instance of the <see cref="CouponCriteria"/> class.
        /// </summary>
        /// <param name="orderByField">Order by field.</param>
        /// <param name="orderByDirection">Ascending or descending.</param>
        public CouponCriteria(CouponProperty orderByField, Common.EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
        #endregion

        #endregion
    }
}
