namespace Jallavik.Cms.Community
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.IO;
    using System.Runtime.Serialization.Formatters.Binary;

    /// <summary>
    /// The data of a request from one user to others (an invitation, a join request): who sent it,
    /// to whom, about which object, and the errors found while sending it.
    /// </summary>
    [Serializable]
    public abstract class ActionRequestData
    {
        protected ActionRequestData()
        {
            this.Id = -1;
            this.ObjectId = -1;
            this.SenderId = -1;
            this.Recipient = new ActionRecipient();
            this.Errors = new Collection<string>();
        }

        /// <summary>The request's id; -1 until it is saved.</summary>
        public long Id { get; set; }

        /// <summary>The object the request is about (such as the group to join); -1 when unset.</summary>
        public long ObjectId { get; set; }

        public int LanguageId { get; set; }

        /// <summary>The user who sends the request; -1 when unset.</summary>
        public long SenderId { get; set; }

        public string SenderUserName { get; private set; }

        public string SenderEmail { get; private set; }

        public string SenderFirstName { get; private set; }

        public string SenderLastName { get; private set; }

        public string SenderDisplayName { get; private set; }

        public string SenderAvatar { get; private set; }

        /// <summary>When the request was made.</summary>
        public DateTime RequestDate { get; private set; }

        public ActionRecipient Recipient { get; set; }

        /// <summary>Why the request could not be sent.</summary>
        public Collection<string> Errors { get; private set; }

        /// <summary>The kind of request.</summary>
        protected abstract ActionRequestType RequestType { get; }

        /// <summary>The kind of request, as stored with it.</summary>
        public ActionRequestType GetObjectType()
        {
            return this.RequestType;
        }

        /// <summary>A copy of the request.</summary>
        public abstract ActionRequestData Clone();

        /// <summary>
        /// A deep copy of <paramref name="source"/>, made by serializing it: what a request marks
        /// NonSerialized (such as its request context) is not copied.
        /// </summary>
        protected static ActionRequestData Clone<T>(T source) where T : ActionRequestData
        {
            BinaryFormatter formatter = new BinaryFormatter();
            using (MemoryStream stream = new MemoryStream())
            {
                formatter.Serialize(stream, source);
                stream.Position = 0;
                return (ActionRequestData)formatter.Deserialize(stream);
            }
        }

        protected void SetRequestDate(DateTime requestDate)
        {
            this.RequestDate = requestDate;
        }

        protected void SetSenderInfo(string userName, string email, string firstName, string lastName, string displayName, string avatar)
        {
            this.SenderUserName = userName;
            this.SenderEmail = email;
            this.SenderFirstName = firstName;
            this.SenderLastName = lastName;
            this.SenderDisplayName = displayName;
            this.SenderAvatar = avatar;
        }
    }

    /// <summary>Whom a request goes to: a user (by id) or anyone with an email address.</summary>
    [Serializable]
    public class ActionRecipient
    {
        public ActionRecipient()
        {
            this.UserId = -1;
        }

        public ActionRecipient(long userId)
        {
            this.UserId = userId;
        }

        public ActionRecipient(string email)
            : this()
        {
            this.Email = email;
        }

        /// <summary>The recipient's user id; -1 for someone known only by email.</summary>
        public long UserId { get; set; }

        public string Email { get; set; }

        public string UserName { get; set; }

        public string FirstName { get; set; }

        public string LastName { get; set; }

        public string DisplayName { get; set; }

        public string Avatar { get; set; }

        /// <summary>Whether the recipient was found to be a user of the site.</summary>
        public bool IsUser { get; private set; }

        public void SetIsValidUser(bool isUser)
        {
            this.IsUser = isUser;
        }
    }

    /// <summary>The recipients of a request.</summary>
    [Serializable]
    public class ActionRecipientCollection : List<ActionRecipient>
    {
    }
}

namespace Jallavik.Cms.Common
{
    using System;
    using System.Collections.Generic;

    /// <summary>An invitation to send: to users by id and to others by email address.</summary>
    [Serializable]
    public class InvitationSendRequestData
    {
        public InvitationSendRequestData()
        {
            this.UserIds = new List<long>();
            this.EmailAddresses = new List<string>();
        }

        public long SenderId { get; set; }

        public List<long> UserIds { get; set; }

        public List<string> EmailAddresses { get; set; }

        /// <summary>Text the sender adds to the message.</summary>
        public string OptionalText { get; set; }

        /// <summary>The stored message sent to users.</summary>
        public long UserMessageId { get; set; }

        /// <summary>The stored message sent to people who are not users.</summary>
        public long NonuserMessageId { get; set; }

        public string UserSubject { get; set; }

        public string UserMessage { get; set; }

        public string NonuserSubject { get; set; }

        public string NonuserMessage { get; set; }
    }
}
