/*
 * Handles friend invitations between community members: sending them, checking recipients,
 * approving them and looking them up. Sending sets the object id to the sender. The Invitation
 * base then stores and emails each invitation. Next, any invitations the data layer returns as
 * cross-sent are approved, and every user strategy gets a colleague-request event for each user
 * recipient. Approving adds both users as friends through the invitation DAL and raises an
 * after-add event on the same strategies. The static getters build FriendInvitation searches and
 * read the total count back from the search request after the query runs.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Web;
using System.Net.Mail;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community.Data;

namespace Jallavik.Cms.Community
{
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Site;
    using Jallavik.Cms.User;

    public class FriendInvitation : Invitation
    {
        #region Constructor

        public FriendInvitation()
            : base()
        { }

        public FriendInvitation(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion

        #region Properties

        /// <summary>
        /// Cache for the user strategies, filled on the first read of UserStrategyList and reused
        /// for the life of this instance.
        /// </summary>
        private List<UserStrategy> _userStrategyList = null;

        protected override ActionRequestType RequestType { get { return ActionRequestType.FriendInvitation; } }
        /// <summary>
        /// Loads the strategies listed under "User" on first access only. Later reads return the
        /// same list, so this instance does not see strategies added after that point.
        /// </summary>
        protected List<UserStrategy> UserStrategyList { get { if (_userStrategyList == null) { _userStrategyList = ObjectFactory.GetStrategyList<UserStrategy>("User"); } return _userStrategyList; } }

        #endregion

        #region Events

        /// <summary>
        /// Notifies each user strategy that the two users are now friends. A new event argument
        /// built from the first user id is created for every strategy, so strategies never share
        /// one instance.
        /// </summary>
        protected void OnAfterFriendAdd(long userOneId, long userTwoId)
        {
            foreach (UserStrategy userStrategy in this.UserStrategyList)
            {
                CmsEventArgs eventArgs = new CmsEventArgs(userOneId, this.RequestInformation);
                userStrategy.OnAfterAddColleague(userOneId, userTwoId, eventArgs);
            }

        }

        #endregion
        #region Actions
        /// <summary>
        /// Single-recipient send. The object id is set to the sender id before the base call, so
        /// the stored invitation carries the sender as its object. base.Send stores the invitation
        /// and, when it gets a positive id, fills the tokens and emails it.
        /// </summary>
        public override void Send()
        {
            this.ObjectId = this.SenderId;
            base.Send();

            // if the recipient has sent an invitation to the current user, then accept it and make them friends.
            AcceptCrossSentInvitations();
        }

        /// <summary>
        /// Multi-recipient send. A sender id of zero is replaced by the current user's id, so
        /// SenderId 0 with UserId 15 sends as 15. Cross-sent invitations are accepted before the
        /// request events fire. The returned collection is the one the base send produced.
        /// </summary>
        public override Collection<Invitation> Send(ActionRecipientCollection recipients)
        {
            if (this.SenderId == 0)
            {
                this.SenderId = this.RequestInformation.UserId;
            }
            this.ObjectId = this.SenderId;
            Collection<Invitation> invitations = base.Send(recipients);

            this.AcceptCrossSentInvitations();

            // Find all of the valid invitations and initialize their post event handler.
            this.OnAfterFriendRequest(invitations);

            return invitations;
        }

        /// <summary>
        /// Passes straight to the base implementation and adds no behaviour of its own.
        /// </summary>
        public override void LookupRecipientUserMatches(ActionRecipientCollection recipients)
        {
            base.LookupRecipientUserMatches(recipients);
        }

        /// <summary>
        /// Runs the base validation first, then removes from recipients every user already in the
        /// sender's friend list, adding one error request per removal. The collection is changed in
        /// place, so callers see only the remaining recipients afterwards. Email-only recipients
        /// (IsUser false) are never removed here.
        /// </summary>
        protected override Collection<T> ValidateRecipients<T>(ActionRecipientCollection recipients)
        {
            Collection<T> errorRequests = base.ValidateRecipients<T>(recipients);

            // Check that the recipient is not already a friend
            List<long> friendIdList = this.GetFriendIdList(this.SenderId);
            int index = 0;
            // The index advances only when nothing is removed, because after RemoveAt the next
            // recipient shifts into the same slot. With [A (friend), B], A is removed at index 0,
            // B moves to index 0 and is checked on the next pass.
            while (index < recipients.Count)
            {
                if (recipients[index].IsUser && friendIdList.Contains(recipients[index].UserId))
                {
                    recipients.RemoveAt(index);
                    // Each error entry is a new request of this request type that carries only the
                    // already-colleague error. It does not refer to the removed recipient.
                    var errorRequestItem = ActionRequest.GetNewActionRequest(this.RequestType) as T;
                    errorRequestItem.Errors.Add(Community.Errors.Invitation_RecipientIsColleague);

                    errorRequests.Add(errorRequestItem);
                }
                else
                {
                    ++index;
                }
            }

            return errorRequests;
        }

        /// <summary>
        /// Approves each friend invitation the DAL returns as cross-sent for the current request
        /// information. Each approval runs the full Approve checks and raises the after-add event
        /// for that pair.
        /// </summary>
        private void AcceptCrossSentInvitations()
        {
            ActionRequestDal<FriendInvitation> dal = new ActionRequestDal<FriendInvitation>(this.RequestInformation);
            foreach (FriendInvitation invitation in dal.GetCrossSentActionRequests(ActionRequestType.FriendInvitation))
            {
                invitation.Approve();
            }
        }
        #endregion

        /// <summary>
        /// Uses the generic clone, then sets the four message and subject values and the request
        /// information on the result from this instance.
        /// </summary>
        public override ActionRequestData Clone()
        {
            Invitation _clone = ActionRequestData.Clone<FriendInvitation>(this) as Invitation;

            _clone.NonuserMessage = this.NonuserMessage;
            _clone.UserMessage = this.UserMessage;
            _clone.NonuserSubject = this.NonuserSubject;
            _clone.UserSubject = this.UserSubject;
            _clone.RequestInformation = this.requestInformationInstance;

            return _clone;
        }

        /// <summary>
        /// Requires an id, a recipient and a sender id, checked in that order, and throws
        /// InvalidOperationException for the first one missing. The caller must also be allowed to
        /// approve for the recipient's user id. Otherwise a permission exception is raised through
        /// EkException before any data changes.
        /// </summary>
        public override void Approve()
        {
            if (this.Id == -1)
            {
                throw new InvalidOperationException(Community.Errors.Invitation_IdRequired);
            }
            if (this.Recipient == null)
            {
                throw new InvalidOperationException(Community.Errors.Invitation_RecipientRequired);
            }
            if (this.SenderId == -1)
            {
                throw new InvalidOperationException(Community.Errors.Invitation_SenderIdRequired);
            }

            if (ActionRequest.CanApproveRequest(this.RequestInformation, this.Recipient.UserId) == false)
            {
                EkException.ThrowException(new InvalidPermissionException(Community.Errors.Invitation_PermissionCannotAcceptInvitation));
            }

            // add each person to the other's friend list and then delete all of the invitations between them
            InvitationDal.AcceptFriendInvitation(this.Id, this.SenderId, this.Recipient.UserId);

            // fire the *after* colleague add event
            this.OnAfterFriendAdd(this.SenderId, this.Recipient.UserId);
        }

        /// <summary>
        /// A null requestInformation throws ArgumentNullException first. The lookup passes the
        /// sender id as the object id, matching how Send stores it. The view permission check runs
        /// after the lookup and throws if the caller may not view requests between these two users.
        /// </summary>
        public static FriendInvitation GetInvitation(long senderId, long recipientUserId, EkRequestInformation requestInformation)
        {
            if (requestInformation == null)
            {
                throw new ArgumentNullException("requestInformation");
            }

            ActionRequestDal<FriendInvitation> dal = new ActionRequestDal<FriendInvitation>(requestInformation);
            FriendInvitation requestItem = dal.GetActionRequest(senderId, recipientUserId, ActionRequestType.FriendInvitation, senderId);

            if (ActionRequest.CanViewActionRequest(requestInformation, senderId, recipientUserId) == false)
            {
                EkException.ThrowException(new InvalidPermissionException(Community.Errors.Invitation_PermissionCannotViewInvitation));
            }

            return requestItem;
        }

        /// <summary>
        /// Email variant of the lookup, for invitations sent to an address. The permission check
        /// passes -1 as the recipient user id, since the recipient is known only by address here.
        /// </summary>
        public static FriendInvitation GetInvitation(long senderId, string recipientEmail, EkRequestInformation requestInformation) {
            if (requestInformation == null) {
                throw new ArgumentNullException("requestInformation");
            }

            ActionRequestDal<FriendInvitation> dal = new ActionRequestDal<FriendInvitation>(requestInformation);
            FriendInvitation requestItem = dal.GetActionRequest(senderId, recipientEmail, ActionRequestType.FriendInvitation, senderId);

            if (ActionRequest.CanViewActionRequest(requestInformation, senderId, -1) == false) {
                EkException.ThrowException(new InvalidPermissionException(Community.Errors.Invitation_PermissionCannotViewInvitation));
            }

            return requestItem;
        }

        /// <summary>
        /// Shortcut that asks for page index 1 with page size 0 and discards the total count.
        /// </summary>
        public static Collection<FriendInvitation> GetSentInvitations(long senderId, EkRequestInformation requestInformation)
        {
            int totalInvitations = 0;
            return GetSentInvitations(senderId, requestInformation, 1, 0, out totalInvitations);
        }

        /// <summary>
        /// Returns one page of friend invitations sent by senderId. totalInvitations is read from
        /// the search request after the query, so it holds whatever the query wrote back there.
        /// </summary>
        public static Collection<FriendInvitation> GetSentInvitations(long senderId, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalInvitations)
        {
            ActionRequestSearchRequest searchRequest = new ActionRequestSearchRequest();
            searchRequest.Type = ActionRequestType.FriendInvitation;
            searchRequest.SenderId = senderId;
            searchRequest.PageSize = pageSize;
            searchRequest.PageIndex = pageIndex;

            Collection<FriendInvitation> invitations = ActionRequest.GetActionRequests<FriendInvitation>(searchRequest, requestInformation);

            totalInvitations = searchRequest.TotalRequests;
            return invitations;
        }

        /// <summary>
        /// Returns one page of friend invitations addressed to the member userId, with the total
        /// read back from the search request.
        /// </summary>
        public static Collection<FriendInvitation> GetPendingInvitations(long userId, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalInvitations)
        {
            ActionRequestSearchRequest searchQuery = new ActionRequestSearchRequest();
            searchQuery.Type = ActionRequestType.FriendInvitation;
            searchQuery.RecipientUserId = userId;
            searchQuery.PageSize = pageSize;
            searchQuery.PageIndex = pageIndex;

            Collection<FriendInvitation> invitations = GetActionRequests<FriendInvitation>(searchQuery, requestInformation);

            totalInvitations = searchQuery.TotalRequests;
            return invitations;
        }

        /// <summary>
        /// Counts the recipient's pending friend invitations with no paging.
        /// </summary>
        public static int GetPendingFriendsTotal(long userId, EkRequestInformation requestInformation)
        {
            return Jallavik.Cms.Community.ActionRequest.GetActionRequestTotal(new ActionRequestSearchRequest { Type = ActionRequestType.FriendInvitation, RecipientUserId = userId }, requestInformation);
        }
        
        /// <summary>
        /// Same as the member version, but matches invitations by recipient email address instead
        /// of user id.
        /// </summary>
        public static Collection<FriendInvitation> GetPendingInvitations(string emailAddress, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalInvitations)
        {
            ActionRequestSearchRequest searchQuery = new ActionRequestSearchRequest();
            searchQuery.Type = ActionRequestType.FriendInvitation;
            searchQuery.RecipientEmailAddress = emailAddress;
            searchQuery.PageSize = pageSize;
            searchQuery.PageIndex = pageIndex;

            Collection<FriendInvitation> invitations = GetActionRequests<FriendInvitation>(searchQuery, requestInformation);

            totalInvitations = searchQuery.TotalRequests;
            return invitations;
        }

        /// <summary>
        /// Builds the list of user ids in userId's friend directory by querying directory users
        /// with the Friend bookmark, directory 0 and page 1. The request is passed by reference, so
        /// the call may change it.
        /// </summary>
        private List<long> GetFriendIdList(long userId)
        {
            List<long> friendIdList = new List<long>();

            DirectoryRequest req = new DirectoryRequest();
            req.UserId = userId;
            req.DirectoryId = 0;
            req.BookMark = Jallavik.Cms.Common.EkEnumeration.CommunityType.Friend;
            req.CurrentPage = 1;
            EkContent cRUnsafe = new EkContent(this.RequestInformation);

            foreach (DirectoryUserData user in cRUnsafe.GetAllDirectoryUser(ref req))
            {
                friendIdList.Add(user.Id);
            }

            return friendIdList;
        }

        #region Events

        /// <summary>
        /// Raises the colleague-request event only for invitations whose recipient is a registered
        /// user. Email-only invitations are skipped.
        /// </summary>
        private void OnAfterFriendRequest(Collection<Invitation> invitations)
        {
            foreach (Invitation invitation in invitations)
            {
                if ((invitation.Recipient != null) && (invitation.Recipient.IsUser == true))
                {
                    this.OnAfterFriendRequest(invitation);
                }
            }
        }

        /// <summary>
        /// Calls every user strategy with the invitation, building a new event argument from the
        /// invitation id for each call.
        /// </summary>
        protected void OnAfterFriendRequest(Invitation invitation)
        {
            foreach (UserStrategy userStrategy in this.UserStrategyList)
            {
                CmsEventArgs eventArgs = new CmsEventArgs(invitation.Id, this.RequestInformation);
                userStrategy.OnAfterColleagueRequest(invitation, eventArgs);
            }
        }
        #endregion Events
    }
}
