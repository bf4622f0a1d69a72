using Jallavik.Cms;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.Notifications;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// After-hooks for notification agent settings. They cannot stop the change.
    /// </summary>
    public abstract class NotificationAgentSettingStrategy : StrategyBase
    {
        /// <summary>
        /// No state is needed.
        /// </summary>
        public NotificationAgentSettingStrategy()
        {
        }

        /// <summary>
        /// Occurs after NotificationAgent has been deleted.
        /// </summary>
        /// <param name="id">The notification agent id.</param>
        public virtual void OnAfterDelete(long id, CmsEventArgs eventArgs)
        { }

        /// <summary>
        /// Occurs after notificationAgent is updated with new notificationAgentData
        /// </summary>
        /// <param name="notificationAgentData">The NotificationAgent data.</param>
        public virtual void OnAfterUpdate(NotificationAgentData notificationAgentData, CmsEventArgs eventArgs)
        { }
    }
}
