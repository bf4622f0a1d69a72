using System;
using Jallavik.Cms.Common;
using System.Runtime.Serialization;
using Jallavik.Cms.Content;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Defines the criteria that a Notification Agent must meet to be returned from a request.
    /// </summary>
    [DataContract()]
    [Serializable]
    public class NotificationAgentCriteria : Criteria<NotificationAgentProperty>
    {
        /// <summary>
        /// The ordering-free constructor leaves sorting to the base Criteria defaults.
        /// </summary>
        public NotificationAgentCriteria()
            : base()
        {
        }

        /// <summary>
        /// Sorts agent results by orderByField in orderByDirection.
        /// </summary>
        public NotificationAgentCriteria(NotificationAgentProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }   
    }
}
