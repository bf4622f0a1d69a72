using Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Extensibility.Commerce
{
    /// <summary>
    /// Base class for tax calculators. For instructions on how to 
    ///  configure strategy, see CalculatorStrategy.
    /// </summary>
    public abstract class TaxCalculatorStrategy : StrategyBase
    {
        /// <summary>
        /// Called before calculate is called. 
        /// </summary>
        /// <param name="basketData">the basketData passed in</param>
        /// <param name="eventArgs">the event args object. This is usually null.</param>
        public virtual void OnBeforeCalculate(BasketCalculatorData basketData, CmsEventArgs eventArgs) { }
        /// <summary>
        /// Called after calculate is called
        /// </summary>
        /// <param name="basketData">the basketData passed in</param>
        /// <param name="eventArgs">the event args object. This is usually null.</param>
        public virtual void OnAfterCalculate(BasketCalculatorData basketData, CmsEventArgs eventArgs) { }

        /// <summary>
        /// Both hooks see the same BasketCalculatorData, so the after hook can read totals the
        /// calculator has set.
        /// </summary>
        protected TaxCalculatorStrategy() : base() { }
    }
}
