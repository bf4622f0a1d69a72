using System;
using System.Linq;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Adjusted basket item
    /// </summary>
    [Serializable]
    public class AdjustedBasketItem : BasketItem
    {
        private decimal _totalCouponDiscount;
        private TaxRateData _applicableTaxRate;
        private bool _hasFreeShipping;
        private decimal _taxApplied;
        private AppliedCouponDataCollection _appliedCoupons = new AppliedCouponDataCollection();

        /// <summary>
        /// constructor
        /// </summary>
        public AdjustedBasketItem()
            : base()
        {
        }

        /// <summary>
        /// Copy constructor. Used to convert a BasketItem to an AdjustedBasketItem
        /// </summary>
        /// <param name="basketItem"></param>
        public AdjustedBasketItem(BasketItem basketItem)
            : base(basketItem)
        {
            // Only an item that is already adjusted carries coupon, tax and shipping state to
            // copy; a plain BasketItem keeps the defaults.
            AdjustedBasketItem tmpAdjustedBasketItem = basketItem as AdjustedBasketItem;
            if (tmpAdjustedBasketItem != null)
            {
                this.HasFreeShipping = tmpAdjustedBasketItem.HasFreeShipping;
                // The collection is shared with the source, not copied, so coupons added to either
                // item appear on both. Any ItemAdded handlers already attached to it stay
                // attached.
                this._appliedCoupons = tmpAdjustedBasketItem.AppliedCoupons;
                this.TotalCouponDiscount = tmpAdjustedBasketItem.TotalCouponDiscount;
                this.TaxesApplied = tmpAdjustedBasketItem.TaxesApplied;
                this.ApplicableTaxRate = tmpAdjustedBasketItem.ApplicableTaxRate;
            }
        }

        /// <summary>
        /// The adjusted total is the basket item's total minus
        /// any coupons and any discounting applied.
        /// </summary>
        public override decimal AdjustedTotal
        {
            get
            {
                // Example: a base adjusted total of 50.00 with 5.00 in coupons gives 45.00. Tax is
                // not included in this figure.
                return base.AdjustedTotal - this.TotalCouponDiscount;
            }
        }

        /// <summary>
        /// applicable tax rate. Assumed that a given catalog entry belongs to a single tax class.
        /// </summary>
        public TaxRateData ApplicableTaxRate
        {
            get
            {
                return _applicableTaxRate;
            }
            set
            {
                _applicableTaxRate = value;
            }
        }

        /// <summary>
        /// total overall taxes applied on this item
        /// </summary>
        public decimal TaxesApplied
        {
            get
            {
                return _taxApplied;
            }
            set
            {
                _taxApplied = value;
            }
        }

       
        /// <summary>
        /// coupons applied on this item
        /// </summary>
        public AppliedCouponDataCollection AppliedCoupons
        {
            get
            {
                return _appliedCoupons;
            }
        }
     
        /// <summary>
        /// total discounts applied from coupons
        /// </summary>
        public decimal TotalCouponDiscount
        {
            get
            {
                return _totalCouponDiscount;
            }
            set
            {
                _totalCouponDiscount = value;
            }
        }

        /// <summary>
        /// has this be calculated to have free shipping
        /// </summary>
        public bool HasFreeShipping
        {
            get
            {
                return _hasFreeShipping;
            }
            set
            {
                _hasFreeShipping = value;
            }
        }
    }
}
