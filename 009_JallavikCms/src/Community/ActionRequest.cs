using System;
using System.Collections;
using System.Collections.ObjectModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community.Data;

namespace Jallavik.Cms.Community    
{    
	/// <summary>    
	/// Abstract class representing an action request.
	/// </summary>    
	[Serializable()]
	public abstract class ActionRequest : ActionRequestData
	{
		/// <summary>
		/// Stores a reference to the request's information.
		/// </summary>
		[NonSerialized()]
        protected EkRequestInformation requestInformationInstance;

        Jallavik.Cms.Community.Data.ActionRequestDal<ActionRequest> actionDalInstance;

		#region Constructors

		/// <summary>
		/// Creates a new instance of the ActionRequest class.
		/// </summary>
		protected ActionRequest() : this(null, -1)
		{
		}
		/// <summary>
		/// Creates a new instance of the ActionRequest class.
		/// </summary>
		/// <param name="requestInformation">The request information.</param>
		protected ActionRequest(EkRequestInformation requestInformation) : this(requestInformation, -1)
		{
		}

		/// <summary>
		/// Creates a new instance of the ActionRequest class.
		/// </summary>
		/// <param name="requestInformation">The request information.</param>
		/// <param name="objectId">The identifier of the underlying site object the request refers to.</param>
		protected ActionRequest(EkRequestInformation requestInformation, long objectId)
		{
            this.requestInformationInstance = requestInformation;
			this.ObjectId = objectId;
			
			if (requestInformation != null)
			{
				this.SenderId = requestInformation.UserId;	
			}
		}

        [System.Xml.Serialization.XmlIgnore()]
        protected ActionRequestDal<ActionRequest> ActionDal
        {
            get 
            {
                if (this.requestInformationInstance == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the Invitation object can be fully used.");
                }

                if (actionDalInstance == null)
                {
                    actionDalInstance = new ActionRequestDal<ActionRequest>(requestInformationInstance);
                }

                return actionDalInstance;
            }
            set { this.actionDalInstance = value; }
        }

		#endregion

        /// <summary>
        /// Gets the request information associated with this object.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore()]
        public EkRequestInformation RequestInformation
        {
            get { return this.requestInformationInstance; }
            set { this.requestInformationInstance = value; }
        }

		/// <summary>
		/// Approves the action request.
		/// </summary>
		public abstract void Approve();

		/// <summary>
		/// Sets the request date directly.
		/// </summary>
		/// <param name="newRequestDate">The value for the new request date.</param>
		internal void SetRequestDateValue(DateTime newRequestDate)
		{
			base.SetRequestDate(newRequestDate);
		}

		/// <summary>
		/// Sets the sender directly.
		/// </summary>
		internal void SetSender(string userName, string email, string firstName, string lastName, string displayName, string avatar)
		{
			base.SetSenderInfo(userName, email, firstName, lastName, displayName, avatar);
		}

		/// <summary>
		/// Sends the action request.
		/// </summary>
		public virtual void Send()
		{
			ActionRecipientCollection recipients = new ActionRecipientCollection();
			recipients.Add(base.Recipient);

            Collection<ActionRequest> results = this.Send<ActionRequest>(recipients);            

            if (results.Count > 0 )
            {
                this.Id = results[0].Id;
                
                foreach (string error in results[0].Errors)
                {
                    this.Errors.Add(error);
                }
            }
		}

        protected Collection<T> Send<T>(ActionRecipientCollection recipients) where T: ActionRequest
        {
            if (this.ObjectId == -1)
			{
				throw new InvalidOperationException(Jallavik.Cms.Community.Errors.Invitation_ObjectIdRequiredForSave);
			}

			if (!CanSendActionRequest())
			{
				EkException.ThrowException(new InvalidPermissionException(Jallavik.Cms.Community.Errors.Invitation_PermissionCannotSendInvitation));
			}

			Collection<string> invalidErrors = new Collection<string>();
			if(!IsValid(invalidErrors))
			{
				throw new InvalidInvitationException(Jallavik.Cms.Community.Errors.Invitation_InvalidCannotSave, invalidErrors);
			}

			LookupRecipientUserMatches(recipients);

			Collection<T> recipientErrors = ValidateRecipients<T>(recipients);

            ActionRequestDal<T> requestDal = new ActionRequestDal<T>(requestInformationInstance);

            Collection<T> requests = requestDal.SaveInvitations(this as T, recipients);

			foreach (T invitationError in recipientErrors)
			{
				requests.Add(invitationError);
			}

			return requests;
        }

