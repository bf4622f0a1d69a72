/*
 * Implements IUserGroup on the client side by calling the same interface over a WCF channel to
 * UserGroupService.svc. Each method gets ServiceInstance, which creates a channel with the current
 * token and language, and makes one remote call. The channel is then closed in a finally block
 * even when the call throws, so each operation uses its own channel. RequestInformation is also
 * exposed through ICmsObject, letting the code that builds this client set the request context the
 * channel reads from.
 */
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.Services;
using Jallavik.Cms.User;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.User
{
    /// <summary>
    /// Provides methods and properties to interact with the Jallavik.Cms UserGroupService.
    /// </summary>
    public class UserGroupServiceClient : ServiceClient<IUserGroup>, IUserGroup, ICmsObject
    {
        #region Constructors

        /// <summary>
        /// Creates a service client wrapper for the Jallavik.Cms UserGroupService.
        /// </summary>
        [InjectionConstructor]
        public UserGroupServiceClient()
            : base("UserGroupService.svc")
        {
        }

        /// <summary>
        /// Supplying the token here means ServiceInstance uses it instead of looking in
        /// RequestInformation or the cookie.
        /// </summary>
        public UserGroupServiceClient(string authenticationToken)
            : base("UserGroupService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public

        #region Methods

        public UserGroupData Add(UserGroupData userGroup)
        {
            try
            {
                var rc = this.ServiceInstance.Add(userGroup);
                // Copies the id from the returned group onto the caller's object, because the
                // argument was serialized for the call and the service's changes do not reach the
                // original instance.
                userGroup.Id = rc.Id;
                return rc;
            }
            finally
            {
                // Runs whether or not the call succeeded, so a faulted channel is aborted before
                // the exception leaves this method.
                this.CloseService();
            }
        }

        public UserGroupData Update(UserGroupData userGroup)
        {
            try
            {
                return this.ServiceInstance.Update(userGroup);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public UserGroupData GetItem(long id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<UserGroupData> GetList(UserGroupCriteria criteria)
        {
            try
            {
                // A local copy is needed for the ref call; after the call it may refer to a new
                // object, so only TotalRecords is copied back onto the caller's PagingInfo.
                var localCriteria = criteria;
                var rc = this.ServiceInstance.GetListRef(ref localCriteria);
                // Only the total count flows back to the caller; any other change the service
                // makes to the criteria is not kept.
                criteria.PagingInfo.TotalRecords = localCriteria.PagingInfo.TotalRecords;
                return rc;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit interface form that reuses GetList. The criteria variable is not reassigned;
        /// only its PagingInfo.TotalRecords is updated in place.
        /// </summary>
        List<UserGroupData> IUserGroup.GetListRef(ref UserGroupCriteria criteria)
        {
            return this.GetList(criteria);
        }

        public bool IsUserInGroup(long userId, long groupId)
        {
            try
            {
                return this.ServiceInstance.IsUserInGroup(userId, groupId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void AddUser(long groupId, long userId)
        {
            try
            {
                this.ServiceInstance.AddUser(groupId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void DeleteUser(long groupId, long userId)
        {
            try
            {
                this.ServiceInstance.DeleteUser(groupId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Order-by overload; both arguments are forwarded unchanged to the service.
        /// </summary>
        public List<UserGroupData> GetListForUser(long groupId, EkEnumeration.GroupOrderBy orderBy)
        {
            try
            {
                return this.ServiceInstance.GetListForUser(groupId, orderBy);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<UserGroupData> GetListForUser(long userId, UserGroupCriteria criteria)
        {
            try
            {
                return this.ServiceInstance.GetListForUser(userId, criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// When omitted, pagingInfo is sent as null; the service decides how a null paging value is
        /// handled.
        /// </summary>
        public List<UserData> GetUserList(long groupId, PagingInfo pagingInfo = null)
        {
            try
            {
                return this.ServiceInstance.GetUserList(groupId, pagingInfo);
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion Methods
        #region ICmsObject Members

        /// <summary>
        /// Explicit ICmsObject member backed by the inherited RequestInformation. Setting it
        /// changes the token, language and preview mode that ServiceInstance reads the next time it
        /// builds a channel.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return this.RequestInformation;
            }
            set
            {
                this.RequestInformation = value;
            }
        }

        #endregion

        #endregion
    }
}
