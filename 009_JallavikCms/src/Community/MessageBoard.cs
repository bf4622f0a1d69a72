using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Collections.ObjectModel;
using System.Data.Common;
using System.Linq;
using System.Resources;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.User;
using Jallavik.Cms.Community.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using static Jallavik.Cms.Common.EkEnumeration;

namespace Jallavik.Cms.Community
{
    /// <summary>
    /// Manipulates data of MessageBoard module.
    /// </summary>
    public class MessageBoard : IMessageBoard, ICmsObject, IMessageBoardManager
    {
        #region Members
        private enum EditMode
        {
            None = 0,
            Inserting = 1,
            Updating = 2,
            Deleting = 3
        }
        private const long InternalAdminId = EkConstants.InternalAdmin;
        private const long AdministratorRoleId = 22;
        private const int SubmittedStatus = 4;
        private EkContent _EkContent;
        private EkUser _EkUser;
        private EkMessageHelper _EkMsgHelper;
        private EkRequestInformation _RequestInfo;
        private MessageBoardRW _MessageBoardRW;
        private string _pluginXml = String.Empty;
        private CommunityResourceManager _CommunityResourceManager;
        #endregion Members

        #region Constructor
        public MessageBoard()
        {
            _RequestInfo = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            _MessageBoardRW = new MessageBoardRW(_RequestInfo);

        }
        public MessageBoard(EkRequestInformation requestInformation)
        {
            _RequestInfo = requestInformation;
            _MessageBoardRW = new MessageBoardRW(_RequestInfo);
        }
        #endregion Constructor

        #region Public Methods

        /// <summary>
        /// RequestInformation reference
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get
            {
                return _RequestInfo;
            }
            set
            {
                _RequestInfo = value;
                _MessageBoardRW = new MessageBoardRW(_RequestInfo);
            }
        }

        internal CommunityResourceManager CommunityResources
        {
            get
            {
                if (_CommunityResourceManager == null)
                {
                    _CommunityResourceManager = new CommunityResourceManager(this.RequestInformation.UserCulture, this.RequestInformation.PhysicalAppPath);
                }

                return _CommunityResourceManager;
            }
        }

        /// <summary>
        /// Get a list of pending MessageBoardData for an object.
        /// </summary>
        /// <param name="ObjectId">Object Id to retrieve records for.</param>
        /// <param name="objectType">ObjectType to retrieve records for.</param>
        /// <param name="paging">Options to use for paginating, PagingInfo object will be updated with number of records.</param>
        /// <param name="callerUserId">Default = 0 for anonymous registration -- User Id of logged in user, required for admin override - optional for other calls</param>
        /// <returns></returns>
        public Collection<MessageBoardData> GetUnApprovedList(long ObjectId, MessageBoardObjectType objectType, PagingInfo paging, long callerUserId)
        {

            bool isAdmin = IsUserMessageBoardAdmin(ObjectId, objectType, callerUserId);

            return _MessageBoardRW.GetPendingList(ObjectId, (int)objectType, callerUserId, isAdmin, paging);

        }

        /// <summary>
        /// Get a list of pending MessageBoardData for an object type.
        /// </summary>
        /// <param name="objectType">ObjectType to retrieve records for.</param>
        /// <param name="paging">Options to use for paginating, PagingInfo object will be updated with number of records.</param>
        /// <param name="callerUserId">Default = 0 for anonymous registration -- User Id of logged in user, required for admin override - optional for other calls</param>
        /// <returns></returns>
        public Collection<MessageBoardData> GetUnApprovedList(MessageBoardObjectType objectType, PagingInfo paging, long callerUserId)
        {
            if (!IsUserAdmin(callerUserId))
            {
                return new Collection<MessageBoardData>();
            }

            String orderBy = BuildOrderBy(MessageBoardOrderBy.DateModified, OrderByDirection.DESC);
            String where = " ObjectType = " + (int)objectType + " and Status = 'P'";

            return _MessageBoardRW.ReadMessageBoardData(where, orderBy, paging, false, callerUserId, true);
        }

        /// <summary>
        /// Get a list of all pending MessageBoardData.
        /// </summary>
        /// <param name="paging">Options to use for paginating, PagingInfo object will be updated with number of records.</param>
        /// <param name="callerUserId">Default = 0 for anonymous registration -- User Id of logged in user, required for admin override - optional for other calls</param>
        /// <returns></returns>
        public Collection<MessageBoardData> GetUnApprovedList(PagingInfo paging, long callerUserId)
        {
            if (!IsUserAdmin(callerUserId))
            {
                return new Collection<MessageBoardData>();
            }

            String orderBy = BuildOrderBy(MessageBoardOrderBy.DateModified, OrderByDirection.DESC);
            String where = " Status = 'P'";

            return _MessageBoardRW.ReadMessageBoardData(where, orderBy, paging, false, callerUserId, true);
        }

