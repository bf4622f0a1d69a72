/*
 * Gives access to micro-messages by forwarding to an IMicroMessage obtained lazily from
 * RequestInformation and cached on the instance. The calls cover listing by criteria, user,
 * timeline, colleagues or search text, as well as fetching, adding, deleting, replies and a spam
 * check. No logging or exception handling is added, so service errors reach the caller directly.
 * Two overloads supply a default caller: the timeline passes 0 and the colleague list passes
 * RequestInformation.CallerId.
 */
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using Jallavik.Cms.Framework;

namespace Jallavik.Cms.Framework.SocialNetworking
{
    /// <summary>
    /// Obsolete and hidden from editor completion; the attribute message names the replacement
    /// type.
    /// </summary>
    [System.Obsolete("Use Jallavik.Cms.Framework.Community.MicromessageManager"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class MicroMessage : CmsApi<MicroMessage>
    {
        /// <summary>
        /// Backing field for GetInstance; null until the first call.
        /// </summary>
        private IMicroMessage _MicroMessageBL = null;

        #region Constructors

        public MicroMessage()
        {
        }

        /// <summary>
        /// This constructor is used to determine where to retrieve data from, such as
        /// from a cached copy, from staging, or live.
        /// </summary>
        /// <param name="mode"></param>
        public MicroMessage(EkEnumeration.ApiAccessMode mode)
            : base(mode)
        {
        }
        #endregion

        #region Methods
        public List<MicroMessageData> GetList(Criteria<MicroMessageProperty> criteria)
        {
            return this.GetInstance.GetList(criteria);
        }

        public List<MicroMessageData> GetUserMessageList(PagingInfo paging, long userId)
        {
            return this.GetInstance.GetUserMessageList(paging, userId);
        }

        public List<MicroMessageData> GetTimeLineMessageList(PagingInfo paging)
        {
            // Passes 0 as the caller id, which differs from the colleague overload below, where
            // the default comes from RequestInformation.CallerId.
            return GetInstance.GetTimeLineMessageList(paging, 0);
        }

        public List<MicroMessageData> GetTimeLineMessageList(PagingInfo paging, long callerUserId)
        {
            return GetInstance.GetTimeLineMessageList(paging, callerUserId);
        }

        public List<MicroMessageData> GetColleagueMessageList(PagingInfo paging)
        {
            // The caller id is read from RequestInformation on each call, so it reflects the
            // current request context.
            return GetInstance.GetColleagueMessageList(paging, this.RequestInformation.CallerId);
        }

        public List<MicroMessageData> GetColleagueMessageList(PagingInfo paging, long callerUserId)
        {
            return GetInstance.GetColleagueMessageList(paging, callerUserId);
        }

        public MicroMessageData GetItem(long id)
        {
            return GetInstance.GetItem(id);
        }

        /// <summary>
        /// The search text is forwarded as given; this wrapper neither trims it nor checks it for
        /// empty.
        /// </summary>
        public List<MicroMessageData> GetSearchList(PagingInfo paging, string searchText)
        {
            return GetInstance.GetSearchList(paging, searchText);
        }

        /// <summary>
        /// Asks the service every time; the answer is not cached here.
        /// </summary>
        public bool IsFullTextSearchInstalled()
        {
            return GetInstance.IsFullTextSearchInstalled();
        }

        public void Add(MicroMessageData data)
        {
            this.GetInstance.Add(data);
        }

        public void Delete(long Id)
        {
            this.GetInstance.Delete(Id);
        }

        public List<MicroMessageData> GetReplyList(long parentMessageId)
        {
            return GetInstance.GetReplyList(parentMessageId);
        }

        /// <summary>
        /// Takes only the parent id and the text, unlike Add, which takes a full MicroMessageData.
        /// </summary>
        public void AddReply(long parentMessageId, string messageText)
        {
            GetInstance.AddReply(parentMessageId, messageText);
        }

        #endregion

        #region Accessors

        private IMicroMessage GetInstance
        {
            get
            {
                // ObjectFactory runs on first access only; all later methods reuse the cached
                // service.
                if (_MicroMessageBL == null)
                {
                    _MicroMessageBL = ObjectFactory.GetMicroMessage(this.RequestInformation);
                }
                return _MicroMessageBL;
            }
        }

        #endregion

        #region Spam Control

        /// <summary>
        /// The control type, time span and message are passed to the service unchanged; this
        /// wrapper applies no checks of its own.
        /// </summary>
        public bool IsSpam(EkEnumeration.MicroMessageSpamControlType spamControlType, int SpamTimeSpan, MicroMessageData data)
        {
            return GetInstance.IsSpam(spamControlType, SpamTimeSpan, data);
        }

        #endregion
    }
}