		#region Static methods

		/// <summary>
		/// Registers a new user account with active invitations.
		/// </summary>
		/// <param name="emailAddress">The most recent email address that received the invitation. (non-nullable)</param>
		/// <param name="newUserId">The new user id of the registered user. (non-nullable)</param>
		/// <param name="requestInformation">The request information.</param>
		public static void RegisterUserId(string emailAddress, long newUserId, EkRequestInformation requestInformation)
		{
			if (requestInformation == null)
			{
				throw new ArgumentNullException("requestInformation");
			}

			ActionRequestDal<Invitation> dal = new ActionRequestDal<Invitation>(requestInformation);
			
			dal.RegisterUserId(emailAddress, newUserId);
		}
		#endregion

		#region Instance methods
		
		/// <summary>
		/// Lookup users who exist in the gallery and try to match up existing recipients in a
		/// recipient collection with existing users.
		/// </summary>
		public virtual void LookupRecipientUserMatches(ActionRecipientCollection recipients)
		{
            foreach (ActionRecipient recipientMatch in ActionDal.LookupRecipientMatches(recipients, this.SenderId))
            {
				// find the existing recipient that matches an email address or a user id
                ActionRecipient recipient = recipients.Find(delegate(ActionRecipient match)
				{
                    return (!string.IsNullOrEmpty(match.Email) && match.Email == recipientMatch.Email) ||
                        match.UserId == recipientMatch.UserId;
				}
				);

				if (recipient != null) // found
				{
					// the recipient exists in the collection as both userid and email - add their user as an extra recipient
					if (!string.IsNullOrEmpty(recipient.Email) && recipient.UserId != -1 && recipient.UserId != recipientMatch.UserId)
					{
						recipients.Add(recipientMatch);
                        recipientMatch.SetIsValidUser(true);
					}
					else // setup properties for recipient matching with their user
					{
                        recipient.Email = recipientMatch.Email;
                        recipient.UserId = recipientMatch.UserId;
                        recipient.FirstName = recipientMatch.FirstName;
                        recipient.LastName = recipientMatch.LastName;
                        recipient.Avatar = recipientMatch.Avatar;
                        recipient.DisplayName = recipientMatch.DisplayName;
                        recipient.SetIsValidUser(true);
					}
				}
			}
		}

		/// <summary>
		/// Deletes the invitation.
		/// </summary>
		public virtual void Delete()
		{
			if (this.Id == -1)
			{
				throw new InvalidOperationException(Jallavik.Cms.Community.Errors.Invitation_IdRequired);
			}

			if (!CanEditActionRequest(this.requestInformationInstance, this.SenderId, this.Recipient.UserId))
			{
				EkException.ThrowException(new InvalidPermissionException(Jallavik.Cms.Community.Errors.Invitation_PermissionCannotEditInvitation));
			}

            this.ActionDal.DeleteActionRequest(this.Id);
		}

        #region Data Retrieval Methods

        /// <summary>
        /// Deletes action requests sent to/from a user.
        /// </summary>
        /// <param name="userId">The userId of the requestee.</param>
        /// <param name="requestInformation">The request information.</param>
        public static void DeleteActionRequestsForUser(int userId, EkRequestInformation requestInformation)
        {
            if (requestInformation == null)
            {
                throw new ArgumentNullException("requestInformation");
            }

            if (!IsAdmin(requestInformation) && userId != requestInformation.CallerId)
            {
                EkException.ThrowException(new InvalidPermissionException(Jallavik.Cms.Community.Errors.Invitation_PermissionCannotEditInvitation));
            }

            ActionRequestDal<ActionRequest> dal = new ActionRequestDal<ActionRequest>(requestInformation);

            dal.DeleteActionRequestsForUser(userId);
        }

        /// <summary>
        /// Deletes action requests of a specific type and object.
        /// </summary>
        /// <param name="objectId">The identifier of the object containing the request.</param>
        /// <param name="requestType">The type of request</param>
        /// <param name="requestInformation">The request information.</param>
        public static void DeleteActionRequestsForObject(long objectId, ActionRequestType requestType, EkRequestInformation requestInformation)
        {
            if (requestInformation == null)
            {
                throw new ArgumentNullException("requestInformation");
            }

            ActionRequestDal<ActionRequest> dal = new ActionRequestDal<ActionRequest>(requestInformation);

            dal.DeleteActionRequestsForObject(objectId, requestType);
        }

