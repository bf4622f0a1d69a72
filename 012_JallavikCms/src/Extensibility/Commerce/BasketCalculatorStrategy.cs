using Jallavik.Cms;
using Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Extensibility.Commerce
{
    /// <summary>
    /// Hooks around basket total calculation. Changes made to the data in the after-hook are what
    /// the caller sees.
    /// </summary>
    public abstract class BasketCalculatorStrategy : StrategyBase
    {
        /// <summary>
        /// Protected, so only subclasses can construct it.
        /// </summary>
        protected BasketCalculatorStrategy()
        { }

        /// <summary>
        /// Occurs just before the calculator class starts calling internal commerce services to calculate totals.
        /// </summary>
        public virtual void OnBeforeCalculate(BasketCalculatorData basketCalculatorData, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the total are calculated. To make any changes in the total values, please modify the passed in.
        /// </summary>
        public virtual void OnAfterCalculate(BasketCalculatorData basketCalculatorData, CmsEventArgs eventArgs)
        { }
    }
}
