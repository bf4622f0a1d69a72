/*
 * Manages permission records for content and folders: it validates and stores permission entries,
 * deletes them by id or by a user or group plus one object, lists them through a data-access
 * object built on first use, and builds effective-permission objects for the current user or for
 * another user. Add and Update go through the Content object, while Delete, GetList and the two
 * targeted deletes go through the data-access object. After Update and after each delete, each
 * strategy in the list returned for "Permission" is notified in list order. The
 * effective-permission lookups read a hashtable of named flags from Site.GetPermissions and fill
 * the result field by field, with missing keys read as false.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Jallavik.Cms;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

using Jallavik.Cms.BusinessObjects.Settings.DataIO;

namespace Jallavik.Cms.BusinessObjects.Settings
{
    /// <summary>
    /// Holds per-request state: the data-access object, the user manager and the strategy list are
    /// cached in fields after first use, so one instance keeps working with the RequestInformation
    /// it had when each of them was first built.
    /// </summary>
    public class PermissionManager : CmsBusinessObject, IPermissionManager, Jallavik.Cms.ICmsObject
    {

        #region Private Properties

        /// <summary>
        /// Stays null until PermissionManagerDal is first read, then is reused for the life of this
        /// object.
        /// </summary>
        private Jallavik.Cms.BusinessObjects.Settings.DataIO.PermissionManagerDal _permissionManagerDal = null;
        /// <summary>
        /// Filled on the first read of UserManager.
        /// </summary>
        private Jallavik.Cms.User.IUser _userManager = null;

        #endregion Private Properties

        #region Constructor

        public PermissionManager()
            : base()
        {
        }

        public PermissionManager(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion Constructor

        #region Managers

        private Jallavik.Cms.User.IUser UserManager
        {
            get
            {
                // The ?? assignment builds the user object from the current RequestInformation
                // once and returns the cached one on every later read.
                return _userManager ?? (_userManager = ObjectFactory.GetUser(RequestInformation));
            }
        }

        #endregion

        #region Private Methods

        private Jallavik.Cms.BusinessObjects.Settings.DataIO.PermissionManagerDal PermissionManagerDal
        {
            get
            {
                if (_permissionManagerDal == null)
                {
                    // RequestInformation is checked only when the data-access object is first
                    // built; without it the object cannot be created, so InvalidObjectException is
                    // thrown instead.
                    if (this.RequestInformation == null)
                        throw new Jallavik.Cms.Common.InvalidObjectException("RequestInformation property must be set before using class.");
                    _permissionManagerDal = new Jallavik.Cms.BusinessObjects.Settings.DataIO.PermissionManagerDal(RequestInformation);
                }
                return _permissionManagerDal;
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Checks the object and its folder id, then stores it through Content.AddPermission and
        /// returns the same instance that was passed in; unlike Update, no strategy is notified
        /// here.
        /// </summary>
        public UserPermissionData Add(UserPermissionData permissionData)
        {
            Log.WriteStartMethod();

            try
            {
                ValidateDataObject<PermissionData>(permissionData);
                // Negative folder ids pass without a lookup; see ValidateFolderId.
                ValidateFolderId(permissionData.FolderId);
                Content.AddPermission(permissionData);

                return permissionData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Uses the same validation as Add; strategies are notified only after
        /// Content.UpdatePermission returns, so an update that throws reaches no strategy.
        /// </summary>
        public UserPermissionData Update(UserPermissionData permissionData)
        {
            Log.WriteStartMethod();

            try
            {
                // Validate
                ValidateDataObject<PermissionData>(permissionData);
                ValidateFolderId(permissionData.FolderId);

                // Persist
                Content.UpdatePermission(permissionData);
                OnAfterUpdatePermission(permissionData);

                return permissionData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Removes one permission by its id, then notifies strategies with an object that carries
        /// only that id.
        /// </summary>
        public void Delete(long id)
        {
            Log.WriteStartMethod();

            try
            {
                PermissionManagerDal.Delete(id);
                OnAfterDeletePermission(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Finds the permission that matches a user plus either a content item or a folder, and
        /// deletes it through the data-access object.
        /// </summary>
        public void DeletePermissionsForUser(ItemType type, long userId, long objectId)
        {
            Log.WriteStartMethod();

            try
            {
                PermissionCriteria permissionCriteria = new PermissionCriteria();
                permissionCriteria.AddFilter(PermissionProperty.UserId, CriteriaFilterOperator.EqualTo, userId);

                // Only ItemType.Content selects the content filter; every other item type treats
                // objectId as a folder id.
                if (type == ItemType.Content)
                {
                    permissionCriteria.AddFilter(PermissionProperty.ContentId, CriteriaFilterOperator.EqualTo, objectId);
                }
                else
                {
                    permissionCriteria.AddFilter(PermissionProperty.FolderId, CriteriaFilterOperator.EqualTo, objectId);
                }

                // An empty list returns without deleting anything. Only the first match is
                // removed, even if the filters match more than one row.
                var permissionList = GetList(permissionCriteria);
                if (permissionList == null || permissionList.Count == 0)
                {
                    return;
                }
                UserPermissionData permissionData = permissionList[0];
                PermissionManagerDal.Delete(permissionData.Id);
                OnAfterDeletePermission(permissionData.Id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Same flow as DeletePermissionsForUser, but the first filter is on GroupId instead of
        /// UserId.
        /// </summary>
        public void DeletePermissionForGroup(ItemType type, long groupId, long objectId)
        {
            Log.WriteStartMethod();

            try
            {
                PermissionCriteria permissionCriteria = new PermissionCriteria();
                permissionCriteria.AddFilter(PermissionProperty.GroupId, CriteriaFilterOperator.EqualTo, groupId);

                if (type == ItemType.Content)
                {
                    permissionCriteria.AddFilter(PermissionProperty.ContentId, CriteriaFilterOperator.EqualTo, objectId);
                }
                else
                {
                    permissionCriteria.AddFilter(PermissionProperty.FolderId, CriteriaFilterOperator.EqualTo, objectId);
                }

                // As with users, only the first matching permission is deleted, and an empty
                // result returns without any delete.
                var permissionList = GetList(permissionCriteria);
                if (permissionList == null || permissionList.Count == 0)
                {
                    return;
                }
                UserPermissionData permissionData = permissionList[0];
                PermissionManagerDal.Delete(permissionData.Id);
                OnAfterDeletePermission(permissionData.Id);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Wraps the base class IsAdmin check with start and end logging.
        /// </summary>
        public bool IsLoggedInUserAdmin()
        {
            Log.WriteStartMethod();

            try
            {
                return IsAdmin();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Looks up by Id through GetList and returns the first match, or null when the list is
        /// empty.
        /// </summary>
        public UserPermissionData GetItem(long id)
        {
            Log.WriteStartMethod();

            try
            {

                PermissionCriteria permissionCriteria = new PermissionCriteria();
                permissionCriteria.AddFilter(PermissionProperty.Id, CriteriaFilterOperator.EqualTo, id);

                var permissionList = GetList(permissionCriteria);
                if (permissionList.Count > 0)
                {
                    return permissionList[0];
                }
                return null;
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Passes the criteria straight to the data-access object; the results are returned without
        /// further processing.
        /// </summary>
        public List<UserPermissionData> GetList(PermissionCriteria criteria)
        {
            Log.WriteStartMethod();

            try
            {
                return PermissionManagerDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Explicit interface member; the ref criteria is handed to GetList and never reassigned,
        /// so the caller's reference comes back unchanged.
        /// </summary>
        List<UserPermissionData> IPermissionManager.GetListRef(ref PermissionCriteria criteria)
        {
            return GetList(criteria);
        }       
        /// <summary>
        /// The type string selects the branch in GetUserPermission: "content" fills ContentId, and
        /// any other string is handled as a folder and fills FolderId.
        /// </summary>
        public UserPermissionData GetUserPermissionForContent(long userid, long contentid, int languageId)
        {
            Log.WriteStartMethod();

            try
            {
                return GetUserPermission(userid, contentid, languageId, "content"); 
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        /// <summary>
        /// Without a user id, the result describes the user of the current request.
        /// </summary>
        public UserPermissionData GetUserPermissionForContent(long contentid, int languageId)
        {
            Log.WriteStartMethod();

            try
            {
                return GetUserPermission(contentid, languageId, "content"); 
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        public UserPermissionData GetUserPermissionForFolder(long userid, long folderid, int languageId)
        {
            Log.WriteStartMethod();

            try
            {
                return GetUserPermission(userid, folderid, languageId, "folder");
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        public UserPermissionData GetUserPermissionForFolder(long folderid, int languageId)
        {
            Log.WriteStartMethod();
            try
            {
                return GetUserPermission(folderid, languageId, "folder"); 
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        /// <summary>
        /// Delegates to Content.IsAllowed with the request's content language, the item type in its
        /// ToString form and the name of the request type value; Enum.GetName returns null for a
        /// value that is not defined in PermissionRequestType.
        /// </summary>
        public bool IsAllowed(PermissionRequest request)
        {
            Log.WriteStartMethod();

            try
            {
                return (Content.IsAllowed(request.ItemId, RequestInformation.ContentLanguage, request.ItemType.ToString(), Enum.GetName(typeof(PermissionRequestType), request.RequestType), 0));
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        #region Strategy

        List<Jallavik.Cms.Extensibility.PermissionStrategy> _PermissionStrategyList = null;

        /// <summary>
        /// Loaded once from the object factory under the name "Permission" and cached, so every
        /// later notification from this instance reuses the same list.
        /// </summary>
        protected List<Jallavik.Cms.Extensibility.PermissionStrategy> PermissionStrategyList
        {
            get
            {
                if (_PermissionStrategyList == null)
                {
                    _PermissionStrategyList = Jallavik.Cms.ObjectFactory.GetStrategyList<Jallavik.Cms.Extensibility.PermissionStrategy>("Permission");
                }
                return _PermissionStrategyList;
            }
        }

        /// <summary>
        /// Each strategy gets its own CmsEventArgs and its own new PermissionData in which only Id
        /// is set.
        /// </summary>
        protected void OnAfterDeletePermission(long id)
        {
            foreach (Jallavik.Cms.Extensibility.PermissionStrategy item in PermissionStrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(id, this.RequestInformation);
                item.OnAfterDeletePermissionData(new PermissionData()
                {
                    Id = id
                }, cmsEventArgs);
            }
        }
        /// <summary>
        /// Every strategy receives the same PermissionData instance that was saved, so a change one
        /// strategy makes to it is visible to the next strategy and to Update's caller.
        /// </summary>
        protected void OnAfterUpdatePermission(PermissionData Permission)
        {
            foreach (Jallavik.Cms.Extensibility.PermissionStrategy item in PermissionStrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs cmsEventArgs = new Jallavik.Cms.Extensibility.CmsEventArgs(Permission.Id, this.RequestInformation);
                item.OnAfterUpdatePermissionData(Permission, cmsEventArgs);
            }
        }
        #endregion

        #endregion Public Methods
        /// <summary>
        /// Builds the effective permissions of the request's own user for one object; the item is
        /// fetched with GetItem(objectId, false), and CanView is true exactly when that fetch
        /// returns an item.
        /// </summary>
        private UserPermissionData GetUserPermission(long objectId, int languageId, string type)
        {
            UserPermissionData permissionData = null;
            Hashtable hashtable = null;
            try
            {
                permissionData = new UserPermissionData();
                // Requests from the internal admin id skip the lookup and get an object whose flags are
                // all false.
                if (RequestInformation.UserId != EkConstants.InternalAdmin)
                {
                    // The hashtable maps flag names to stored values; ReadPermission turns each of
                    // them into a bool below.
                    hashtable = this.Site.GetPermissions(objectId, languageId, type);
                    if (type == "content")
                    {
                        ContentData contentData = ObjectFactory.GetContent(RequestInformation).GetItem(objectId, false);
                        permissionData.ContentId = objectId;
                        // A missing item gives IsPrivateContent false and CanView false, while the
                        // other flags are still read from the hashtable.
                        permissionData.IsPrivateContent = (contentData != null ? contentData.IsPrivate : false);
                        permissionData.CanView = (contentData == null ? false : true);
                    }
                    else
                    {
                        FolderData fldrData = ObjectFactory.GetFolder(RequestInformation).GetItem(objectId, false);
                        permissionData.IsPrivateContent = (fldrData != null ? fldrData.PrivateContent : false);
                        permissionData.FolderId = objectId;
                        permissionData.CanView = (fldrData == null ? false : true);
                    }
                    // The identity fields come from the current request and the user manager, not
                    // from a lookup of a user record.
                    permissionData.UserId = RequestInformation.UserId;
                    permissionData.IsAdmin = IsAdmin();
                    permissionData.IsLoggedIn = UserManager.IsCmsLoggedIn;
                    permissionData.IsMembershipUser = UserManager.IsMembershipUser;
                    permissionData.UserName = RequestInformation.LoggedInUsername;
                    permissionData.IsReadOnly = ReadPermission(hashtable, "ReadOnly");
                    permissionData.CanAdd = ReadPermission(hashtable, "Add");
                    permissionData.CanEdit = ReadPermission(hashtable, "Edit");
                    permissionData.CanDelete = ReadPermission(hashtable, "Delete");
                    permissionData.CanRestore = ReadPermission(hashtable, "Restore");
                    permissionData.IsReadOnlyLib = ReadPermission(hashtable, "ReadOnlyLib");
                    permissionData.CanAddToHyperlinkLib = ReadPermission(hashtable, "AddToHyperlinkLib");
                    permissionData.CanAddToQuicklinkLib = ReadPermission(hashtable, "AddToQuicklinkLib");
                    permissionData.CanAddToImageLib = ReadPermission(hashtable, "AddToImageLib");
                    permissionData.CanAddToFileLib = ReadPermission(hashtable, "AddToFileLib");
                    permissionData.CanOverwriteLib = ReadPermission(hashtable, "OverwriteLib");
                    permissionData.CanAddFolders = ReadPermission(hashtable, "AddFolders");
                    permissionData.CanEditFolders = ReadPermission(hashtable, "EditFolders");
                    permissionData.CanDeleteFolders = ReadPermission(hashtable, "DeleteFolders");
                    permissionData.IsCollections = ReadPermission(hashtable, "Collections");
                    permissionData.CanEditApprovals = ReadPermission(hashtable, "EditApprovals");
                    permissionData.CanTraverseFolders = ReadPermission(hashtable, "TransverseFolder");
                    permissionData.CanCreateTask = ReadPermission(hashtable, "CreateTask");
                    permissionData.CanDestructTask = ReadPermission(hashtable, "DestructTask");
                    permissionData.CanRedirectTask = ReadPermission(hashtable, "RedirectTask");
                }
                return permissionData;
            }
            catch (Exception ex)
            {
                throw ex;
            }


        }

        /// <summary>
        /// Builds effective permissions for any user. Example: userId 0 returns an all-false object
        /// without any lookup; a userId equal to the request's user takes identity fields from the
        /// current session; any other positive id loads that user's record.
        /// </summary>
        private UserPermissionData GetUserPermission(long userId, long objectId, int languageId, string type)
        {
            UserPermissionData permissionData = null;
            Hashtable hashtable = null;
            // Saved at entry so the finally block can put back the request's UserId and CallerId
            // after they are changed for the lookup.
            long callerId = RequestInformation.UserId;
            long originalCallerId = RequestInformation.CallerId;
            try
            {
                permissionData = new UserPermissionData();
                // Both the internal admin id and any id of zero or less skip the lookup, so the caller gets an
                // object whose flags are all false and whose ids are unset.
                if (userId != EkConstants.InternalAdmin && userId > 0)
                {
                    Microsoft.VisualBasic.Collection permissionCollection = new Microsoft.VisualBasic.Collection();
                    hashtable = this.Site.GetPermissions(userId, objectId, languageId, type, ref permissionCollection);
                    // Through these request variables the target user's id is assigned to UserId
                    // and CallerId before the content or folder lookup below.
                    Jallavik.Cms.Common.EkRequestInformation requestInfo = RequestInformation;
                    Jallavik.Cms.Common.EkRequestInformation callerRequest = requestInfo;
                    Jallavik.Cms.Common.EkRequestInformation userRequest = requestInfo;
                    long effectiveUserId = (userId != RequestInformation.UserId) ? userId : RequestInformation.UserId;
                    long newUserId = effectiveUserId;
                    userRequest.UserId = effectiveUserId;
                    callerRequest.CallerId = newUserId;
                    if (type == "content")
                    {
                        ContentData contentData = ObjectFactory.GetContent(requestInfo).GetItem(objectId, false);
                        permissionData.ContentId = objectId;
                        permissionData.IsPrivateContent = (contentData != null && contentData.IsPrivate);
                        permissionData.CanView = (contentData == null ? false : true);
                    }
                    else
                    {
                        FolderData fldrData = ObjectFactory.GetFolder(requestInfo).GetItem(objectId, false);
                        permissionData.IsPrivateContent = (fldrData != null && fldrData.PrivateContent);
                        permissionData.FolderId = objectId;
                        permissionData.CanView = (fldrData == null ? false : true);
                    }

                    // Compares against the id saved at entry, because the request's UserId may
                    // already hold the target id at this point.
                    if (userId != callerId)
                    {
                        UserData uData = UserManager.GetItem(userId);
                        // An unknown user leaves the identity fields unset, but the permission
                        // flags below are still read.
                        if (uData != null)
                        {
                            permissionData.UserId = userId;
                            permissionData.IsAdmin = IsUserAdmin(userId);
                            // IsLoggedIn is set to false for any user other than the caller.
                            permissionData.IsLoggedIn = false;
                            permissionData.IsMembershipUser = uData.IsMemberShip;
                            permissionData.UserName = uData.Username;
                        }
                    }
                    else
                    {
                        permissionData.UserId = userId;
                        permissionData.IsAdmin = IsAdmin();
                        permissionData.IsLoggedIn = UserManager.IsCmsLoggedIn;
                        permissionData.IsMembershipUser = UserManager.IsMembershipUser;
                        permissionData.UserName = RequestInformation.LoggedInUsername;
                    }
                    permissionData.IsReadOnly = ReadPermission(hashtable, "ReadOnly");
                    permissionData.CanAdd = ReadPermission(hashtable, "Add");
                    permissionData.CanEdit = ReadPermission(hashtable, "Edit");
                    permissionData.CanDelete = ReadPermission(hashtable, "Delete");
                    permissionData.CanRestore = ReadPermission(hashtable, "Restore");
                    permissionData.IsReadOnlyLib = ReadPermission(hashtable, "ReadOnlyLib");
                    permissionData.CanAddToHyperlinkLib = ReadPermission(hashtable, "AddToHyperlinkLib");
                    permissionData.CanAddToQuicklinkLib = ReadPermission(hashtable, "AddToQuicklinkLib");
                    permissionData.CanAddToImageLib = ReadPermission(hashtable, "AddToImageLib");
                    permissionData.CanAddToFileLib = ReadPermission(hashtable, "AddToFileLib");
                    permissionData.CanOverwriteLib = ReadPermission(hashtable, "OverwriteLib");
                    permissionData.CanAddFolders = ReadPermission(hashtable, "AddFolders");
                    permissionData.CanEditFolders = ReadPermission(hashtable, "EditFolders");
                    permissionData.CanDeleteFolders = ReadPermission(hashtable, "DeleteFolders");
                    permissionData.IsCollections = ReadPermission(hashtable, "Collections");
                    permissionData.CanEditApprovals = ReadPermission(hashtable, "EditApprovals");
                    permissionData.CanTraverseFolders = ReadPermission(hashtable, "TransverseFolder");
                    permissionData.CanCreateTask = ReadPermission(hashtable, "CreateTask");
                    permissionData.CanDestructTask = ReadPermission(hashtable, "DestructTask");
                    permissionData.CanRedirectTask = ReadPermission(hashtable, "RedirectTask");
                }
                return permissionData;
            }
            catch (Exception exc)
            {
                throw exc;
            }
            finally
            {
                // Runs on every exit, including exceptions, so the request's UserId and CallerId
                // get back the values they had at entry.
                RequestInformation.UserId = callerId;
                RequestInformation.CallerId = originalCallerId;
            }
        }

        /// <summary>
        /// A key that is not in the table reads as false; otherwise EkFunctions.ReadDbBool converts
        /// the stored value.
        /// </summary>
        private bool ReadPermission(Hashtable userPermission, string key)
        {
            bool value = false;

            if (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(userPermission, key))
            {
                value = Jallavik.Cms.Common.EkFunctions.ReadDbBool(userPermission[key]);
            }
            return value;
        }


        /// <summary>
        /// Only ids of zero or more are checked. For example, -1 passes without a lookup, while 0
        /// or 17 must be found by Content.GetFolderById, or a CmsException is thrown with the
        /// message GetMessage returns for "invalid folder id".
        /// </summary>
        private void ValidateFolderId(long folderId)
        {
            if (folderId >= 0 && this.Content.GetFolderById(folderId) == null)
            {
                throw new CmsException(GetMessage("invalid folder id"));
            }
        }

        private bool IsUserAdmin(long userId)
        {
            // Checks the "IsAdmin" right of the given user id through the base class IsAllowed, so
            // it can be used for users other than the caller.
            return base.IsAllowed(userId, 0, "users", "IsAdmin", -1L);
        }
    }
}
