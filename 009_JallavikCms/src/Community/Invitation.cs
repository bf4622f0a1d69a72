/*
 * Abstract base for action requests sent as invitations, with one message and subject for
 * registered users and another pair for non-users. Sending goes through ActionRequest first. Then,
 * for each invitation that got a positive id, the @app…@ tokens in its texts are replaced and the
 * recipient is emailed. The invitation DAL is created lazily from the request information, so that
 * information must be set before the DAL is used. Validation adds message and subject checks to
 * the base checks.
 */
using System;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Net.Mail;

using Jallavik.Cms.Content;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community.Data;
using Jallavik.Cms.Notifications;
using Jallavik.Cms.Site;

namespace Jallavik.Cms.Community
{
    [CLSCompliant(true)]
    public abstract class Invitation : ActionRequest
    {
        #region Constructors

        /// <summary>
        /// The public constructor leaves request information null and the object id at -1.
        /// RequestInformation must be assigned before InvitationDal is read or any email is sent.
        /// </summary>
        public Invitation() : base(null, -1) { }

        protected Invitation(EkRequestInformation requestInformation) : base(requestInformation, -1) { }

        protected Invitation(EkRequestInformation requestInformation, int objectId) : base(requestInformation, objectId) { }

        #endregion

        #region Members

        /// <summary>
        /// Created on the first read of InvitationDal; the setter can replace it.
        /// </summary>
        private ActionRequestDal<Invitation> invitationDalInstance;
        /// <summary>
        /// All four texts start as empty strings rather than null, so token replacement works on
        /// values that were never set.
        /// </summary>
        private string userMessage = String.Empty;

        private string nonUserMessage = String.Empty;
        private string userSubject = String.Empty;
        private string nonUserSubject = String.Empty;

        #endregion

        #region Properties

        /// <summary>
        /// Throws InvalidOperationException whenever RequestInformation is null, even if a DAL was
        /// assigned through the setter, because that check comes first.
        /// </summary>
        protected ActionRequestDal<Invitation> InvitationDal
        {
            get
            {
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the Invitation object can be fully used.");
                }

                if (this.invitationDalInstance == null)
                {
                    this.invitationDalInstance = new ActionRequestDal<Invitation>(this.RequestInformation);
                }

                return this.invitationDalInstance;
            }

            set
            {
                this.invitationDalInstance = value;
            }
        }

        public string NonuserMessage
        {
            get { return this.nonUserMessage; }
            set { this.nonUserMessage = value; }
        }

        public string UserMessage
        {
            get { return this.userMessage; }
            set { this.userMessage = value; }
        }

        public string NonuserSubject
        {
            get { return this.nonUserSubject; }
            set { this.nonUserSubject = value; }
        }

        public string UserSubject
        {
            get { return this.userSubject; }
            set { this.userSubject = value; }
        }

        #endregion

        #region Public Methods

        public override void Send()
        {
            base.Send();

            if (this.Id > 0)
            {
                ReplaceMessageTokens();
                SendInvitationEmail();
            }
        }

        /// <summary>
        /// Each created invitation is handled on its own, so every recipient gets texts with its
        /// own id and name. The whole list is returned, including entries without a positive id.
        /// </summary>
        public virtual Collection<Invitation> Send(ActionRecipientCollection recipients)
        {
            Collection<Invitation> list = this.Send<Invitation>(recipients);
            foreach (Invitation invitation in list)
            {
                if (invitation.Id > 0)
                {
                    invitation.ReplaceMessageTokens();
                    invitation.SendInvitationEmail();
                }
            }
            return list;
        }

