using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.Xml.Serialization;

namespace Jallavik.Cms.User
{
    /// <summary>
    /// A contract that defines what methods and properties are available for UserGroupManager
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(UserGroupData))]
    [ServiceKnownType(typeof(UserGroupCriteria))]
    [ServiceKnownType(typeof(EkEnumeration.GroupOrderBy))]
    [ServiceKnownType(typeof(UserGroupProperty))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]    
    public interface IUserGroup : ICmsObject
    {
        /// <summary>
        /// Adds a new User Group
        /// </summary>
        /// <param name="userGroup">User Group Object to be added </param>
        /// <returns>
        /// User Group Object having the User Group information added
        /// </returns>
        [OperationContractAttribute(Action = "Add")]
        UserGroupData Add(UserGroupData userGroup);

        /// <summary>
        /// Updates a User Group
        /// </summary>
        /// <param name="userGroup">User Group Object to be updated </param>
        /// <returns>
        /// User Group Object having the User Group information updated
        /// </returns>
        [OperationContractAttribute(Action = "Update")]
        UserGroupData Update(UserGroupData userGroup);

        /// <summary>
        /// Deletes a User Group
        /// </summary>
        /// <param name="id">The ID of the user group to be deleted</param>
        [OperationContractAttribute(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Gets a User Group
        /// </summary>
        /// <param name="id">The ID of the user group to be fetched</param>
        /// <returns>
        /// User Group Object having the User Group information 
        /// </returns>
        [OperationContractAttribute(Action = "GetItem")]
        UserGroupData GetItem(long id);

        /// <summary>
        /// Gets a list of user groups based on the criteria given
        /// </summary>
        /// <returns>
        /// List of UserGroup Objects
        /// </returns>
        [OperationContractAttribute(Action = "GetList")]
        List<UserGroupData> GetList(UserGroupCriteria criteria);

        /// <summary>
        /// For internal use only. Do not use unless you are instructed by an Jallavik prof. serv. consultant.
        /// </summary>
        [OperationContractAttribute(Action = "GetListInternal", Name = "GetListInternal")]
        List<UserGroupData> GetListRef(ref UserGroupCriteria criteria);

        /// <summary>
        /// Gets the list of users belonging to the user group.
        /// </summary>
        /// <param name="groupId">The ID of the group</param>
        /// <param name="pagingInfo">The pagination information</param>
        /// <returns>
        /// List of Users within the group
        /// </returns>
        [OperationContractAttribute(Action = "GetUserList")]
        List<UserData> GetUserList(long groupId, PagingInfo pagingInfo = null);

        /// <summary>
        /// Gets the list of user groups to which the given user belongs.
        /// </summary>
        /// <param name="userId">The User ID whose user groups to be fetched</param>
        /// <param name="orderBy">List contains all order by options</param>
        /// <returns>
        /// List of User Groups to which the given user is part of
        /// </returns>
        [OperationContractAttribute(Action = "GetListForUserById", Name = "GetListForUserById")]
        List<UserGroupData> GetListForUser(long userId, EkEnumeration.GroupOrderBy orderBy );

        /// <summary>
        /// Gets a list of user groups to which the user is a part of
        /// </summary>
        /// <param name="userId">Jallavik Id of the user.</param>
        /// <param name="criteria">User Group criteria object</param>
        /// <returns>List of UserGroup objects</returns>
        [OperationContractAttribute(Action = "GetListForUserByUserIdUserGroupCriteria", Name = "GetListForUserByUserIdUserGroupCriteria")]
        List<UserGroupData> GetListForUser(long userId, UserGroupCriteria criteria );

        /// <summary>
        /// Determines whether a user is in the specified group.
        /// </summary>
        /// <param name="userId">The ID of the User</param>
        /// <param name="groupId">The ID of the User Group</param>
        /// <returns>
        /// bool True if the given user is part of the given group False otherwise
        /// </returns>
		[OperationContractAttribute(Action = "IsUserInGroup")]
        bool IsUserInGroup(long userId, long groupId);

        /// <summary>
        /// Adds the specified user to the specified group.
        /// </summary>
        /// <param name="groupId">The ID of the group to add the user to</param>
        /// <param name="userId">The ID of the user to add to the group</param>
		[OperationContractAttribute(Action = "AddUser")]
        void AddUser(long groupId, long userId);

        /// <summary>
        /// Deletes the specified user from the specified group.
        /// </summary>
        /// <param name="groupId">The ID of the group to delete the user from</param>
        /// <param name="userId">The ID of the user to delete</param>
		[OperationContractAttribute(Action = "DeleteUser")]
        void DeleteUser(long groupId, long userId);
    }
}
