/*
 * Handles private messages through an IPrivateMessageManager service: send, delete, mark read or
 * unread, single lookup and criteria-based listing. The service comes from ObjectFactory on first
 * use with RequestInformation and is reused after that. Every method logs an exception with
 * EkException.LogException and rethrows it with throw;, so callers see the original error and
 * stack trace.
 */
namespace Jallavik.Cms.Framework.Community
{
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.Community;
    using System.Collections.Generic;


    public class PrivateMessageManager : CmsApi<PrivateMessageManager>
    {
        /// <summary>
        /// Cached service, null until MessageManagerService is first read.
        /// </summary>
        private IPrivateMessageManager _messageManagerService;
        public PrivateMessageManager() { }
        public PrivateMessageManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The first read assigns and returns the factory result in one expression. Every later
        /// read returns the stored instance.
        /// </summary>
        protected IPrivateMessageManager MessageManagerService
        {
            get
            {
                if (_messageManagerService == null)
                {
                    return _messageManagerService = ObjectFactory.GetPrivateMessageManager(RequestInformation);
                }
                else
                    return _messageManagerService;
            }
        }

        public PrivateMessageData Send(PrivateMessageData messageData)
        {
            try
            {
                // Returns the service's PrivateMessageData rather than the argument, so callers
                // should use the returned object.
                return MessageManagerService.Send(messageData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long id)
        {
            try
            {
                // The id is forwarded as given. Whether a missing id raises an error is up to the
                // service, and any error it raises is logged and rethrown.
                MessageManagerService.Delete(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void MarkRead(long messageId)
        {
            try
            {
                // Read and unread are separate calls that each take only the message id. Neither
                // one reads the current state first.
                MessageManagerService.MarkRead(messageId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void MarkUnread(long messageId)
        {
            try
            {
                MessageManagerService.MarkUnread(messageId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public PrivateMessageData GetItem(long id)
        {
            try
            {
                return MessageManagerService.GetItem(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<PrivateMessageData> GetList(PrivateMessageCriteria criteria)
        {
            try
            {
                // Criteria go to the service unchanged, and its list is returned as is.
                return MessageManagerService.GetList(criteria);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
