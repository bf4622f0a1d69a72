using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Activity;


namespace Jallavik.Cms.Community
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// This service is used to manage community groups.
    /// </summary>
    public interface ICommunityGroup : ICmsObject
    {
        /// <summary>
        /// This method adds association between a Jallavik object and a community group.
        /// </summary>
        /// <param name="groupId">Group to which the Jallavik object needs to be added.</param>
        /// <param name="objectId">Jallavik Object Id</param>
        /// <param name="objectType">Jallavik Object Type</param>
        void AddGroupObject(long groupId, long objectId, int objectType);

        /// <summary>
        /// This method creates a new group
        /// </summary>
        /// <param name="group">Community Group object</param>
        /// <returns>Returns the id of the newly created group</returns>
        long CreateGroup(CommunityGroupData group);

        /// <summary>
        /// Deletes a community group
        /// </summary>
        /// <param name="groupId">Group that needs to be deleted.</param>
        void DeleteGroup(long groupId);

        /// <summary>
        /// This method returns a list of all groups assigned to a content/library item/newslettter.
        /// Use this function to get a list of all folder to which a content/library item/newsletter is assigned.
        /// </summary>
        /// <param name="request">FolderRequest parameter</param>
        /// <returns>List of groups assigned to a content/library item/newsletter,</returns>
        List<CommunityGroupData> GetAllAssignedGroup(ref CommunityGroupObjectRequest request);

        /// <summary>
        /// This method lists all the groups available to join for a user
        /// </summary>
        /// <param name="request">DirectoryRequest</param>
        /// <returns>A List of groups that can be joined by the user</returns>
        List<CommunityGroupData> GetAllDirectoryGroup(ref DirectoryRequest request);

        /// <summary>
        /// This method lists all available groups. 
        /// </summary>
        /// <param name="request">CommunityGroupRequest</param>
        /// <returns>A List of CommunityGroupData objects</returns>
        List<CommunityGroupData> GetAllGroups(ref CommunityGroupRequest request);

        /// <summary>
        /// Gets a list of all users who are members of a community group
        /// </summary>
        /// <param name="request">Community group request</param>
        /// <returns></returns>
        List<DirectoryUserData> GetAllGroupUsers(ref CommunityGroupObjectRequest request);

        /// <summary>
        /// This method returns a list of all non-group users - users that are not members of a community group
        /// </summary>
        /// <param name="request"></param>
        /// <returns></returns>
        List<DirectoryUserData> GetAllNonGroupUsers(ref CommunityGroupObjectRequest request);

        /// <summary>
        /// This method returns a list of all groups a content/library item/newletter is not assigned to.
        /// Use this function to get a list of folders to which the content/library item/newletter can be assigned to.
        /// </summary>
        /// <param name="request">CommunityGroupObjectRequest param</param>
        /// <returns>List of groups</returns>
        List<CommunityGroupData> GetAllUnassignedGroup(ref CommunityGroupObjectRequest request);

        /// <summary>
        /// GetCommunityGroupBlog
        /// </summary>
        /// <param name="groupId">Community group id</param>
        /// <returns>The blog id</returns>
        long GetCommunityGroupBlog(long groupId);

        /// <summary>
        /// Returns the discussion board id of a community group
        /// </summary>
        /// <param name="groupId">community group id</param>
        /// <returns>discussion board id</returns>
        long GetCommunityGroupBoard(long groupId);

        /// <summary>
        /// Returns the id of the folder associated with a community group
        /// </summary>
        /// <param name="groupId">Community group id</param>
        /// <returns>Folder id</returns>
        long GetFolderIdForCommunityGroup(long groupId);

        /// <summary>
        /// Returns a community group object
        /// </summary>
        /// <param name="groupId">Community group id</param>
        /// <returns>Community group object</returns>
        CommunityGroupData GetGroup(long groupId);

        /// <summary>
        /// Returns the group admin for a given group
        /// </summary>
        /// <param name="groupId">Community group id</param>
        /// <returns>Returns community group admin</returns>
        DirectoryUserData GetGroupAdmin(long groupId);

        /// <summary>
        /// Returns the membership status of a user for a given group
        /// </summary>
        /// <param name="groupId">Community group id</param>
        /// <param name="userId">User id</param>
        /// <returns>Membership Status</returns>
        EkEnumeration.GroupMemberStatus GetGroupMemberStatus(long groupId, long userId);

        /// <summary>
        /// This method returns a list of community groups corresponding to the comma separated group id list.
        /// </summary>
        /// <param name="groupIdList">Comma separated string of community groups.</param>
        /// <returns>List of community group objects.</returns>
        List<CommunityGroupData> GetGroups(string groupIdList);

        /// <summary>
        /// This method lists all available groups. 
        /// </summary>
        /// <param name="request">PageRequestData</param>
        /// <returns>List of CommunityGroupData</returns>
        List<CommunityGroupData> GetPopularGroups(ref PageRequestData request);

        /// <summary>
        /// Determines if the given user is the group administrator
        /// </summary>
        /// <param name="groupId">Community Group ID</param>
        /// <param name="userId">User Id</param>
        /// <returns></returns>
        bool IsGroupAdmin(long groupId, long userId);

        /// <summary>
        /// Determines if a user is part of a community group as a member or an admin.
        /// </summary>
        /// <param name="userId">User id</param>
        /// <param name="groupId">Community group id</param>
        /// <returns>Return true if the user is part of the community group; else false.</returns>
        bool IsGroupUser(long groupId, long userId);

        /// <summary>
        /// Determines if a user can view a community group
        /// </summary>
        /// <param name="userId">User id</param>
        /// <param name="groupId">Community group id</param>
        /// <returns>Return true if the user can view the community group; else false.</returns>
        bool CanViewGroup(long groupId, long userId);

        /// <summary>
        /// This method returns a list of subfolders for a given folder including advanced information on each folder.
        /// </summary>
        /// <param name="request">DirectoryGroupRequest</param>
        /// <returns>DirectoryAdvancedGroupData</returns>
        DirectoryAdvancedGroupData LoadDirectory(ref DirectoryGroupRequest request);

        /// <summary>
        /// This method saves the updated details of a community group.
        /// </summary>
        /// <param name="group">CommunityGroupData object</param>
        void UpdateGroup(CommunityGroupData group);

		/// <summary>
        /// This method retrieves a collection of community groups
        /// </summary>
		/// <param name="criteria">Criteria to filter, page, and sort by.</param>
		/// <returns></returns>
        List<CommunityGroupData> GetList(Criteria<CommunityGroupProperty> criteria);

		/// <summary>
        /// This method Creates forum for the community group. It uses the given owner type and owner id to create the forum
		/// </summary>
		/// <param name="ownerType">As of 9.0, this should be "Workspace.Discussions"</param>
		/// <param name="ownerId">"Forum to that belong to the community group.</param>
        void CreateCommunityGroupForum(Jallavik.Cms.Common.EkEnumeration.WorkSpace ownerType, long ownerId);

		/// <summary>
        /// This method checks whether the community group with the given owner type and owner id exist or not
        /// Return 0 if not exists
		/// </summary>
		/// <param name="ownerType">As of 9.0, this should be "Workspace.Discussions"</param>
		/// <param name="ownerId">"Forum to that belong to the community group.</param>
        long DoesCommunityGroupForumExists(Jallavik.Cms.Common.EkEnumeration.WorkSpace ownerType, long ownerId);

        /// <summary>
        /// This method returns the group id for the group that a particular activity contains.
        /// </summary>
        /// <param name="activityData"></param>
        /// <returns></returns>
        long GetGroupIdForActivity(ActivityData activityData);

    }
}
