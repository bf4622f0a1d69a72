/*
 * Manager for CMS message types built on CmsApi. On first use it obtains an ICmsMessageType from
 * ObjectFactory for the current RequestInformation and caches it. Add, Update, Delete, GetItem and
 * GetList forward to that service, log any exception through EkException.LogException and rethrow
 * it with its stack trace intact. GetTokenList forwards without that wrapper.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Messaging;

namespace Jallavik.Cms.Framework.Settings
{
    public class CmsMessageTypeManager : CmsApi<CmsMessageTypeManager>
    {
        private ICmsMessageType _messageTypeService;

        public CmsMessageTypeManager() {}
        public CmsMessageTypeManager(ApiAccessMode mode) : base(mode) {}

        protected ICmsMessageType MessageTypeService
        {
            get
            {
                if (_messageTypeService == null)
                {
                    // The cached instance keeps the RequestInformation seen on first access.
                    _messageTypeService = ObjectFactory.GetCmsMessageType(RequestInformation);
                }
                return _messageTypeService;
            }
        }

        public CmsMessageTypeData Add(CmsMessageTypeData messageType)
        {
            try
            {
                return MessageTypeService.Add(messageType);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public CmsMessageTypeData Update(CmsMessageTypeData messageType)
        {
            try
            {
                return MessageTypeService.Update(messageType);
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
                MessageTypeService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public CmsMessageTypeData GetItem(long id)
        {
            try
            {
                return MessageTypeService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<CmsMessageTypeData> GetList(CmsMessageTypeCriteria criteria)
        {
            try
            {
                return MessageTypeService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<string> GetTokenList(long messageTypeId)
        {
            // Unlike the other members, this call has no try/catch, so a failure here reaches the
            // caller without being logged by this class.
            return MessageTypeService.GetTokenList(messageTypeId);
        }

    }
}
