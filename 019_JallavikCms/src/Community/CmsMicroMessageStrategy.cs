/*
 * Publishes an activity after a micro message is added, with the message id as the object and its
 * UserId as the acting user. After an update or delete, it runs the base handler and then clears
 * the "microMessage:{id}" cache key.
 */
namespace Jallavik.Cms.Community
{
    using Jallavik.Cms;
    using Jallavik.Cms.Activity;
    using Jallavik.Cms.Extensibility;
    using ActivityType = Jallavik.Cms.Common.EkEnumeration.CmsActivityType;
    using Jallavik.Cms.Notifications;

    public class CmsMicroMessageStrategy : MicroMessageStrategy
    {
        public override void OnAfterAdd(MicroMessageData microMessageData, CmsEventArgs eventArgs)
        {
            ActivityData activity = GetMicroMessageActivity(microMessageData);
            if (activity != null)
            {
                PublishActivity(activity);
            }
        }

        private ActivityData GetMicroMessageActivity(MicroMessageData microMessage)
        {
            return new ActivityData((long)ActivityType.CreateMicroMessage, microMessage.Id, microMessage.UserId);
        }

        private void PublishActivity(ActivityData activity)
        {
            // A new activity service is fetched for each publish; no instance is kept between
            // calls.
            IActivity activityService = ObjectFactory.GetActivity();
            activityService.Publish(activity);
        }

        public override void OnAfterUpdate(MicroMessageData microMessageData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdate(microMessageData, eventArgs);
            Context.Cache.Invalidate("microMessage:" + microMessageData.Id);
        }

        public override void OnAfterDelete(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDelete(id, eventArgs);
            Context.Cache.Invalidate("microMessage:" + id);
        }
    }
}
