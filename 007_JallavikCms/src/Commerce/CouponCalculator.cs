/*
 * Works out how the coupons attached to a basket change its BasketCalculatorData. Calculate loads
 * the basket's coupons and lets the configured strategies cancel the run. It then passes each
 * coupon through HandleCoupon, which applies the coupon only if it validates and the basket
 * subtotal reaches the coupon's minimum. A handler chosen by coupon type applies the discount.
 * Strategies see the data again after every coupon is handled.
 */
namespace Jallavik.Cms.Commerce
{
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Extensibility.Commerce;
    using Microsoft.Practices.EnterpriseLibrary.Validation;
    using System.Collections.Generic;

    /// <summary>
    /// Responsible for calculating the impact of coupons within the context of a basket.
    /// </summary>
    public class CouponCalculator : ICouponCalculator
    {
        #region Members
        private EkRequestInformation _requestInfo;

        private ICoupon _couponService;
        #endregion

        #region Constructors

        /// <summary>
        /// Default Constructor
        /// </summary>
        public CouponCalculator()
        {
        }

        /// <summary>
        /// Created through ObjectFactory on first use and reused after that.
        /// </summary>
        protected ICoupon CouponService{
            get{
                if(_couponService == null){
                    _couponService = ObjectFactory.GetCoupon();
                }
                return _couponService;
            }
        }

        /// <summary>
        /// No caching, so each access asks ObjectFactory for the "CouponCalculator" strategies
        /// again. OnBeforeCalculate and OnAfterCalculate each make their own request.
        /// </summary>
        protected List<CouponCalculatorStrategy> StrategyList
        {
            get
            {
                return ObjectFactory.GetStrategyList<CouponCalculatorStrategy>("CouponCalculator");
            }
        }
        protected EkRequestInformation RequestInformation
        {
            get
            {
                if (_requestInfo == null)
                {
                    _requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();                    
                }
                return _requestInfo;
            }
        }
        #endregion

        #region ICouponCalculator Methods
        
        /// <summary>
        /// Calculates the coupon impact on the specified BasketCalculatorData record.
        /// </summary>
        /// <param name="basketData">BasketCalculatorData object to calculate coupon impact for.</param>
        public virtual void Calculate(BasketCalculatorData basketData)
        {
            List<CouponData> coupons = CouponService.GetCouponsAppliedToBasket(basketData.Basket.Id);
            
            // Allow strategies to prevent or manipulate the data.
            if (!OnBeforeCalculate(basketData, coupons))
                return;
            
            foreach (CouponData coupon in coupons)
            {
                // A non-combinable coupon is rejected only when the basket holds more than one
                // coupon. Coupons earlier in the list have already changed basketData by then. For
                // example, with [A combinable, B non-combinable], A is applied and B throws.
                if (!coupon.IsCombinable && coupons.Count>1)
                {
                    ValidationResults results = new ValidationResults();
                    results.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(string.Format(Errors.Coupon_CannotCombine, coupon.Code + " (amount " + EkFunctions.FormatCurrency(coupon.DiscountValue, RequestInformation.CommerceSettings.CurrencyCultureCode) + ")"), this, "", "", null));
                    throw new CmsException(string.Format(Errors.Coupon_CannotCombine, coupon.Code + " (amount " + EkFunctions.FormatCurrency(coupon.DiscountValue, RequestInformation.CommerceSettings.CurrencyCultureCode) + ")"), results);
                }
                HandleCoupon(coupon, basketData);
            }

            // Allow strategies to manipulate the data.
            OnAfterCalculate(basketData, coupons);
        }
        #endregion


        #region Protected Methods

        /// <summary>
        /// Handles a specified coupon on the provided BasketCalculatorData object.
        /// </summary>
        /// <param name="coupon">Coupon object to handle.</param>
        /// <param name="basketData">BasketCalculatorData to handle coupon on.</param>
        protected virtual void HandleCoupon(CouponData coupon, BasketCalculatorData basketData)
        {            
            Log.WriteVerbose(string.Format("Applying Coupon {0}.", coupon.Code));
            // A coupon that fails validation is skipped without an error, as is one whose minimum
            // is not reached. For example, a subtotal of 40 against a minimum of 50 applies
            // nothing. Validation covers existence, a fixed-amount currency matching the store
            // currency, and the data-layer check.
            if (CouponService.ValidateCoupon(coupon.Id) && basketData.Basket.Subtotal >= coupon.MinimumAmount)
            {
                CouponHandler couponHandler = GetCouponHandler(coupon.CouponType);
                // Coupon types with no handler case are skipped.
                if (couponHandler != null)
                {
                    Log.WriteVerbose(string.Format("{0} handling Coupon {1} of type {2}.", couponHandler.ToString(), coupon.Code, coupon.CouponType.ToString()));
                    couponHandler.HandleCoupon(coupon, basketData);
                }
            }
            

        }

        /// <summary>
        /// Returns an instance of the appropriate coupon handler.
        /// </summary>
        /// <param name="couponType">Type of coupon to get handler for.</param>
        /// <returns>Corresponding CouponHandler</returns>
        protected virtual CouponHandler GetCouponHandler(EkEnumeration.CouponType couponType)
        {
            CouponHandler result = null;
            // Every call creates a new handler. Types other than these four return null.
            switch (couponType)
            {
                case EkEnumeration.CouponType.Basket:
                    result = new BasketCouponHandler();
                    break;
                case EkEnumeration.CouponType.AllItem:
                    result = new AllItemCouponHandler();
                    break;
                case EkEnumeration.CouponType.MostExpensive:
                    result = new MostExpensiveCouponHandler();
                    break;
                case EkEnumeration.CouponType.LeastExpensive:
                    result = new LeastExpensiveCouponHandler();
                    break;
            }
            return result;
        }
        #endregion

        #region Strategy Methods

        protected bool OnBeforeCalculate(BasketCalculatorData basketData, List<CouponData> coupons)
        {
            bool cancel = false;
            // All strategies share one event object. A cancellation set by an earlier strategy is
            // visible to later ones, and while it stays set it is logged again after each of them.
            CmsEventArgs eventArgs = new CmsEventArgs(basketData.Basket.Id, RequestInformation);
            foreach (CouponCalculatorStrategy strategy in StrategyList)
            {
                strategy.OnBeforeCalculate(basketData, coupons, eventArgs);
                if (eventArgs.IsCancelled)
                {
                    Instrumentation.Log.WriteInfo("Coupon Calculation cancelled: " + eventArgs.CancellationMessage);
                }
                // Every strategy still runs after a cancellation. The result is false if any of
                // them cancelled.
                cancel = cancel || eventArgs.IsCancelled;
            }

            return !cancel;
        }

        protected void OnAfterCalculate(BasketCalculatorData basketData, List<CouponData> coupons)
        {
            foreach (CouponCalculatorStrategy strategy in StrategyList)
            {
                // Each strategy gets its own event object, and any cancellation set here is
                // ignored.
                CmsEventArgs eventArgs = new CmsEventArgs(basketData.Basket.Id, RequestInformation);
                strategy.OnAfterCalculate(basketData, coupons, eventArgs);
            }
        }
        #endregion
    }
}
