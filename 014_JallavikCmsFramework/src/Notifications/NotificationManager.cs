using Jallavik.Cms.Common;
using Jallavik.Cms.Notifications;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Notifications
{
    /// <summary>
    /// Thin facade over INotification: every call is forwarded unchanged, with no logging or catch
    /// here, so service exceptions reach the caller as thrown.
    /// </summary>
    public class NotificationManager : CmsApi<NotificationManager>
    {
        #region Properties
        /// <summary>
        /// Created on first use rather than in the constructor, so RequestInformation is read at
        /// the time of the first call, after any base setup has run.
        /// </summary>
        private INotification _notificationService = null;
        protected INotification NotificationService
        {
            get
            {
                if (_notificationService == null)
                {
                    // The service is built once per instance and reused; a later change to
                    // RequestInformation is not seen by the cached service.
                    _notificationService = ObjectFactory.GetNotification(RequestInformation);
                }
                return _notificationService;
            }
        }

        /// <summary>
        /// Reads and writes go straight to the cached service, so setting this also creates the
        /// service if it does not yet exist.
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

        public NotificationManager()
            : base()
        {
        }

        public NotificationManager(ApiAccessMode mode) : base(mode) { }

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
            // Unlike the wrapped managers elsewhere, failures here are not logged by this class
            // before they propagate.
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
            NotificationService.Send(notificationMessage);
        }
        #endregion
    }

}
