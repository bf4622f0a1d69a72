using Jallavik.Cms.Common;
using System;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Abstract class for processing coupon codes.
    /// </summary>
    public abstract class CouponHandler
    {
        /// <summary>
        /// This service is obtained once per handler and is used by ValidateCoupon.
        /// </summary>
        protected ICoupon couponService;
        /// <summary>
        /// Initializes a new instance of the <see cref="CouponHandler"/> class.
        /// </summary>
        protected CouponHandler()
        {
            couponService = Jallavik.Cms.ObjectFactory.GetCoupon();
        }

        /// <summary>
        /// Processes the given coupon within the given data context.
        /// </summary>
        /// <param name="coupon">Coupon to process.</param>
        /// <param name="calculatorData">Calculator data context.</param>
        public abstract void HandleCoupon(CouponData coupon, BasketCalculatorData calculatorData);

        /// <summary>
        /// Checks to see if a coupon is valid for a certain item.
        /// </summary>
        /// <param name="couponId">Coupon to verify.</param>
        /// <param name="item">Item to verify.</param>
        /// <returns>Boolean indicating whether or not the coupon can be applied.</returns>
        protected bool ValidateCoupon(long couponId, AdjustedBasketItem item)
        {
            bool isValid = couponService.ValidateCoupon(couponId, item.ProductId);
            // For a complex product, the coupon also qualifies when it is valid for the selected
            // variant.
            if (!isValid && item.ProductType == EkEnumeration.CatalogEntryType.ComplexProduct)
            {
                isValid = couponService.ValidateCoupon(couponId, item.Variant.Id);
            }
            return isValid;
        }

        /// <summary>
        /// Gets the discount amount from the given coupon depending on the type of coupon.
        /// </summary>
        /// <param name="coupon">Coupon to evaluate.</param>
        /// <param name="cost">Cost that the coupon will be applied to.</param>
        /// <returns>Discount amount.</returns>
        protected virtual decimal GetDiscountAmount(CouponData coupon, decimal cost)
        {
            // With no item, per-quantity amount coupons are not multiplied by quantity.
            return GetDiscountAmount(coupon, cost, null);
        }

        /// <summary>
        /// Gets the discount amount from the given coupon depending on the type of coupon.
        /// </summary>
        /// <param name="coupon">Coupon to evaluate.</param>
        /// <param name="cost">Cost that the coupon will be applied to.</param>
        /// <param name="item">Item to evaluate.</param>
        /// <returns>Discount amount.</returns>
        protected virtual decimal GetDiscountAmount(CouponData coupon, decimal cost, AdjustedBasketItem item)
        {
            switch (coupon.DiscountType)
            {
                case EkEnumeration.CouponDiscountType.Amount:
                    if(item != null && coupon.AppliesToQuantity)
                    {
                        return coupon.DiscountValue * item.Quantity;
                    }
                    return coupon.DiscountValue;
                case EkEnumeration.CouponDiscountType.Percentage:
                    // A percentage is taken from at most MaximumAmount. For example, 10% of 300.00
                    // with a 200.00 maximum gives 20.00.
                    if (coupon.MaximumAmount > 0 && cost > coupon.MaximumAmount)
                    {
                        cost = coupon.MaximumAmount;
                    }
                    return RoundTo((coupon.DiscountValue / 100M) * cost, 2);
                default:
                    // Shipping and any other type give no monetary discount here.
                    return 0;
            }
        }

        /// <summary>
        /// Applies the discount from the given coupon to an item.
        /// </summary>
        /// <param name="item">Item to discount.</param>
        /// <param name="coupon">Coupon applied to the item.</param>
        /// <param name="calculatorData">Calculator data context.</param>
        /// <param name="applyToAllQuantities">Apply the coupon to all qunatities.</param>
        /// <returns>Discount amount.</returns>
        protected decimal ApplyCouponToItem(AdjustedBasketItem item, CouponData coupon, BasketCalculatorData calculatorData, bool applyToAllQuantities)
        {
            // A subscription item takes a coupon only when the coupon explicitly allows
            // subscriptions.
            if (item.ProductType == EkEnumeration.CatalogEntryType.SubscriptionProduct &&
                coupon.IsApplicabletoSubscriptions == false)
            {
                return 0;
            }
            if (coupon.DiscountType == EkEnumeration.CouponDiscountType.Shipping)
            {
                item.HasFreeShipping = true;
                // A shipping coupon is still recorded on the item, with a zero amount, so the
                // coupon appears on that line.
                item.AppliedCoupons.Add(new AppliedCouponData(coupon, 0));
                return 0;
            }

            decimal discount = 0;
            decimal cost = item.SalePrice;
            // Without this flag only one unit's price is the base. The single-item handlers use
            // that.
            if (applyToAllQuantities)
            {
                cost *= item.Quantity;
            }
            discount = GetDiscountAmount(coupon, cost, item);
            // cap coupon discount at line total
            if (discount > cost)
                discount = cost;

            // if there are existing coupons, re-adjust to available line total
            if ((item.TotalCouponDiscount > 0) && (item.TotalCouponDiscount + discount > cost))
                discount = cost - item.TotalCouponDiscount;

            // The discount stays within the line total, so the item's coupon discounts never
            // exceed cost.
            item.AppliedCoupons.Add(new AppliedCouponData(coupon, discount));
            item.TotalCouponDiscount += discount;
            calculatorData.TotalCouponDiscount += discount;
            return discount;
        }

        /// <summary>
        /// Round the decimal value to the number of decimal places.
        /// </summary>
        /// <param name="value">Value to round.</param>
        /// <param name="decimals">Decimal places to round to.</param>
        /// <returns>Rounded decimal value.</returns>
        protected decimal RoundTo(decimal value, int decimals)
        {
            return Math.Round(value, decimals, MidpointRounding.AwayFromZero);
        }

        protected decimal RoundDown(decimal value)
        {
            // Subtracting half a cent before rounding makes exact midpoints round down, for
            // example 1.235 becomes 1.23.
            return Math.Round(value - 0.005M, 2, MidpointRounding.AwayFromZero);
        }
    }
}
