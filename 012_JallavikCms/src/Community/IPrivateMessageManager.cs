namespace Jallavik.Cms.Community
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework;

    /// <summary>
    /// Defines the PrivateMessageManager contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(PrivateMessageData))]
    [ServiceKnownType(typeof(PrivateMessageRecipientData))]
    [ServiceKnownType(typeof(PrivateMessageCriteria))]
    [ServiceKnownType(typeof(PrivateMessageProperty))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
    public interface IPrivateMessageManager : ICmsObject
    {
        /// <summary>
        /// Sends a new message.
        /// </summary>
        /// <param name="messageData">The message data</param>
        /// <returns>The newly sent private message item</returns>
        [OperationContract(Action = "Send")]
        PrivateMessageData Send(PrivateMessageData messageData);

        /// <param name="id">The ID of the private message item</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Marks a private message as having been read.
        /// </summary>
        /// <param name="messageId">The message id</param>
        [OperationContract(Action = "MarkRead")]
        void MarkRead(long messageId);

        /// <summary>
        /// Marks a private message as not having been read.
        /// </summary>
        /// <param name="messageId">The message id</param>
        [OperationContract(Action = "MarkUnread")]
        void MarkUnread(long messageId);
 
        /// <param name="id">The ID of the private message item</param>
        [OperationContract(Action = "GetItem")]
        PrivateMessageData GetItem(long id);

        /// <param name="criteria">The criteria for search filtering and paging</param>
        [OperationContract(Action = "GetList")]
        List<PrivateMessageData> GetList(PrivateMessageCriteria criteria);

        /// <param name="criteria">The criteria for search filtering and paging</param>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<PrivateMessageData> GetListRef(ref PrivateMessageCriteria criteria);
    }
}
