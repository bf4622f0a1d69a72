using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Marketing;

namespace Jallavik.Cms.Extensibility.Marketing
{
    /// <summary>
    /// Hooks for marketing lists and their membership. Subscriber add and remove have their own
    /// hooks, separate from list add, update and delete.
    /// </summary>
    public abstract class ListStrategy : StrategyBase
    {
        /// <summary>
        /// Occurs before a subscriber is added to the list.
        /// </summary>
        /// <param name="listId">The list id.</param>
        /// <param name="subscriberData">Subscriber involved in assignment.</param>
        public virtual void OnBeforeSubscriberAdded(long listId, SubscriberData subscriberData, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after a subscriber has been added to the list.
        /// </summary>
        /// <param name="listId">The list id.</param>
        /// <param name="subscriberData">Subscriber involved in assignment.</param>
        public virtual void OnAfterSubscriberAdded(long listId, SubscriberData subscriberData, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before a subscriber has been removed from the list.
        /// </summary>
        /// <param name="listId">The list id.</param>
        /// <param name="subscriberData">Subscriber involved in removal.</param>
        public virtual void OnBeforeSubscriberRemoved(long listId, SubscriberData subscriberData, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after a subscriber has been removed from the list.
        /// </summary>
        /// <param name="listId">The list id.</param>
        /// <param name="subscriberData">Subscriber involved in removal.</param>
        public virtual void OnAfterSubscriberRemoved(long listId, SubscriberData subscriberData, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// No state is needed.
        /// </summary>
        public ListStrategy() 
        { }

       /// <summary>
       /// Occurs before the ListData has been added.
       /// </summary>
       /// <param name="listdata">ListData</param>
        public virtual void OnBeforeAdd(ListData listdata, CmsEventArgs eventArgs)
        {   }

       /// <summary>
       /// Occurs after the ListData has been added.
       ///  </summary>
       /// <param name="listdata">ListData</param>
        public virtual void OnAfterAdd(ListData listdata, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs before the ListData has been updated.
        /// </summary>
        /// <param name="listdata">ListData</param>
        public virtual void OnBeforeUpdate(ListData listdata, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the ListData has been updated.
        /// </summary>
        /// <param name="listdata">ListData</param>
        public virtual void OnAfterUpdate(ListData listdata, CmsEventArgs eventArgs)
        {}

        /// <summary>
        /// Occurs before the list is being deleted.
        /// </summary>
        /// <param name="id">ListId.</param>
        public virtual void OnBeforeDelete(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after the list has been deleted.
        /// </summary>
        public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs)
        { }
    }
}
