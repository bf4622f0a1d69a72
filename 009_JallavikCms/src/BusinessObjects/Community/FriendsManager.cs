using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Community;
using Jallavik.Cms.Community.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Content;

namespace Jallavik.Cms.BusinessObjects.Community
{
    /// <summary>
    /// Provides methods for modifying, flagging, searching for, and retrieving friends
    /// </summary>
    public class FriendsManager: CmsBusinessObject, IFriendsManager
    {
        #region Class Vars
        private Jallavik.Cms.Community.Data.FriendsDal _friendsDal = null;
        private Jallavik.Cms.Community.FriendInvitation _friendsInvitation = null;
        private Jallavik.Cms.User.EkUser _userApi = null;
        private List<Jallavik.Cms.Extensibility.FriendsStrategy> _friendsStrategyList = null;
        #endregion

        #region Constructors
        /// <summary>
        /// Class constructor. Should only be called from factory classes.
        /// </summary>
        public FriendsManager()
        {
        }

        /// <summary>
        /// Class constructor. Should only be called from factory strategy classes.
        /// </summary>
        /// <param name="requestInformation"></param>
        public FriendsManager(Common.EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        #endregion
        #region Private Proporties
        private Jallavik.Cms.Community.Data.FriendsDal FriendsDal
        {
            get
            {
                if (_friendsDal == null)
                {
                    if (this.RequestInformation == null)
                    {
                        throw new Common.InvalidObjectException("RequestInformation property must be set before using class.");
                    }

                    _friendsDal = new FriendsDal(this.RequestInformation);
                }

                return _friendsDal;
            }
        }

        private Jallavik.Cms.Community.FriendInvitation FriendsInvitation
        {
            get
            {
                if (_friendsInvitation == null)
                {
                    if (this.RequestInformation == null)
                    {
                        throw new Common.InvalidObjectException("RequestInformation property must be set before using class.");
                    }

                    //// No need to pass RequestInformation in constructor below as we assign later: _friendsInvitation.RequestInformation
                    _friendsInvitation = new FriendInvitation();
                }

                return _friendsInvitation;
            }
        }

        protected Jallavik.Cms.User.EkUser UserApi
        {
            get
            {
                if (_userApi == null)
                {
                    _userApi = new Jallavik.Cms.User.EkUser(this.RequestInformation);
                }

                return _userApi;
            }
        } 
        #endregion
        #region IFriendsDataManager Members

        /// <summary>
        /// Adds a new FriendsData to the database or fails if friends data already exists.
        /// </summary>
        ///<remarks>
        /// The UserId in the FriendsData must be that of the authenticated user.
        /// </remarks>
        /// <param name="friendsData">FriendsData to be added.</param>
        /// <returns>
        /// Returns the added FriendsData.
        /// </returns>
        public FriendsData Add(FriendsData friendsData)
        {
            Log.WriteStartMethod();

            try
            {
                ValidateDataObject<FriendsData>(friendsData);
                this.CheckLogin(friendsData.UserId);
                var contentApi = new EkContent(this.RequestInformation);

                ////friends are added to the friends taxonomy by default, otherwise added to root
                if (friendsData.TaxonomyId > 0)
                {
                    contentApi.AddDirectoryItem(friendsData.TaxonomyId,
                                                friendsData.FriendUserId,
                                                friendsData.UserId,
                                                Jallavik.Cms.Common.EkEnumeration.CommunityType.Users);
                    contentApi.AddDirectoryItem(friendsData.UserId,
                                                friendsData.FriendUserId,
                                                Jallavik.Cms.Common.EkEnumeration.CommunityType.Users);
                }
                else
                {
                    contentApi.AddDirectoryItem(friendsData.FriendUserId,
                                                friendsData.UserId,
                                                Jallavik.Cms.Common.EkEnumeration.CommunityType.Users);
                }

                

                return friendsData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes the user from the authenticated users friends list
        /// </summary>
        /// <param name="friendId">User id of the friend to delete friendship with</param>
        public void Delete(long friendId)
        {
            this.Delete(friendId, this.RequestInformation.UserId);
        }

        /// <summary>
        /// Removes user friendship. Other internal methods should call this one instead which calls the authenticated user.
        /// </summary>
        /// <param name="friendId"></param>
        /// <param name="userId"></param>
        public void Delete(long friendId, long userId)
        {
            Log.WriteStartMethod();

            try
            {
                var contentApi = new EkContent(this.RequestInformation);

                this.CheckLogin(userId);

                contentApi.DeleteFriendForUser(friendId, userId);
                contentApi.DeleteFriendForUser(userId, friendId);

                OnAfterDeleteFriend(friendId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates a FriendsData in the database.
        /// </summary>
        /// <param name="friendsData">FriendsData to be updated.</param>
        /// <returns>
        /// Returns the updated FriendsData.
        /// </returns>
        public FriendsData Update(FriendsData friendsData)
        {
            Log.WriteStartMethod();

            try
            {
                ValidateDataObject<FriendsData>(friendsData);
                this.CheckLogin(friendsData.UserId);

                this.FriendsDal.UpdateFriend(friendsData);

                OnAfterUpdateFriend(friendsData);

                return friendsData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Sends an invitation to the specified friend with a custom subject/message
        /// </summary>
        /// <param name="friendId">The id of the invited friend</param>
        /// <param name="subject">The subject text of the message</param>
        /// <param name="message">The message text of the invitation</param>
        public void Invite(long friendId, string subject, string message)
        {
            Log.WriteStartMethod();
            ActionRecipientCollection recipientList = new ActionRecipientCollection();

            try
            {
                this.CheckLogin(this.RequestInformation.UserId);

                this.FriendsInvitation.UserSubject = subject;
                this.FriendsInvitation.UserMessage = message;
                this.FriendsInvitation.RequestInformation = RequestInformation;

                recipientList.Add(new ActionRecipient(friendId));
                var invitations = this.FriendsInvitation.Send(recipientList);

                if ((invitations.Count == 1) && (invitations[0].Errors.Count > 0))
                {
                    throw new CmsException("Error Sending Friend Invitation. " + invitations[0].Errors[0]);
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Sends invitations to the requested users and e-mail addresses using the configured invitation messages
        /// </summary>
        /// <param name="invitationSendRequestData">The recipients, sender, message ids and optional text of the invitation</param>
        public void Invite(InvitationSendRequestData invitationSendRequestData)
        {
            Log.WriteStartMethod();
            ActionRecipientCollection recipientList = new ActionRecipientCollection();

            try
            {
                this.CheckLogin(this.RequestInformation.UserId);
                EmailMessageData emailMessage = new EmailMessageData();
                var contApi = new EkContent(RequestInformation);
                emailMessage = contApi.GetSubscriptionMessage(invitationSendRequestData.UserMessageId);
                var contApi2 = new EkContent(RequestInformation);

                if (emailMessage == null)
                {
                    EmailMessageData[] subscriptionMessages = contApi2.GetDefaultSubscriptionMessage(Common.EkEnumeration.EmailMessageTypes.WebSiteInvite);
                    if (subscriptionMessages.Length > 0)
                    {
                        emailMessage = subscriptionMessages[0];
                    }
                }
                if (emailMessage == null && invitationSendRequestData.UserIds.Count > 0)
                {
                    Jallavik.Cms.EkException.ThrowException(new Exception("No message found for Site Invite. Have an administrator add one in Commmunity Messages."));
                }
                if (emailMessage != null)
                {
                    this.FriendsInvitation.UserSubject = emailMessage.Subject;
                    this.FriendsInvitation.UserMessage = emailMessage.Text;
                }

                this.FriendsInvitation.RequestInformation = RequestInformation;

                if (invitationSendRequestData.SenderId > 0)
                {
                    this.CheckLogin(invitationSendRequestData.SenderId);
                    this.FriendsInvitation.SenderId = invitationSendRequestData.SenderId;
                }
                else
                {
                    this.FriendsInvitation.SenderId = this.RequestInformation.UserId;
                }

                foreach (long UserId in invitationSendRequestData.UserIds)
                {
                    recipientList.Add(new ActionRecipient(UserId));
                }
                foreach (string UserEmail in invitationSendRequestData.EmailAddresses)
                {
                    recipientList.Add(new ActionRecipient(UserEmail));
                }

                UserData userData = new UserData();
                var userApi = new Cms.User.EkUser(RequestInformation);
                string senderName = string.Empty;
                userData = userApi.GetUserDataById(this.FriendsInvitation.SenderId, false, true);
                if (userData.DisplayName == string.Empty)
                {
                    senderName = userData.FirstName + " " + userData.LastName;
                }
                else
                {
                    senderName = userData.DisplayName;
                }

                if (emailMessage != null)
                {
                    this.FriendsInvitation.UserMessage = this.ReplaceInviteTokens(emailMessage.Text, invitationSendRequestData, senderName);
                    this.FriendsInvitation.UserSubject = this.ReplaceInviteTokens(emailMessage.Subject, invitationSendRequestData, senderName);
                }

                emailMessage = null;
                if (invitationSendRequestData.NonuserMessageId > 0)
                {
                    emailMessage = contApi2.GetSubscriptionMessage(invitationSendRequestData.NonuserMessageId);
                }
                if (emailMessage == null)
                {
                    EmailMessageData[] subscriptionMessages = contApi2.GetDefaultSubscriptionMessage(Common.EkEnumeration.EmailMessageTypes.WebSiteInviteNonMember);
                    if (subscriptionMessages.Length > 0)
                    {
                        emailMessage = subscriptionMessages[0];
                    }
                }
                if (emailMessage == null && invitationSendRequestData.EmailAddresses.Count > 0)
                {
                    Jallavik.Cms.EkException.ThrowException(new Exception("No message found for Site Invite. Have an administrator add one in Commmunity Messages."));
                }
                if (emailMessage != null)
                {
                    this.FriendsInvitation.NonuserMessage = this.ReplaceInviteTokens(emailMessage.Text, invitationSendRequestData, senderName);
                    this.FriendsInvitation.NonuserSubject = this.ReplaceInviteTokens(emailMessage.Subject, invitationSendRequestData, senderName);
                }



                var invitations = this.FriendsInvitation.Send(recipientList);

                if ((invitations.Count == 1) && (invitations[0].Errors.Count > 0))
                {
                    throw new CmsException("Error Sending Friend Invitation. " + invitations[0].Errors[0]);
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        private string ReplaceInviteTokens(string stringToReplace, InvitationSendRequestData sendData, string senderName)
        {
            stringToReplace = stringToReplace.Replace("@appOptionalText@", sendData.OptionalText);
            stringToReplace = stringToReplace.Replace("@appSenderName@", senderName);
            return stringToReplace;
        }

        /// <summary>
        /// Accepts a friend invitation
        /// </summary>
        /// <param name="pendingFriendData">PendingFriendsData representing the friend invitation response to accept</param>
        public void AcceptInvite(PendingFriendsData pendingFriendData)
        {
            Log.WriteStartMethod();

            try
            {
                Invitation invitation = Invitation.GetInvitation(pendingFriendData.Id, this.RequestInformation);
                if (invitation != null)
                {
                    invitation.Approve();
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Declines a friend invitation
        /// </summary>
        /// <param name="pendingFriendData">PendingFriendsData representing the friend invitation response to decline</param>
        public void DeclineInvite(PendingFriendsData pendingFriendData)
        {
            Log.WriteStartMethod();

            try
            {
                Invitation invitation = Invitation.GetInvitation(pendingFriendData.Id, this.RequestInformation);
                if (invitation != null)
                {
                    invitation.Delete();
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retrieves the friend matching the friend id and authenticated user id
        /// </summary>
        /// <param name="friendId">The friend id to retrieve</param>
        /// <returns>A FriendsData matching the specified friend and authenticated user</returns>
        public FriendsData GetItem(long friendId)
        {
            return this.GetItem(friendId, this.RequestInformation.UserId);
        }

        /// <summary>
        /// Internal method to encapsulate using ALL friend ids in the system. userId can be anything.
        /// You should only call this method internally.
        /// </summary>
        /// <param name="friendId"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public FriendsData GetItem(long friendId, long userId)
        {
            Log.WriteStartMethod();

            try
            {
                ////if not admin then only allow id's of authenticated user
                if (!this.FriendsDal.CanViewUserProfile(userId, this.RequestInformation.UserId))
                {
                    return null;
                }

                FriendsCriteria criteria = new FriendsCriteria();
                criteria.AddFilter(FriendsProperty.FriendId, CriteriaFilterOperator.EqualTo, friendId);
                criteria.AddFilter(FriendsProperty.UserId, CriteriaFilterOperator.EqualTo, userId);

                List<FriendsData> friendsList = this.GetList(criteria);

                if (friendsList.Count > 0)
                {
                    return friendsList[0];
                }
                else
                {
                    return null;
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a list of friends based off of the criteria specified
        /// </summary>
        ///  <remarks>
        /// Client code can only get/create/update friends for authenticated users (i.e. UserId is that of authenticated user)
        /// </remarks>
        /// <param name="criteria">The criteria used to properly filter the requested friends</param>
        /// <returns>A list of matching friends data</returns>
        public List<FriendsData> GetList(FriendsCriteria criteria)
        {
            Log.WriteStartMethod();

            try
            {
                ////check if they can view this profile
                var userFilter = criteria.FindFieldFilter(FriendsProperty.UserId);
                if(userFilter != null)
                {
                    long userId = 0;
                    if (!long.TryParse(userFilter.Value.ToString(), out userId))
                    {
                        throw new Exception("User Id Filter value is not a valid long value.");
                    }

                    if (!this.FriendsDal.CanViewUserProfile(userId, this.RequestInformation.UserId))
                    {
                        return new List<FriendsData>();
                    }
                }
                return this.FriendsDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Interface method. Just calls local method.
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<FriendsData> IFriendsManager.GetListRef(ref FriendsCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Gets a list of pending friends for a specified user
        /// </summary>
        /// <param name="userId">The id of the user to retrieve the pending friends for</param>
        /// <returns>A list of pending friends data</returns>
        public List<PendingFriendsData> GetPendingList(long userId)
        {
            Log.WriteStartMethod();

            try
            {
                if (!base.IsAdmin() && (this.RequestInformation.UserId != userId))
                {
                    return new List<PendingFriendsData>();
                }

                int totalPages = 0;
                var invitations = FriendInvitation.GetPendingInvitations(userId, this.RequestInformation, 0, 0, out totalPages);
                var list = new List<PendingFriendsData>();

                foreach (FriendInvitation invite in invitations)
                {
                    var item = new PendingFriendsData();

                    item.FriendUserId = invite.Recipient.UserId;
                    item.InvitationId = invite.Id;
                    item.Id = invite.Id;
                    item.UserId = invite.SenderId;
                    item.Username = invite.Recipient.UserName;
                    item.FirstName = invite.Recipient.FirstName;
                    item.LastName = invite.Recipient.LastName;
                    item.Avatar = invite.Recipient.Avatar;
                    item.Email = invite.Recipient.Email;
                    item.DisplayName = invite.Recipient.DisplayName;

                    list.Add(item);
                }

                return list;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a list of pending friends for a specified user
        /// </summary>
        /// <param name="userId">The id of the user to retrieve the pending friends for</param>
        /// <returns>A list of pending friends data</returns>
        public List<PendingFriendsData> GetInvitedList(long userId)
        {
            Log.WriteStartMethod();

            try
            {
                if (!base.IsAdmin() && (this.RequestInformation.UserId != userId))
                {
                    return new List<PendingFriendsData>();
                }

                var invitations = FriendInvitation.GetSentInvitations(userId, this.RequestInformation);
                var list = new List<PendingFriendsData>();

                foreach (FriendInvitation invite in invitations)
                {
                    var item = new PendingFriendsData();

                    item.FriendUserId = invite.Recipient.UserId;
                    item.InvitationId = invite.Id;
                    item.Id = invite.Id;
                    item.UserId = invite.SenderId;
                    item.Username = invite.Recipient.UserName;
                    item.FirstName = invite.Recipient.FirstName;
                    item.LastName = invite.Recipient.LastName;
                    item.Avatar = invite.Recipient.Avatar;
                    item.Email = invite.Recipient.Email;
                    item.DisplayName = invite.Recipient.DisplayName;

                    list.Add(item);
                }

                return list;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Indicates if the friend is a friend of the authenticated user
        /// </summary>
        /// <param name="friendId">The friend id to check</param>
        /// <returns>True if the friend is a friend of authenticated user, otherwise false</returns>
        public bool IsFriend(long friendId)
        {
            Log.WriteStartMethod();

            try
            {
                 return this.Content.IsFriendForUser(this.RequestInformation.UserId, friendId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region Event Raisers


        /// <summary>
        /// Gets the registered friends strategies.
        /// </summary>
        protected List<Jallavik.Cms.Extensibility.FriendsStrategy> FriendsStrategyList
        {
            get
            {
                if (_friendsStrategyList == null)
                {
                    _friendsStrategyList = ObjectFactory.GetStrategyList<Jallavik.Cms.Extensibility.FriendsStrategy>("Friends");
                }

                return _friendsStrategyList;
            }
        }

        /// <summary>
        /// Protected method that invokes the OnAfterDeleteFriend users strategy.
        /// </summary>
        /// <param name="id"></param>
        protected void OnAfterDeleteFriend(long id)
        {
            foreach (Jallavik.Cms.Extensibility.FriendsStrategy strategy in FriendsStrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(id, this.RequestInformation);
                strategy.OnAfterDeleteFriend(id, cmsEventArgs);
            }
        }

        /// <summary>
        /// Protected method that invokes the OnAfterUpdateFriend users strategy.
        /// </summary>
        /// <param name="friendsData"></param>
        protected void OnAfterUpdateFriend(FriendsData friendsData)
        {
            foreach (Jallavik.Cms.Extensibility.FriendsStrategy strategy in FriendsStrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(friendsData.Id, this.RequestInformation);
                strategy.OnAfterUpdateFriend(friendsData, cmsEventArgs);
            }
        }
        #endregion
        #region Helpers
        /// <summary>
        /// Throws a cms exception if the authetnicated user does not match the user id which is
        /// related to all friends data.
        /// </summary>
        /// <param name="userId"></param>
        private void CheckLogin(long userId)
        {
            if (this.RequestInformation.UserId <= 0)
            {
                throw new CmsException(this.GetMessage("lbl not logged in"));
            }

            if (userId != this.RequestInformation.UserId && !UserApi.IsUserIdAdmin(this.RequestInformation.UserId))
            {
                throw new CmsException(this.GetMessage("com: user does not have permission"));
            }
        }
        #endregion
    }
}
