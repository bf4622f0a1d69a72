using System;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    ///  This class contains attributes of a coupon that has been
    ///  applied to a particular basket.
    /// </summary>
    [Serializable]
    public class AppliedCouponData
    {
        #region Constructors

        /// <summary>
        /// AppliedCouponData Constructor
        /// </summary>
        public AppliedCouponData()
        {
        }


        /// <summary>
        /// AppliedCouponData Constructor
        /// </summary>
        /// <param name="coupon">Coupon data object to encapsulate.</param>
        /// <param name="discount">The amount the coupon should discount.</param>
        public AppliedCouponData(CouponData coupon, decimal discount)
        {
            // The coupon is kept by reference, and the discount is a fixed amount decided by the
            // caller.
            this._coupon = coupon;
            this._couponDiscount = discount;
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// The coupon data object being encapsulated.
        /// </summary>
        public CouponData Coupon
        {
            // May be null after the parameterless constructor. FindByCouponId reads Coupon.Id and
            // would then throw.
            get { return this._coupon; }
            set { this._coupon = value; }
        }

        /// <summary>
        /// The amount the coupon should discount.
        /// </summary>
        public decimal CouponDiscount
        {
            get { return this._couponDiscount; }
            set { this._couponDiscount = value; }
        }
        #endregion

        #region Members

        private CouponData _coupon;
        private decimal _couponDiscount;

        #endregion
    }
}