        /// <summary>
        /// Deletes action requests of a specific type, object and requestee.
        /// </summary>
        /// <param name="objectId">The identifier of the object the request is retaining.</param>
        /// <param name="requestType">The type of request.</param>
        /// <param name="requesteeUserId">The user id of the user involved in the request.</param>
        /// <param name="requestInformation">The request information.</param>
        public static void DeleteActionRequests(long objectId, ActionRequestType requestType, long requesteeUserId, EkRequestInformation requestInformation)
        {
            if (requestInformation == null)
            {
                throw new ArgumentNullException("requestInformation");
            }

            ActionRequestDal<ActionRequest> dal = new ActionRequestDal<ActionRequest>(requestInformation);

            dal.DeleteActionRequests(objectId, requestType, requesteeUserId);
        }

        /// <summary>
        /// Gets an action request using the request type, the sender id, recipient user id and the identifier of
        /// the request's associated object.
        /// </summary>
        /// <param name="senderId">The user id of the sender.</param>
        /// <param name="recipientUserId">The recipient's user id.</param>
        /// <param name="type">The type of action request.</param>
        /// <param name="objectId">The identifier of the object the request is retaining.</param>
        /// <param name="requestInformation">The request information.</param>
        /// <returns>The action request associated with the specified parameters or null.</returns>
        protected static T GetActionRequest<T>(long senderId, long recipientUserId, ActionRequestType type, long objectId, EkRequestInformation requestInformation) where T : ActionRequest
        {
            if (requestInformation == null)
            {
                throw new ArgumentNullException("requestInformation");
            }

            ActionRequestDal<T> dal = new ActionRequestDal<T>(requestInformation);

            T request = dal.GetActionRequest(senderId, recipientUserId, type, objectId);

            if (request != null && !request.CanViewActionRequest())
            {
                EkException.ThrowException(new InvalidPermissionException(Jallavik.Cms.Community.Errors.Invitation_PermissionCannotViewInvitation));
            }

            return request;
        }

        /// <summary>
        /// Gets an action request using the request type, the sender id and recipient email address.
        /// </summary>
        /// <param name="senderId">The user id of the sender.</param>
        /// <param name="recipientEmail">The recipient's email address.</param>
        /// <param name="type">The type of action request.</param>
        /// <param name="objectId">The identifier of the object the request is retaining.</param>
        /// <param name="requestInformation">The request information.</param>
        /// <returns>The action request associated with the specified parameters or null.</returns>
        protected static T GetActionRequest<T>(long senderId, string recipientEmail, ActionRequestType type, long objectId, EkRequestInformation requestInformation) where T : ActionRequest
        {
            if (requestInformation == null)
            {
                throw new ArgumentNullException("requestInformation");
            }

            ActionRequestDal<T> dal = new ActionRequestDal<T>(requestInformation);

            T request = dal.GetActionRequest(senderId, recipientEmail, type, objectId);

            if (request != null && !request.CanViewActionRequest())
            {
                EkException.ThrowException(new InvalidPermissionException(Jallavik.Cms.Community.Errors.Invitation_PermissionCannotViewInvitation));
            }

            return request;
        }
        #endregion

        /// <summary>
        /// Retrieves an action request using its id.
        /// </summary>
        /// <param name="actionRequestId">The identifier of the action request.</param>
        /// <param name="requestInformation">The request information.</param>
        /// <returns>An action request of the specified type if found. Null otherwise.</returns>
        protected static T GetActionRequestById<T>(long actionRequestId, EkRequestInformation requestInformation) where T: ActionRequest
        {
            if (requestInformation == null)
            {
                throw new ArgumentNullException("requestInformation");
            }

            ActionRequestDal<T> dal = new ActionRequestDal<T>(requestInformation);

            T request = dal.GetActionRequestById(actionRequestId);

            if (request != null && !request.CanViewActionRequest())
            {
                EkException.ThrowException(new InvalidPermissionException(Jallavik.Cms.Community.Errors.Invitation_PermissionCannotViewInvitation));
            }

            return request;
        }

