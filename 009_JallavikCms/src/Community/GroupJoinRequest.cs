/*
 * Models a user's request to join a community group, storing the group id in the base object id.
 * Sending is left entirely to the base class. Approving checks the required fields and the
 * caller's permission, adds the sender to the group, then deletes the request. The static helpers
 * build GroupJoinRequest searches by group, sender or email. The protected permission test accepts
 * group admins, callers allowed to approve for the recipient, and members of the EditMembers role.
 */
using System;
using System.Collections.ObjectModel;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community.Data;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Notifications;
using Jallavik.Cms.User;

namespace Jallavik.Cms.Community
{
    public class GroupJoinRequest : ActionRequest
    {
        public GroupJoinRequest() : base() { }
        public GroupJoinRequest(EkRequestInformation requestInformation) : base(requestInformation) { }

        protected override ActionRequestType RequestType { get { return ActionRequestType.GroupJoinRequest; } }

        /// <summary>
        /// Alias for ObjectId, so setting GroupId changes the value that searches on ObjectId
        /// match.
        /// </summary>
        public long GroupId { get { return this.ObjectId; } set { this.ObjectId = value; } }

        public override void Send() {
            base.Send();
        }

        /// <summary>
        /// Guards run in order and throw InvalidOperationException. The permission test uses the
        /// recipient's user id and this group. The user added to the group is the sender, the
        /// person who asked to join.
        /// </summary>
        public override void Approve() {
            if (this.Id == -1)
            {
                throw new InvalidOperationException(Community.Errors.Invitation_IdRequired);
            }
            if (this.Recipient == null)
            {
                throw new InvalidOperationException(Community.Errors.Invitation_RecipientRequired);
            }
            if (this.SenderId == -1)
            {
                throw new InvalidOperationException(Community.Errors.Invitation_SenderIdRequired);
            }
            if (this.Id < 0)
            {
                throw new InvalidOperationException("Group Id required.");
            }

            if (CanApproveJoinGroupRequest(this.RequestInformation, this.Recipient.UserId, this.GroupId) == false)
            {
                EkException.ThrowException(new InvalidPermissionException(Community.Errors.Invitation_PermissionCannotAcceptInvitation));
            }

            EkUser user = new EkUser(this.RequestInformation);
            user.AddUserToCommunityGroup(this.SenderId.ToString(), this.GroupId);

            // The delete comes after the add, so if adding the user throws, it is not reached and
            // the request stays pending.
            this.ActionDal.DeleteActionRequest(this.Id);
        }

        ///<summary>
        /// Deletes all of the requests for the specified group.
        ///</summary>
        ///<param name="groupId"></param>
        ///<param name="requestInformation"></param>
        public static void DeleteActionRequestsForObject(long groupId, EkRequestInformation requestInformation) {
            if (requestInformation == null) {
                throw new ArgumentNullException("requestInformation");
            }

            // Limited to GroupJoinRequest entries whose object id is this group.
            ActionRequest.DeleteActionRequestsForObject(groupId, ActionRequestType.GroupJoinRequest, requestInformation);
        }

        public static GroupJoinRequest GetRequestById(long requestId, EkRequestInformation requestInformation) {
            return GetActionRequestById<GroupJoinRequest>(requestId, requestInformation);
        }

        /// <summary>
        /// Searches by group, sender and an optional email, which defaults to empty. Returns the
        /// first match, or null when there is none; if several match, only the one at index 0 is
        /// returned.
        /// </summary>
        public static GroupJoinRequest GetRequest(long senderId, long groupId, EkRequestInformation requestInformation, string _UserEmail = "") {
            Collection<GroupJoinRequest> requests = ActionRequest.GetActionRequests<GroupJoinRequest>(
            new ActionRequestSearchRequest
            {
                Type = ActionRequestType.GroupJoinRequest,
                ObjectId = groupId,
                SenderId = senderId,
                RecipientEmailAddress= _UserEmail
            },
                requestInformation);

            return requests.Count > 0 ? requests[0] : null;
        }

        /// <summary>
        /// Returns one page of join requests for a group, with the total read back from the search
        /// request after the query.
        /// </summary>
        public static Collection<GroupJoinRequest> GetPendingGroupRequests(long groupId, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalRequests) {
            ActionRequestSearchRequest searchQuery = new ActionRequestSearchRequest();
            searchQuery.Type = ActionRequestType.GroupJoinRequest;
            searchQuery.ObjectId = groupId;
            searchQuery.PageSize = pageSize;
            searchQuery.PageIndex = pageIndex;

            Collection<GroupJoinRequest> requests = GetActionRequests<GroupJoinRequest>(searchQuery, requestInformation);

            totalRequests = searchQuery.TotalRequests;
            return requests;
        }

        /// <summary>
        /// Returns one page of join requests made by senderId across all groups.
        /// </summary>
        public static Collection<GroupJoinRequest> GetSentGroupRequests(long senderId, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalRequests) {
            ActionRequestSearchRequest searchQuery = new ActionRequestSearchRequest();
            searchQuery.Type = ActionRequestType.GroupJoinRequest;
            searchQuery.SenderId = senderId;
            searchQuery.PageSize = pageSize;
            searchQuery.PageIndex = pageIndex;

            Collection<GroupJoinRequest> requests = GetActionRequests<GroupJoinRequest>(searchQuery, requestInformation);

            totalRequests = searchQuery.TotalRequests;
            return requests;
        }

        /// <summary>
        /// Counts a group's pending join requests with no paging.
        /// </summary>
        public static int GetPendingGroupRequestsTotal(long groupId, EkRequestInformation requestInformation) {
            return GetActionRequestTotal(
                new ActionRequestSearchRequest { Type = ActionRequestType.GroupJoinRequest, ObjectId = groupId },
                requestInformation);
        }

        /// <summary>
        /// Relies only on the generic clone, with no extra fields copied here.
        /// </summary>
        public override ActionRequestData Clone() {
            return ActionRequestData.Clone<GroupJoinRequest>(this) as GroupJoinRequest;
        }

        /// <summary>
        /// Returns true in one of three ways, checked in order: the caller is in the group's admin
        /// list, the caller may approve requests for recipientUserId, or the caller is in the
        /// EditMembers role. For example, a caller who is not an admin but holds EditMembers passes
        /// on the last check.
        /// </summary>
        protected static bool CanApproveJoinGroupRequest(EkRequestInformation requestInformation, long recipientUserId, long GroupID) {
            EkUserRW userRW = new EkUserRW(requestInformation);

            //get list of admins for the group
            CommunityGroup group = new CommunityGroup(requestInformation);
            var groupAdmins = group.GetAllCommunityGroupAdmins(GroupID);

            //check that the logged in user is a group admin
            bool isGroupAdmin = false;
            // Scans the admin list in order, comparing each id with the caller id, and stops at
            // the first match.
            foreach (UserData u in groupAdmins)
            {
                if (u.Id == requestInformation.CallerId)
                {
                    isGroupAdmin = true;
                    break;
                }
            }

            if (!isGroupAdmin)
            {
                if (ActionRequest.CanApproveRequest(requestInformation, recipientUserId))
                    return true;
                else
                {
                    // if this person is a Member Admin, then the request can be approved.
                    return userRW.IsARoleMember((int)EkEnumeration.CmsRoleIds.EditMembers, requestInformation.CallerId, false);
                }
            }
            else
                return true;
        }
    }
}
