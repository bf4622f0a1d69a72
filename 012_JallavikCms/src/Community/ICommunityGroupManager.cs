#region

using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using Microsoft.VisualBasic;

#endregion // Usings

namespace Jallavik.Cms.Community
{
    #region Using Directives

    using Jallavik.Cms;

    #endregion Using Directives

    #region ICommunityGroupManager

    /// <summary>
    /// Known types let UserData, UserBaseData and the enums cross the wire where a base or object
    /// type is declared. Removing one breaks serialization of that type.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(CommunityGroupData))]
    [ServiceKnownType(typeof(CommunityGroupCriteria))]
    [ServiceKnownType(typeof(CommunityGroupProperty))]
    [ServiceKnownType(typeof(Collection))]
    [ServiceKnownType(typeof(EkEnumeration.GroupMemberStatus))]
    [ServiceKnownType(typeof(UserData))]

    [ServiceKnownType(typeof(UserBaseData))]

    public interface ICommunityGroupManager : ICmsObject
    {
        /// <summary>
        /// The Action string routes SOAP messages to this operation, so changing it breaks existing
        /// clients.
        /// </summary>
        [OperationContract(Action = "Add")]
        CommunityGroupData Add(
            CommunityGroupData communityGroupData
            );

        /// <summary>
        /// Update returns the group data after saving, so use the returned object, not the one
        /// passed in.
        /// </summary>
        [OperationContract(Action = "Update")]
        CommunityGroupData Update(
            CommunityGroupData communityGroupData
            );

        /// <summary>
        /// Deletes the group by id.
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(
            long id
            );

        /// <summary>
        /// Looks up a single group by id.
        /// </summary>
        [OperationContract(Action = "GetItem")]
        CommunityGroupData GetItem(
            long id
            );

        /// <summary>
        /// Returns groups matching the community group criteria.
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<CommunityGroupData> GetList(
            CommunityGroupCriteria criteria
            );

        /// <summary>
        /// Has a different Action and Name from GetList, so the two overloads get distinct
        /// operation names. Each operation has its own action string.
        /// </summary>
        [OperationContract(Action = "GetListByUser", Name = "GetListByUser")]
        List<CommunityGroupData> GetList(
            UserToCommunityGroupCriteria criteria
            );

        /// <summary>
        /// This method receives a community group criteria and returns a list of community groups
        /// </summary>
        /// <param name="criteria">The community group criteria</param>
        /// <returns>A list of community groups based on the given criteria.</returns>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<CommunityGroupData> GetListRef(
            ref CommunityGroupCriteria criteria
            );

        /// <summary>
        /// A separate action and name keep this ref overload distinct from GetListInternal for
        /// community group criteria.
        /// </summary>
        [OperationContract(Action = "GetListInternal1", Name = "GetListInternal1")]
        List<CommunityGroupData> GetListRef(
            ref UserToCommunityGroupCriteria criteria
            );

        /// <summary>
        /// This method returns a list of users in a given community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <param name="pagingInfo">Optional: The paging information</param>
        /// <returns>List of users</returns>
        [OperationContract(Action = "GetUserList")]
        List<DirectoryUserData> GetUserList(
            long communityGroupId,
            PagingInfo pagingInfo = null
            );

        /// <summary>
        /// Determines if a user is part of a community group as a member or an admin. 
        /// </summary>
        /// <param name="userId">User id</param>
        /// <param name="communityGroupId">Community group id</param>
        /// <returns>Returns true if the user is part of the community group; else false.</returns>
        [OperationContract(Action = "IsUserInGroup")]
        bool IsUserInGroup(
            long userId,
            long communityGroupId
            );

        /// <summary>
        /// Returns the blog id of a community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <returns>Blog id</returns>
        [OperationContract(Action = "GetBlogId")]
        long GetBlogId(long communityGroupId);

        /// <summary>
        /// Returns the folder id of a community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <returns>folder id</returns>
        [OperationContract(Action = "GetFolderId")]
        long GetFolderId(long communityGroupId);

        /// <summary>
        /// Returns the calendar id of a community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <returns>calendar id</returns>
        [OperationContract(Action = "GetCalendarId")]
        long GetCalendarId(long communityGroupId);

        /// <summary>
        /// Returns the forum id of a community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <returns>forum id</returns>
        [OperationContract(Action = "GetDiscussionBoardId")]
        long GetDiscussionBoardId(long communityGroupId);

        /// <summary>
        /// Returns the taxonomy id of a community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <returns>taxonomy id</returns>
        [OperationContract(Action = "GetTaxonomyId")]
        long GetTaxonomyId(long communityGroupId);

        /// <summary>
        /// This method adds a user to a community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <param name="userId">user id</param>
        [OperationContract(Action = "AddUser")]
        void AddUser(long communityGroupId, long userId);

        /// <summary>
        /// This method removes a user from a community group.
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <param name="userId">User id</param>
        [OperationContract(Action = "RemoveUser")]
        void RemoveUser(long communityGroupId, long userId);

        /// <summary>
        /// Returns the membership status of a user for a given group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <param name="userId">User Id</param>
        /// <returns>Membership Status</returns>
        [OperationContract(Action = "GetMemberStatus")]
        EkEnumeration.GroupMemberStatus GetMemberStatus(long communityGroupId, long userId);

        /// <summary>
        /// Sends an invitation to a user to join a private community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <param name="userId">User id</param>
        /// <returns>invitation id</returns>
        [OperationContract(Action = "InviteUser", Name = "InviteUser")]
        long Invite(long communityGroupId, long userId);

        /// <summary>
        /// Sends an invitation to a user to join a private community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <param name="email">email address of the user</param>
        /// <returns>invitation id</returns>
        [OperationContract(Action = "InviteEmail", Name = "InviteEmail")]
        long Invite(long communityGroupId, string email);
        
        /// <summary>
        /// Sends a request to join a community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <param name="userId">User id</param>
        [OperationContract(Action = "RequestJoin")]
        void RequestJoin(long communityGroupId, long userId);

        /// <summary>
        /// Accepts an invitation to join a community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <param name="userId">User id</param>
        [OperationContract(Action = "AcceptInvite")]
        void AcceptInvite(long communityGroupId, long userId);


        /// <summary>
        /// Declines an invitation to join a community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <param name="userId">User id</param>
        [OperationContract(Action = "DeclineInvite")]
        void DeclineInvite(long communityGroupId, long userId);

        /// <summary>
        /// This method returns a list of group admins for a given community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <returns></returns>
        [OperationContract(Action = "GetAdminList")]
        List<UserData> GetAdminList(long communityGroupId);

        /// <summary>
        /// Approves a user to join a private community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <param name="userId">User id</param>
        [OperationContract(Action = "ApproveJoin")]
        void ApproveJoin(long communityGroupId, long userId);

        /// <summary>
        /// Declines a user to join a private community group
        /// </summary>
        /// <param name="communityGroupId">Community group id</param>
        /// <param name="userId">User id</param>
        [OperationContract(Action = "DeclineJoin")]
        void DeclineJoin(long communityGroupId, long userId);
    }

    #endregion // ICommunityGroupManager
}
