/*
 * Gives access to micro-messages through an IMicroMessage service. It covers listing by criteria,
 * user, public timeline, colleagues and search, reading and adding messages and replies, deleting,
 * and spam checks. The service is created by ObjectFactory on first use and cached. Unlike the
 * other managers, these methods have no try/catch, so exceptions reach the caller without being
 * logged here. Several methods reorder their arguments or supply one themselves before calling the
 * service.
 */
namespace Jallavik.Cms.Framework.Community
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;
    using static Jallavik.Cms.ObjectFactory;

    public class MicromessageManager : CmsApi<MicromessageManager>
    {
        /// <summary>
        /// Cached service, null until the property below first runs.
        /// </summary>
        private IMicroMessage _MicroMessageBL;
        public MicromessageManager() { }
        public MicromessageManager(ApiAccessMode mode) : base(mode) { }
        /// <summary>
        /// The assignment inside return stores the new service and returns it in one step. Later
        /// reads take the else branch.
        /// </summary>
        protected IMicroMessage MicromessageManagerService
        {
            get
            {
                if (_MicroMessageBL == null)
                {
                    return _MicroMessageBL = ObjectFactory.GetMicroMessage(RequestInformation);
                }
                else
                {
                    return _MicroMessageBL;
                }
            }
        }
        public List<MicroMessageData> GetList(MicroMessageCriteria criteria)
        {
            return MicromessageManagerService.GetList(criteria);
        }
        public List<MicroMessageData> GetUserMessageList(long userId, PagingInfo paging)
        {
            // The order is swapped for the service: paging goes first and userId second.
            return MicromessageManagerService.GetUserMessageList(paging, userId);
        }
        public List<MicroMessageData> GetPublicMessageList(PagingInfo paging)
        {
            // Passes the literal 0 as the second argument. This method takes no user id of its
            // own.
            return MicromessageManagerService.GetTimeLineMessageList(paging, 0);
        }
        public List<MicroMessageData> GetColleagueMessageList(PagingInfo paging)
        {
            // Uses RequestInformation.CallerId, so the list is always for the current caller, and
            // no other user id can be given.
            return MicromessageManagerService.GetColleagueMessageList(paging, RequestInformation.CallerId);
        }
        public MicroMessageData GetItem(long id)
        {
            return MicromessageManagerService.GetItem(id);
        }
        public List<MicroMessageData> GetSearchList(string searchText, PagingInfo paging)
        {
            // The arguments are swapped again: paging first, then searchText.
            return MicromessageManagerService.GetSearchList(paging, searchText);
        }
        public bool IsFullTextSearchInstalled()
        {
            return MicromessageManagerService.IsFullTextSearchInstalled();
        }
        public MicroMessageData Add(MicroMessageData data)
        {

            return MicromessageManagerService.Add(data);
        }
        public void Delete(long Id)
        {
            MicromessageManagerService.Delete(Id);
        }
        public List<MicroMessageData> GetReplyList(long parentMessageId)   
        {
            return MicromessageManagerService.GetReplyList(parentMessageId);
        }
        public void AddReply(long parentMessageId, string messageText)
        {
            // Forwards the parent id and raw text and returns nothing. Use GetReplyList afterwards
            // to read the stored reply.
            MicromessageManagerService.AddReply(parentMessageId, messageText);
        }
        public bool IsSpam(EkEnumeration.MicroMessageSpamControlType spamControlType, int SpamTimeSpan, MicroMessageData data)
        {
            // All three spam-control arguments are forwarded unchanged, and the service's answer
            // is returned as is.
            return MicromessageManagerService.IsSpam(spamControlType,SpamTimeSpan, data);
        }

    }
}
