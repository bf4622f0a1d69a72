/*
 * Exposes community group operations by forwarding them to a group service: creating, updating,
 * deleting and reading groups, looking up ids tied to a group, and handling membership through
 * adds, removals, invitations and join requests. Every public method passes its arguments
 * unchanged to the object returned by CommunityGroupManagerService and hands back that object's
 * result as is. When the service throws, the exception goes to EkException.LogException and is
 * then rethrown, so callers still see the failure after it has been logged. The service is built
 * from RequestInformation the first time it is needed, and this manager instance reuses it from
 * then on.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using static Jallavik.Cms.ObjectFactory;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Community
{
    /// <summary>
    /// Provides access to CommunityGroups.
    /// </summary>
    public class CommunityGroupManager : CmsApi<CommunityGroupManager>
    {
        /// <summary>
        /// Cached service reference. It stays null until CommunityGroupManagerService is first
        /// read, then holds the one instance that all later calls on this manager share.
        /// </summary>
        private ICommunityGroupManager _communityGroupManagerService;

        /// <summary>
        /// Only runs the base setup. No service is created here; that waits until the first method
        /// call reads CommunityGroupManagerService.
        /// </summary>
        public CommunityGroupManager()
            : base()
        {
        }

        /// <summary>
        /// Passes the access mode to the base class. As with the default constructor, the service
        /// is not built until a method first needs it.
        /// </summary>
        public CommunityGroupManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        protected ICommunityGroupManager CommunityGroupManagerService
        {
            get
            {
                // The assignment inside the return stores the new service and returns it in one
                // step, so ObjectFactory is called once per manager. RequestInformation is read
                // only at that first access, so a different value returned later does not replace
                // the cached service.
                if (_communityGroupManagerService == null)
                    return _communityGroupManagerService = ObjectFactory.GetCommunityGroupManager(RequestInformation);
                else
                    return _communityGroupManagerService;
            }
        }

        /// <summary>
        /// Returns the group data exactly as the service returns it. This method does not check or
        /// change the input.
        /// </summary>
        public CommunityGroupData Add(CommunityGroupData communityGroupData)
        {
            try
            {
                return CommunityGroupManagerService.Add(communityGroupData);
            }
            catch (Exception ex)
            {
                // Logs the failure before it leaves this class. The same log-then-rethrow block
                // appears in every method below.
                EkException.LogException(ex);
                // A bare throw rethrows the same exception object with its original stack trace,
                // unlike throw ex, which would restart the trace at this line.
                throw;
            }
        }

        public CommunityGroupData Update(CommunityGroupData communityGroupData)
        {
            try
            {
                return CommunityGroupManagerService.Update(communityGroupData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Passes the id through with no range check here, so zero or a negative id reaches the
        /// service as given.
        /// </summary>
        public void Delete(long id)
        {
            try
            {
                CommunityGroupManagerService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public CommunityGroupData GetItem(long id)
        {
            try
            {
                return CommunityGroupManagerService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The compiler picks between the two GetList overloads by the static type of criteria. A
        /// bare GetList(null) therefore does not compile, because both parameters are reference
        /// types and the call is ambiguous.
        /// </summary>
        public List<CommunityGroupData> GetList(CommunityGroupCriteria criteria)
        {
            try
            {
                return CommunityGroupManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The second GetList overload, used for a UserToCommunityGroupCriteria argument. It
        /// forwards to the matching service overload and returns that list unchanged.
        /// </summary>
        public List<CommunityGroupData> GetList(UserToCommunityGroupCriteria criteria)
        {
            try
            {
                return CommunityGroupManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// One of several lookups that turn a group id into a related id. Each returns the
        /// service's long as is, and nothing here checks whether the group exists.
        /// </summary>
        public long GetFolderId(long communityGroupId)
        {
            try
            {
                return CommunityGroupManagerService.GetFolderId(communityGroupId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Takes userId first and communityGroupId second, the reverse of AddUser and the other
        /// membership methods below. Because both parameters are long, arguments passed in the
        /// wrong order still compile.
        /// </summary>
        public bool IsUserInGroup(long userId, long communityGroupId)
        {
            try
            {
                return CommunityGroupManagerService.IsUserInGroup(userId, communityGroupId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public long GetBlogId(long communityGroupId)
        {
            try
            {
                return CommunityGroupManagerService.GetBlogId(communityGroupId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// pagingInfo defaults to null and is forwarded unchanged, so how a missing paging object
        /// is handled depends entirely on the service.
        /// </summary>
        public List<DirectoryUserData> GetUserList(long communityGroupId, PagingInfo pagingInfo = null)
        {
            try
            {
                return CommunityGroupManagerService.GetUserList(communityGroupId, pagingInfo);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This method is only used from Framework and will be obsoleted going forward.  Use the CollectionManager for getting the collection.
        /// </summary>
        public long GetCalendarId(long communityGroupId)
        {
            // Forwarded and logged like the other id lookups. The returned id is not checked here.
            try
            {
                return CommunityGroupManagerService.GetCalendarId(communityGroupId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This method is only used from Framework and will be obsoleted going forward.  Use the CollectionManager for getting the collection.
        /// </summary>
        public long GetDiscussionBoardId(long communityGroupId)
        {
            try
            {
                return CommunityGroupManagerService.GetDiscussionBoardId(communityGroupId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public long GetTaxonomyId(long communityGroupId)
        {
            try
            {
                return CommunityGroupManagerService.GetTaxonomyId(communityGroupId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Group id first, then user id. The methods below that take both ids keep this order.
        /// </summary>
        public void AddUser(long communityGroupId, long userId)
        {
            try
            {
                CommunityGroupManagerService.AddUser(communityGroupId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void RemoveUser(long communityGroupId, long userId)
        {
            try
            {
                CommunityGroupManagerService.RemoveUser(communityGroupId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns the service's GroupMemberStatus value unchanged, with no mapping or default
        /// applied here.
        /// </summary>
        public EkEnumeration.GroupMemberStatus GetMemberStatus(long communityGroupId, long userId)
        {
            try
            {
                return CommunityGroupManagerService.GetMemberStatus(communityGroupId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Invite is overloaded on its second argument: a user id here, an email string in the next
        /// method. Both return the service's long unchanged.
        /// </summary>
        public long Invite(long communityGroupId, long userId)
        {
            try
            {
                return CommunityGroupManagerService.Invite(communityGroupId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The email string is not checked here, so a null or empty value reaches the service as
        /// given.
        /// </summary>
        public long Invite(long communityGroupId, string email)
        {
            try
            {
                return CommunityGroupManagerService.Invite(communityGroupId, email);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void RequestJoin(long communityGroupId, long userId)
        {
            try
            {
                CommunityGroupManagerService.RequestJoin(communityGroupId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void AcceptInvite(long communityGroupId, long userId)
        {
            try
            {
                CommunityGroupManagerService.AcceptInvite(communityGroupId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void DeclineInvite(long communityGroupId, long userId)
        {
            try
            {
                CommunityGroupManagerService.DeclineInvite(communityGroupId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

        }

        /// <summary>
        /// Needs only the group id. The list comes straight from the service.
        /// </summary>
        public List<UserData> GetAdminList(long communityGroupId)
        {
            try
            {
                return CommunityGroupManagerService.GetAdminList(communityGroupId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Takes the group id and then the user id, like the other membership calls, and forwards
        /// both unchanged.
        /// </summary>
        public void ApproveJoin(long communityGroupId, long userId)
        {
            try
            {
                CommunityGroupManagerService.ApproveJoin(communityGroupId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void DeclineJoin(long communityGroupId, long userId)
        {
            try
            {
                CommunityGroupManagerService.DeclineJoin(communityGroupId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
