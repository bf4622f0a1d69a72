using Jallavik.Cms.Commerce;
using System.Collections.Generic;

namespace Jallavik.Cms.Extensibility.Commerce
{
    /// <summary>
    /// Abstract class for coupon calculator
    /// </summary>
    public abstract class CouponCalculatorStrategy : StrategyBase
    {
        /// <summary>
        /// called before this calculator executes.
        /// </summary>
        /// <param name="basketData">the basket data object passed in</param>
        /// <param name="coupons">coupon list</param>
        /// <param name="eventArgs">event args. Usually blank</param>
        public virtual void OnBeforeCalculate(BasketCalculatorData basketData, List<CouponData> coupons, CmsEventArgs eventArgs)
        {
            
        }
        /// <summary>
        /// called after this calculator executes.
        /// </summary>
        /// <param name="basketData">the basket data object passed in</param>
        /// <param name="coupons">coupon list</param>
        /// <param name="eventArgs">event args. Usually blank</param>
        public virtual void OnAfterCalculate(BasketCalculatorData basketData, List<CouponData> coupons, CmsEventArgs eventArgs)
        {
    
        }

        /// <summary>
        /// Protected, so only subclasses can create one; both hooks default to doing nothing.
        /// </summary>
        protected CouponCalculatorStrategy()
            : base()
        {
        }
    }
}
