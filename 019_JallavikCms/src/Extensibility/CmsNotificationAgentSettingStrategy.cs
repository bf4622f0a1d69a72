namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms.Notifications;

    /// <summary>
    /// Extensibility class used to flush cache when notification agents are updated/deleted
    /// </summary>
    public class CmsNotificationAgentSettingStrategy : NotificationAgentSettingStrategy
    {
        /// <summary>
        /// This method is invoked after a notification agent is deleted
        /// </summary>
        /// <param name="id">notification agent to delete</param>
        /// <param name="eventArgs">framework event arguments</param>
        public override void OnAfterDelete(long id, CmsEventArgs eventArgs)
        {
            // The base handler runs before the cached agent setting for this id is dropped.
            base.OnAfterDelete(id, eventArgs);
            // The key prefix and id must match the key the setting was cached under, or the old
            // entry stays.
            Context.Cache.Invalidate("notificationAgentSetting:" + id.ToString());
        }

        /// <summary>
        /// This method is invoked after a Notification agent is updated
        /// </summary>
        /// <param name="notificationAgentData">notification agent to update or add</param>
        /// <param name="eventArgs">framework event arguments</param>
        public override void OnAfterUpdate(NotificationAgentData notificationAgentData, CmsEventArgs eventArgs)
        {
            // Adds and edits both land here, so the same key is cleared after every save.
            base.OnAfterUpdate(notificationAgentData, eventArgs);
            // Uses the saved record's Id, the same id the delete handler receives.
            Context.Cache.Invalidate("notificationAgentSetting:" + notificationAgentData.Id.ToString());
        }
    }
}
