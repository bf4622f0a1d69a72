/*
 * Exposes friendships by forwarding calls to a friends service: adding, updating and deleting
 * friend records, sending invitations, accepting or declining pending ones, and listing friends,
 * pending and invited users. Every public method logs an exception through
 * EkException.LogException and rethrows it with its original stack. The service is created from
 * RequestInformation on first use and cached, so all calls on one manager share it.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using static Jallavik.Cms.ObjectFactory;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Community
{
    /// <summary>
    /// Provides access to Friends.
    /// </summary>
    public class FriendsManager : CmsApi<FriendsManager>
    {
        /// <summary>
        /// Cached service, filled by the FriendsManagerService getter on first access.
        /// </summary>
        private IFriendsManager _friendsManagerService;

        public FriendsManager()
            : base()
        {
        }

        public FriendsManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        protected IFriendsManager FriendsManagerService
        {
            get
            {
                // Stores and returns the new service in one expression. Later calls return the
                // stored reference without touching ObjectFactory again.
                if (_friendsManagerService == null)
                    return _friendsManagerService = ObjectFactory.GetFriendsManager(RequestInformation);
                else
                    return _friendsManagerService;
            }
        }

        public FriendsData Add(FriendsData friendsData)
        {
            try
            {
                return FriendsManagerService.Add(friendsData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public FriendsData Update(FriendsData friendsData)
        {
            try
            {
                return FriendsManagerService.Update(friendsData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Delete and GetItem each have a one-argument form taking friendId and a two-argument form
        /// that also takes userId. The compiler chooses by argument count, and each form forwards
        /// to the service overload with the same shape.
        /// </summary>
        public void Delete(long friendId)
        {
            try
            {
                FriendsManagerService.Delete(friendId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Friend id first, then user id. Both are long, so arguments passed in the wrong order
        /// still compile.
        /// </summary>
        public void Delete(long friendId, long userId)
        {
            try
            {
                FriendsManagerService.Delete(friendId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// subject and message are plain strings passed through without checks, so null or empty
        /// text reaches the service as given.
        /// </summary>
        public void Invite(long friendId, string subject, string message)
        {
            try
            {
                FriendsManagerService.Invite(friendId, subject, message);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Second Invite overload, which takes a single request object instead of separate id and
        /// text values.
        /// </summary>
        public void Invite(InvitationSendRequestData invitationSendRequestData)
        {
            try
            {
                FriendsManagerService.Invite(invitationSendRequestData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Takes the same PendingFriendsData type that GetPendingList and GetInvitedList return, so
        /// an entry from either list can be passed here directly.
        /// </summary>
        public void AcceptInvite(PendingFriendsData pendingFriendData)
        {
            try
            {
                FriendsManagerService.AcceptInvite(pendingFriendData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Takes the same PendingFriendsData type as AcceptInvite and forwards it to the service's
        /// decline operation.
        /// </summary>
        public void DeclineInvite(PendingFriendsData pendingFriendData)
        {
            try
            {
                FriendsManagerService.DeclineInvite(pendingFriendData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public FriendsData GetItem(long friendId)
        {
            try
            {
                return FriendsManagerService.GetItem(friendId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The two-id form of GetItem, with the same argument order as the two-id Delete.
        /// </summary>
        public FriendsData GetItem(long friendId, long userId)
        {
            try
            {
                return FriendsManagerService.GetItem(friendId, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// criteria goes to the service unchanged, and the list comes back as the service built it.
        /// </summary>
        public List<FriendsData> GetList(FriendsCriteria criteria)
        {
            try
            {
                return FriendsManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This method gets a list of users to which the specified user has invited to be their friend.
        /// </summary>
        /// <param name="userId">The user Id for which to get list of pending friends.</param>
        /// <returns>The list of <see cref="PendingFriendsData"/>.</returns>
        public List<PendingFriendsData> GetPendingList(long userId)
        {
            try
            {
                // The result is the service's list, returned without filtering here.
                return FriendsManagerService.GetPendingList(userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This method gets a list of users who are inviting the specified user to be their friend.
        /// </summary>
        /// <param name="userId">The user Id for which to get list of invited friends.</param>
        /// <returns>The list of <see cref="PendingFriendsData"/>.</returns>
        public List<PendingFriendsData> GetInvitedList(long userId)
        {
            try
            {
                // Like GetPendingList, but forwards to the service's invited-list call instead.
                return FriendsManagerService.GetInvitedList(userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This method will check the accepted status in friends table.
        /// </summary>
        /// <param name="friendId">The friendship Id to check.</param>
        /// <returns>The accepted flag.</returns>
        public bool IsFriend(long friendId)
        {
            try
            {
                // The flag comes from the service unchanged. This method applies no extra check.
                return FriendsManagerService.IsFriend(friendId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
