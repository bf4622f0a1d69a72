using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// basket data object for calculator. Prevents multiple db hits
    /// </summary>
    [Serializable()]
    public class BasketCalculatorData
    {
        /// <summary>
        /// Working copy for one calculation pass: the calculators fill in taxes, shipping and
        /// coupon totals here instead of reloading the basket.
        /// </summary>
        private BasketData _basket;
        private AddressData _shipFrom;
        private AddressData _shipTo;

        private bool _hasFreeShipping;
        private decimal _totaltaxes;
        private decimal _totalShippingCost;
        private decimal _totalCouponDiscount;
        private decimal _basketTotal;
        private decimal _totalshippingtaxes;

        private List<AdjustedBasketItem> _adjustedItems = new List<AdjustedBasketItem>();
        private AppliedCouponDataCollection _basketCoupons = new AppliedCouponDataCollection();
        private List<CouponData> _allBasketCoupons = new List<CouponData>();
        /// <summary>
        /// Keyed by TaxClassData instance. Lookups match only on the same object unless that type
        /// overrides equality.
        /// </summary>
        private Dictionary<TaxClassData, decimal> _taxClassSubTotals = new Dictionary<TaxClassData, decimal>();
        private List<ShippingOptionData> _shippingRates = new List<ShippingOptionData>();

        private ValidationResults _validationResults = new ValidationResults();

        /// <summary>
        /// Leaves Basket null and the item list empty. BasketTotal reads Basket.Subtotal, so it
        /// throws until Basket is set.
        /// </summary>
        public BasketCalculatorData()
        {
        }

        public BasketCalculatorData(BasketData basket)
        {
            _basket = basket;
            // Must run after _basket is set, because it reads _basket.Items; a null basket throws
            // here.
            Initialize();
        }

        /// <summary>
        /// the wrapped basket
        /// </summary>
        public BasketData Basket
        {
            get
            {
                return _basket;
            }
            set
            {
                _basket = value;
            }
        }

        /// <summary>
        /// a list of coupons applied to this basket ( regardless of payment type ).
        /// </summary>
        public AppliedCouponDataCollection BasketCoupons
        {
            get
            {
                return _basketCoupons;
            }
        }

        /// <summary>
        /// a list of all coupon that were present in the database before any of the coupon calculators were run,
        /// in the order that they were originally added to the database.
        /// 
        /// Can be used to validate that a coupon was applied after a particular coupon in the database.
        /// </summary>
        public List<CouponData> AllBasketCoupons
        {
            get
            {
                return _allBasketCoupons;
            }
        }

        /// <summary>
        /// adjusted basket items
        /// </summary>
        public List<AdjustedBasketItem> AdjustedItems
        {
            get
            {
                return _adjustedItems;
            }
        }

        /// <summary>
        /// flag if we have free shipping in the basket. 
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

        /// <summary>
        /// Ship from address object containing location that shipping is originating.
        /// </summary>
        public AddressData ShipFrom
        {
            get
            {
                return _shipFrom;
            }
            set
            {
                _shipFrom = value;
            }
        }

        /// <summary>
        /// Ship to address object containing location that product is being shipped to.
        /// </summary>
        public AddressData ShipTo
        {
            get
            {
                return _shipTo;
            }
            set
            {
                _shipTo = value;
            }
        }

        /// <summary>
        /// basket sub-totals per tax class type. 
        /// </summary>
        public Dictionary<TaxClassData, decimal> TaxClassSubtotals
        {
            get
            {
                return _taxClassSubTotals;
            }
        }

        /// <summary>
        /// a list of shipping rates that were applied to this basket
        /// </summary>
        public List<ShippingOptionData> ShippingRates
        {
            get
            {
                return _shippingRates;
            }
        }

        /// <summary>
        /// total taxes
        /// </summary>
        public decimal TotalTaxes
        {
            get
            {
                return _totaltaxes;
            }
            set
            {
                _totaltaxes = value;
            }
        }

        /// <summary>
        /// sum of all shipping costs
        /// </summary>
        public decimal TotalShippingCost
        {
            get
            {
                return _totalShippingCost;
            }
            set
            {
                _totalShippingCost = value;
            }
        }

        /// <summary>
        /// sum of all discounts from coupons and product price adjustments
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
        /// total amount of basket being charged
        /// </summary>
        public decimal BasketTotal
        {
            get
            {
                // Computed on each read, never stored. Example: subtotal 100 + shipping 10 + tax 8
                // + shipping tax 0.80 - coupons 15 = 103.80.
                return Basket.Subtotal + this.TotalShippingCost + this.TotalTaxes + this.TotalShippingTaxes - this.TotalCouponDiscount;
            }
        }

        /// <summary>
        /// sum of all the tax on shipping. The tax sum is factored into the subtotal.
        /// </summary>
        public decimal TotalShippingTaxes
        {
            get
            {
                return _totalshippingtaxes;
            }
            set
            {
                _totalshippingtaxes = value;
            }
        }

        /// <summary>
        /// used by calculators to return that validation failed
        /// </summary>
        public ValidationResults ValidationResults
        {
            get
            {
                return _validationResults;
            }
        }
        
        /// <summary>
        /// Initializes the object.
        /// </summary>
        protected void Initialize()
        {
            // Clearing first makes a repeat call rebuild the list instead of adding duplicates.
            _adjustedItems.Clear();

            //set adjusted items from basket
            foreach (BasketItem item in _basket.Items)
            {
                AdjustedBasketItem adjItem = new AdjustedBasketItem(item);
                _adjustedItems.Add(adjItem);  
                // The handler is attached after the item is in the list. Coupons an item already
                // carried from its source raise no event, so they are not counted in
                // BasketCoupons.
                adjItem.AppliedCoupons.ItemAdded += new EventHandler<AppliedCouponEventArgs>(ItemAdded);
            }

            // Clears per-pass results so a recalculation starts from zero.
            _basketCoupons.Clear();
            _shippingRates.Clear();
            _taxClassSubTotals.Clear();
            _hasFreeShipping = false;
            _basketTotal = 0.0m;
            _totaltaxes = 0.0m;
            _totalShippingCost = 0.0m;
            _totalCouponDiscount = 0.0m;
            _basketTotal = 0.0m;

            // A new instance, so a reference taken before Initialize runs keeps the earlier
            // results.
            _validationResults = new ValidationResults();
        }
        /// <summary>
        /// called when an item is added to a coupon application
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e">the list of applied coupons this order is responsible for</param>
        void ItemAdded(object sender, AppliedCouponEventArgs e)
        {
            // Merges by coupon ID: one coupon used on several items becomes one basket entry whose
            // discount is the sum. Example: 2.00 + 3.00 gives one entry of 5.00.
            AppliedCouponData appliedData = _basketCoupons.FindByCouponId(e.AppliedCoupon.Coupon.Id);
            if (appliedData == null)
            {
                appliedData = new AppliedCouponData(e.AppliedCoupon.Coupon, e.AppliedCoupon.CouponDiscount);
                _basketCoupons.Add(appliedData);
            }
            else
            {
                appliedData.CouponDiscount += e.AppliedCoupon.CouponDiscount;
            }
        }

    }
}
