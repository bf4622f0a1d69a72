using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.User;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Processes coupons that are applied to the entire basket.
    /// </summary>
    public class BasketCouponHandler : CouponHandler
    {
        /// <summary>
        /// These three fields carry state between HandleCoupon and GetDiscountAmount, so one
        /// instance must not process two coupons at the same time.
        /// </summary>
        private decimal _basketAmount;
        private decimal _discountAmount;
        private int _totalbasketquantitywithoutsubscriptions = 0;
        /// <summary>
        /// Initializes a new instance of the <see cref="BasketCouponHandler"/> class.
        /// </summary>
        public BasketCouponHandler()
            : base()
        {
        }

        /// <summary>
        /// Processes a basket level coupon.
        /// </summary>
        /// <param name="coupon">Coupon to process.</param>
        /// <param name="calculatorData">Calculator data context.</param>
        public override void HandleCoupon(CouponData coupon, BasketCalculatorData calculatorData)
        {
            // Verify the coupon type
            if (coupon.CouponType != EkEnumeration.CouponType.Basket)
            {
                EkException.ThrowException(new ArgumentException("Invalid coupon type supplied.", "coupon"));
            }

            // The minimum spend is checked against the subtotal of non-subscription items, so
            // subscription lines never help a basket reach the threshold.
            if (SubtotalWithoutSubscriptionProducts(calculatorData) < coupon.MinimumAmount)
            {
                // If the basket is below the minimum, nothing is recorded and the coupon adds no
                // discount.
                return;
            }
            // Calculate the basket amount for this coupon

            // Subtract existing coupon discounts
            _basketAmount = SubtotalWithoutSubscriptionProducts(calculatorData) - calculatorData.TotalCouponDiscount;


            // The non-subscription quantity is needed before GetDiscountAmount runs, because a
            // per-quantity amount coupon is multiplied by it.
            _totalbasketquantitywithoutsubscriptions = calculatorData.AdjustedItems.Where(q=>!q.ProductType.Equals(EkEnumeration.CatalogEntryType.SubscriptionProduct)).Sum(p => p.Quantity);

            // Check to see if the basket amount is greater than the maximum allowed for this coupon
            if (coupon.MaximumAmount > 0 && _basketAmount > coupon.MaximumAmount)
            {
                // The base is capped at the coupon maximum, for example a 150.00 basket with a
                // 100.00 maximum gives a base of 100.00.
                _basketAmount = coupon.MaximumAmount;
            }
            if (coupon.DiscountType == EkEnumeration.CouponDiscountType.Percentage)
            {
                // If discounttype is percentage, set _discountamount to coupon's maximum amount if maximum amount is less than subtotal, else set to subtotal
                if (coupon.MaximumAmount > 0 && SubtotalWithoutSubscriptionProducts(calculatorData) > coupon.MaximumAmount)
                {
                    _discountAmount = coupon.MaximumAmount;
                    // The assignment on the line above matters, because the percentage branch of
                    // GetDiscountAmount divides by _discountAmount. With cost equal to
                    // _discountAmount the weight is 1, so 10% of 100.00 gives 10.00.
                    _discountAmount = GetDiscountAmount(coupon, coupon.MaximumAmount);
                }
                else
                {
                    _discountAmount = SubtotalWithoutSubscriptionProducts(calculatorData);
                    // The same rule applies here: _discountAmount must already equal the cost so
                    // that the weight is 1 and the division is never by a stale value.
                    _discountAmount = GetDiscountAmount(coupon, SubtotalWithoutSubscriptionProducts(calculatorData));
                }
                // Ensure _discountAmount and Coupon Discounts already applied don't exceed total value...
                if (_discountAmount + calculatorData.TotalCouponDiscount > SubtotalWithoutSubscriptionProducts(calculatorData))
                {
                    // Together with earlier coupons, the discount may reach the non-subscription
                    // subtotal but never exceed it.
                    _discountAmount = SubtotalWithoutSubscriptionProducts(calculatorData) - calculatorData.TotalCouponDiscount;
                }        
            }
            else
            {
                // For amount and shipping coupons the discount is measured against the capped,
                // already-discounted basket amount.
                _discountAmount = GetDiscountAmount(coupon, _basketAmount);
            }

            // Adjust basket items for this coupon

            decimal appliedDiscount = 0;
            // Only subscription items are excluded here, and ValidateCoupon is not consulted, so
            // every non-subscription line receives a share.
            var items = GetQualifyingItems(calculatorData);


            foreach (AdjustedBasketItem item in items)
            {
                // Each item is discounted through the overridden GetDiscountAmount. Per-item
                // rounding and the line-total caps can make the sum differ from _discountAmount.
                appliedDiscount += ApplyCouponToItem(item, coupon, calculatorData, true);
            }
                        
            // now adjust the discount value on the basket to the discounted amount distributed to items
            // by putting any difference on the first item's discount.
            if (items.Count > 0 && appliedDiscount != _discountAmount)
            {
                // Any rounding remainder is placed on the first qualifying item, so the item,
                // basket and coupon totals all still add up to _discountAmount.
                AppliedCouponData appliedCoupon = items[0].AppliedCoupons.FindByCouponId(coupon.Id);
                if ((appliedCoupon != null))
                {
                    // This value may be negative when the items received more than the target in
                    // total.
                    decimal discrepancyAdjustment = _discountAmount - appliedDiscount;
                    
                    // adjust to the total basket coupon discount
                    calculatorData.TotalCouponDiscount += discrepancyAdjustment;
        
                    // adjust the item discount total
                    items[0].TotalCouponDiscount += discrepancyAdjustment;

                    // adjust the applied coupon discount
                    appliedCoupon.CouponDiscount += discrepancyAdjustment;
               
                    // make sure the basket coupon discount is adjusted as well
                    calculatorData.BasketCoupons.FindByCouponId(coupon.Id).CouponDiscount
                        += discrepancyAdjustment;     
                }
                
            }
        }

        /// <summary>
        /// Basket coupons never reach subscription products, whatever IsApplicabletoSubscriptions
        /// says.
        /// </summary>
        protected List<AdjustedBasketItem> GetQualifyingItems(BasketCalculatorData calculatorData)
        {

            return calculatorData.AdjustedItems.FindAll(match =>
                        !(match.ProductType == EkEnumeration.CatalogEntryType.SubscriptionProduct));
            
        }
        /// <summary>
        /// Gets the discount amount.
        /// </summary>
        /// <param name="coupon">Coupon to evaluate.</param>
        /// <param name="cost">Cost that the coupon applies to.</param>
        /// <param name="item">Item to evaluate.</param>
        /// <returns>Discount amount.</returns>
        protected override decimal GetDiscountAmount(CouponData coupon, decimal cost, AdjustedBasketItem item)
        {
            if (coupon.DiscountType == EkEnumeration.CouponDiscountType.Amount)
            {
                decimal discountValue = coupon.DiscountValue;
                if (coupon.AppliesToQuantity)
                {
                    discountValue = coupon.DiscountValue * _totalbasketquantitywithoutsubscriptions;
                }
                // A fixed discount is capped at the basket amount. The share for each item is then
                // amt * cost / _basketAmount. For example, 20.00 off a 200.00 basket on a 50.00
                // line gives 5.00.
                decimal amt = discountValue > _basketAmount ? _basketAmount : discountValue;
                if (amt == 0)
                    return 0.00m;

                // This line is reached only when amt is non-zero, and amt is non-zero only when
                // _basketAmount is positive, so the division is always valid.
                return RoundTo(amt * (cost / _basketAmount), 2);
            }
            else
            {
                if (_discountAmount == 0)
                    return 0;

                // weight times _discountAmount equals cost, so the result is DiscountValue percent
                // of cost, rounded to 2 places.
                decimal weight = cost / _discountAmount;

                return RoundTo((coupon.DiscountValue / 100M) * _discountAmount * weight, 2);
            }
        }

        private decimal SubtotalWithoutSubscriptionProducts(BasketCalculatorData calculatorData)
        {
            // When the basket has no subscription items, its own subtotal is used without summing
            // the lines.
            if (!calculatorData.Basket.HasSubscriptionItems)
            {
                return calculatorData.Basket.Subtotal;
            }
            else
            {
                decimal subtotal = 0.00M;
                for (int i = 0; i < calculatorData.Basket.Items.Count; i++)
                {

                    if (calculatorData.Basket.Items[i].ProductType != EkEnumeration.CatalogEntryType.SubscriptionProduct)
                        subtotal += calculatorData.Basket.Items[i].AdjustedTotal;
                }

                return subtotal;
            }
        }
    }
}
