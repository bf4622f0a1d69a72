/*
 * Wraps ICommunityGroupManager calls for CommunityGroupService.svc behind the ServiceClient base.
 * Most operations make one call on ServiceInstance and run CloseService in a finally block. Add
 * and the two GetList overloads do extra client-side work: Add copies the returned Id onto the
 * caller's object, and GetList copies the service-reported record total back onto the caller's
 * criteria. The explicit GetListRef implementations route through GetList, so callers using the
 * interface get the same copy-back and close step.
 */
namespace Jallavik.Cms.Framework.Services.Community
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;
    using Microsoft.Practices.Unity;

    public class CommunityGroupServiceClient : ServiceClient<ICommunityGroupManager>, ICommunityGroupManager
    {
        /// <summary>
        /// Unity builds the client through this constructor, passing only the service path to the
        /// base.
        /// </summary>
        [InjectionConstructor]
        public CommunityGroupServiceClient() : 
                base("CommunityGroupService.svc")
        {
        }

        /// <summary>
        /// Lets a caller supply an authentication token that goes to the base with the same path.
        /// </summary>
        public CommunityGroupServiceClient(String authenticationToken) : 
                base("CommunityGroupService.svc", authenticationToken)
        {
        }

        public CommunityGroupData Add(CommunityGroupData communityGroupData)
        {
            try
            {
                // The result must not be null, because its Id is read on the next line. If the
                // service throws instead, nothing is copied and the finally block still runs.
                var data = this.ServiceInstance.Add(communityGroupData);

                // Copies the Id from the returned object onto the caller's object. A caller that
                // keeps its own instance then sees the new Id, for example 42, without having to
                // switch to the returned copy.
                communityGroupData.Id = data.Id;

                return data;
            }
            finally
            {
                this.CloseService();
            }
        }

        public CommunityGroupData Update(CommunityGroupData communityGroupData)
        {
            try
            {
                return this.ServiceInstance.Update(communityGroupData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(Int64 id)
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

        public CommunityGroupData GetItem(Int64 id)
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

        public List<CommunityGroupData> GetList(CommunityGroupCriteria criteria)
        {
            try
            {
                // A separate variable is needed because GetListRef takes the criteria by ref and
                // may point it at a different instance. The caller's criteria reference itself is
                // never replaced.
                var outCriteria = criteria;

                var results = this.ServiceInstance.GetListRef(ref outCriteria);

                // Only TotalRecords is carried back to the caller's PagingInfo; other changes on
                // outCriteria are dropped. For example, if the service reports 57 matches,
                // criteria.PagingInfo.TotalRecords reads 57 after the call. Both
                // criteria.PagingInfo and outCriteria.PagingInfo must be non-null here.
                criteria.PagingInfo.TotalRecords = outCriteria.PagingInfo.TotalRecords;

                return results;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Same copy-back as the overload above, but filters groups by user membership. The
        /// overload is chosen by the static type of the criteria argument.
        /// </summary>
        public List<CommunityGroupData> GetList(UserToCommunityGroupCriteria criteria)
        {
            try
            {
                var outCriteria = criteria;

                var results = this.ServiceInstance.GetListRef(ref outCriteria);

                criteria.PagingInfo.TotalRecords = outCriteria.PagingInfo.TotalRecords;

                return results;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Passes the ref argument by value into GetList, so the caller's variable keeps pointing
        /// at its own instance. Its PagingInfo.TotalRecords is still updated. The service call
        /// happens on ServiceInstance, not on this object.
        /// </summary>
        List<CommunityGroupData> ICommunityGroupManager.GetListRef(ref UserToCommunityGroupCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Mirrors the explicit implementation above, for CommunityGroupCriteria.
        /// </summary>
        List<CommunityGroupData> ICommunityGroupManager.GetListRef(ref CommunityGroupCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// When pagingInfo is omitted it is passed as null unchanged. No record total is copied
        /// back in either case.
        /// </summary>
        public List<DirectoryUserData> GetUserList(Int64 communityGroupId, PagingInfo pagingInfo = null)
        {
            try
            {
                return this.ServiceInstance.GetUserList(communityGroupId, pagingInfo);
            }
            finally
            {
                this.CloseService();
            }
        }

        public Boolean IsUserInGroup(Int64 userId, Int64 communityGroupId)
        {
            try
            {
                return this.ServiceInstance.IsUserInGroup(userId, communityGroupId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This method and the four Get...Id methods below each map a group id to one related Int64
        /// id returned by the service, with no client-side processing.
        /// </summary>
        public Int64 GetBlogId(Int64 communityGroupId)
        {
            try
            {
                return this.ServiceInstance.GetBlogId(communityGroupId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public Int64 GetFolderId(Int64 communityGroupId)
        {
            try
            {
                return this.ServiceInstance.GetFolderId(communityGroupId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public Int64 GetCalendarId(Int64 communityGroupId)
        {
            try
            {
                return this.ServiceInstance.GetCalendarId(communityGroupId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public Int64 GetDiscussionBoardId(Int64 communityGroupId)
        {
            try
            {
                return this.ServiceInstance.GetDiscussionBoardId(communityGroupId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public Int64 GetTaxonomyId(Int64 communityGroupId)
        {
            try
            {
                return this.ServiceInstance.GetTaxonomyId(communityGroupId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void AddUser(Int64 communityGroupId, Int64 userId)
        {
            try
            {
                this.ServiceInstance.AddUser(communityGroupId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void RemoveUser(Int64 communityGroupId, Int64 userId)
        {
            try
            {
                this.ServiceInstance.RemoveUser(communityGroupId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public EkEnumeration.GroupMemberStatus GetMemberStatus(Int64 communityGroupId, Int64 userId)
        {
            try
            {
                return this.ServiceInstance.GetMemberStatus(communityGroupId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Returns the Int64 produced by the service. The overload below invites by email address
        /// instead of by user id.
        /// </summary>
        public Int64 Invite(Int64 communityGroupId, Int64 userId)
        {
            try
            {
                return this.ServiceInstance.Invite(communityGroupId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public Int64 Invite(Int64 communityGroupId, String email)
        {
            try
            {
                return this.ServiceInstance.Invite(communityGroupId, email);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void RequestJoin(Int64 communityGroupId, Int64 userId)
        {
            try
            {
                this.ServiceInstance.RequestJoin(communityGroupId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void AcceptInvite(Int64 communityGroupId, Int64 userId)
        {
            try
            {
                this.ServiceInstance.AcceptInvite(communityGroupId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void DeclineInvite(Int64 communityGroupId, Int64 userId)
        {
            try
            {
                this.ServiceInstance.DeclineInvite(communityGroupId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<UserData> GetAdminList(Int64 communityGroupId)
        {
            try
            {
                return this.ServiceInstance.GetAdminList(communityGroupId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void ApproveJoin(Int64 communityGroupId, Int64 userId)
        {
            try
            {
                this.ServiceInstance.ApproveJoin(communityGroupId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void DeclineJoin(Int64 communityGroupId, Int64 userId)
        {
            try
            {
                this.ServiceInstance.DeclineJoin(communityGroupId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit ICmsObject property sharing the base's RequestInformation value.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return RequestInformation; }
            set { RequestInformation = value; }
        }
    }
}
