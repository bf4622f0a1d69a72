/*
 * Forwards ICmsMessageType calls for message types to the CmsMessageTypeService.svc endpoint
 * through the inherited ServiceInstance. Each method wraps one service call in try and calls
 * CloseService in finally, so the close runs whether the call returns or throws. Add copies the
 * new Id onto the caller's object. GetList copies only the total record count back onto the
 * caller's criteria, and the ref-based interface member reuses it.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Messaging;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class CmsMessageTypeServiceClient : ServiceClient<ICmsMessageType>, ICmsMessageType
    {
        /// <summary>
        /// Empty constructor.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public CmsMessageTypeServiceClient()
            : base("CmsMessageTypeService.svc")
        {
        }

        /// <summary>
        /// Targets the same endpoint as the parameterless constructor and adds the authentication
        /// token.
        /// </summary>
        public CmsMessageTypeServiceClient(string authenticationToken)
            : base("CmsMessageTypeService.svc", authenticationToken)
        {
        }

        public CmsMessageTypeData Add(CmsMessageTypeData messageType)
        {
            try
            {
                CmsMessageTypeData result = ServiceInstance.Add(messageType);

                // Copies the id the service assigned onto the caller's messageType, so the
                // passed-in instance matches the stored record's id. A null result throws here,
                // and CloseService still runs.
                messageType.Id = result.Id;

                return result;
            }
            finally
            {
                CloseService();
            }
        }

        public CmsMessageTypeData Update(CmsMessageTypeData messageType)
        {
            try
            {
                return ServiceInstance.Update(messageType);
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

        public CmsMessageTypeData GetItem(long id)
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

        public List<CmsMessageTypeData> GetList(CmsMessageTypeCriteria criteria)
        {
            try
            {
                CmsMessageTypeCriteria criterion = criteria;

                // Passes a local by ref, so the caller's variable is never replaced. Only
                // TotalRecords from the returned criteria is copied back, so both PagingInfo
                // objects must be non-null.
                List<CmsMessageTypeData> result = ServiceInstance.GetListRef(ref criterion);

                criteria.PagingInfo.TotalRecords = criterion.PagingInfo.TotalRecords;

                return result;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit interface member that delegates to GetList rather than forwarding the ref.
        /// </summary>
        List<CmsMessageTypeData> ICmsMessageType.GetListRef(ref CmsMessageTypeCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Token names come straight from the service for the given message type id; no filtering
        /// happens here.
        /// </summary>
        public List<string> GetTokenList(long messageTypeId)
        {
            try
            {
                return ServiceInstance.GetTokenList(messageTypeId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit ICmsObject member backed by the inherited RequestInformation.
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
