using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Notifications;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// After-hooks for a user's notification settings. They cannot stop the change.
    /// </summary>
    public abstract class UserNotificationSettingStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public UserNotificationSettingStrategy()
        {
        }

        /// <summary>
        /// Occurs after UserNotificationSetting has been deleted.
        /// </summary>
        /// <param name="id">The User notification Setting id.</param>
        public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after UserNotificationSetting is updated with new UserNotificationSettingData
        /// </summary>
        /// <param name="userNotificationSettingData">The UserNotificationSetting data.</param>
        public virtual void OnAfterUpdate(UserNotificationSettingData userNotificationSettingData, CmsEventArgs eventArgs)
        { }
    }
}
