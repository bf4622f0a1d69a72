using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.User;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.Framework.User
{
    /// <summary>
    /// This class is used for managing user groups.
    /// </summary>
    /// <example> 
    /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="UserGroupMethods" lang="cs" />
    /// </example>   
    public class UserGroupManager : CmsApi<UserGroupManager> 
    {
        IUserGroup _userGroupService;

        /// <summary>
        /// Constructor that sets the account to the currently logged in user's context.
        /// </summary>    
        public UserGroupManager() 
        {
        }

        /// <summary>
        /// Constructor allows account to be configured.
        /// </summary>    
        public UserGroupManager(ApiAccessMode mode) : base(mode)
        {
        }

        /// <summary>
        /// Gets or sets the service object.
        /// </summary>
        protected IUserGroup UserGroupService
        {
            get
            {
                return _userGroupService ?? (_userGroupService = ObjectFactory.GetUserGroup(RequestInformation));
            }
        }

        /// <summary>
        /// Adds a user group via the Jallavik API.
        /// </summary>
        /// <param name="userGroup">The user group to be added.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="AddUserGroup" lang="cs" />
        /// </example>        
        public UserGroupData Add(UserGroupData userGroup)
        {
            try
            {
                return UserGroupService.Add(userGroup);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        
        /// <summary>
        /// Updates a user group via the Jallavik API.
        /// </summary>
        /// <param name="userGroup">The user data to be saved.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="UpdateUserGroup" lang="cs" />
        /// </example>
        public UserGroupData Update(UserGroupData userGroup)
        {
            try
            {
                return UserGroupService.Update(userGroup);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a user group.
        /// </summary>
        /// <param name="id">The user group id.</param>
        /// <example> 
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="DeleteUserGroup" lang="cs" />
        /// </example>
        public void Delete(long id)
        {
            try
            {
                UserGroupService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        
        /// <summary>
        /// Adds user to a user group.
        /// </summary>
        /// <param name="groupId">The id of the group to add the user to.</param>
        /// <param name="userId">The id of the user to be added.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="AddUser" lang="cs" />
        /// </example>
        public void AddUser(long groupId, long userId)
        {
            try
            {
                UserGroupService.AddUser(groupId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a user from a user group.
        /// </summary>
        /// <param name="groupId">The id of the group to delete the user from.</param>
        /// <param name="userId">The id of the user to be deleted.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="DeleteUser" lang="cs" />
        /// </example>
        public void DeleteUser(long groupId, long userId)
        {
            try
            {
                UserGroupService.DeleteUser(groupId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        
        /// <summary>
        /// Gets a user group's information.
        /// </summary>
        /// <param name="id">The user group id.</param>
        /// <returns>The user group with the same ID provided.</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="GetUserGroupByID" lang="cs" />
        /// </example>
        public UserGroupData GetItem(long id)
        {
            try
            {
                return UserGroupService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Retrieves a list of User Group objects based on the criteria provided.
        /// </summary>
        /// <param name="criteria"></param>
        /// <remarks>
        /// In most cases, this method should be used instead of the similarly named method in the Jallavik.Cms.MessageAPI class because this method is service-enabled and manages its own
        /// settings.
        /// </remarks>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="GetUserGroups" lang="cs" />
        /// </example>
        public List<UserGroupData> GetList(UserGroupCriteria criteria)
        {
            try
            {
                return UserGroupService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Indicates whether or not the user is assigned to the group.
        /// </summary>
        /// <param name="userId">The user id.</param>
        /// <param name="groupId">The group id.</param>
        /// <returns>True if the user belongs to the group</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="IsUserInGroup" lang="cs" />
        /// </example>
        public bool IsUserInGroup(long userId, long groupId)
        {
            try
            {
                return UserGroupService.IsUserInGroup(userId, groupId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets all the groups a user belongs to.
        /// </summary>
        /// <param name="userId">The user's id.</param>
        /// <param name="orderBy">The user property to order by.</param>
        /// <returns>A group data list of all the groups the user in assigned to.</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="GetAllUserGroups" lang="cs" />
        /// </example>
        public List<UserGroupData> GetListForUser(long userId, EkEnumeration.GroupOrderBy orderBy)
        {
            try
            {
                return UserGroupService.GetListForUser(userId, orderBy);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets all the groups a user belongs to.
        /// </summary>
        /// <param name="userId">The user's id.</param>
        /// <param name="criteria">User group criteria for filtering</param>
        /// <returns>A group data list of all the groups the user in assigned to.</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="GetUserGroups" lang="cs" />
        /// </example>
        public List<UserGroupData> GetListForUser(long userId, UserGroupCriteria criteria)
        {
            try
            {
                return UserGroupService.GetListForUser(userId, criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Gets all the users assigned to a group.
        /// </summary>
        /// <param name="groupId">The group's id.</param>
        /// <param name="pagingInfo">Determines the page size and which page to start at.</param>
        /// <returns>A user list of users assigned to the group.</returns>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Users/UserGroup.cs" region="GetUsersInGroup" lang="cs" />
        /// </example>
        public List<UserData> GetUserList(long groupId, PagingInfo pagingInfo = null)
        {
            try
            {
                return UserGroupService.GetUserList(groupId, pagingInfo);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
