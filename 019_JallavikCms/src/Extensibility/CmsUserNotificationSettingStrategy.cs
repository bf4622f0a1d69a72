namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms.Notifications;

    /// <summary>
    /// Extensibilty class used to flush cache when User Notification Settings are updated/deleted
    /// </summary>
    public class CmsUserNotificationSettingStrategy : UserNotificationSettingStrategy
    {
        /// <summary>
        /// This method is invoked after a User Notification Setting is deleted
        /// </summary>
        /// <param name="id">user notification setting</param>
        /// <param name="eventArgs">framework event arguments</param>
        public override void OnAfterDelete(long id, CmsEventArgs eventArgs)
        {
            // The base handler runs before the cached user setting for this id is dropped.
            base.OnAfterDelete(id, eventArgs);
            // The key prefix and id must match the key the setting was cached under, or the old
            // entry stays.
            Context.Cache.Invalidate("userNotificationSetting:" + id.ToString());
        }

        /// <summary>
        /// This method is invoked after a User Notification Setting is updated
        /// </summary>
        /// <param name="userNotificationSettingData">User notification setting to update</param>
        /// <param name="eventArgs">framework event arguments</param>
        public override void OnAfterUpdate(UserNotificationSettingData userNotificationSettingData, CmsEventArgs eventArgs)
        {
            // Adds and edits both land here, so the same key is cleared after every save.
            base.OnAfterUpdate(userNotificationSettingData, eventArgs);
            // Uses the saved record's Id, the same id the delete handler receives.
            Context.Cache.Invalidate("userNotificationSetting:" + userNotificationSettingData.Id.ToString());
        }
    }
}
