using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Notifications
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// Criteria object for querying user notification settings.
    /// </summary>
    [Serializable]
    [DataContract]
    public class UserNotificationSettingCriteria : Criteria<UserNotificationSettingProperty>
    {
        /// <summary>
        /// Initializes a new instance of the UserNotificationSettingCriteria class.
        /// </summary>
        public UserNotificationSettingCriteria()
        {
        }

        /// <summary>
        /// Initializes a new instance of the UserNotificationSettingCriteria class.
        /// </summary>
        /// <param name="orderByField">The field to order the results by.</param>
        /// <param name="orderByDirection">The direction to order the results by.</param>
        public UserNotificationSettingCriteria(UserNotificationSettingProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }
}