        public static Invitation GetInvitation(long senderId, long recipientUserId, ActionRequestType type, long objectId, EkRequestInformation requestInformation)
        {
            return ActionRequest.GetActionRequest<Invitation>(senderId, recipientUserId, type, objectId, requestInformation);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "This code only runs on versions that support additional externsions.")]
        public static Invitation GetInvitation(long senderId, string recipientEmail, ActionRequestType type, long objectId, EkRequestInformation requestInformation)
        {
            return ActionRequest.GetActionRequest<Invitation>(senderId, recipientEmail, type, objectId, requestInformation);
        }

        public static Invitation GetInvitation(long invitationId, EkRequestInformation requestInformation)
        {
            return ActionRequest.GetActionRequestById<Invitation>(invitationId, requestInformation);
        }

        #endregion

        #region Overrides


        /// <summary>
        /// Adds to the same errors collection the base validation used and returns true only if it
        /// is empty afterwards. Errors already in the collection when called also make it return
        /// false. At least one message and at least one subject are required.
        /// </summary>
        public override bool IsValid(Collection<string> errors)
        {
            base.IsValid(errors);

            if (String.IsNullOrEmpty(this.NonuserMessage) && String.IsNullOrEmpty(this.UserMessage))
            {
                errors.Add(Community.Errors.Invitation_MessageRequired);
            }
            if (String.IsNullOrEmpty(this.nonUserSubject) && String.IsNullOrEmpty(this.userSubject))
            {
                errors.Add(Community.Errors.Invitation_SubjectRequired);
            }

            return errors.Count == 0;
        }

        #endregion

        #region Helper Methods

        /// <summary>
        /// For members it prefers the user pair and for others the non-user pair, falling back to
        /// the other pair when the preferred message is empty. Mail is sent only when the site
        /// variable EnableMessaging is "1" and both the recipient email and the chosen body are
        /// non-empty. Any exception is wrapped with the emailing error and raised through
        /// EkException.
        /// </summary>
        protected void SendInvitationEmail() {
            try {
                // verify that the send email settings are defined.
                if (this.RequestInformation.InvitationFromEmail == String.Empty) {
                    EkException.WriteToEventLog(Community.Errors.Invitation_InvitationFromEmailNotSet, System.Diagnostics.EventLogEntryType.Error);
                    // A missing sender address is written to the event log, and the method returns
                    // without mailing or throwing.
                    return;
                }

                EkSite siteApi = new EkSite(this.RequestInformation);

                // only sent emails when the sitewide flag is set.
                if (siteApi.GetSiteVariables()["EnableMessaging"].ToString() == "1") {
                    EkMailService mail = new EkMailService(this.RequestInformation);
                    mail.MailFrom = this.RequestInformation.InvitationFromEmail;
                    if (this.Recipient.IsUser == true) {
                        if (String.IsNullOrEmpty(this.userMessage) == false) {
                            mail.MailBodyText = this.UserMessage;
                            mail.MailSubject = this.UserSubject;
                        } else {
                            mail.MailBodyText = this.NonuserMessage;
                            mail.MailSubject = this.NonuserSubject;
                        }
                    } else {
                        if (String.IsNullOrEmpty(this.NonuserMessage) == false) {
                            mail.MailBodyText = this.NonuserMessage;
                            mail.MailSubject = this.NonuserSubject;
                        } else {
                            mail.MailBodyText = this.UserMessage;
                            mail.MailSubject = this.UserSubject;
                        }
                    }

                    if ((String.IsNullOrEmpty(this.Recipient.Email) == false && (String.IsNullOrEmpty(mail.MailBodyText) == false))) {
                        mail.MailTo = this.Recipient.Email;
                        mail.SendMail();
                    }
                }
            } catch (Exception exception) {
                // an invitation was sent, but there was an issue sending the email invitation.
                EkException.ThrowException(new Exception(Community.Errors.Invitation_ErrorEmailingInvite, exception));
            }
        }

        protected void ReplaceMessageTokens()
        {
            this.UserMessage = this.UserMessage.Replace("@appFriendDisplayName@", this.Recipient.DisplayName);
            this.NonuserMessage = this.NonuserMessage.Replace("@appInvitedEmail@", this.Recipient.Email);
            this.UserMessage = this.UserMessage.Replace("@appInviteId@", this.Id.ToString());
            this.NonuserMessage = this.NonuserMessage.Replace("@appInviteId@", this.Id.ToString());
            this.userSubject = this.userSubject.Replace("@appFriendDisplayName@", this.Recipient.DisplayName);
            this.userSubject = this.userSubject.Replace("@appInvitedEmail@", this.Recipient.Email);
            this.userSubject = this.userSubject.Replace("@appInviteId@", this.Id.ToString());
            if (String.IsNullOrEmpty(this.nonUserSubject) == false)
            {
                this.nonUserSubject = this.nonUserSubject.Replace("@appFriendDisplayName@", this.Recipient.DisplayName);
                this.nonUserSubject = this.nonUserSubject.Replace("@appInvitedEmail@", this.Recipient.Email);
                this.nonUserSubject = this.nonUserSubject.Replace("@appInviteId@", this.Id.ToString());
            }
            
        }

        #endregion
    }
}
