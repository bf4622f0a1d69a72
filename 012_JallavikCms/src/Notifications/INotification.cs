using System;
using System.ServiceModel;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// INotification contract.
    /// </summary>
    [ServiceContract]
    public interface INotification : ICmsObject
    {
        #region NotificationSettings

        /// <summary>
        /// Gets or sets a value indicating whether this is need to show reply for notification.
        /// </summary>
        /// <value>
        /// <c>true</c> if this is need to show reply for notification; otherwise, <c>false</c>.
        /// </value>
        /// <returns>
        /// <c>true</c> if this is need to show reply for notification; otherwise, <c>false</c>.
        /// </returns>
        bool IsNotificationReplyMessagePrepended { [OperationContract(Action = "getIsNotificationReplyMessagePrepended")]get; [OperationContract(Action = "setIsNotificationReplyMessagePrepended")]set; }

        /// <summary>
        /// Gets or sets a value indicating whether this is need to disable notification of service pack update.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this is need to disable notification of service pack update; otherwise, <c>false</c>.
        /// </value>
        bool IsDisableNotificationOfServicePackUpdate { [OperationContract(Action = "getIsDisableNotificationOfServicePackUpdate")]get; [OperationContract(Action = "setIsDisableNotificationOfServicePackUpdate")]set; }

        #endregion

        #region Notification Messages

        /// <summary>
        /// Sends the specified message for notification.
        /// </summary>
        /// <param name="notificationMessage">The notification message.</param>
        [OperationContract(Action = "Send")]
        void Send(NotificationMessageData notificationMessage);

        /// <summary>
        /// Sends the specified activity.
        /// </summary>
        /// <param name="activity">The activity.</param>
        [OperationContract(Action = "SendActivity", Name = "SendActivity")]
        void Send(Activity.ActivityData activity);

        /// <summary>
        /// Processes the activity reply.
        /// </summary>
        /// <param name="activityGuid">The activity GUID.</param>
        /// <param name="reply">The reply.</param>
        /// <param name="fromEmail">From email.</param>
        [OperationContract(Action = "ProcessActivityReply")]
        void ProcessActivityReply(Guid activityGuid, string reply, string fromEmail);

        /// <summary>
        /// Processes the activity reply.
        /// </summary>
        /// <param name="activityGuid">The activity GUID.</param>
        /// <param name="reply">The reply.</param>
        /// <param name="fromEmail">From email.</param>
        /// <param name="document">The document in bytes.</param>
        /// <param name="documentName">The name of the document.</param>
        [OperationContract(Action = "ProcessActivityReplyWithDocument", Name = "ProcessActivityReplyWithDocument")]
        void ProcessActivityReply(Guid activityGuid, string reply, string fromEmail, byte[] document, string documentName);

        /// <summary>
        /// Processes the group email.
        /// </summary>
        /// <param name="communityGroupId">The community group id.</param>
        /// <param name="message">The message.</param>
        /// <param name="fromEmail">From email.</param>
        [OperationContract(Action = "ProcessGroupEmail")]
        void ProcessGroupEmail(long communityGroupId, string message, string fromEmail);

        /// <summary>
        /// Processes the group email.
        /// </summary>
        /// <param name="communityGroupId">The community group id.</param>
        /// <param name="message">The message.</param>
        /// <param name="fromEmail">From email.</param>
        /// <param name="document">The document in bytes.</param>
        /// <param name="documentName">The name of the document.</param>
        [OperationContract(Action = "ProcessGroupEmailWithDocument", Name = "ProcessGroupEmailWithDocument")]
        void ProcessGroupEmail(long communityGroupId, string message, string fromEmail, byte[] document, string documentName);

        #endregion
    }
}
