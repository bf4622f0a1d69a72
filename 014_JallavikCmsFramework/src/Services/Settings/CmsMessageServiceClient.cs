/*
 * Forwards ICmsMessage calls for CMS message records to the CmsMessageService.svc endpoint through
 * the inherited ServiceInstance. Each method wraps one service call in try and calls CloseService
 * in finally, which runs on both return and exception. Add also copies the service-assigned Id
 * onto the caller's message object. GetList passes a local copy of the criteria by ref and copies
 * only TotalRecords back, and the ref-based interface member reuses GetList.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Messaging;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class CmsMessageServiceClient : ServiceClient<ICmsMessage>, ICmsMessage
    {
        /// <summary>
        /// Empty constructor.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public CmsMessageServiceClient()
            : base("CmsMessageService.svc")
        {
        }

        /// <summary>
        /// Targets the same endpoint as the parameterless constructor and also passes the
        /// authentication token to the base client.
        /// </summary>
        public CmsMessageServiceClient(string authenticationToken)
            : base("CmsMessageService.svc", authenticationToken)
        {
        }

        public CmsMessageData Add(CmsMessageData message)
        {
            try
            {
                CmsMessageData returnValue = ServiceInstance.Add(message);

                // Writes the service-assigned Id onto the caller's own message object, so that
                // instance carries the id without swapping in the result. If the service returns
                // null, this line throws before the return, and CloseService still runs.
                message.Id = returnValue.Id;

                return returnValue;
            }
            finally
            {
                CloseService();
            }
        }

        public CmsMessageData Update(CmsMessageData message)
        {
            try
            {
                return ServiceInstance.Update(message);
            }
            finally
            {
                CloseService();
            }
        }

        public void Delete(long id)
        {
            try
            {
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        public CmsMessageData GetItem(long id)
        {
            try
            {
                return ServiceInstance.GetItem(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Returns a collection for one id, unlike GetItem, which returns a single message.
        /// </summary>
        public CmsMessageDataCollection GetItemCollection(long id)
        {
            try
            {
                return ServiceInstance.GetItemCollection(id);
            }
            finally
            {
                CloseService();
            }
        }

        public CmsMessageDataCollection GetDefaultItemByType(long messageTypeId)
        {
            try
            {
               return ServiceInstance.GetDefaultItemByType(messageTypeId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Same lookup as the one-argument overload, with siteId passed to the service unchanged.
        /// </summary>
        public CmsMessageDataCollection GetDefaultItemByType(long messageTypeId, long siteId)
        {
            try
            {
               return ServiceInstance.GetDefaultItemByType(messageTypeId, siteId);
            }
            finally
            {
                CloseService();
            }
        }

        public List<CmsMessageData> GetList(Criteria<CmsMessageProperty> criteria)
        {
            try
            {
                Criteria<CmsMessageProperty> criterion = criteria;

                // A local variable is passed by ref, so a criteria object the service might send
                // back stays local. Only its TotalRecords is copied to the caller's criteria, and
                // both criteria objects need a non-null PagingInfo.
                List<CmsMessageData> result = ServiceInstance.GetListRef (ref criterion);

                criteria.PagingInfo.TotalRecords = criterion.PagingInfo.TotalRecords;

                return result;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit interface member that ignores the ref and calls GetList, so the caller's
        /// criteria variable is never reassigned; only its TotalRecords is updated.
        /// </summary>
        List<CmsMessageData> ICmsMessage.GetListRef(ref Criteria<CmsMessageProperty> criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Explicit ICmsObject member backed by the inherited RequestInformation, so both views
        /// share one value.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return RequestInformation;
            }
            set
            {
                RequestInformation = value;
            }
        }
    }
}
