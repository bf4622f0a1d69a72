using System;
using System.ComponentModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Notifications;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Notifications
{
    /// <summary>
    /// Same members and behaviour as NotificationManager; it lazily builds its own INotification
    /// and forwards every call.
    /// </summary>
    [Obsolete("Use Jallavik.Cms.Framework.Notifications.NotificationManager")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class Notification : CmsApi<Notification>
    {
        #region Properties
        /// <summary>
        /// Each instance holds its own service, so this class and NotificationManager never share
        /// one cached instance.
        /// </summary>
        private INotification _notificationService = null;
        protected INotification NotificationService
        {
            get
            {
                if (_notificationService == null)
                {
                    // The service is created once on first use from the current RequestInformation
                    // and reused afterwards.
                    _notificationService = ObjectFactory.GetNotification(RequestInformation);
                }
                return _notificationService;
            }
        }

        /// <summary>
        /// Get and set both go through the lazily created service, so touching this property
        /// creates the service.
        /// </summary>
        public bool IsNotificationReplyMessagePrepended
        {
            get
            {
                return NotificationService.IsNotificationReplyMessagePrepended;
            }
            set
            {
                NotificationService.IsNotificationReplyMessagePrepended = value;
            }
        }
        #endregion

        #region Contructors

        public Notification()
            : base()
        {
        }

        public Notification(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region Methods

        /// <summary>
        /// Deliver the notification messages (in common case, email message) to the specific email address. Please note that for email delivery, you must set up SMTP server and email sender info in Administrator area -> Settings -> Personalization -> Collaborative Setting and specify these delivery method in the Notification Agent settings.
        /// Permission : Need permission on the content target of activity specified
        /// </summary>
        /// <exception cref="Jallavik.Cms.Common.EkException">
        /// Content Permission requirements were not met OR Server error
        /// </exception>
        public void Send(Jallavik.Cms.Activity.ActivityData activity)
        {
            // No logging or catch here; service exceptions reach the caller directly.
            NotificationService.Send(activity);
        }

        /// <summary>
        /// Send notification message that provided. This API do not query additional data from any data store and do not check any permission but simply queue up notification message to be delivered on the fly.
        /// Note: this api can handle html message if NotificationMessageData.Mode is set to HTML message.
        /// Permission : None (No permission required)
        /// </summary>
        /// <exception cref="Jallavik.Cms.Common.EkException">
        /// One or more parameter is missing.
        /// (FromAddress, 
        /// FromDisplayName, 
        /// ToAddress, 
        /// ToName, 
        /// Subject, 
        /// Message)
        /// The MailMessagingData.NotificationReplyId must not be more than 1
        /// </exception>
        public void Send(Jallavik.Cms.Notifications.NotificationMessageData notificationMessage)
        {
            // Forwarded as given; the checks on the message fields listed above are made inside
            // the service, not here.
            NotificationService.Send(notificationMessage);
        }
        #endregion
    }

}
