using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Criteria that a Notification Agent Directive must meet.
    /// </summary>
    [DataContract()]
    [Serializable]
    public class NotificationPreferenceCriteria : Criteria<NotificationPreferenceProperty>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="NotificationPreferenceCriteria"/> class.
        /// </summary>
        public NotificationPreferenceCriteria()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NotificationPreferenceCriteria"/> class.
        /// </summary>
        /// <param name="orderByField">The order by field.</param>
        /// <param name="orderByDirection">The order by direction.</param>
        public NotificationPreferenceCriteria(NotificationPreferenceProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }
}