        protected static Collection<T> GetActionRequests<T>(ActionRequestSearchRequest searchRequest, EkRequestInformation requestInformation) where T : ActionRequest
        {
            if (requestInformation == null)
            {
                throw new ArgumentNullException("requestInformation");
            }

            ActionRequestDal<T> dal = new ActionRequestDal<T>(requestInformation);

            return dal.GetActionRequests(searchRequest);
        }

		protected static Collection<long> GetActionRequestObjectIds(ActionRequestSearchRequest searchRequest, EkRequestInformation requestInformation)
        {
            if (requestInformation == null)
            {
                throw new ArgumentNullException("requestInformation");
            }

            ActionRequestDal<ActionRequest> dal = new ActionRequestDal<ActionRequest>(requestInformation);

            return dal.GetActionRequestObjectIds(searchRequest);
        }

		protected static int GetActionRequestTotal(ActionRequestSearchRequest searchRequest, EkRequestInformation requestInformation)
        {
            if (requestInformation == null)
            {
                throw new ArgumentNullException("requestInformation");
            }

            ActionRequestDal<ActionRequest> dal = new ActionRequestDal<ActionRequest>(requestInformation);

            return dal.GetActionRequestTotal(searchRequest);
        }
		#endregion

		#region Instance methods
		/// <summary>
		/// Returns a Boolean value indicating whether the Invitation is valid
		/// </summary>
		/// <returns>True if valid</returns>
		public virtual bool IsValid(Collection<string> errors)
		{
			if (errors == null)
			{
				throw new ArgumentNullException("errors");
			}

			if (this.SenderId == -1)
			{
				errors.Add(Jallavik.Cms.Community.Errors.Invitation_SenderIdRequired);
			}

			return (errors.Count == 0);
		}

		/// <summary>
		/// Validates recipient information and removes invalid recipients from the recipient collection.
		/// </summary>
		/// <param name="recipients">The recipients to validate.</param>
		/// <returns>A collection of Invitation objects that represent validated recipient errors.</returns>
		protected virtual Collection<T> ValidateRecipients<T>(ActionRecipientCollection recipients) where T: ActionRequest
		{
			Collection<T> errors = new Collection<T>();
			
			for (int i = 0; i < recipients.Count; )
			{
                T recipientError = null;
                
                if (recipients[i].UserId != -1 && !recipients[i].IsUser)
                {
                    recipientError = GetNewActionRequest(RequestType) as T;
                    recipientError.Errors.Add(string.Format(Jallavik.Cms.Community.Errors.Invitation_InvalidRecipientId, recipients[i].UserId));
                }

                if (this.SenderId == recipients[i].UserId)
                {
                    if (recipientError == null)
                    {
                        recipientError = GetNewActionRequest(RequestType) as T;
                    }
                    
                    recipientError.Errors.Add(Jallavik.Cms.Community.Errors.Invitation_CantSendInviteToSelf);
                }

                if (!string.IsNullOrEmpty(recipients[i].Email) && recipients[i].Email.Length > 100)
				{
                    if (recipientError == null)
                    {
                        recipientError = GetNewActionRequest(RequestType) as T;
                    }
                    
                    recipientError.Errors.Add(Jallavik.Cms.Community.Errors.Invitation_RecipientEmailTooLong);
				}

                if (recipientError != null)
                {
                    errors.Add(recipientError);
                    recipients.RemoveAt(i);
                }
                else
                {
                    i++;
                }
			}

			return errors;
		}
		#endregion

		#region Inheritable methods
        /// <summary>
        /// Gets a new ActionRequestData object based on a specific action request type.
        /// </summary>
        /// <param name="actionRequestType">The type of action request.</param>
        internal static ActionRequestData GetNewActionRequest(ActionRequestType actionRequestType)
        {
            switch (actionRequestType)
            {
                case ActionRequestType.FriendInvitation:
                    return new FriendInvitation();

                case ActionRequestType.GroupJoinRequest:
                    return new GroupJoinRequest();
                case ActionRequestType.GroupInvitation:
                    return new GroupInvitation();

                default:
                    throw new ArgumentException(Jallavik.Cms.Community.Errors.Invitation_UnkownType, "actionRequestType");
            }
        }

