/*
 * Exposes CRUD and permission queries for user and group permissions by passing each call through
 * to an IPermissionManager. The service is created on first use from ObjectFactory with this
 * instance's RequestInformation and reused after that. Every method wraps its call the same way:
 * an exception is logged through EkException.LogException and then rethrown, so callers still see
 * the failure with its original stack trace.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Framework;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.Framework.Settings
{
    public class PermissionManager : CmsApi<PermissionManager>
    {
        /// <summary>
        /// Null until PermissionManagerService first reads it.
        /// </summary>
        private IPermissionManager _permissionManagerService;
        #region Constructors
        public PermissionManager() { }
        public PermissionManager(ApiAccessMode mode): base(mode) { }
        #endregion

        #region Properties

        protected IPermissionManager PermissionManagerService
        {
            // The ?? assignment creates the service only while the field is null. Without locking,
            // concurrent first reads on a shared instance may each create one.
            get { return _permissionManagerService ?? (_permissionManagerService = ObjectFactory.GetPermissionManager(this.RequestInformation)); }
        }

        #endregion

        #region CRUD

        #region Add

        public UserPermissionData Add(UserPermissionData permissionData)
        {
            try
            {
                return PermissionManagerService.Add(permissionData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw rethrows the same exception with its stack trace intact, whereas
                // throw ex would reset the trace to this line.
                throw;
            }
        }
        #endregion
        #region Update

        public UserPermissionData Update(UserPermissionData permissionData)
        {
            try
            {
                return PermissionManagerService.Update(permissionData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region Delete

        public void Delete(long id)
        {
            try
            {
                PermissionManagerService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region GetItem

        public UserPermissionData GetItem(long id)
        {
            try
            {
                return PermissionManagerService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region GetList

        public List<UserPermissionData> GetList(PermissionCriteria criteria)
        {
            try
            {
                return PermissionManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion

        #region DeletePermissionsForUser

        /// <summary>
        /// Type, user id and object id are passed through unchanged; only permissions held by that
        /// user, not by its groups, are targeted by this call's arguments.
        /// </summary>
        public void DeletePermissionsForUser(ItemType type, long userId, long objectId)
        {
            try
            {
                PermissionManagerService.DeletePermissionsForUser(type, userId, objectId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region DeletePermissionForGroup

        /// <summary>
        /// Group counterpart of DeletePermissionsForUser, with the same argument order of item
        /// type, then owner id, then object id.
        /// </summary>
        public void DeletePermissionForGroup(ItemType type, long groupId, long objectId)
        {
            try
            {
                PermissionManagerService.DeletePermissionForGroup(type, groupId, objectId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region IsLoggedInUserAdmin

        /// <summary>
        /// Takes no arguments, so which user is checked is decided by the service from its request
        /// context.
        /// </summary>
        public bool IsLoggedInUserAdmin()
        {
            try
            {
                return PermissionManagerService.IsLoggedInUserAdmin();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region GetUserPermissionForContent

        /// <summary>
        /// Passes an explicit user id together with the content id and language through to the
        /// service.
        /// </summary>
        public UserPermissionData GetUserPermissionForContent(long userid, long contentid, int languageId)
        {
            try
            {
                return PermissionManagerService.GetUserPermissionForContent(userid, contentid, languageId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Without a user id, this overload leaves the choice of user to the service.
        /// </summary>
        public UserPermissionData GetUserPermissionForContent(long contentid, int languageId)
        {
            try
            {
                return PermissionManagerService.GetUserPermissionForContent(contentid, languageId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region GetUserPermissionForFolder

        /// <summary>
        /// Folder counterpart of the content lookup, with the same explicit-user argument order.
        /// </summary>
        public UserPermissionData GetUserPermissionForFolder(long userid, long folderid, int languageId)
        {
            try
            {
                return PermissionManagerService.GetUserPermissionForFolder(userid, folderid, languageId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Without a user id, this overload leaves the choice of user to the service, as the
        /// content overload does.
        /// </summary>
        public UserPermissionData GetUserPermissionForFolder(long folderid, int languageId)
        {
            try
            {
                return PermissionManagerService.GetUserPermissionForFolder(folderid, languageId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion

        #endregion
    }
}
