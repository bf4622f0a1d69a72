/*
 * Declares the message board contract. Each board belongs to some object, identified by an object
 * id paired with a MessageBoardObjectType. The methods create, read, edit, approve and delete
 * entries, count them, switch moderation on or off and check text for spam. Most calls also take
 * an isModerated flag and the calling user's id, which comes last. It carries no service
 * attributes, so it is not exposed as a WCF operation.
 */
namespace Jallavik.Cms.Community
{
    using System.Collections.ObjectModel;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    /// <summary>
    /// For Internal Use Only
    /// 
    /// This interface defines the contract for the MessageBoard class. All MessageBoard classes must implement this interface.
    /// </summary>
    public interface IMessageBoard : ICmsObject
    {
        /// <summary>
        /// An entry is addressed by messageId together with the objectId and objectType of the
        /// board that owns it; the same pattern recurs in the delete, get and update methods.
        /// </summary>
        MessageBoardData ApproveMessage(long messageId, long objectId, EkEnumeration.MessageBoardObjectType objectType, bool isModerated, long callerUserId);
        MessageBoardData CreateMessageBoardRecord(long objectId, EkEnumeration.MessageBoardObjectType objectType, string messageText, bool isModerated, long callerUserId);
        bool DeleteMessageBoardRecord(long messageId, long objectId, EkEnumeration.MessageBoardObjectType objectType, bool isModerated, long callerUserId);
        /// <summary>
        /// The two overloads differ only by an extra userId placed before isModerated; keep it
        /// distinct from callerUserId, which stays last in both.
        /// </summary>
        bool DeleteMessageBoardRecords(long objectId, EkEnumeration.MessageBoardObjectType objectType, long userId, bool isModerated, long callerUserId);
        bool DeleteMessageBoardRecords(long objectId, EkEnumeration.MessageBoardObjectType objectType, bool isModerated, long callerUserId);
        /// <summary>
        /// The same extra userId distinguishes these two overloads, followed by ordering, direction
        /// and paging.
        /// </summary>
        Collection<MessageBoardData> GetMessageBoardEntries(long objectId, EkEnumeration.MessageBoardObjectType objectType, long userId, EkEnumeration.MessageBoardOrderBy orderBy, EkEnumeration.OrderByDirection orderDirection, PagingInfo paging, bool isModerated, long callerUserId);
        Collection<MessageBoardData> GetMessageBoardEntries(long objectId, EkEnumeration.MessageBoardObjectType objectType, EkEnumeration.MessageBoardOrderBy orderBy, EkEnumeration.OrderByDirection orderDirection, PagingInfo paging, bool isModerated, long callerUserId);
        MessageBoardData GetMessageBoardEntry(long messageId, long objectId, EkEnumeration.MessageBoardObjectType objectType, bool isModerated, long callerUserId);
        bool IsUserMessageBoardAdmin(long objectId, EkEnumeration.MessageBoardObjectType objectType, long userId);
        MessageBoardData UpdateMessageText(long messageId, long objectId, EkEnumeration.MessageBoardObjectType objectType, string newMessageText, bool isModerated, long callerUserId);
        /// <summary>
        /// Takes both the old and the new object id and type pairs, so an entry can move between
        /// boards of different types.
        /// </summary>
        MessageBoardData UpdateObject(long messageId, long oldObjectId, EkEnumeration.MessageBoardObjectType oldObjectType, long newObjectId, EkEnumeration.MessageBoardObjectType newObjectType, bool isModerated, long callerUserId);
        MessageBoardData UpdateUserId(long messageId, long objectId, EkEnumeration.MessageBoardObjectType objectType, long newUserId, bool isModerated, long callerUserId);
        /// <summary>
        /// Unlike the other members, these two put callerUserId before isModerated.
        /// </summary>
        int GetRecordCount(long objectId, EkEnumeration.MessageBoardObjectType objectType, long callerUserId, bool isModerated);
        int GetRowCount(long objectId, EkEnumeration.MessageBoardObjectType objectType, long callerUserId, bool isModerated);
        Collection<MessageBoardData> GetMessageReplies(long messageId, bool isModerated, long callerUserId);
        /// <summary>
        /// Takes neither a caller id nor a moderation flag; it judges userId and messageText using
        /// the given spam control type and an int time span.
        /// </summary>
        bool IsSpam(long objectId, EkEnumeration.MessageBoardObjectType objectType, long userId, string messageText, EkEnumeration.MessageBoardSpamControlType spamControlType, int spamTimeSpan);
        void EnableModeration(long objectId, EkEnumeration.MessageBoardObjectType objectType, long callerUserId);
        void DisableModeration(long objectId, EkEnumeration.MessageBoardObjectType objectType, long callerUserId);
        /// <summary>
        /// Reads the moderation state of a board without a caller id, unlike EnableModeration and
        /// DisableModeration.
        /// </summary>
        bool IsModerated(long objectId, EkEnumeration.MessageBoardObjectType objectType);
        /// <summary>
        /// Three paged overloads, each wider in scope: one board, then every board of a type, then
        /// all boards.
        /// </summary>
        Collection<MessageBoardData> GetUnApprovedList(long ObjectId, EkEnumeration.MessageBoardObjectType objectType, PagingInfo paging, long callerUserId);
        Collection<MessageBoardData> GetUnApprovedList(EkEnumeration.MessageBoardObjectType objectType, PagingInfo paging, long callerUserId);
        Collection<MessageBoardData> GetUnApprovedList(PagingInfo paging, long callerUserId);        
        /// <summary>
        /// Approval overloads take the ids alone, the ids plus the owning board, or only a board.
        /// </summary>
        void ApproveMessages(List<long> MessageIdList, long callerUserId);
        void ApproveMessages(List<long> MessageIdList, long objectId, EkEnumeration.MessageBoardObjectType objectType, long callerUserId);
        /// <summary>
        /// Takes only ids and the caller, with no board or moderation flag.
        /// </summary>
        void DeleteMessages(List<long> messageIdList, long callerUserId);
        /// <summary>
        /// Looks up an entry by its id alone, without the owning board.
        /// </summary>
        MessageBoardData GetMessageBoardEntry(long messageId, bool isModerated, long callerUserId);
        void ApproveMessages(long objectId, EkEnumeration.MessageBoardObjectType objectType, long callerUserId); 
    }
}
