/*
 * Manager for CMS messages built on CmsApi. On first use it obtains an ICmsMessage from
 * ObjectFactory for the current RequestInformation and caches it for the rest of the instance's
 * life. Every operation forwards to that service. Any exception is logged through
 * EkException.LogException and rethrown with throw;, which keeps the original stack trace.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Messaging;

namespace Jallavik.Cms.Framework.Settings
{
    public class CmsMessageManager : CmsApi<CmsMessageManager>
    {
        private ICmsMessage _messageService;

        public CmsMessageManager() {}
        /// <summary>
        /// The access mode is handed to the CmsApi base unchanged.
        /// </summary>
        public CmsMessageManager(ApiAccessMode mode) : base(mode) {}

        protected ICmsMessage MessageService
        {
            get
            {
                // The service is built from RequestInformation as it stands on first access. Later
                // changes to RequestInformation do not rebuild it.
                if (_messageService == null)
                {
                    _messageService = ObjectFactory.GetCmsMessage(RequestInformation);
                }
                return _messageService;
            }
        }

        public CmsMessageData Add(CmsMessageData message)
        {
            try
            {
                return MessageService.Add(message);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw; rethrows the same exception object, so callers see the original
                // stack trace after it is logged.
                throw;
            }
        }

        public CmsMessageData Update(CmsMessageData message)
        {
            try
            {
                return MessageService.Update(message);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long id)
        {
            try
            {
                MessageService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public CmsMessageData GetItem(long id)
        {
            try
            {
                return MessageService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public CmsMessageDataCollection GetItemCollection(long id)
        {
            try
            {
                return MessageService.GetItemCollection(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Takes a message type id and returns a collection rather than a single message.
        /// </summary>
        public CmsMessageDataCollection GetDefaultItemByType(long messageTypeId)
        {
            try
            {
                return MessageService.GetDefaultItemByType(messageTypeId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<CmsMessageData> GetList(CmsMessageCriteria criteria)
        {
            try
            {
                return MessageService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

    }
}
