using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Marketing;

namespace Jallavik.Cms.Extensibility.Marketing
{
    /// <summary>
    /// Hooks for marketing subscribers. Before-hooks can cancel through their args.
    /// </summary>
    public abstract class SubscriberStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public SubscriberStrategy() 
        { }

        /// <summary>
        /// Occurs before the Subscriber has been added.
        /// </summary>
        /// <param name="subscriberdata">The subscriber data.</param>
        public virtual void OnBeforeAdd(SubscriberData subscriberdata, CmsEventArgs eventArgs)
        {   }

        /// <summary>
        /// Occurs after the Subscriber has been added.
        ///  </summary>
        /// <param name="subscriberdata">The subscriber data.</param>
        public virtual void OnAfterAdd(SubscriberData subscriberdata, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before the Subscriber has been updated.
        /// </summary>
        /// <param name="subscriberdata">The subscriber data.</param>
        public virtual void OnBeforeUpdate(SubscriberData subscriberdata, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the Subscriber has been updated.
        /// </summary>
        /// <param name="subscriberdata">The subscriber data.</param>
        public virtual void OnAfterUpdate(SubscriberData subscriberdata, CmsEventArgs eventArgs)
        {}

        /// <summary>
        /// Occurs before the subscriber is being deleted.
        /// </summary>
        /// <param name="id">The subscriber id.</param>
        public virtual void OnBeforeDelete(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the subscriber has been deleted.
        /// </summary>
        public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs)
        { }
    }
}
