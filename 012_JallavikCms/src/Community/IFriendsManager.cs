/*
 * Declares the WCF contract for a user's friends: add, update, delete and fetch FriendsData, and
 * list friends by criteria. It also handles invitations, which are sent by id or by
 * InvitationSendRequestData and accepted or declined as PendingFriendsData records.
 */
#region

using System.Collections.Generic;
using System.ServiceModel;
using Microsoft.VisualBasic;
using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.Community
{
    #region Using Directives

    using Jallavik.Cms;

    #endregion Using Directives

    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(FriendsData))]
    [ServiceKnownType(typeof(FriendsCriteria))]
    [ServiceKnownType(typeof(PendingFriendsData))]
    [ServiceKnownType(typeof(InvitationSendRequestData))]
    public interface IFriendsManager : ICmsObject
    {
        [OperationContract(Action = "Add")]
        FriendsData Add(
            FriendsData friendsData
            );

        [OperationContract(Action = "Update")]
        FriendsData Update(
           FriendsData friendsData
            );

        [OperationContract(Action = "Delete")]
        void Delete(
            long friendId
            );

        /// <summary>
        /// Overloads that also take a userId carry their own Name and Action, since WCF requires
        /// each operation in a contract to have a unique name.
        /// </summary>
        [OperationContract(Action = "DeleteWithUserId", Name = "DeleteWithUserId")]
        void Delete(
            long friendId,
            long userId
            );

        [OperationContract(Action = "GetItem")]
        FriendsData GetItem(
            long friendId
            );

        [OperationContract(Action = "GetItemWithUserId", Name = "GetItemWithUserId")]
        FriendsData GetItem(
            long friendId,
            long userId
            );

        [OperationContract(Action = "GetList")]
        List<FriendsData> GetList(
            FriendsCriteria criteria
            );

        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<FriendsData> GetListRef(
            ref FriendsCriteria criteria
            );


        [OperationContract(Action = "Invite")]
        void Invite(
            long friendId,
            string subject,
            string message
            );


        /// <summary>
        /// On the wire this operation is named InvitationSendRequestData, while its action is
        /// InviteWithRequestData. Clients must use both exactly as given.
        /// </summary>
        [OperationContract(Action = "InviteWithRequestData", Name = "InvitationSendRequestData")]
        void Invite(
            InvitationSendRequestData invitationSendRequestData
            );

        [OperationContract(Action = "AcceptInvite")]
        void AcceptInvite(
            PendingFriendsData pendingFriendData
            );

        [OperationContract(Action = "DeclineInvite")]
        void DeclineInvite(
            PendingFriendsData pendingFriendData
            );

        /// <summary>
        /// GetPendingList and GetInvitedList both return PendingFriendsData for a user id. This is
        /// the same type that AcceptInvite and DeclineInvite take as a whole record rather than by
        /// id.
        /// </summary>
        [OperationContract(Action = "GetPendingList")]
        List<PendingFriendsData> GetPendingList(
            long userId
            );

        [OperationContract(Action = "GetInvitedList")]
        List<PendingFriendsData> GetInvitedList(
            long userId
            );

        /// <summary>
        /// Exposed as IsMyFriend, it takes only one user id.
        /// </summary>
        [OperationContract(Action = "IsMyFriend", Name = "IsMyFriend")]
        bool IsFriend(
            long friendUserId
            );
    }
}
