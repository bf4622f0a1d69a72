/*
 * Handles private messages for the current request. Send validates the sender, copies the message
 * into a Content.PrivateMessage and delivers it to recipients built from their user IDs, then
 * writes the new Id back into the caller's data. MarkRead, MarkUnread and Delete each build a
 * PrivateMessage that holds only the Id and call the matching action on it. GetItem reuses GetList
 * with a single Id filter, and GetList adds visibility filters before passing the criteria to the
 * lazily created data access object. Send, MarkRead, MarkUnread, Delete, GetItem and GetList write
 * start and end log entries in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.BusinessObjects.Community
{
    using DataContracts = Jallavik.Cms;

    /// <summary>
    /// Provides methods for managing private messages.
    /// </summary>
    internal class PrivateMessageManager : CmsBusinessObject, Jallavik.Cms.Community.IPrivateMessageManager
    {
        /// <summary>
        /// Cached data access object. The MessageManagerDal property sets it once and reuses it for
        /// the life of this manager.
        /// </summary>
        Jallavik.Cms.BusinessObjects.Community.DataIO.MessageManagerDal _messageMangerDal;

        #region constructors and initializers

        public PrivateMessageManager()
        {

        }

        public PrivateMessageManager(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region privates

        /// <summary>
        /// Creates the data access object on first use from RequestInformation and then keeps it,
        /// so later changes to RequestInformation do not reach it. Throws InvalidObjectException if
        /// RequestInformation is still null at that point.
        /// </summary>
        private DataIO.MessageManagerDal MessageManagerDal
        {
            get
            {
                if (this._messageMangerDal == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    this._messageMangerDal = new Jallavik.Cms.BusinessObjects.Community.DataIO.MessageManagerDal(
                        RequestInformation);
                }
                return this._messageMangerDal;
            }
        }

        #endregion

        #region IMessageManager Members

        public DataContracts.PrivateMessageData Send(DataContracts.PrivateMessageData messageData)
        {
            Log.WriteStartMethod();
            try
            {
                // May set FromUserID to the current user, and throws if a non-admin sends as
                // someone else. It must run before SetValues so that the copied message carries
                // the final sender.
                this.ValidateDataObject(messageData);

                Jallavik.Cms.Content.PrivateMessage insertedMessage = new Jallavik.Cms.Content.PrivateMessage(RequestInformation);
                insertedMessage.SetValues(messageData);

                // A null Recipients makes this List constructor throw ArgumentNullException. Each
                // recipient becomes a UserData with only its Id set, taken from ToUserID.
                List<DataContracts.PrivateMessageRecipientData> recipientDataList =
                    new List<DataContracts.PrivateMessageRecipientData>(messageData.Recipients);
                List<UserData> recipientUsers = recipientDataList.ConvertAll(
                    delegate(DataContracts.PrivateMessageRecipientData r)
                    {
                        return new UserData { Id = r.ToUserID, };
                    });

                insertedMessage.Send(recipientUsers.ToArray());
                // The caller's object is changed in place and returned, so it now carries the Id
                // assigned when the message was sent.
                messageData.Id = insertedMessage.Id;
                return messageData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void MarkRead(long messageId)
        {
            Log.WriteStartMethod();
            try
            {
                // Only the Id is set on the message object before MarkAsRead is called; no other
                // fields are loaded.
                Jallavik.Cms.Content.PrivateMessage pmsg = new Jallavik.Cms.Content.PrivateMessage(RequestInformation);
                pmsg.Id = messageId;
                pmsg.MarkAsRead();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void MarkUnread(long messageId)
        {
            Log.WriteStartMethod();
            try
            {
                Jallavik.Cms.Content.PrivateMessage pmsg = new Jallavik.Cms.Content.PrivateMessage(RequestInformation);
                pmsg.Id = messageId;
                pmsg.MarkAsUnread();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                Jallavik.Cms.Content.PrivateMessage pmsg = new Jallavik.Cms.Content.PrivateMessage(RequestInformation);
                pmsg.Id = id;
                pmsg.DeleteMessage();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Finds one message through GetList with an Id equality filter, so the same visibility
        /// filters and logging apply. Returns the first match, or null when nothing matches.
        /// </summary>
        public DataContracts.PrivateMessageData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                Jallavik.Cms.Community.PrivateMessageCriteria criteria = new Jallavik.Cms.Community.PrivateMessageCriteria();
                criteria.AddFilter(PrivateMessageProperty.Id, CriteriaFilterOperator.EqualTo, id);
                List<DataContracts.PrivateMessageData> messages = this.GetList(criteria);
                if (messages.Count > 0)
                {
                    return messages[0];
                }
                return null;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public List<DataContracts.PrivateMessageData> GetList(Jallavik.Cms.Community.PrivateMessageCriteria criteria)
        {
            List<DataContracts.PrivateMessageData> result = null;
            Log.WriteStartMethod();
            try
            {
                // When a Group filter is present, messages whose MessageBox value is 2 are
                // excluded. The filter is added to the caller's own criteria object and stays on
                // it after this call.
                if (criteria.FindAllFieldFilters(PrivateMessageProperty.Group).Count > 0)
                {
                    criteria.RequiredFilterGroup.AddFilter(PrivateMessageProperty.MessageBox, CriteriaFilterOperator.NotEqualTo, 2);
                }

                // In the same way, a ToUserId filter adds a required condition that excludes rows
                // whose MemberVisibility value is 2.
                if (criteria.FindAllFieldFilters(PrivateMessageProperty.ToUserId).Count > 0)
                {
                    criteria.RequiredFilterGroup.AddFilter(PrivateMessageProperty.MemberVisibility, CriteriaFilterOperator.NotEqualTo, 2);
                }

                result = MessageManagerDal.GetList(criteria);

                return result;
            }
            finally
            {
                Log.WriteEndMethod();
            }
		}

		/// <summary>
		/// Interface form that takes the criteria by ref. The reference is never reassigned, so the
		/// caller keeps the same object, including any filters GetList added.
		/// </summary>
		List<DataContracts.PrivateMessageData> Jallavik.Cms.Community.IPrivateMessageManager.GetListRef(ref Jallavik.Cms.Community.PrivateMessageCriteria criteria)
		{
            return this.GetList(criteria);
        }

        /// <summary>
        /// Runs the base validation, then checks private messages only. A FromUserID of 0 defaults
        /// to the current user, and any other sender ID is allowed only for admins. Example: for
        /// current user 42, FromUserID 0 becomes 42 and passes, while FromUserID 7 from a non-admin
        /// throws CmsException.
        /// </summary>
        protected override void ValidateDataObject<T>(CmsData<T> data)
        {
            base.ValidateDataObject<T>(data);
            if (data is DataContracts.PrivateMessageData)
            {
                DataContracts.PrivateMessageData msgData = data as DataContracts.PrivateMessageData;

                if (msgData.FromUserID == 0)
                {
                    msgData.FromUserID = RequestInformation.UserId;
                }

                if ((msgData.FromUserID != RequestInformation.UserId) &&
                    !IsAdmin())
                {
                    // admins are allowed to send as any other  user
                    throw new CmsException("FromUserID must be the same as the currently logged in user or must be sent by an admin");
                }
            }
        }

        #endregion
    }
}
