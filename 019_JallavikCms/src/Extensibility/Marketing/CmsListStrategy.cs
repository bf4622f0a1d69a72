/*
 * Overrides the list add, update and delete hooks and the subscriber added and removed hooks,
 * before and after each, with empty bodies. These events therefore do nothing here, and the base
 * implementations are never called.
 */
using Jallavik.Cms.Marketing;
using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.Extensibility.Marketing
{
    public class CmsListStrategy : ListStrategy
    {
        public CmsListStrategy()
        {
        }

        public override void OnBeforeAdd(ListData listdata, CmsEventArgs eventArgs)
        {
        }

        public override void OnAfterAdd(ListData listdata, CmsEventArgs eventArgs)
        {
        }

        public override void OnBeforeUpdate(ListData listdata, CmsEventArgs eventArgs)
        {
        }

        public override void OnAfterUpdate(ListData listdata, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// The delete hooks receive only the list id, not a ListData.
        /// </summary>
        public override void OnBeforeDelete(long id, CmsEventArgs eventArgs)
        {
        }

        public override void OnAfterDelete(long id, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// The subscriber hooks get the owning list's id as well as the subscriber's data.
        /// </summary>
        public override void OnBeforeSubscriberAdded(long listId, SubscriberData subscriberData, CmsEventArgs eventArgs)
        {
        }

        public override void OnAfterSubscriberAdded(long listId, SubscriberData subscriberData, CmsEventArgs eventArgs)
        {
        }

        public override void OnBeforeSubscriberRemoved(long listId, SubscriberData subscriberData, CmsEventArgs eventArgs)
        {
        }

        public override void OnAfterSubscriberRemoved(long listId, SubscriberData subscriberData, CmsEventArgs eventArgs)
        {
        }
    }
}
