using Jallavik.Cms.Common;
using System;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Processes coupons that are applied to the most expensive item.
    /// </summary>
    public class MostExpensiveCouponHandler : CouponHandler
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="MostExpensiveCouponHandler"/> class.
        /// </summary>
        public MostExpensiveCouponHandler()
            : base()
        {
        }

        /// <summary>
        /// Processes a coupon that is applied to the most expensive item.
        /// </summary>
        /// <param name="coupon">Coupon to process.</param>
        /// <param name="calculatorData">Calculator data context.</param>
        public override void HandleCoupon(CouponData coupon, BasketCalculatorData calculatorData)
        {
            if (coupon.CouponType != EkEnumeration.CouponType.MostExpensiveItem)
            {
                EkException.ThrowException(new ArgumentException("Invalid coupon type supplied.", "coupon"));
            }

            // This stays null when no item validates, and then no discount is applied.
            AdjustedBasketItem expensiveItem = null;

            foreach (AdjustedBasketItem item in calculatorData.AdjustedItems)
            {
                // First make sure the coupon can be applied to the item
                if (ValidateCoupon(coupon.Id, item))
                {
                    // The strict comparison keeps the first item found when sale prices are equal.
                    if (expensiveItem == null || (item.SalePrice > expensiveItem.SalePrice))
                    {
                        expensiveItem = item;
                    }
                }
            }
            if (expensiveItem != null)
            {
                // Only one unit of the dearest line is discounted.
                ApplyCouponToItem(expensiveItem, coupon, calculatorData, false);
            }
        }
    }
}