        /// <summary>
        /// Determines whether the users involved in the action request may send the request.
        /// </summary>
        /// <returns>True if the user has permissions to send the request. False otherwise.</returns>
        protected bool CanSendActionRequest()
        {
            return IsAdmin(requestInformationInstance) || this.SenderId == requestInformationInstance.CallerId;
        }

        /// <summary>
        /// Determines whether the user involved in the action request may approve request.
        /// </summary>
        /// <returns>True if the user has permissions to approve the request. False otherwise.</returns>
        protected static bool CanApproveRequest(EkRequestInformation requestInformation, long recipientUserId)
        {
            return IsAdmin(requestInformation) || (recipientUserId == requestInformation.CallerId);
        }

        /// <summary>
        /// Determines whether the users involved in the action request are allowed to edit the request.
        /// </summary>
        /// <returns>True if the user has permissions to edit the request. False otherwise.</returns>
        protected static bool CanEditActionRequest(EkRequestInformation requestInformation, long senderId, long recipientId)
        {
            return IsAdmin(requestInformation) || senderId == requestInformation.CallerId || recipientId == requestInformation.CallerId;
        }

        /// <summary>
        /// Determines whether the users involved in the action request are allowed to view the request.
        /// </summary>
        /// <returns>True if the user has permissions to view the request. False otherwise.</returns>
        protected static bool CanViewActionRequest(EkRequestInformation requestInformation, long senderId, long recipientId)
        {
            return IsAdmin(requestInformation) || senderId == requestInformation.CallerId || recipientId == requestInformation.CallerId;
        }

        /// <summary>
        /// Uses the static method to determine whether the users involved in the action request are allowed to view the request.
        /// </summary>
        /// <returns>True if the user has permissions to view the request. False otherwise.</returns>
        protected bool CanViewActionRequest()
        {
            return CanViewActionRequest(requestInformationInstance, this.SenderId, this.Recipient.UserId);
        }

        /// <summary>
        /// Checks for admin permissions using the user information in the request object.
        /// </summary>
        /// <param name="requestInformation">The user request information.</param>
        /// <returns>true if the IsAdmin permission flag is true. Otherwise false</returns>
        protected static bool IsAdmin(EkRequestInformation requestInformation)
        {
            Jallavik.Cms.Site.EkSite site = new Jallavik.Cms.Site.EkSite(requestInformation);

            Hashtable hashPermissions = site.GetPermissions(0, 0, "folder");

            return (hashPermissions["IsAdmin"] != null && (bool)hashPermissions["IsAdmin"]);
        }
		#endregion
	}

	/// <summary>
	/// Stores search criteria for retrieving invitations / action requests.
	/// </summary>
	public class ActionRequestSearchRequest
	{
		#region Private members
		private long _senderId;
        private long _recipientUserId;
        private string _recipientEmailAddress;
		private int _pageSize;
		private int _pageIndex = 1;
		private int _totalRequests;
		private ActionRequestType _type;
        private long _objectId;
		#endregion

		#region Public properties
		/// <summary>
		/// Stores the criteria for the sender id filter.
		/// </summary>
		public long SenderId { get { return _senderId; } set { _senderId = value; } }

        /// <summary>
        /// Stores the criteria for the recipient id filter.
        /// </summary>
        public long RecipientUserId { get { return _recipientUserId; } set { _recipientUserId = value; } }

        /// <summary>
        /// Stores the criteria for the email address filter.
        /// </summary>
        public string RecipientEmailAddress { get { return _recipientEmailAddress; } set { _recipientEmailAddress = value; } }

		/// <summary>
		/// Stores the search request's page size - how many results to return per page.
		/// </summary>
		public int PageSize { get { return _pageSize; } set { _pageSize = value; } }

		/// <summary>
		/// Stores the search request's page number - what page of results to return (skipping some values).
		/// </summary>
		public int PageIndex { get { return _pageIndex; } set { _pageIndex = value; } }

		/// <summary>
		/// Retrieves the total number of actions that adhere to the filter(s) in the request.
		/// </summary>
		public int TotalRequests { get { return _totalRequests; } set { _totalRequests = value; } }

		/// <summary>
		/// Stores the action request type to filter by.
		/// </summary>
		public ActionRequestType Type { get { return _type; } set { _type = value; } }

        /// <summary>
        /// Stores the filter for the associated object the action request is referencing.
        /// </summary>
        public long ObjectId { get { return _objectId; } set { _objectId = value; } }
		#endregion
	}
}
