namespace Jallavik.Cms.Settings
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.ServiceModel;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.Settings;

    #region IPermissionManager

    /// <summary>
    /// Contract for permission management
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(UserPermissionData))]
    [ServiceKnownType(typeof(PermissionCriteria))]
    public interface IPermissionManager : ICmsObject
    {
        /// <summary>
        /// Adds a new permission
        /// </summary>
        /// <param name="permissionData">object represents new permission</param>
        /// <returns>a UserPermissionData</returns>
        [OperationContract(Action = "Add")]
        UserPermissionData Add(UserPermissionData permissionData);

        /// <summary>
        /// Updates an existing permission
        /// </summary>
        /// <param name="permissionData">object represents permission to update</param>
        [OperationContract(Action = "Update")]
        UserPermissionData Update(UserPermissionData permissionData);

        /// <summary>
        /// Delete permission by id
        /// </summary>
        /// <param name="id">permission Id</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Retrieves permission by id
        /// </summary>
        /// <param name="id">permission Id</param>
        /// <returns>a UserPermissionData</returns>
        [OperationContract(Action = "GetItem")]
        UserPermissionData GetItem(long id);

        /// <summary>
        /// Gets permission by criteria
        /// </summary>
        /// <param name="criteria"> permission criteria</param>
        /// <returns>a list of UserPermissionData</returns>
        [OperationContract(Action = "GetList")]
        List<UserPermissionData> GetList(PermissionCriteria criteria);

        /// <summary>
        /// Same query as GetList, but the criteria comes back to the caller by ref. It has its own
        /// wire name because the C# name differs.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<UserPermissionData> GetListRef(ref PermissionCriteria criteria);
                
        /// <summary>
        /// Deletes permissions for a given user for a given item (folder or content).
        /// </summary>
        /// <param name="type">Specifies whether the item is folder or content. Required.</param>
        /// <param name="userId">Identifies the user for which the permissions are deleted. Required.</param>
        /// <param name="objectId">Identifies the folder or content in which the permissions are deleted. Required.</param>
        [OperationContract(Action = "DeletePermissionsForUser")]
        void DeletePermissionsForUser(ItemType type, long userId, long objectId);

        /// <summary>
        /// Deletes permissions provided to user groups for a given item (folder or content).
        /// </summary>
        /// <param name="type">Specifies whether the item is folder or content. Required.</param>
        /// <param name="groupId">Identifies the user group to which the permissions have to be deleted. Required.</param>
        /// <param name="objectId">Identifies the folder or content in which the permissions are deleted. Required.</param>
        [OperationContract(Action = "DeletePermissionForGroup")]
        void DeletePermissionForGroup(ItemType type, long groupId, long objectId);
        
        /// <summary>
        /// Retrieves user permissions for content with ID and language specififed.
        /// </summary>
        /// <param name="userid">The user for which we are retrieving the permissions.</param>
        /// <param name="contentid">The content.</param>
        /// <param name="languageId">The language of the content.</param>
        /// <returns>Returns a UserPermission object reflecting the user's permissions.</returns>
        [OperationContract(Action = "GetUserPermissionForContent", Name = "GetUserPermissionForContent")]
        UserPermissionData GetUserPermissionForContent(long userid, long contentid, int languageId);

        /// <summary>
        /// Retrieves user permissions for folder with ID and language specififed.
        /// </summary>
        /// <param name="userid">The user for which we are retrieving the permissions.</param>
        /// <param name="folderid">The folder.</param>
        /// <param name="languageId">The language of the folder.</param>
        /// <returns>Returns a UserPermission object reflecting the user's permissions.</returns>
        [OperationContract(Action = "GetUserPermissionForFolder", Name = "GetUserPermissionForFolder")]
        UserPermissionData GetUserPermissionForFolder(long userid, long folderid, int languageId);

        /// <summary>
        /// Retrieves user permissions for content with ID and language specififed for logged in user.
        /// </summary>        
        /// <param name="contentid">The content.</param>
        /// <param name="languageId">The language of the content.</param>
        /// <returns>Returns a UserPermission object reflecting the user's permissions.</returns>
        [OperationContract(Action = "GetLoggedInUserPermissionForContent", Name = "GetLoggedInUserPermissionForContent")]
        UserPermissionData GetUserPermissionForContent(long contentid, int languageId);

        /// <summary>
        /// Retrieves user permissions for folder with ID and language specififed for logged in user.
        /// </summary>        
        /// <param name="folderid">The folder.</param>
        /// <param name="languageId">The language of the folder.</param>
        /// <returns>Returns a UserPermission object reflecting the user's permissions.</returns>
        [OperationContract(Action = "GetLoggedInUserPermissionForFolder", Name = "GetLoggedInUserPermissionForFolder")]
        UserPermissionData GetUserPermissionForFolder(long folderid, int languageId);

        /// <summary>
        /// Verifies if permission has been granted for the requested permission.
        /// </summary>
        /// <param name="request">The permission request to verify.</param>
        /// <returns>True if allowed; false otherwise</returns>
        [OperationContract(Action = "IsAllowed")]
        bool IsAllowed(PermissionRequest request);

        /// <summary>
        /// Takes no arguments, so the answer depends on the user tied to the current request or
        /// session.
        /// </summary>
        [OperationContract(Action = "IsLoggedInUserAdmin")]
        bool IsLoggedInUserAdmin();
    }

    /// <summary>
    /// Enumerates the Permission Properties
    /// </summary>
    public enum PermissionProperty
    {
        /// <summary>
        /// Keys for filtering permission criteria. Add members only at the end to keep existing
        /// ordinal values.
        /// </summary>
        Id,
        FolderId,
        ContentId,
        LanguageId,
        UserId,
        UserGroupId,
        IsReadOnly,
        CanAdd,
        CanEdit,
        CanDelete,
        CanRestore,
        IsReadOnlyLib,
        CanAddToImageLib,
        CanAddToFileLib,
        CanAddToHyperlinkLib,
        CanAddFolders,
        CanEditFolders,
        CanDeleteFolders,
        CanEditProperties,
        CanEditApprovals,
        CanEditQLinks,
        CanTraverseFolders,
        CanOverwriteLib,
        // Other names callers use for the same properties.
        Add = CanAdd,
        Edit = CanEdit,
        Delete = CanDelete,
        GroupId = UserGroupId,
        // The content item a permission row belongs to, as the content manager filters it.
        ParentId = ContentId
    }

    /// <summary>
    /// Content is 0 and Folder is 1. Callers may send these values, so keep the order.
    /// </summary>
    public enum ItemType
    {
        Content,
        Folder
    }
    #endregion
}
