namespace Jallavik.Cms.Community
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework;
    /// <summary>
    /// Defines the MessageBoardManager contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(MessageBoardData))]
    [ServiceKnownType(typeof(EkEnumeration.MessageBoardObjectType))]
    [ServiceKnownType(typeof(MessageBoardCriteria))]
    public interface IMessageBoardManager : ICmsObject
    {
        /// <summary>
        /// Adds a new message board item
        /// </summary>
        /// <param name="messageBoardData">The message board data</param>
        /// <returns>The newly created message board item</returns>
        [OperationContract(Action = "Add")]
        MessageBoardData Add(MessageBoardData messageBoardData);

        /// <summary>
        /// Updates a message board item
        /// </summary>
        /// <param name="messageBoardData">The message board data</param>
        /// <returns>The updated message board item</returns>
        [OperationContract(Action = "Update")]
        MessageBoardData Update(MessageBoardData messageBoardData);

        /// <param name="id">The ID of the message board item</param>
        [OperationContract(Action = "Delete", Name = "Delete")]
        void Delete(long id);

        /// <summary>
        /// WCF does not allow two operations with the same name. Each Delete overload therefore
        /// carries its own Name and Action, and these strings are what remote callers bind to.
        /// Renaming one breaks existing clients.
        /// </summary>
        [OperationContract(Action = "DeleteByObjectType", Name = "DeleteByObjectType")]
        void Delete(long objectId, EkEnumeration.MessageBoardObjectType objectType);

        /// <summary>
        /// Deletes several items in one call. The Name and Action differ from the single-id Delete
        /// for the same WCF reason as above.
        /// </summary>
        [OperationContract(Action = "DeleteByIDs", Name = "DeleteByIDs")]
        void Delete(List<long> ids);
 
        /// <param name="id">The ID of the message board item</param>
        [OperationContract(Action = "GetItem")]
        MessageBoardData GetItem(long id);

        /// <param name="criteria">The criteria for search filtering and paging</param>
        [OperationContract(Action = "GetList")]
        List<MessageBoardData> GetList(MessageBoardCriteria criteria);

        /// <param name="criteria">The criteria for search filtering and paging</param>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<MessageBoardData> GetListRef(ref MessageBoardCriteria criteria);

        /// <summary>
        /// Approves a single item. The list form below needs its own Name because it overloads this
        /// method.
        /// </summary>
        [OperationContract(Action = "Approve")]
        void Approve(long id);

        /// <summary>
        /// Approves several ids in one operation. The distinct Name keeps the WCF operation names
        /// unique.
        /// </summary>
        [OperationContract(Action = "ApproveByIDs", Name = "ApproveByIDs")]        
        void Approve(List<long> ids);

        /// <summary>
        /// Retrieves the threaded list of replies for supplied message board id.
        /// </summary>
        [OperationContract(Action = "GetReplies")]
        List<MessageBoardData> GetReplyList(long id);

        /// <summary>
        /// Retrieves the unapproved message list for supplied object type and object id
        /// </summary>
        [OperationContract(Action = "GetUnapprovedList")]
        List<MessageBoardData> GetUnapprovedList(EkEnumeration.MessageBoardObjectType objectType, long objectId, PagingInfo paging);

        /// <summary>
        /// Checks whether user is authorized for mobile message board
        /// </summary>
        [OperationContract(Action = "IsUserMessageBoardAdmin")]
        bool IsUserMessageBoardAdmin(long objectId,EkEnumeration.MessageBoardObjectType objectType,long userId);
    }
}
