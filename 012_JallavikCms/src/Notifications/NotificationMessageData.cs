/*
 * Carries one outgoing notification to NotificationAgent.Send: the subject and HTML and text
 * bodies, the recipient and agent settings through UserNotificationData, the activity that raised
 * it, and an optional attached document. Every member is plain settable state with no checks, so
 * any of them may be null when a sender receives the message.
 */
using System;
using Jallavik.Cms.Activity;

namespace Jallavik.Cms.Notifications
{
    [Serializable]
    public class NotificationMessageData
    {
        #region Fields

        /// <summary>
        /// The HTML and plain-text bodies are stored separately. Nothing here keeps them consistent
        /// or requires either one to be set.
        /// </summary>
        private string _htmlMessage;
        private string _txtMessage;
        private string _subject;
        /// <summary>
        /// This is the recipient together with the agent settings for delivery. This class does not
        /// require it to be present.
        /// </summary>
        private UserNotificationData _userNotification;
        private ActivityData _activity;

        #endregion


        #region Constructors

        public NotificationMessageData()
        {
        }

        /// <summary>
        /// Delegates to the full constructor with a null activity, so Activity stays null for a
        /// message that is not tied to an activity.
        /// </summary>
        public NotificationMessageData(string htmlMessage, string textMessage, string subject, UserNotificationData userNotification)
            : this( htmlMessage,  textMessage,  subject, userNotification, null)
        {
        }

        public NotificationMessageData(string htmlMessage, string textMessage, string subject, UserNotificationData userNotification, ActivityData activity)
            
        {
            this._htmlMessage = htmlMessage;
            this._txtMessage = textMessage;
            this._subject = subject;
            this._userNotification = userNotification;
            // Each argument is stored as given, with no null or empty checks. For example, passing
            // an empty subject produces a message with an empty Subject.
            this._activity = activity;
        }

        #endregion


        #region Properties

        public string HtmlMessage
        {
            get { return _htmlMessage; }
            set { _htmlMessage = value; }
        }

        public string TextMessage
        {
            get { return _txtMessage; }
            set { _txtMessage = value; }
        }

        public string Subject
        {
            get { return _subject; }
            set { _subject = value; }
        }

        public UserNotificationData UserNotification
        {
            get { return _userNotification; }
            set { _userNotification = value; }
        }

        public ActivityData Activity
        {
            get { return _activity; }
            set { _activity = value; }
        }

        /// <summary>
        /// The document content
        /// </summary>
        public byte[] Document
        {
            get;
            set;
        }

        /// <summary>
        /// The document title, sometimes used as the file name for the attachment.
        /// </summary>
        public string DocumentTitle
        {
            get;
            set;
        }


        #endregion Properties
    }
}
