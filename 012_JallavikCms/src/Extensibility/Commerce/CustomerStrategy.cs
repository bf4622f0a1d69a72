using System.Linq;
using Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Extensibility.Commerce
{
    /// <summary>
    /// Provides a base class for Customer extensibility points.
    /// </summary>
    public abstract class CustomerStrategy : StrategyBase
    {
        /// <summary>
        /// Only after-event hooks exist here, so a customer strategy can react to a change but
        /// cannot alter the data before it is saved.
        /// </summary>
        public CustomerStrategy()
            : base()
        {
        }

        /// <summary>
        /// This fires after a Customer is added to the database
        /// </summary>
        public virtual void OnAfterAdd(CustomerData customerData, CmsEventArgs args) { }

        /// <summary>
        /// This fires after a Customer is updated in the database
        /// </summary>
        public virtual void OnAfterUpdate(CustomerData customerData, CmsEventArgs args) { }

        /// <summary>
        /// This fires after a customer is deleted from the database
        /// </summary>
        public virtual void OnAfterDelete(long customerId, CmsEventArgs args) { }
    }
}
