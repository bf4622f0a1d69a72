namespace Jallavik.Cms.Extensibility
{
    using Jallavik.Cms.Notifications;

    /// <summary>
    /// Extensibilty class used to flush cache when Notification Preferences are updated/deleted
    /// </summary>
    public class CmsNotificationPreferenceStrategy : NotificationPreferenceStrategy
    {
        /// <summary>
        /// This method is invoked after a Notification Preference is deleted
        /// </summary>
        /// <param name="id">Notification Preference id of the notification preference to delete</param>
        /// <param name="eventArgs">framework event arguments</param>
        public override void OnAfterDeleteNotificationPreference(long id, CmsEventArgs eventArgs)
        {
            // The base handler runs before the cached preference for this id is dropped.
            base.OnAfterDeleteNotificationPreference(id, eventArgs);
            // The key prefix and id must match the key the preference was cached under, or the old
            // entry stays.
            Context.Cache.Invalidate("notificationPreference:" + id);
        }

        /// <summary>
        /// This method is invoked after a Notification Preference is updated
        /// </summary>
        /// <param name="notificationPreferenceData">Notification preference to update or add</param>
        /// <param name="eventArgs">framework event arguments</param>
        public override void OnAfterUpdateNotificationPreference(NotificationPreferenceData notificationPreferenceData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateNotificationPreference(notificationPreferenceData, eventArgs);
            // Adds and edits both land here, so the same key is cleared after every save of a
            // preference.
            Context.Cache.Invalidate("notificationPreference:" + notificationPreferenceData.Id);
        }
    }
}
