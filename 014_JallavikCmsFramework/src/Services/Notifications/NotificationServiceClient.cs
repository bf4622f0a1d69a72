/*
 * Forwards notification work to the INotification instance that the ServiceClient base provides
 * for the NotificationService.svc endpoint: sending a message or an activity notice, processing
 * replies to activities and group emails (with or without an attached document), and reading or
 * setting two flags. Each member passes its arguments on unchanged and adds no logic of its own.
 * Unlike the calendar and user clients, no call here is wrapped in try/finally with CloseService.
 */
using System;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Notifications;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Notifications
{
    /// <summary>
    /// Enhanced Service Client for Communications Manager.
    /// </summary>
    public class NotificationServiceClient : ServiceClient<INotification>, INotification
    {
        /// <summary>
        /// Unity's InjectionConstructor attribute makes the container use this parameterless
        /// constructor, so resolved instances carry no authentication token.
        /// </summary>
        [InjectionConstructor]
        public NotificationServiceClient()
            : base("NotificationService.svc")
        {
        }

        /// <summary>
        /// This overload passes the same service name as the default constructor, along with the
        /// authentication token.
        /// </summary>
        public NotificationServiceClient( string authenticationToken )
            : base( "NotificationService.svc", authenticationToken )
        {
        }

        /// <summary>
        /// Send an email notification message.
        /// </summary>
        /// <param name="notificationMessage"></param>
        public void Send(Cms.Notifications.NotificationMessageData notificationMessage)
        {
            this.ServiceInstance.Send( notificationMessage );
        }

        /// <summary>
        /// Send an email notification message for the specified activity.
        /// </summary>
        /// <param name="activity"></param>
        public void Send(ActivityData activity)
        {
            this.ServiceInstance.Send( activity );
        }

        /// <summary>
        /// The reply text and sender address are forwarded with the activity's Guid. The next
        /// overload also sends an attached document as raw bytes together with its name.
        /// </summary>
        public void ProcessActivityReply(Guid activityGuid, string reply, string fromEmail)
        {
            this.ServiceInstance.ProcessActivityReply( activityGuid, reply, fromEmail );
        }

        public void ProcessActivityReply(Guid activityGuid, string reply, string fromEmail, Byte[] document, string documentName)
        {
            this.ServiceInstance.ProcessActivityReply( activityGuid, reply, fromEmail, document, documentName );
        }

        public void ProcessGroupEmail(long communityGroupId, string message, string fromEmail)
        {
            this.ServiceInstance.ProcessGroupEmail( communityGroupId, message, fromEmail );
        }

        public void ProcessGroupEmail(long communityGroupId, string message, string fromEmail, Byte[] document, string documentName)
        {
            this.ServiceInstance.ProcessGroupEmail( communityGroupId, message, fromEmail, document, documentName );
        }

        /// <summary>
        /// Both flags read and write straight through ServiceInstance. This client keeps no copy,
        /// so every get or set goes to the service.
        /// </summary>
        public bool IsNotificationReplyMessagePrepended
        {
            get
            {
                return this.ServiceInstance.IsNotificationReplyMessagePrepended;
            }
             set
            {
                this.ServiceInstance.IsNotificationReplyMessagePrepended = value;
            }
        }

        public bool IsDisableNotificationOfServicePackUpdate
        {
            get
            {
                return this.ServiceInstance.IsDisableNotificationOfServicePackUpdate;
            }
            set
            {
                this.ServiceInstance.IsDisableNotificationOfServicePackUpdate = value;
            }
        }

        #region ICmsObject

        /// <summary>
        /// The explicit ICmsObject member maps onto the RequestInformation inherited from
        /// ServiceClient, so setting it through the interface changes the same value as setting it
        /// on the class.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return RequestInformation;
            }
            set
            {
                RequestInformation = value;
            }
        }

        #endregion ICmsObject
    }
}
