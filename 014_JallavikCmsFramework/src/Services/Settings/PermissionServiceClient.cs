/*
 * Forwards IPermissionManager calls for user and group permissions to the PermissionService.svc
 * endpoint through the inherited ServiceInstance. Each method makes one service call inside try
 * and calls CloseService in finally, so the close runs on return and on exception. Add writes the
 * new Id onto the caller's object. GetList copies only TotalRecords back onto the caller's
 * criteria, and the ref-based interface member reuses GetList. Permission checks return the
 * service's answer unchanged.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class PermissionServiceClient : ServiceClient<IPermissionManager>, IPermissionManager
    {
        /// <summary>
        /// Empty constructor.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public PermissionServiceClient()
            : base("PermissionService.svc")
        {
        }
        /// <summary>
        /// Targets the same endpoint as the parameterless constructor and hands the authentication
        /// token to the base client.
        /// </summary>
        public PermissionServiceClient(string authenticationToken)
            : base("PermissionService.svc", authenticationToken)
        {
        }

        public UserPermissionData Add(UserPermissionData permissionData)
        {
            try
            {
                UserPermissionData data = ServiceInstance.Add(permissionData);

                // Copies the service-assigned Id onto the caller's permissionData; a null result
                // throws here, and CloseService still runs.
                permissionData.Id = data.Id;
                return data;
            }
            finally
            {
                CloseService();
            }
        }

        public UserPermissionData Update(UserPermissionData permissionData)
        {
            try
            {
                return ServiceInstance.Update(permissionData);
            }
            finally
            {
                CloseService();
            }
        }

        public void Delete(long id)
        {
            try
            {
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        public UserPermissionData GetItem(long id)
        {
            try
            {
                return ServiceInstance.GetItem(id);
            }
            finally
            {
                CloseService();
            }
        }

        public List<UserPermissionData> GetList(PermissionCriteria criteria)
        {
            try
            {
                PermissionCriteria criterion = criteria;
                // Passes a local by ref, so the caller's variable is not reassigned. Only
                // TotalRecords is copied back, and both criteria objects need a non-null
                // PagingInfo.
                List<UserPermissionData> getlist = ServiceInstance.GetListRef(ref criterion);
                criteria.PagingInfo.TotalRecords = criterion.PagingInfo.TotalRecords;
                return getlist;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit interface member that delegates to GetList instead of forwarding the ref.
        /// </summary>
        List<UserPermissionData> IPermissionManager.GetListRef(ref PermissionCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Identifies the permissions to remove by item type, user id and object id, all passed to
        /// the service unchanged.
        /// </summary>
        public void DeletePermissionsForUser(ItemType type, long userId, long objectId)
        {
            try
            {
                ServiceInstance.DeletePermissionsForUser(type, userId, objectId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Group counterpart of DeletePermissionsForUser, taking a group id in place of a user id.
        /// </summary>
        public void DeletePermissionForGroup(ItemType type, long groupId, long objectId)
        {
            try
            {
                ServiceInstance.DeletePermissionForGroup(type, groupId, objectId);
            }
            finally
            {
                CloseService();
            }
        }

        public bool IsLoggedInUserAdmin()
        {
            // The result is held in a local that starts false and is returned after finally. If
            // the service throws, the exception propagates past the return, so a failed call never
            // comes back as false.
            bool IsLoggedInUserAdminTemp = false;
            try
            {
                IsLoggedInUserAdminTemp = ServiceInstance.IsLoggedInUserAdmin();
            }
            finally
            {
                CloseService();
            }
            return IsLoggedInUserAdminTemp;
        }

        public bool IsAllowed(PermissionRequest request)
        {
            try
            {
                // The service decides whether the request is allowed; its bool is returned
                // unchanged.
                return ServiceInstance.IsAllowed(request);
            }
            finally
            {
                CloseService();
            }
        }

        public UserPermissionData GetUserPermissionForContent(long userid, long contentid, int languageId)
        {
            try
            {
                return ServiceInstance.GetUserPermissionForContent(userid, contentid, languageId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Overload without a user id; which user is checked is left to the service call.
        /// </summary>
        public UserPermissionData GetUserPermissionForContent(long contentid, int languageId)
        {
            try
            {
                return ServiceInstance.GetUserPermissionForContent(contentid, languageId);
            }
            finally
            {
                CloseService();
            }
        }

        public UserPermissionData GetUserPermissionForFolder(long userid, long folderid, int languageId)
        {
            try
            {
                return ServiceInstance.GetUserPermissionForFolder(userid, folderid, languageId);
            }
            finally
            {
                CloseService();
            }
        }



        /// <summary>
        /// Overload without a user id, mirroring the content overload above; the service call
        /// decides whose folder permissions come back.
        /// </summary>
        public UserPermissionData GetUserPermissionForFolder(long folderid, int languageId)
        {
            try
            {
                return ServiceInstance.GetUserPermissionForFolder(folderid, languageId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit ICmsObject member backed by the inherited RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return RequestInformation;
            }
            set
            {
                RequestInformation = value;
            }
        }
    }
}
