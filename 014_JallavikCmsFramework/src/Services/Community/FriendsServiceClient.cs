/*
 * Wraps IFriendsManager calls for FriendsService.svc, one call on ServiceInstance per method, each
 * followed by CloseService in a finally block. Add writes the returned Id back to the argument,
 * and GetList copies the service's record total onto the caller's criteria. Several operations
 * come in overload pairs: one takes only a friend id, the other adds a user id or sends a whole
 * request object. All of these forward their arguments unchanged.
 */
namespace Jallavik.Cms.Framework.Services.Community
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;
    using Microsoft.Practices.Unity;

    public class FriendsServiceClient : ServiceClient<IFriendsManager>, IFriendsManager
    {
        /// <summary>
        /// Constructor that Unity uses; it passes the service path without a token.
        /// </summary>
        [InjectionConstructor]
        public FriendsServiceClient() : 
                base("FriendsService.svc")
        {
        }

        /// <summary>
        /// Manual construction with a token for the base.
        /// </summary>
        public FriendsServiceClient(String authenticationToken) : 
                base("FriendsService.svc", authenticationToken)
        {
        }

        public FriendsData Add(FriendsData friendsData)
        {
            try
            {
                // The returned object must be non-null before its Id is copied onto friendsData on
                // the next line.
                var data = this.ServiceInstance.Add(friendsData);

                friendsData.Id = data.Id;

                return data;
            }
            finally
            {
                this.CloseService();
            }
        }

        public FriendsData Update(FriendsData friendsData)
        {
            try
            {
                return this.ServiceInstance.Update(friendsData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Takes only the friend id. The overload below also names the user, and the service
        /// decides how each is interpreted.
        /// </summary>
        public void Delete(Int64 friendId)
        {
            try
            {
                this.ServiceInstance.Delete(friendId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(Int64 friendId, Int64 userId)
        {
            try
            {
                this.ServiceInstance.Delete(friendId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Paired with the two-argument GetItem below in the same way as the Delete overloads.
        /// </summary>
        public FriendsData GetItem(Int64 friendId)
        {
            try
            {
                return this.ServiceInstance.GetItem(friendId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public FriendsData GetItem(Int64 friendId, Int64 userId)
        {
            try
            {
                return this.ServiceInstance.GetItem(friendId, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<FriendsData> GetList(FriendsCriteria criteria)
        {
            try
            {
                // Separate ref target, so that the service may replace the criteria instance
                // without changing the caller's reference.
                var outCriteria = criteria;

                var results = this.ServiceInstance.GetListRef(ref outCriteria);

                // Copies back only the total. A service total of 3 makes
                // criteria.PagingInfo.TotalRecords equal 3.
                criteria.PagingInfo.TotalRecords = outCriteria.PagingInfo.TotalRecords;

                return results;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Interface entry point that forwards to GetList, so the caller's ref variable is never
        /// reassigned.
        /// </summary>
        List<FriendsData> IFriendsManager.GetListRef(ref FriendsCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Sends a subject and message for one friend id. The overload below packs the same request
        /// into InvitationSendRequestData.
        /// </summary>
        public void Invite(Int64 friendId, String subject, String message)
        {
            try
            {
                this.ServiceInstance.Invite(friendId, subject, message);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Invite(InvitationSendRequestData invitationSendRequestData)
        {
            try
            {
                this.ServiceInstance.Invite(invitationSendRequestData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Accept and decline both take the full pending record, as returned by GetPendingList or
        /// GetInvitedList, rather than a bare id.
        /// </summary>
        public void AcceptInvite(PendingFriendsData pendingFriendData)
        {
            try
            {
                this.ServiceInstance.AcceptInvite(pendingFriendData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void DeclineInvite(PendingFriendsData pendingFriendData)
        {
            try
            {
                this.ServiceInstance.DeclineInvite(pendingFriendData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<PendingFriendsData> GetPendingList(Int64 userId)
        {
            try
            {
                return this.ServiceInstance.GetPendingList(userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<PendingFriendsData> GetInvitedList(Int64 userId)
        {
            try
            {
                return this.ServiceInstance.GetInvitedList(userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Takes only a friend id; no user id is sent with it.
        /// </summary>
        public Boolean IsFriend(Int64 friendId)
        {
            try
            {
                return this.ServiceInstance.IsFriend(friendId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit ICmsObject property bound to the base's RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return RequestInformation; }
            set { RequestInformation = value; }
        }
    }
}
