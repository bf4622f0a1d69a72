using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.User;

namespace Jallavik.Cms.Extensibility.Commerce
{
    /// <summary>
    /// Provides a base class for Order extensibility points.
    /// Create a class that inherits from this class and code your 
    /// custom logic into the appropriate methods.
    /// </summary>
    public abstract class OrderStrategy : StrategyBase
    {
        /// <summary>
        /// Occurs before order is placed.
        /// </summary>
        public virtual void OnBeforeOrderPlaced(BasketData basketData, CmsEventArgs eventArgs) { }

        /// <summary>
        /// Occurs after the order has been placed.
        /// </summary>
        public virtual void OnAfterOrderPlaced(OrderData orderData, CmsEventArgs eventArgs) { }

        /// <summary>
        /// Occurs after the order status has been modified.
        /// </summary>
        /// <param name="orderData">The Order object</param>
        public virtual void OnAfterStatusChange ( OrderData orderData, EkEnumeration.OrderStatus previousStatus, CmsEventArgs eventArgs) { }

        /// <summary>
        /// Defines the default logic of new <see cref="OrderStrategy"/> instances.
        /// </summary>
        protected OrderStrategy() : base() { }
    }
}
