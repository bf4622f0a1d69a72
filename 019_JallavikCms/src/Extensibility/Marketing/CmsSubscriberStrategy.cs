/*
 * Overrides the subscriber add, update and delete hooks, before and after each, with empty bodies.
 * These subscriber events trigger no extra work, and the base versions are never invoked.
 */
using Jallavik.Cms.Marketing;
using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.Extensibility.Marketing
{
    public class CmsSubscriberStrategy : SubscriberStrategy
    {
        public override void OnBeforeAdd(SubscriberData subscriberdata, CmsEventArgs eventArgs)
        {
        }

        public override void OnAfterAdd(SubscriberData subscriberdata, CmsEventArgs eventArgs)
        {
        }

        public override void OnBeforeUpdate(SubscriberData subscriberdata, CmsEventArgs eventArgs)
        {
        }

        public override void OnAfterUpdate(SubscriberData subscriberdata, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// The delete hooks receive just the subscriber id, not a SubscriberData.
        /// </summary>
        public override void OnBeforeDelete(long id, CmsEventArgs eventArgs)
        {
        }

        public override void OnAfterDelete(long id, CmsEventArgs eventArgs)
        {
        }
    }
}
