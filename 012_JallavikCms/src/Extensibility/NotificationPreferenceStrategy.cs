using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Notifications;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// After-hooks for notification preferences. They cannot stop the change.
    /// </summary>
    public abstract class NotificationPreferenceStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public NotificationPreferenceStrategy()
        {
        }

        /// <summary>
        /// Occurs after NotificationPreference has been deleted.
        /// </summary>
        /// <param name="id">The notification Preference id.</param>
        public virtual void OnAfterDeleteNotificationPreference(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after notificationPreference is updated with new notificationPreferenceData
        /// </summary>
        /// <param name="notificationPreferenceData">The NotificationPreference data.</param>
        public virtual void OnAfterUpdateNotificationPreference(NotificationPreferenceData notificationPreferenceData, CmsEventArgs eventArgs)
        { }
    }
}
