namespace Jallavik.Cms.Commerce
{
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using System;

    /// <summary>
    /// This class is responsible for handling All Item coupon calculations.
    /// </summary>
    public class AllItemCouponHandler : CouponHandler
    {
        #region Constructors

        /// <summary>
        /// Default Constructor
        /// </summary>
        public AllItemCouponHandler():base()
        {
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Handles the calculations for an All Item coupon.
        /// </summary>
        /// <param name="coupon">Coupon containing calculation data.</param>
        /// <param name="calculatorData">BasketCalculatorData to calculate coupon impact on.</param>
        public override void HandleCoupon(CouponData coupon, BasketCalculatorData calculatorData)
        {
            // Guards against being handed a coupon of another type.
            if (coupon.CouponType != EkEnumeration.CouponType.AllItem)
            {
                EkException.ThrowException(new ArgumentException("Invalid coupon type supplied.", "coupon"));
            }
            
            // Apply coupon to each item.
            foreach (AdjustedBasketItem basketItem in calculatorData.AdjustedItems)
            {
                // Each item is checked separately, so the discount reaches only items the coupon
                // is valid for.
                if (ValidateCoupon(coupon.Id, basketItem))
                {
                    ApplyCouponToItem(basketItem, coupon, calculatorData, true);
                }
            }
        }
        #endregion
    }
}
