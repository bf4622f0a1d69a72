using Jallavik.Cms.Commerce;
using System;

namespace Jallavik.Cms.Extensibility.Commerce
{
    /// <summary>
    /// base shipping calculator class. For instructions on 
    /// how to configure strategy, see CalculatorStrategy
    /// </summary>
    public abstract class ShippingCalculatorStrategy : StrategyBase
    {
        /// <summary>
        /// Called before calculate is called.
        /// </summary>
        /// <param name="basketData">The Basket Object</param>
        /// <param name="eventArgs">event args object. Not used yet</param>
        public virtual void OnBeforeCalculate(BasketCalculatorData basketData, ShippingMethodData shippingMethod, CmsEventArgs eventArgs) { }

        /// <summary>
        /// Called after calculate is called
        /// </summary>
        /// <param name="basketData">The basket Object</param>
        /// <param name="eventArgs">event args object. Not used yet</param>
        public virtual void OnAfterCalculate(BasketCalculatorData basketData, CmsEventArgs eventArgs) { }

        /// <summary>
        /// The before hook also gets the chosen shipping method; the after hook gets only the
        /// basket.
        /// </summary>
        protected ShippingCalculatorStrategy() : base() { }
    }
}
