namespace Jallavik.Cms.Community
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework;

    /// <summary>
    /// Defines the MicroMessage messages contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(MicroMessageData))]
    [ServiceKnownType(typeof(MicroMessageCriteria))]
    [ServiceKnownType(typeof(PagingInfo))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
    public interface IMicroMessage : ICmsObject
    {
        /// <summary>
        /// Retrieves a list of MicroMessage messages based on supplied criteria.
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<MicroMessageData> GetList(Criteria<MicroMessageProperty> criteria);

        /// <summary>
        /// Retrieves a list of MicroMessage messages based on supplied criteria.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<MicroMessageData> GetListRef(ref Criteria<MicroMessageProperty> criteria);

        /// <summary>
        /// Retrieves a list of message created by the user specified.
        /// </summary>
        [OperationContract(Action = "GetUserMessageList")]
        List<MicroMessageData> GetUserMessageList(PagingInfo paging, long userID);


        /// <summary>
        /// Retrieves a list of message created by the caller user and also from all the users following the caller user. 
        /// </summary>
        [OperationContract(Action = "GetTimeLineMessageList")]
        List<MicroMessageData> GetTimeLineMessageList(PagingInfo paging, long callerUserID);

        /// <summary>
        /// Retrieves a list of message created by all colleagues of the caller user.
        /// </summary>
        [OperationContract(Action = "GetColleagueMessageList")]
        List<MicroMessageData> GetColleagueMessageList(PagingInfo paging, long callerUserID);

        /// <summary>
        /// Retrieves the MicroMessage message for the specified identifier.
        /// </summary>
        /// <param name="id">The MicroMessage message ID</param>
        /// <returns>MicroMessageData</returns>
        [OperationContract(Action = "GetItem")]
        MicroMessageData GetItem(long id);

        /// <summary>
        /// Adds the specified MicroMessage message
        /// </summary>
        /// <param name="data">Contains MicroMessage message data</param>
        /// <returns>MicroMessageData</returns>
        [OperationContract(Action = "Add")]
        MicroMessageData Add(MicroMessageData data);

        /// <summary>
        /// Deletes the specified MicroMessage comment
        /// </summary>
        /// <param name="Id">The MicroMessage comment ID</param>
        [OperationContract(Action="Delete")]
        void Delete(long Id);

        /// <summary>
        /// Retrieves the replies for specified message.
        /// </summary>
        [OperationContract(Action = "GetReplyList")]
        List<MicroMessageData> GetReplyList(long parentMessageId);

        /// <summary>
        /// Adds the message reply.
        /// </summary>
        [OperationContract(Action = "AddReply")]
        void AddReply(long parentMessageId, string messageText);

        /// <summary>
        /// Determines whether the supplied MicroMessage is a spam.
        /// </summary>
        [OperationContract(Action = "IsSpam")]
        bool IsSpam(EkEnumeration.MicroMessageSpamControlType spamControlType, int SpamTimeSpan, MicroMessageData data);
        /// <summary>
        /// Searches messages by free text, with results paged through PagingInfo.
        /// </summary>
        [OperationContract(Action = "GetSearchList")]
        List<MicroMessageData> GetSearchList(PagingInfo paging, string searchText);
        /// <summary>
        /// Lets callers check whether full-text search is available before calling GetSearchList.
        /// </summary>
        [OperationContract(Action = "IsFullTextSearchInstalled")]
        bool IsFullTextSearchInstalled();
    }
}