        /// <summary>
        /// Get a list of MessageBoardData replies to a message with messageId.
        /// </summary>
        /// <param name="messageId">Message Id</param>
        /// <param name="isModerated">True-Show only approved and messages submitted by calling user. False-Show all messages</param>
        /// <param name="callerUserId">Default = 0 for anonymous registration -- User Id of logged in user, required for admin override - optional for other calls</param>
        /// <returns></returns>
        public Collection<MessageBoardData> GetMessageReplies(long messageId, bool isModerated, long callerUserId)
        {

            Collection<MessageBoardData> dataCollection = null;

            PagingInfo paging = new PagingInfo(0);
            try
            {
                String where, orderBy;
                orderBy = BuildOrderBy(MessageBoardOrderBy.DateModified, OrderByDirection.DESC);
                where = "ObjectId = " + messageId + " and  ObjectType = " + (int)MessageBoardObjectType.Reply;

                dataCollection = ValidateAndFetchData(where, orderBy, messageId, MessageBoardObjectType.Reply, isModerated, callerUserId, paging);
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return dataCollection;
        }

        /// <summary>
        /// Get a MessageBoardData record with messageId.
        /// </summary>
        /// <param name="messageId">Message Id</param>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Content Id, Group Id, etc.</param>
        /// <param name="isModerated">True-Show only approved and messages submitted by calling user. False-Show all messages</param>
        /// <param name="callerUserId">Default = 0 for anonymous registration -- User Id of logged in user, required for admin override - optional for other calls</param>
        /// <returns></returns>
        public MessageBoardData GetMessageBoardEntry(long messageId, long objectId, MessageBoardObjectType objectType, bool isModerated, long callerUserId)
        {

            Collection<MessageBoardData> dataCollection = null;

            PagingInfo paging = new PagingInfo(0);
            try
            {
                String where;
                where = "MessageId = " + messageId;

                dataCollection = ValidateAndFetchData(where, String.Empty, objectId, objectType, isModerated, callerUserId, paging);
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            if (dataCollection.Count > 0)
            {
                return dataCollection[0];
            }
            else
            {
                return new MessageBoardData();
            }
        }

        /// <summary>
        /// Get a MessageBoardData record with messageId.
        /// </summary>
        /// <param name="messageId">Message Id</param>
        /// <param name="isModerated">True-Show only approved and messages submitted by calling user. False-Show all messages</param>
        /// <param name="callerUserId">Default = 0 for anonymous registration -- User Id of logged in user, required for admin override - optional for other calls</param>
        /// <returns></returns>
        public MessageBoardData GetMessageBoardEntry(long messageId, bool isModerated, long callerUserId)
        {
            Collection<MessageBoardData> dataCollection = null;

            PagingInfo paging = new PagingInfo(0);
            try
            {
                String where;
                where = "MessageId = " + messageId;

                dataCollection = _MessageBoardRW.ReadMessageBoardData(where, String.Empty, paging, isModerated, callerUserId, IsUserAdmin(callerUserId));

            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            if (dataCollection.Count > 0)
            {
                return dataCollection[0];
            }
            else
            {
                return new MessageBoardData();
            }
        }

        /// <summary>
        /// Get a list of MessageBoardData with parameters.
        /// </summary>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Content Id, Group Id, etc.</param>
        /// <param name="orderBy">Enum Id used for sorting: MessageBoardOrderBy.Id, MessageBoardOrderBy.ObjectId, MessageBoardOrderBy.UserIdid, MessageBoardOrderBy.DateEntered, MessageBoardOrderBy.DateModified</param>
        /// <param name="orderDirection">Enum Id used for sorting direction: OrderByDirection.Desc, OrderByDirection.Asc</param>
        /// <param name="paging">Options to use for paginating, PagingInfo object will be updated with number of records.</param>
        /// <param name="isModerated">True-Show only approved and messages submitted by calling user. False-Show all messages</param>
        /// <param name="callerUserId">Default = 0 for anonymous registration -- User Id of logged in user, required for admin override - optional for other calls</param>
        /// <returns></returns>
        public Collection<MessageBoardData> GetMessageBoardEntries(long objectId, MessageBoardObjectType objectType, MessageBoardOrderBy orderBy, OrderByDirection orderDirection, PagingInfo paging, bool isModerated, long callerUserId)
        {

            Collection<MessageBoardData> dataCollection = null;

            try
            {
                String orderByClause = BuildOrderBy(orderBy, orderDirection);
                String where = "ObjectType = " + (int)objectType + " AND ObjectID = " + objectId;

                dataCollection = ValidateAndFetchData(where, orderByClause, objectId, objectType, isModerated, callerUserId, paging);
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return dataCollection;
        }

        /// <summary>
        /// Get a list of MessageBoardData with parameters.
        /// </summary>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Content Id, Group Id, etc.</param>
        /// <param name="userId">User Id</param>
        /// <param name="orderBy">Enum Id used for sorting: MessageBoardOrderBy.Id, MessageBoardOrderBy.ObjectId, MessageBoardOrderBy.UserIdid, MessageBoardOrderBy.DateEntered, MessageBoardOrderBy.DateModified</param>
        /// <param name="orderDirection">Enum Id used for sorting direction: OrderByDirection.Desc, OrderByDirection.Asc</param>
        /// <param name="paging">Options to use for paginating, PagingInfo object will be updated with number of records.</param>
        /// <param name="isModerated">True-Show only approved and messages submitted by calling user. False-Show all messages</param>
        /// <param name="callerUserId">Default = 0 for anonymous registration -- User Id of logged in user, required for admin override - optional for other calls</param>
        /// <returns></returns>
        public Collection<MessageBoardData> GetMessageBoardEntries(long objectId, MessageBoardObjectType objectType, long userId, MessageBoardOrderBy orderBy, OrderByDirection orderDirection, PagingInfo paging, bool isModerated, long callerUserId)
        {

            Collection<MessageBoardData> dataCollection = null;

            try
            {
                String orderByClause = BuildOrderBy(orderBy, orderDirection);
                String where = "ObjectType = " + (int)objectType + " and ObjectID = " + objectId + " and UserID=" + userId;
                dataCollection = ValidateAndFetchData(where, orderByClause, objectId, objectType, isModerated, callerUserId, paging);
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return dataCollection;
        }

        /// <summary>
        /// Retrieve the number of records that match the ObjectID and ObjectType supplied
        /// </summary>
        /// <param name="ObjectId"></param>
        /// <param name="ObjectType"></param>
        /// <returns></returns>
        public int GetRecordCount(long ObjectId, MessageBoardObjectType ObjectType, long callerUserId, bool isModerated)
        {
            string where = "ObjectType = " + (int)ObjectType + " AND ObjectID = " + ObjectId;

            return _MessageBoardRW.GetRecordCount(where, isModerated, callerUserId, true);
        }

        /// <summary>
        /// Retrieve the number of records that match the ObjectID and ObjectType supplied
        /// </summary>
        /// <param name="ObjectId"></param>
        /// <param name="ObjectType"></param>
        /// <returns></returns>
        public int GetRowCount(long ObjectId, MessageBoardObjectType ObjectType, long callerUserId, bool isModerated)
        {
            string where = "ObjectType = " + (int)ObjectType + " AND ObjectID = " + ObjectId;

            return _MessageBoardRW.GetRecordCount(where, isModerated, callerUserId, true);
        }

        /// <summary>
        /// Create a new MessageBoardData entry.
        /// </summary>
        /// <param name="objectId">Object Id, Content Id, Group Id(k_userGroup.Id)</param>
        /// <param name="objectType">Object Type, content, group, etc</param>
        /// <param name="messageText">Message Text</param>
        /// <param name="isModerated">True-This message has to be approved before others can view it. False-No need of approval to view this message.</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        /// <returns></returns>
        public MessageBoardData CreateMessageBoardRecord(long objectId, MessageBoardObjectType objectType, string messageText, bool isModerated, long callerUserId)
        {
            MessageBoardData newMessageBoardData = new MessageBoardData();
            try
            {
                // Seed the new message board with default values.
                CheckUserLogin();
                newMessageBoardData.ObjectId = objectId;
                newMessageBoardData.ObjectType = objectType;
                newMessageBoardData.MessageText = messageText;
                newMessageBoardData.UserId = callerUserId;
                Hashtable site_vars = new Jallavik.Cms.Site.EkSite(_RequestInfo).GetSiteVariables();
                newMessageBoardData.SiteId = Convert.ToInt64(site_vars["SiteId"]);
                ValidateObjectId(objectType, objectId);
                if (isModerated)
                {
                    _MessageBoardRW.EnableModeration(newMessageBoardData.ObjectId, (int)newMessageBoardData.ObjectType);
                }
                else
                {
                    _MessageBoardRW.DisableModeration(newMessageBoardData.ObjectId, (int)newMessageBoardData.ObjectType);
                }

                if (newMessageBoardData.ObjectType == MessageBoardObjectType.Reply)
                {
                    MessageBoardData parent = _MessageBoardRW.GetParentObject(newMessageBoardData.ObjectId);
                    if (parent.ObjectId > 0)
                    {
                        if (_MessageBoardRW.IsModerated(parent.ObjectId, (int)parent.ObjectType))
                        {
                            isModerated = true;
                        }
                    }
                    else if (_MessageBoardRW.IsModerated(newMessageBoardData.ObjectId, (int)newMessageBoardData.ObjectType))
                    {
                        isModerated = true;
                    }
                }
                else
                {
                    if (_MessageBoardRW.IsModerated(newMessageBoardData.ObjectId, (int)newMessageBoardData.ObjectType))
                    {
                        isModerated = true;
                    }
                }

                ValidateRecord(EditMode.Inserting, newMessageBoardData, null, newMessageBoardData.UserId, isModerated);
                _MessageBoardRW.CreateMessageBoardRecord(newMessageBoardData);

                newMessageBoardData = GetMessageBoardEntry(newMessageBoardData.MessageId, objectId, objectType, isModerated, newMessageBoardData.UserId);


                OnAdd(newMessageBoardData, null);

                if (_RequestInfo.EnableMessageBoardEmail)
                    SendEmail(newMessageBoardData, EditMode.Inserting);
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return (newMessageBoardData);
        }

        private void CheckUserLogin()
        {
            //No user login information found. block registration.
            if ((RequestInformation.CallerId <= 0))
            {
                throw new CmsException(GetMsgHelper.GetMessage("com: user does not have permission"));
            }
        }

        #region Update Methods

        /// <summary>
        /// Update UserId field of a MessageBoardData entry.
        /// </summary>
        /// <param name="messageId">Message Id</param>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <param name="newUserId">New User Id</param>
        /// <param name="isModerated">True-This message has to be approved before others can view it. False-No need of approval to view this message.</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        /// <returns></returns>
        public MessageBoardData UpdateUserId(long messageId, long objectId, MessageBoardObjectType objectType, long newUserId, bool isModerated, long callerUserId)
        {
            MessageBoardData updatedMessageBoardData = null;

            try
            {
                MessageBoardData currData = GetMessageBoardEntry(messageId, objectId, objectType, isModerated, callerUserId);

                MessageBoardData newRow = MakeCopy(currData);
                newRow.UserId = newUserId;

                ValidateRecord(EditMode.Updating, newRow, currData, callerUserId, true);

                updatedMessageBoardData = _MessageBoardRW.UpdateMessageBoardRow(newRow);
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return (updatedMessageBoardData);
        }

        /// <summary>
        /// Update MessageText field of a MessageBoardData entry.
        /// </summary>
        /// <param name="messageId">Message Id</param>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <param name="newMessageText">New Message Text</param>
        /// <param name="isModerated">True-This message has to be approved before others can view it. False-No need of approval to view this message.</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        /// <returns></returns>
        public MessageBoardData UpdateMessageText(long messageId, long objectId, MessageBoardObjectType objectType, string newMessageText, bool isModerated, long callerUserId)
        {
            MessageBoardData updatedMessageBoardData = null;

            try
            {
                MessageBoardData currData = GetMessageBoardEntry(messageId, objectId, objectType, isModerated, callerUserId);

                MessageBoardData newRow = MakeCopy(currData);
                newRow.MessageText = newMessageText;

                updatedMessageBoardData = UpdateRecord(newRow, currData, isModerated, callerUserId);
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return (updatedMessageBoardData);
        }

        /// <summary>
        /// Update the Object Id or Type of a MessageBoardData entry
        /// </summary>
        /// <param name="messageId">Message Id</param>
        /// <param name="oldObjectId">Old Object Id</param>
        /// <param name="oldObjectType">Old Object Type</param>
        /// <param name="newObjectId">New Object Id</param>
        /// <param name="newObjectType">New Object Type</param>
        /// <param name="isModerated">True-This message has to be approved before others can view it. False-No need of approval to view this message.</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        /// <returns></returns>
        public MessageBoardData UpdateObject(long messageId, long oldObjectId, MessageBoardObjectType oldObjectType, long newObjectId, MessageBoardObjectType newObjectType, bool isModerated, long callerUserId)
        {
            MessageBoardData updatedMessageBoardData = null;

            try
            {
                MessageBoardData currData = GetMessageBoardEntry(messageId, oldObjectId, oldObjectType, isModerated, callerUserId);
                MessageBoardData newRow = MakeCopy(currData);
                newRow.ObjectId = newObjectId;
                newRow.ObjectType = newObjectType;

                updatedMessageBoardData = UpdateRecord(newRow, currData, isModerated, callerUserId);
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return (updatedMessageBoardData);
        }

        /// <summary>
        /// This ultimately updates the status to Approved.
        /// </summary>
        /// <param name="messageId">Message Id</param>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <param name="isModerated">True-This message has to be approved before others can view it. False-No need of approval to view this message.</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        /// <returns></returns>
        public MessageBoardData ApproveMessage(long messageId, long objectId, MessageBoardObjectType objectType, bool isModerated, long callerUserId)
        {
            MessageBoardData updatedMessageBoardData = null;

            try
            {
                MessageBoardData currData = GetMessageBoardEntry(messageId, objectId, objectType, isModerated, callerUserId);
                MessageBoardData newRow = MakeCopy(currData);
                newRow.Status = "A";

                updatedMessageBoardData = UpdateRecord(newRow, currData, isModerated, callerUserId);

                OnMessageApprove(newRow, null);

            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return (updatedMessageBoardData);
        }

        /// <summary>
        /// This ultimately updates the status to Approved.
        /// </summary>
        /// <param name="MessageIdList">List of Message Ids</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        public void ApproveMessages(List<long> MessageIdList, long callerUserId)

        {
            if (!IsUserAdmin(callerUserId))
            {
                throw new Exception(Errors.MessageBoard_UpdatePermissions);
            }

            foreach (MessageBoardData row in _MessageBoardRW.ApproveMessageList(MessageIdList))
            {
                OnMessageApprove(row, null);
            }

        }
        /// <summary>
        /// This ultimately updates the status to Approved.
        /// </summary>
        /// <param name="MessageIdList">List of Message Ids</param>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        public void ApproveMessages(List<long> MessageIdList, long objectId, MessageBoardObjectType objectType, long callerUserId)
        {
            //If the caller is a messageboard Admin then go ahead with the Approve
            if (!IsUserMessageBoardAdmin(objectId, objectType, callerUserId))
            {
                throw new Exception(Errors.MessageBoard_UpdatePermissions);
            }

            foreach (MessageBoardData row in _MessageBoardRW.ApproveMessageList(MessageIdList))
            {
                OnMessageApprove(row, null);
            }

        }
        /// <summary>
        /// This ultimately updates the status to Approved.
        /// </summary>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        public void ApproveMessages(long objectId, MessageBoardObjectType objectType, long callerUserId)
        {
            if (!IsUserMessageBoardAdmin(objectId, objectType, callerUserId))
            {
                throw new Exception(Errors.MessageBoard_UpdatePermissions);
            }

            _MessageBoardRW.ApproveMessageList(objectId, (int)objectType);
        }

        private MessageBoardData UpdateRecord(MessageBoardData newData, MessageBoardData oldData, bool isModerated, long callerUserId)
        {
            MessageBoardData updatedMessageBoardData = null;

            ValidateObjectId(newData.ObjectType, newData.ObjectId);
            if (isModerated)
            {
                _MessageBoardRW.EnableModeration(newData.ObjectId, (int)newData.ObjectType);
            }
            else
            {
                _MessageBoardRW.DisableModeration(newData.ObjectId, (int)newData.ObjectType);
            }
            ValidateRecord(EditMode.Updating, newData, oldData, callerUserId, isModerated);
            updatedMessageBoardData = _MessageBoardRW.UpdateMessageBoardRow(newData);

            OnUpdate(updatedMessageBoardData, null);

            updatedMessageBoardData = GetMessageBoardEntry(
                updatedMessageBoardData.MessageId,
                updatedMessageBoardData.ObjectId,
                updatedMessageBoardData.ObjectType,
                isModerated,
                callerUserId);

            if (_RequestInfo.EnableMessageBoardEmail)
                SendEmail(updatedMessageBoardData, EditMode.Updating);

            return (updatedMessageBoardData);
        }

        #endregion

        /// <summary>
        /// Delete a MessageBoardData entry.
        /// </summary>
        /// <param name="messageId">Message Id</param>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <param name="isModerated">True-This message has to be approved before others can view it. False-No need of approval to view this message.</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        /// <returns></returns>
        public bool DeleteMessageBoardRecord(long messageId, long objectId, MessageBoardObjectType objectType, bool isModerated, long callerUserId)
        {
            bool deleteStatus = false;
            String where = string.Empty;

            try
            {
                CheckUserLogin();

                MessageBoardData currData = GetMessageBoardEntry(messageId, objectId, objectType, isModerated, callerUserId);
                DeleteRecord(currData, isModerated, callerUserId);

                OnDelete(messageId, null);

                deleteStatus = true;
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                deleteStatus = false;
                EkException.LogException(ex);
                throw;
            }

            return deleteStatus;
        }

        /// <summary>
        /// Delete a MessageBoardData entry and its replies.
        /// </summary>
        /// <param name="data">MessageBoardData entry to delete</param>
        /// <param name="isModerated">True-This message has to be approved before others can view it. False-No need of approval to view this message.</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        private void DeleteRecord(MessageBoardData data, bool isModerated, long callerUserId)
        {
            String strWhere = string.Empty;
            ValidateRecord(EditMode.Deleting, null, data, callerUserId, isModerated);
            strWhere = "  MessageID = " + data.MessageId.ToString("000000000") + " or objectid = " + data.MessageId.ToString("000000000");
            _MessageBoardRW.DeleteMessageBoardRow(strWhere);
        }

        /// <summary>
        /// Delete all MessageBoardData entries with objectId and objectType.
        /// </summary>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <param name="isModerated">True-This message has to be approved before others can view it. False-No need of approval to view this message.</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        /// <returns></returns>
        public bool DeleteMessageBoardRecords(long objectId, MessageBoardObjectType objectType, bool isModerated, long callerUserId)
        {
            bool deleteStatus = false;
            String where = string.Empty;

            try
            {
                CheckUserLogin();

                where = " ObjectId = " + objectId + " AND ObjectType = " + (Int32)objectType;

                Collection<MessageBoardData> dataCollection = GetMessageBoardEntries(objectId, objectType, MessageBoardOrderBy.None, OrderByDirection.Asc, new PagingInfo(0), isModerated, callerUserId);
                foreach (MessageBoardData data in dataCollection)
                {
                    ValidateRecord(EditMode.Deleting, null, data, callerUserId, isModerated);
                }

                _MessageBoardRW.DeleteMessageBoardRow(where);
                deleteStatus = true;
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            return deleteStatus;
        }

        /// <summary>
        /// Delete all MessageBoardData entries with objectId, objectType and userId.
        /// </summary>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <param name="userId">User Id</param>
        /// <param name="isModerated">True-This message has to be approved before others can view it. False-No need of approval to view this message.</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        /// <returns></returns>
        public bool DeleteMessageBoardRecords(long objectId, MessageBoardObjectType objectType, long userId, bool isModerated, long callerUserId)
        {
            bool deleteStatus = false;
            String where = string.Empty;

            try
            {
                CheckUserLogin();

                where = "  ObjectId = " + objectId + " AND ObjectType = " + (Int32)objectType + " AND UserId = " + userId;

                Collection<MessageBoardData> dataCollection = GetMessageBoardEntries(objectId, objectType, userId, MessageBoardOrderBy.None, OrderByDirection.Asc, new PagingInfo(0), isModerated, callerUserId);
                foreach (MessageBoardData data in dataCollection)
                {
                    ValidateRecord(EditMode.Deleting, null, data, callerUserId, isModerated);
                }

                _MessageBoardRW.DeleteMessageBoardRow(where);
                deleteStatus = true;
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                deleteStatus = false;
                EkException.LogException(ex);
                throw;
            }

            return deleteStatus;
        }

        /// <summary>
        /// Delete all MessageBoardData entries with IDs in arguments list.
        /// </summary>
        /// <param name="messageIdList">List of Message Ids</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        public void DeleteMessages(List<long> messageIdList, long callerUserId)
        {
            try
            {
                if (!IsUserAdmin(callerUserId))
                {
                    messageIdList.ForEach(delegate(Int64 Id)
                    {
                        MessageBoardData recordData = GetMessageBoardEntry(Id, false, RequestInformation.CallerId);
                        ValidateRecord(EditMode.Deleting, null, recordData, callerUserId, false);
                    });
                }

                _MessageBoardRW.DeleteMessageList(messageIdList);
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Enable moderation for the message board of an object.
        /// </summary>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        public void EnableModeration(long objectId, MessageBoardObjectType objectType, long callerUserId)
        {
            _MessageBoardRW.EnableModeration(objectId, (int)objectType);
        }

        /// <summary>
        /// Disable moderation for the message board of an object.
        /// </summary>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        public void DisableModeration(long objectId, MessageBoardObjectType objectType, long callerUserId)
        {
            _MessageBoardRW.DisableModeration(objectId, (int)objectType);
        }

        /// <summary>
        /// Check whether moderation is enabled.
        /// </summary>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <returns></returns>
        public bool IsModerated(long objectId, MessageBoardObjectType objectType)
        {
            bool isModerated = false;

            if (objectType == MessageBoardObjectType.User
                || objectType == MessageBoardObjectType.Group)
            {
                isModerated = _MessageBoardRW.IsModerated(objectId, (int)objectType);
            }

            return isModerated;
        }

        protected List<MessageBoardStrategy> StrategyList
        {
            get { return ObjectFactory.GetStrategyList<MessageBoardStrategy>("MessageBoard"); }
        }
        /// <summary>
        /// notifies subscriber own <see cref="MessageBoard.Delete(long)"/> event.
        /// </summary>
        /// <param name="messageId"></param>
        /// <param name="transaction"></param>
        protected void OnDelete(long messageId, DbTransaction transaction)
        {
            {
                foreach (MessageBoardStrategy strategy in this.StrategyList)
                {
                    CmsEventArgs eventArgs = new CmsEventArgs(messageId, this.RequestInformation, transaction);
                    strategy.OnDelete(messageId, eventArgs);
                }
            }
        }

        /// <summary>
        /// notifies subscriber own <see cref="MessageBoard.Add(MessageBoardData)"/> event.
        /// </summary>
        /// <param name="messageBoardData"></param>
        /// <param name="transaction"></param>
        protected void OnAdd(MessageBoardData messageBoardData, DbTransaction transaction)
        {
            foreach (MessageBoardStrategy strategy in this.StrategyList)
            {
                CmsEventArgs eventArgs = new CmsEventArgs(messageBoardData.MessageId, this.RequestInformation, transaction);
                strategy.OnAdd(messageBoardData, eventArgs);
            }
        }



        /// <summary>
        /// notifies subscriber own <see cref="MessageBoard.Update(MessageBoardData)"/> event.
        /// </summary>
        /// <param name="messageBoardData"></param>
        /// <param name="transaction"></param>
        protected void OnUpdate(MessageBoardData messageBoardData, DbTransaction transaction)
        {
            foreach (MessageBoardStrategy strategy in this.StrategyList)
            {
                CmsEventArgs eventArgs = new CmsEventArgs(messageBoardData.MessageId, this.RequestInformation, transaction);
                strategy.OnUpdate(messageBoardData, eventArgs);
            }
        }

        /// <summary>
        /// notifies subscriber own <see cref="MessageBoard.Approve(long)"/> event.
        /// </summary>
        /// <param name="messageBoardData"></param>
        /// <param name="transaction"></param>
        protected void OnMessageApprove(MessageBoardData messageBoardData, DbTransaction transaction)
        {
            foreach (MessageBoardStrategy strategy in this.StrategyList)
            {
                CmsEventArgs eventArgs = new CmsEventArgs(messageBoardData.MessageId, this.RequestInformation, transaction);
                strategy.OnMessageApprove(messageBoardData, eventArgs);
            }
        }

        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// API accessor for _EkContent member.
        /// </summary>
        private EkContent GetEkContentInstance
        {
            get
            {
                if (_EkContent == null)
                {
                    _EkContent = new EkContent(this._RequestInfo);
                }
                return (_EkContent);
            }
        }

        /// <summary>
        /// API accessor for EkUser member.
        /// </summary>
        private EkUser GetEkUser
        {
            get
            {
                if (_EkUser == null)
                {
                    _EkUser = new EkUser(this.RequestInformation);
                }
                return _EkUser;
            }
        }

        /// <summary>
        /// API accessor for _EkMsgHelper member.
        /// </summary>
        private EkMessageHelper GetMsgHelper
        {
            get
            {
                if (_EkMsgHelper == null)
                {
                    _EkMsgHelper = new EkMessageHelper(this.RequestInformation);
                }
                return (_EkMsgHelper);
            }
        }

        /// <summary>
        /// Fetch data based on arguments. Verify user has permissions to access the data, sort and paginate the data.
        /// </summary>
        /// <param name="argWhere">Sql clause to use for filtering.</param>
        /// <param name="argOrderBy">Sql clause to use for sorting.</param>
        /// <param name="objectId">Object Id to retrieve records for.</param>
        /// <param name="objectType">ObjectType to retrieve records for.</param>
        /// <param name="isModerated">True-Show only approved and messages submitted by calling user. False-Show all messages</param>
        /// <param name="callerUserId">Default = 0 for anonymous registration -- User Id of logged in user, required for admin override - optional for other calls</param>
        /// <param name="argPaging">Options to use for paginating, PagingInfo object will be updated with number of records.</param>
        /// <returns></returns>
        private Collection<MessageBoardData> ValidateAndFetchData(string argWhere, string argOrderBy, long objectId, MessageBoardObjectType objectType, bool isModerated, long callerUserId, PagingInfo argPaging)
        {
            Collection<MessageBoardData> returnData = null;

            bool fetch = false;
            bool isAdmin = false;

            isAdmin = IsUserAdmin(callerUserId);
            if (isAdmin)
            {
                isModerated = false;
            }

            switch (objectType)
            {
                case MessageBoardObjectType.Content:
                    break;
                case MessageBoardObjectType.User:
                    if ((objectId == callerUserId) || (isAdmin))
                    {
                        isModerated = false;
                        // override
                        isAdmin = true;
                    }
                    break;
                case MessageBoardObjectType.Group:
                    if (IsGroupAdmin(objectId, callerUserId))
                    {
                        isAdmin = true;
                        isModerated = false;
                    }
                    break;
                default:
                    break;
            }
            if (isAdmin)
            {
                fetch = true;
            }
            else
            {
                fetch = this.HasPermission(objectId, objectType, EditMode.None, callerUserId);
            }

            if (objectType == MessageBoardObjectType.Reply)
            {
                MessageBoardData parent = _MessageBoardRW.GetParentObject(objectId);

                switch (parent.ObjectType)
                {
                    case MessageBoardObjectType.Content:
                        break;
                    case MessageBoardObjectType.User:
                        if ((parent.ObjectId == callerUserId))
                        {
                            isModerated = false;
                            // override
                            isAdmin = true;
                        }
                        break;
                    case MessageBoardObjectType.Group:
                        if (IsGroupAdmin(parent.ObjectId, callerUserId))
                        {
                            isAdmin = true;
                            isModerated = false;
                        }
                        break;
                    default:
                        break;
                }
                fetch = true;
            }

            if (fetch)
            {
                if (isModerated && !isAdmin && objectType != MessageBoardObjectType.Reply)
                {
                    returnData = _MessageBoardRW.GetModeratedList(objectId, (int)objectType, callerUserId, isAdmin, argPaging, SubmittedStatus);
                }
                else
                {
                    returnData = _MessageBoardRW.ReadMessageBoardData(argWhere, argOrderBy, argPaging, isModerated, callerUserId, isAdmin);
                }
            }
            else
            {
                returnData = new Collection<MessageBoardData>(new List<MessageBoardData>());
            }

            return returnData;
        }

        /// <summary>
        /// Verify user has permissions to modify specific data.
        /// </summary>
        /// <param name="mode">Enumeration of edit type -- Inserting or Updating or Deleting</param>
        /// <param name="newRow">MessageBoardData of entry with data to update or add.</param>
        /// <param name="oldRow">MessageBoardData of entry before update or deletion.</param>
        /// <param name="callerUserId">User Id of logged in user</param>
        /// <param name="isModerated">True-This message has to be approved before others can view it. False-No need of approval to view this message.</param>
        private void ValidateRecord(EditMode mode, MessageBoardData newRow, MessageBoardData oldRow, long callerUserId, bool isModerated)
        {
            MessageBoardObjectType type = 0;
            long objectId = 0;
            bool hasPermission;

            bool isAdmin = false;
            bool isGroupMember = false;

            #region Check Logged In User Permissions
            if (mode == EditMode.Inserting || mode == EditMode.Updating)
            {
                type = newRow.ObjectType;
                objectId = newRow.ObjectId;

                if (newRow.ObjectType == MessageBoardObjectType.Reply)
                {
                    MessageBoardData parent = _MessageBoardRW.GetParentObject(newRow.ObjectId);
                    type = parent.ObjectType;
                    objectId = parent.ObjectId;

                }

            }
            else if (mode == EditMode.Deleting)
            {
                type = oldRow.ObjectType;
                objectId = oldRow.ObjectId;
            }
            //else EditMode == None -- do nothing

            if (callerUserId == 0)
            {
                if (RequestInformation.CallerId == InternalAdminId)

                {
                    throw new CmsException(GetMsgHelper.GetMessage("UserId is required"));
                }
                callerUserId = RequestInformation.CallerId;
                if (newRow != null)
                {
                    newRow.UserId = callerUserId;
                }
            }
            isAdmin = IsUserAdmin(callerUserId);
            if (!isAdmin)
            {
                if (type == MessageBoardObjectType.Group)
                {
                    isAdmin = IsGroupAdmin(objectId, callerUserId);
                    isGroupMember = IsGroupMember(objectId, callerUserId);
                }
                if (type == MessageBoardObjectType.User)
                {
                    if (objectId == callerUserId)
                    {
                        isAdmin = true;
                    }
                }
            }
            if (isAdmin)
            {
                hasPermission = true;
            }
            else
            {
                hasPermission = HasPermission(objectId, type, mode, callerUserId);
            }


            if (mode == EditMode.Inserting)
            {
                if (!hasPermission) throw new DataException(Errors.MessageBoard_AddPermissions);
            }
            else if (mode == EditMode.Updating)
            {
                if (!hasPermission) throw new DataException(Errors.MessageBoard_UpdatePermissions);
            }
            else if (mode == EditMode.Deleting)
            {
                if (!hasPermission) throw new DataException(Errors.MessageBoard_DeletePermissions);
            }
            #endregion
            #region Default Data Checks
            if (mode == EditMode.Inserting || mode == EditMode.Updating)
            {
                if (newRow.ObjectId == 0)
                {
                    throw new ArgumentException(Errors.MessageBoard_ZeroObjectId);
                }

                if (newRow.UserId == 0)
                {
                    throw new ArgumentException(Errors.MessageBoard_LogIn);
                }
                if (String.IsNullOrEmpty(newRow.MessageText))
                {
                    throw new ArgumentException(this.CommunityResources.MessageBoard_NullMessageText);
                }
            }
            #endregion

            if (mode == EditMode.Inserting)
            {
                if (type == MessageBoardObjectType.Content || type == MessageBoardObjectType.User)
                {
                    if (callerUserId <= 0) throw new DataException(Errors.MessageBoard_AddPermissions);
                }
                else if (type == MessageBoardObjectType.Group)
                {
                    if (!(isAdmin || isGroupMember)) throw new DataException(Errors.MessageBoard_AddPermissions);
                }

                if (Jallavik.Cms.Community.Common.Utilities.EnsureValidLanguage() == false)
                {
                    throw new DataException(Errors.LanguageError);
                }
                else
                {
                    newRow.LanguageId = _RequestInfo.ContentLanguage;
                }

                if (!isModerated || isAdmin)
                {
                    newRow.Status = "A";
                }
                else
                {
                    newRow.Status = "P";
                }
            }
            if (mode == EditMode.Deleting)
            {
                if (oldRow.ObjectType == MessageBoardObjectType.Content && !isAdmin)
                {
                    if (oldRow.UserId != callerUserId) throw new DataException(Errors.MessageBoard_DeletePermissions);
                }
                if (oldRow.ObjectType == MessageBoardObjectType.User && !isAdmin)
                {
                    if (oldRow.UserId != callerUserId && oldRow.ObjectId != callerUserId) throw new DataException(Errors.MessageBoard_DeletePermissions);
                }
                if (oldRow.ObjectType == MessageBoardObjectType.Group && !isAdmin)
                {
                    if (oldRow.UserId != callerUserId) throw new DataException(Errors.MessageBoard_DeletePermissions);
                }
            }
            if (mode == EditMode.Updating)
            {
                if (newRow.Status == "P" && oldRow.Status == "A")
                {
                    throw new DataException(Errors.MessageBoard_StatusChange);
                }
                if (newRow.MessageId == 0)
                {
                    throw new ArgumentException(Errors.MessageBoard_ZeroMsgId);
                }
                if (newRow.Status == "A" & isModerated)
                {
                    if (newRow.ObjectType == MessageBoardObjectType.Content && !isAdmin)
                    {
                        throw new DataException(Errors.MessageBoard_UpdatePermissions);
                    }
                    if (newRow.ObjectType == MessageBoardObjectType.User && !isAdmin)
                    {
                        if (newRow.ObjectId != callerUserId) throw new DataException(Errors.MessageBoard_UpdatePermissions);
                    }
                    if (newRow.ObjectType == MessageBoardObjectType.Group && !isAdmin)
                    {
                        if (newRow.ObjectId != callerUserId) throw new DataException(Errors.MessageBoard_UpdatePermissions);
                    }
                }
            }
        }

        /// <summary>
        /// Validates that the object Id being added to the message board is an actual object
        /// </summary>
        /// <param name="objectType">Object Type</param>
        /// <param name="objectId">Object Id</param>
        public void ValidateObjectId(MessageBoardObjectType objectType, long objectId)
        {
            switch (objectType)
            {
                case MessageBoardObjectType.Content:
                    ContentData contentData = Jallavik.Cms.ObjectFactory.GetContent(RequestInformation).GetItem(objectId, false);
                    if (contentData == null || contentData.Id <= 0)
                    {
                        throw (new Exception("The given Content Id is not valid."));
                    }
                    break;
                case MessageBoardObjectType.Group:
                    CommunityGroupData communitygroupdata = Jallavik.Cms.ObjectFactory.GetCommunityGroupManager(RequestInformation).GetItem(objectId);
                    if (communitygroupdata == null || communitygroupdata.Id <= 0)
                    {
                        throw (new Exception("The given CommunityGroup Id is not valid."));
                    }
                    break;
                case MessageBoardObjectType.Reply:
                    MessageBoardData messageBoardData = GetMessageBoardEntry(objectId, false, _RequestInfo.CallerId);
                    if (messageBoardData == null || messageBoardData.Id <= 0)
                    {
                        throw (new Exception("The given Message Id is not valid."));
                    }
                    break;
                case MessageBoardObjectType.User:
                    UserData userData = Jallavik.Cms.ObjectFactory.GetUser(RequestInformation).GetItem(objectId);
                    if (userData == null || userData.Id <= 0)
                    {
                        throw (new Exception("The given User Id is not valid."));
                    }
                    break;
                default:
                    break;
            }
        }

        private void ValidateModeration()
        {
        }

        /// <summary>
        /// Builds the Order By clause based on the Enum value passed in.
        /// </summary>
        /// <param name="orderBy">Column to sort by.</param>
        /// <param name="orderDirection">Sort direction.</param>
        /// <returns>Order by clause, empty when no sorting is requested.</returns>
        private static string BuildOrderBy(MessageBoardOrderBy orderBy, OrderByDirection orderDirection)
        {
            String orderByClause = string.Empty;
            switch (orderBy)
            {
                case MessageBoardOrderBy.Id:
                    orderByClause = "MessageId";
                    break;
                case MessageBoardOrderBy.DateModified:
                    orderByClause = "DateCreated";
                    break;
                case MessageBoardOrderBy.DateEntered:
                    orderByClause = "DateCreated";
                    break;
                case MessageBoardOrderBy.UserIdid:
                    orderByClause = "UserId";
                    break;
                case MessageBoardOrderBy.None:
                    orderByClause = "";
                    break;

                default:
                    orderByClause = "DateModified";
                    break;
            }

            if (!String.IsNullOrEmpty(orderByClause))
            {
                if (orderDirection == OrderByDirection.DESC)
                {
                    orderByClause += " desc";
                }
                else
                {
                    orderByClause += " asc";
                }
            }

            return orderByClause;

        }

        /// <summary>
        /// Check to determine if the user is an administrator for this instance of
        /// the Message Board.
        /// </summary>
        /// <param name="argUserId"></param>
        /// <returns></returns>
        private bool IsUserAdmin(long argUserId)
        {
            bool returnVal = false;

            EkRequestInformation localRequestInfo = RequestInformation;
            localRequestInfo.CallerId = argUserId;

            EkContent ekContent = new EkContent(localRequestInfo);

            returnVal = ekContent.IsARoleMember(AdministratorRoleId, argUserId, false);

            if (returnVal)
            {
                return returnVal;
            }
            if (_RequestInfo.CallerId == InternalAdminId && argUserId != InternalAdminId)
            {
                returnVal = _MessageBoardRW.IsUserAdmin(argUserId);
            }
            else
            {
                returnVal = ekContent.IsAllowed(0, 0, "content", "isadmin", 0);
            }

            return (returnVal);

        }
        private bool IsGroupMember(long argGroupId, long argMemberId)
        {
            CommunityGroup cgrp = new CommunityGroup(_RequestInfo);
            return (cgrp.IsGroupUser(argGroupId, argMemberId));
        }
        private bool IsGroupAdmin(long argGroupId, long argMemberId)
        {
            CommunityGroup cgrp = new CommunityGroup(_RequestInfo);
            return (cgrp.IsGroupAdmin(argGroupId, argMemberId));
        }

        /// <summary>
        /// Verify user has permissions to modify/view specific data.
        /// </summary>
        /// <param name="objectId">ObjectId of associated view/edit object.</param>
        /// <param name="objectType">ObjectType of associated view/edit object.</param>
        /// <param name="editMode">Enumeration editMode -- Must be either Inserting, Updating, Deleting, or None.</param>
        /// <param name="callerId">User Id of logged-in caller.</param>
        private bool HasPermission(long objectId, MessageBoardObjectType objectType, EditMode editMode, long callerId)
        {
            string strMessage = string.Empty;
            EkContent contentApi = this.GetEkContentInstance;
            if (objectType == MessageBoardObjectType.Reply)
            {
                return true;
            }
            if (objectType == MessageBoardObjectType.Content)
            {
                if (!_MessageBoardRW.IsContentPrivate(objectId, this._RequestInfo.ContentLanguage))
                {
                    return true;
                }
            }
            if (objectType == MessageBoardObjectType.User)
            {
                if (_MessageBoardRW.IsUserProfilePrivate(objectId))
                {
                    if (contentApi.IsFriendForUser(objectId, callerId))
                    {
                        return (true);
                    }
                    return (false);
                }
                else
                {
                    return (true);
                }
            }
            if (objectType == MessageBoardObjectType.Group)
            {
                if (!_MessageBoardRW.IsGroupOpen(objectId) && !IsGroupMember(objectId, callerId))
                {
                    return false;
                }
                return true;
            }
            if (objectType == MessageBoardObjectType.Content)
            {
                return (contentApi.IsAllowed(objectId, this._RequestInfo.ContentLanguage, "Content", "readonly", callerId));
            }
            if (objectType == MessageBoardObjectType.User)
            {
                if (!this.IsUserAdmin(callerId) && objectId != callerId)
                {
                    return (false);
                }
                return (true);
            }
            return false;

        }

        /// <summary>
        /// Helper method to copy data to perform any necessary validation.
        /// </summary>
        /// <param name="argRowToCopy">MessageBoardData to copy.</param>
        /// <returns></returns>
        private static MessageBoardData MakeCopy(MessageBoardData argRowToCopy)
        {
            MessageBoardData returnRow = new MessageBoardData();

            returnRow.MessageId = argRowToCopy.MessageId;
            returnRow.ObjectId = argRowToCopy.ObjectId;
            returnRow.ObjectType = argRowToCopy.ObjectType;
            returnRow.UserId = argRowToCopy.UserId;
            returnRow.DateCreated = argRowToCopy.DateCreated;
            returnRow.DateModified = argRowToCopy.DateModified;
            returnRow.MessageText = argRowToCopy.MessageText;
            returnRow.LanguageId = argRowToCopy.LanguageId;
            returnRow.UserFirstName = argRowToCopy.UserFirstName;
            returnRow.UserLastname = argRowToCopy.UserLastname;
            returnRow.UserName = argRowToCopy.UserName;
            returnRow.UserAvatar = argRowToCopy.UserAvatar;
            returnRow.DisplayName = argRowToCopy.DisplayName;
            returnRow.DisplayUserName = argRowToCopy.DisplayUserName;
            returnRow.UserEmailAddress = argRowToCopy.UserEmailAddress;
            returnRow.Status = argRowToCopy.Status;
            return returnRow;
        }
        #endregion

        #region V8 new method

        /// <summary>
        /// Adds a new message to a message board
        /// </summary>
        /// <param name="messageBoardData"></param>
        /// <returns></returns>
        public MessageBoardData Add(MessageBoardData messageBoardData)
        {
            Log.WriteStartMethod();
            try
            {
                // The message is the caller's own; only the internal admin posts for the user the data names.
                long callerUserId = (RequestInformation.CallerId == InternalAdminId) ? messageBoardData.UserId : RequestInformation.CallerId;
                return (CreateMessageBoardRecord(messageBoardData.ObjectId, messageBoardData.ObjectType, messageBoardData.MessageText, messageBoardData.IsModerated, callerUserId));
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Update an existing message in a message board
        /// </summary>
        /// <param name="messageBoardData"></param>
        /// <returns></returns>
        public MessageBoardData Update(MessageBoardData messageBoardData)
        {
            Log.WriteStartMethod();

            CheckUserLogin();
            try
            {
                // Rights are the caller's; only the internal admin acts for the user the data names.
                long callerUserId = (RequestInformation.CallerId == InternalAdminId) ? messageBoardData.UserId : RequestInformation.CallerId;
                MessageBoardData currData = this.GetMessageBoardEntry(messageBoardData.MessageId, messageBoardData.ObjectId, messageBoardData.ObjectType, messageBoardData.IsModerated, callerUserId);
                messageBoardData.Status = currData.Status;
                this.UpdateRecord(messageBoardData, currData, messageBoardData.IsModerated, callerUserId);

                OnAfterUpdate(messageBoardData);

                return messageBoardData;
            }
            catch (DataException e)
            {
                throw e;
            }
            catch (ArgumentException e)
            {
                throw e;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Delete a manager item
        /// </summary>
        /// <param name="id">Id of the item</param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                this.DeleteMessageBoardRecord(id, 0, MessageBoardObjectType.Content, false, this.RequestInformation.CallerId);

                this.OnAfterDelete(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Delete a manager item based on object id and type
        /// </summary>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object type</param>
        public void Delete(long objectId, MessageBoardObjectType objectType)
        {
            Log.WriteStartMethod();
            try
            {
                if (!this.IsUserAdmin(this.RequestInformation.CallerId))
                {
                    this.DeleteMessageBoardRecords(objectId, objectType, this.RequestInformation.CallerId, false, this.RequestInformation.CallerId);
                }
                else
                {
                    this.DeleteMessageBoardRecords(objectId, objectType, false, this.RequestInformation.CallerId);
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Delete manager items
        /// </summary>
        /// <param name="ids">Ids of the items</param>
        public void Delete(List<long> ids)
        {
            Log.WriteStartMethod();
            try
            {
                this.DeleteMessages(ids, this.RequestInformation.CallerId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retrieve a message
        /// </summary>
        /// <param name="id">Message id</param>
        /// <returns></returns>
        public MessageBoardData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                return (this.GetMessageBoardEntry(id, false, this.RequestInformation.CallerId));
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }



        /// <summary>
        /// Gets the list of records for the given criteria
        /// </summary>
        /// <param name="criteria"> Criteria to get the list </param>
        /// <returns> List of message board items</returns>
        public List<MessageBoardData> GetList(MessageBoardCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return (_MessageBoardRW.GetList(criteria));
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        List<MessageBoardData> IMessageBoardManager.GetListRef(ref MessageBoardCriteria criteria)
        {
            return (this.GetList(criteria));
           
        }


        /// <summary>
        /// Approve a message for display
        /// </summary>
        /// <param name="id">message id</param>
        public void Approve(long id)
        {
            Log.WriteStartMethod();
            try
            {
                this.ApproveMessages(new List<long>() { id }, this.RequestInformation.CallerId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Approves messages for display
        /// </summary>
        /// <param name="ids">message ids</param>
        public void Approve(List<long> ids)
        {
            Log.WriteStartMethod();
            try
            {
                this.ApproveMessages(ids, this.RequestInformation.CallerId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retrieves the replies to a specific message
        /// </summary>
        /// <param name="id">message id</param>
        /// <returns>A list of messages message replies</returns>
        public List<MessageBoardData> GetReplyList(long id)
        {
            Log.WriteStartMethod();
            try
            {
                return (this.GetMessageReplies(id, false, this.RequestInformation.CallerId).ToList());
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retrieves a list of unapproved posts
        /// </summary>
        /// <param name="objectType">The type of msg board ouwner</param>
        /// <param name="objectId">The id of the mesasge board owner</param>
        /// <param name="Paging">Paging object</param>
        /// <returns>A list of message board data objects</returns>
        public List<MessageBoardData> GetUnapprovedList(MessageBoardObjectType objectType, long objectId, PagingInfo Paging)
        {
            Log.WriteStartMethod();
            try
            {
                return (this.GetUnApprovedList(objectId, objectType, Paging, this.RequestInformation.UserId).ToList());
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        protected List<MessageBoardStrategy> MessageBoardStrategyList
        {
            get
            {
                if (this._messageBoardStrategyList == null)
                {
                    this._messageBoardStrategyList = ObjectFactory.GetStrategyList<MessageBoardStrategy>("MessageBoard");

                }

                return (this._messageBoardStrategyList);
            }
        }
        private List<MessageBoardStrategy> _messageBoardStrategyList = null;

        protected void OnAfterDelete(long id)
        {
            foreach (MessageBoardStrategy strategy in this.MessageBoardStrategyList)
            {
                CmsEventArgs eventArgs = new CmsEventArgs(id, this.RequestInformation);
                strategy.OnAfterDelete(id, eventArgs);
            }
        }

        protected void OnAfterUpdate(MessageBoardData todoList)
        {
            foreach (MessageBoardStrategy strategy in this.MessageBoardStrategyList)
            {
                CmsEventArgs eventArgs = new CmsEventArgs(todoList.Id, this.RequestInformation);
                strategy.OnAfterUpdate(todoList, eventArgs);
            }
        }


        public bool IsUserMessageBoardAdmin(long objectId, MessageBoardObjectType objectType, long userId)
        {
            bool isAdmin = false;

            if (objectType == MessageBoardObjectType.Content)
            {
                isAdmin = IsUserAdmin(userId);
            }

            if (!isAdmin && objectType == MessageBoardObjectType.Group)
            {
                // Group admin or cms admin only
                isAdmin = IsGroupAdmin(objectId, userId);

                if (!isAdmin)
                {
                    isAdmin = IsUserAdmin(userId);
                }
            }

            if (objectType == MessageBoardObjectType.User)
            {
                // If the owner of the object is the same as user passed in - then the user is an admin,
                // or the user is the cms admin
                if (objectId == userId || IsUserAdmin(userId))
                {
                    isAdmin = true;
                }
            }

            return isAdmin;
        }


        #region Spam Detection

        /// <summary>
        /// Checks whether a message is considered spam.
        /// </summary>
        /// <param name="objectId">Object Id</param>
        /// <param name="objectType">Object Type</param>
        /// <param name="userId">User Id</param>
        /// <param name="messageText">Message Text</param>
        /// <param name="spamControlType">Spam control type</param>
        /// <param name="spamTimeSpan">Spam time span</param>
        /// <returns></returns>
        public bool IsSpam(long objectId, MessageBoardObjectType objectType, long userId, string messageText, MessageBoardSpamControlType spamControlType, int spamTimeSpan)
        {
            return _MessageBoardRW.IsSpam(objectId, (int)objectType, userId, messageText, (int)spamControlType, spamTimeSpan);
        }

        #endregion

        #region Email
        private void SendEmail(MessageBoardData argRow, EditMode editmode)
        {
            string strSubject = string.Empty;
            string strMessage = string.Empty;
            string strMailTo = string.Empty;
            string strUserName = string.Empty;

            if (string.IsNullOrEmpty(argRow.DisplayName))
            {
                strUserName = argRow.UserFirstName + " " + argRow.UserLastname;
            }
            else
            {
                strUserName = argRow.DisplayName;
            }

            if (editmode == EditMode.Inserting && argRow.ObjectType == MessageBoardObjectType.User && argRow.ObjectId != argRow.UserId)
            {
                strSubject = Errors.MessageBoard_EmailSubject.Replace("@USERNAME", strUserName);
                strMailTo = _MessageBoardRW.GetUserEmailAddress(argRow.ObjectId);
                if (!string.IsNullOrEmpty(strMailTo))
                {
                    SendEmail(strMailTo, strSubject, argRow.MessageText);
                }
            }
            if (argRow.ObjectType == MessageBoardObjectType.Group && argRow.Status == "A")
            {
                List<MessageBoardRW.GroupMemberInfo> lstGroupMembers;
                lstGroupMembers = _MessageBoardRW.GetGroupMembers(argRow.ObjectId);
                strSubject = Errors.MessageBoard_GroupEmailSubject.Replace("@USERNAME", strUserName);
                strSubject = strSubject.Replace("@GROUPNAME", lstGroupMembers[0].GroupName);
                foreach (MessageBoardRW.GroupMemberInfo grpMbr in lstGroupMembers)
                {
                    if (!string.IsNullOrEmpty(grpMbr.Email))
                    {
                        SendEmail(grpMbr.Email, strSubject, argRow.MessageText);
                    }
                }

            }
        }
        private void SendEmail(string argMailTo, string argSubject, string argMessage)
        {

            EkMailService objMail = new EkMailService(this._RequestInfo);
            objMail.MailTo = argMailTo;
            objMail.MailFrom = _RequestInfo.InvitationFromEmail;
            objMail.MailSubject = argSubject;
            objMail.MailBodyText = argMessage;

            if (!string.IsNullOrEmpty(objMail.MailTo))
            {
                objMail.SendMail();
            }
        }
        #endregion
        #endregion
    }
}
