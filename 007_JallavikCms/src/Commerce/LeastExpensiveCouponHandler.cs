using Jallavik.Cms.Common;
using System;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Processes coupons that are applied to the least expensive item.
    /// </summary>
    public class LeastExpensiveCouponHandler : CouponHandler
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="LeastExpensiveCouponHandler"/> class.
        /// </summary>
        public LeastExpensiveCouponHandler()
            : base()
        {
        }

        /// <summary>
        /// Processes a coupon that is applied to the least expensive item.
        /// </summary>
        /// <param name="coupon">Coupon to process.</param>
        /// <param name="calculatorData">Calculator data context.</param>
        public override void HandleCoupon(CouponData coupon, BasketCalculatorData calculatorData)
        {
            if (coupon.CouponType != EkEnumeration.CouponType.LeastExpensiveItem)
            {
                EkException.ThrowException(new ArgumentException("Invalid coupon type supplied.", "coupon"));
            }

            // This stays null when no item validates, and then no discount is applied.
            AdjustedBasketItem cheapestItem = null;

            foreach (AdjustedBasketItem item in calculatorData.AdjustedItems)
            {
                // First make sure the coupon can be applied to the item
                if (ValidateCoupon(coupon.Id, item))
                {
                    // The strict comparison keeps the first item found when sale prices are equal.
                    if (cheapestItem == null || (item.SalePrice < cheapestItem.SalePrice))
                    {
                        cheapestItem = item;
                    }
                }
            }
            if (cheapestItem != null)
            {
                // Only one unit of the cheapest line is discounted, not the whole line quantity.
                ApplyCouponToItem(cheapestItem, coupon, calculatorData, false);
            }
        }
    }
}
