using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Community   
{
	public class GroupInvitation : Invitation  
	{
		/// <summary>
		/// Creates a new instance of the GroupInvitation class.
		/// </summary>
		public GroupInvitation() : base()
		{
		}

		/// <summary>
		/// Creates a new instance of the GroupInvitation class.
		/// </summary>
		/// <param name="requestInformation">The request information.</param>
		public GroupInvitation(EkRequestInformation requestInformation) : base(requestInformation)
		{
		}

        protected override ActionRequestType RequestType
        {
            get { return ActionRequestType.GroupInvitation; }
        }

		/// <summary>
		/// Stores the identifier of the group.
		/// </summary>
		public long GroupId 
		{ 
			get 
			{ 
				return base.ObjectId; 
			}
			set 
			{ 
				base.ObjectId = value; 
			} 
		}

		/// <summary>
		/// Sends the invitation to invite someone to the group.
		/// </summary>
		public override void Send()
		{
			// Check group ID
			if(this.ObjectId < 0)
				EkException.ThrowException(new System.InvalidOperationException(Jallavik.Cms.Community.Errors.GroupInvitation_GroupIdRequired));

			// Send Invitation
			base.Send();
		}

		#region overloaded Send method that takes a list of recipients overwrites the parent's Send method
		/// <summary>
		/// Sends an invite that has multiple recipients.
		/// </summary>
		public override Collection<Invitation> Send(ActionRecipientCollection recipients)
		{
			return base.Send(recipients);
		}

        protected override Collection<T> ValidateRecipients<T>(ActionRecipientCollection recipients)
        {
            Collection<T> invitationErrors = base.ValidateRecipients<T>(recipients);
            
            // check membership
            StringBuilder userIds = new StringBuilder();

            recipients.ForEach(delegate(ActionRecipient recipient)
                {
                    if (recipient.IsUser)
                    {
                        if (userIds.Length > 0)
                        {
                            userIds.Append(",");
                        }

                        userIds.Append(recipient.UserId.ToString());
                    }
                } 
            );

            if (userIds.Length > 0)
            {
                List<long> existingMembers = InvitationDal.GetExistingGroupMembers(userIds.ToString(), this.GroupId);

                for (int i = 0; i < recipients.Count; )
                {
                    if (recipients[i].IsUser && existingMembers.Contains(recipients[i].UserId))
                    {
                        recipients.RemoveAt(i);
                        T recipientError = ActionRequest.GetNewActionRequest(this.RequestType) as T;
                        recipientError.Errors.Add(Jallavik.Cms.Community.Errors.GroupInvitation_AlreadyMember);
                        invitationErrors.Add(recipientError);
                    }
                    else
                    {
                        i++;
                    }
                }
            }

			return invitationErrors;
		}
		#endregion

		/// <summary>
		/// Returns a Boolean value indicating whether the GroupInvitation is valid
		/// </summary>
		/// <returns>True if valid</returns>
		public override bool IsValid(Collection<string> errors)
		{
			base.IsValid(errors);

			CommunityGroup group = new CommunityGroup(this.RequestInformation);
			
            if (group.GetGroup(this.GroupId) == null)
			{
				errors.Add(Jallavik.Cms.Community.Errors.Group_InvalidGroupId);
			}

			return (errors.Count == 0);
		}

        #region Cloneable Interface
        /// <summary>
        /// Clones the invitation object.
        /// </summary>
        /// <returns>A clone of the invitation object.</returns>
        public override ActionRequestData Clone()
        {
            Invitation newInvitation = ActionRequestData.Clone<GroupInvitation>(this) as Invitation;
            
            newInvitation.NonuserMessage = this.NonuserMessage;
            newInvitation.UserMessage = this.UserMessage;
            newInvitation.NonuserSubject = this.NonuserSubject;
            newInvitation.UserSubject = this.UserSubject;
            newInvitation.RequestInformation = this.requestInformationInstance;
            
            return newInvitation;
        }
        #endregion

        public override void Approve()
        {
            if (this.Id == -1)
            {
                throw new InvalidOperationException(Jallavik.Cms.Community.Errors.Invitation_IdRequired);
            }

            if (this.Recipient == null)
            {
                throw new InvalidOperationException(Jallavik.Cms.Community.Errors.Invitation_RecipientRequired);
            }

            if (this.SenderId == -1)
            {
                throw new InvalidOperationException(Jallavik.Cms.Community.Errors.Invitation_SenderIdRequired);
            }

            if (this.GroupId == -1)
            {
                throw new InvalidOperationException(Jallavik.Cms.Community.Errors.GroupInvitation_GroupIdRequired);
            }

            if (!CanApproveRequest(this.RequestInformation, Recipient.UserId))
            {
                EkException.ThrowException(new InvalidPermissionException(Jallavik.Cms.Community.Errors.Invitation_PermissionCannotAcceptInvitation));
            }

            CommunityGroup group = new CommunityGroup(this.RequestInformation);

            CommunityGroupData groupData = group.GetGroup(GroupId);

            bool membershipVerified = false;

			// if user received invite or is admin, then no approval required
            if (!groupData.Enroll && groupData.GroupAdmin.Id != SenderId)
            {
                ActionRequestSearchRequest searchRequest = new ActionRequestSearchRequest();
                searchRequest.PageIndex = searchRequest.PageSize = 1;
                searchRequest.ObjectId = this.GroupId;
                searchRequest.RecipientUserId = Recipient.UserId;
                searchRequest.SenderId = groupData.GroupAdmin.Id;
                searchRequest.Type = ActionRequestType.GroupInvitation;

                if (GetActionRequests<GroupInvitation>(searchRequest, this.RequestInformation).Count > 0)
                {
                    membershipVerified = true;
                }
            }
            else
            {
                membershipVerified = true;
            }

            
            if (membershipVerified)
            {
                InvitationDal.AcceptGroupInvitation(Recipient.UserId, this.GroupId);
            }
            else
            {
                GroupJoinRequest request = new GroupJoinRequest(this.RequestInformation);
                request.GroupId = groupData.GroupId;   // invite id is group id
                request.Recipient = new ActionRecipient(groupData.GroupAdmin.Id);
                request.SenderId = Recipient.UserId;
                request.Send();
                InvitationDal.DeleteActionRequests(GroupId, ActionRequestType.GroupInvitation, Recipient.UserId);

            }
        }

        #region Static data access methods
		/// <summary>
		/// Gets the group invitation request for a recipient invited by a member of a group - used to determine if a user can delete the group.
		/// </summary>
		/// <param name="senderId">The user id of the sender.</param>
        /// <param name="groupId">The group id.</param>
		/// <param name="requestInformation">The request information.</param>
		/// <returns>The request that exists between the sender and recipient. Null if one does not exist that matches the criteria.</returns>
        public static GroupInvitation GetDeleteRequest(long senderId, long groupId, EkRequestInformation requestInformation, string _UserEmail)
        {
            ActionRequestSearchRequest searchRequest = new ActionRequestSearchRequest();
			searchRequest.Type = ActionRequestType.GroupInvitation;
			searchRequest.ObjectId = groupId;
			searchRequest.RecipientUserId = senderId;
			searchRequest.RecipientEmailAddress = _UserEmail;

            Collection<GroupInvitation> requests = GetActionRequests<GroupInvitation>(searchRequest, requestInformation);
            
			if (requests.Count > 0)
			{
				return requests[0];
			}

			return null;
        }

		/// <summary>
		/// Gets a collection of group invitation.
		/// </summary>
		/// <param name="senderId">The user id of the sender.</param>
		/// <param name="requestInformation">The request information.</param>
		/// <returns>The collection of group invitation. Null if none exist.</returns>
		public static Collection<GroupInvitation> GetSentInvitations(long senderId, EkRequestInformation requestInformation)
		{
			int total = 0;
			return GetSentInvitations(senderId, requestInformation, 1, 0, out total);
		}

        /// <summary>
        /// Gets a collection of group invitation.
        /// </summary>
        /// <param name="senderId">The user id of the sender.</param>
        /// <param name="requestInformation">The request information.</param>
		/// <param name="pageIndex">The page index to display.</param>
		/// <param name="pageSize">The number of items to display per page, zero for all results.</param>
		/// <param name="totalInvitations">The total number of invitations for this criteria.</param>
        /// <returns>The collection of invitations. Null if none exist.</returns>
		public static Collection<GroupInvitation> GetSentInvitations(long senderId, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalInvitations)
        {
			ActionRequestSearchRequest searchRequest = new ActionRequestSearchRequest();
			searchRequest.Type = ActionRequestType.GroupInvitation;
			searchRequest.SenderId = senderId;
			searchRequest.PageSize = pageSize;
			searchRequest.PageIndex = pageIndex;

            Collection<GroupInvitation> invitations = ActionRequest.GetActionRequests<GroupInvitation>(searchRequest, requestInformation);

			totalInvitations = searchRequest.TotalRequests;

            return invitations;
		}

		/// <summary>
		/// Gets the group invitations sent to a user.
		/// </summary>
		/// <param name="userId">The user to get invitations for.</param>
        /// <param name="requestInformation">The request information.</param>
		/// <param name="pageIndex">The page index to display.</param>
		/// <param name="pageSize">The number of items to display per page, zero for all results.</param>
		/// <param name="totalInvitations">The total number of invitations for this criteria.</param>
		/// <returns>The collection of invitations. Null if none exist.</returns>
		public static Collection<GroupInvitation> GetPendingInvitations(long userId, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalInvitations)
		{
			ActionRequestSearchRequest searchRequest = new ActionRequestSearchRequest();
			searchRequest.Type = ActionRequestType.GroupInvitation;
			searchRequest.RecipientUserId = userId;
			searchRequest.PageSize = pageSize;
			searchRequest.PageIndex = pageIndex;

            Collection<GroupInvitation> invitations = ActionRequest.GetActionRequests<GroupInvitation>(searchRequest, requestInformation);

			totalInvitations = searchRequest.TotalRequests;

            return invitations;
		}

        /// <summary>
        /// Gets the group invitations sent to a user for a specific group.
        /// </summary>
        /// <param name="userId">The user to get invitations for.</param>
        /// <param name="groupId">The group to get invitations for.</param>
        /// <param name="requestInformation">The request information.</param>
        /// <param name="pageIndex">The page index to display.</param>
        /// <param name="pageSize">The number of items to display per page, zero for all results.</param>
        /// <param name="totalInvitations">The total number of invitations for this criteria.</param>
        /// <returns>The collection of invitations. Null if none exist.</returns>
        public static Collection<GroupInvitation> GetPendingInvitations(long userId, long groupId, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalInvitations)
        {
            ActionRequestSearchRequest searchRequest = new ActionRequestSearchRequest();
            searchRequest.Type = ActionRequestType.GroupInvitation;
            searchRequest.ObjectId = groupId;
            searchRequest.RecipientUserId = userId;
            searchRequest.PageSize = pageSize;
            searchRequest.PageIndex = pageIndex;

            Collection<GroupInvitation> invitations = ActionRequest.GetActionRequests<GroupInvitation>(searchRequest, requestInformation);

            totalInvitations = searchRequest.TotalRequests;

            return invitations;
        }

        /// <summary>
        /// Gets group invitaions sent to a specific email address.
        /// </summary>
        /// <param name="emailAddress">The recipient email address to filter by.</param>
        /// <param name="requestInformation">The request information.</param>
        /// <param name="pageIndex">The page index to display.</param>
        /// <param name="pageSize">The number of items to display per page, zero for all results.</param>
        /// <param name="totalInvitations">The total number of invitations for this criteria.</param>
        /// <returns>The collection of invitations. Null if none exist.</returns>
        public static Collection<GroupInvitation> GetPendingInvitations(string emailAddress, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalInvitations)
		{
			ActionRequestSearchRequest searchRequest = new ActionRequestSearchRequest();
			searchRequest.Type = ActionRequestType.GroupInvitation;
			searchRequest.RecipientEmailAddress = emailAddress;
			searchRequest.PageSize = pageSize;
			searchRequest.PageIndex = pageIndex;

            Collection<GroupInvitation> invitations = ActionRequest.GetActionRequests<GroupInvitation>(searchRequest, requestInformation);

			totalInvitations = searchRequest.TotalRequests;

            return invitations;
		}

        /// <summary>
        /// Gets the amount of group invitation requests for a user.
        /// </summary>
        /// <param name="userId">The user id of the user requesting counts.</param>
        /// <param name="requestInformation">The request information.</param>
        /// <returns>The amount of invitation request sent to the specified user. Zero otherwise.</returns>
        public static int GetPendingInvitationsTotal(long userId, EkRequestInformation requestInformation)
        {
            return GetActionRequestTotal(new ActionRequestSearchRequest { RecipientUserId = userId, Type = ActionRequestType.GroupInvitation }, requestInformation);
        }

        #region Used in Group Canyon
		/// <summary>
		/// Gets the group invitations sent to a group.
		/// </summary>
		/// <param name="groupId">The group to get invitations for.</param>
        /// <param name="requestInformation">The request information.</param>
		/// <param name="pageIndex">The page index to display.</param>
		/// <param name="pageSize">The number of items to display per page, zero for all results.</param>
		/// <param name="totalInvitations">The total number of invitations for this criteria.</param>
		/// <returns>The collection of invitations. Null if none exist.</returns>
		public static Collection<GroupInvitation> GetGroupInvitations(long groupId, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalInvitations)
        {
            ActionRequestSearchRequest searchRequest = new ActionRequestSearchRequest();
			searchRequest.Type = ActionRequestType.GroupInvitation;
			searchRequest.ObjectId = groupId;
			searchRequest.PageSize = pageSize;
			searchRequest.PageIndex = pageIndex;

            Collection<GroupInvitation> invitations = ActionRequest.GetActionRequests<GroupInvitation>(searchRequest, requestInformation);

			totalInvitations = searchRequest.TotalRequests;

            return invitations;
        }

        /// <summary>
        /// Gets the group object ids that the specified user has invitations to.
        /// </summary>
        /// <param name="userId">The user to get invitations for.</param>
        /// <param name="requestInformation">The request information.</param>
        /// <param name="pageIndex">The page index to display.</param>
        /// <param name="pageSize">The number of items to display per page, zero for all results.</param>
        /// <param name="totalGroups">The total number of groups that this user has invitations to.</param>
        /// <returns>The collection of group object ids. Empty if none exist.</returns>
        public static Collection<CommunityGroupData> GetPendingGroups(long userId, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalGroups)
        {
            ActionRequestSearchRequest searchRequest = new ActionRequestSearchRequest();
            searchRequest.Type = ActionRequestType.GroupInvitation;
            searchRequest.RecipientUserId = userId;
            searchRequest.PageSize = pageSize;
            searchRequest.PageIndex = pageIndex;

            Collection<long> groupIds = ActionRequest.GetActionRequestObjectIds(searchRequest, requestInformation);

            totalGroups = searchRequest.TotalRequests;
            StringBuilder stringOutput = new StringBuilder();


            foreach (long groupId in groupIds)
            {
                if (stringOutput.Length > 0)
                {
                    stringOutput.Append(",");
                }
                
                stringOutput.Append(groupId.ToString());
            }

            if (stringOutput.ToString().Length > 0)
            {
                CommunityGroup group = new CommunityGroup(requestInformation);

                return new Collection<CommunityGroupData>(group.GetGroups(stringOutput.ToString()));
            }
            else
            {
                return new Collection<CommunityGroupData>();
            }
        }

        /// <summary>
        /// Gets the group invitations sent to a user.
        /// </summary>
        /// <param name="userId">The user to get invitations for.</param>
        /// <param name="requestInformation">The request information.</param>
        /// <param name="pageIndex">The page index to display.</param>
        /// <param name="pageSize">The number of items to display per page, zero for all results.</param>
        /// <param name="totalInvitations">The total number of invitations for this criteria.</param>
        /// <returns>The collection of invitations. Null if none exist.</returns>
        public static Dictionary<GroupInvitation, CommunityGroupData> GetPendingInvitationsWithGroup(long userId, EkRequestInformation requestInformation, int pageIndex, int pageSize, out int totalInvitations)
        {
            ActionRequestSearchRequest searchRequest = new ActionRequestSearchRequest();
            searchRequest.Type = ActionRequestType.GroupInvitation;
            searchRequest.RecipientUserId = userId;
            searchRequest.PageSize = pageSize;
            searchRequest.PageIndex = pageIndex;

            Collection<GroupInvitation> invitations = ActionRequest.GetActionRequests<GroupInvitation>(searchRequest, requestInformation);

            totalInvitations = searchRequest.TotalRequests;
            StringBuilder stringOutput = new StringBuilder();
            foreach (GroupInvitation invitation in invitations)
            {
                if (stringOutput.Length > 0)
                {
                    stringOutput.Append(",");
                }
                stringOutput.Append(invitation.GroupId.ToString());
            }


            CommunityGroup group = new CommunityGroup(requestInformation);
            List<CommunityGroupData> groupList = group.GetGroups(stringOutput.ToString());

            Dictionary<GroupInvitation, CommunityGroupData> matches = new Dictionary<GroupInvitation, CommunityGroupData>();
            foreach (GroupInvitation groupInvite in invitations)
            {
                CommunityGroupData match = groupList.Find(delegate(CommunityGroupData groupRow)
                {
                    return groupRow.GroupId == groupInvite.GroupId;
                }
                );

                if (match != null)
                {
                    matches.Add(groupInvite, match);
                }
            }

            return matches;
        }
        #endregion
		#endregion
	}
}
