/*
 * Implements IRegExAliasManager on the client side. It relays regular-expression alias operations
 * to the RegExAliasService.svc endpoint through the ServiceInstance that the ServiceClient base
 * provides. Each operation makes one call on ServiceInstance and then runs CloseService in a
 * finally block, so the close happens whether the call returns or throws. GetList also carries the
 * paging total back onto the caller's criteria, and the explicit GetListRef goes through GetList.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.UrlAliasing;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class RegExAliasServiceClient : ServiceClient<IRegExAliasManager>, IRegExAliasManager, ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// Unity builds the client through this parameterless constructor, which names the endpoint
        /// and passes no authentication token.
        /// </summary>
        [InjectionConstructor]
        public RegExAliasServiceClient() : base("RegExAliasService.svc")
        {
        }

        /// <summary>
        /// For callers that already hold an authentication token; the base receives the token
        /// together with the same endpoint name.
        /// </summary>
        public RegExAliasServiceClient(string authenticationToken) : base("RegExAliasService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Methods


        public UrlAliasRegExData Add(UrlAliasRegExData data)
        {
            try
            {
                return ServiceInstance.Add(data);
            }
            finally
            {
                CloseService();
            }
        }

        public UrlAliasRegExData Update(UrlAliasRegExData data)
        {
            try
            {
                return ServiceInstance.Update(data);
            }
            finally
            {
                CloseService();
            }
        }

        public void Delete(long regExId)
        {
            try
            {
                ServiceInstance.Delete(regExId);
            }
            finally
            {
                CloseService();
            }
        }

        public UrlAliasRegExData GetItem(long regExId)
        {
            try
            {
                return ServiceInstance.GetItem(regExId);
            }
            finally
            {
                CloseService();
            }
        }

        public List<UrlAliasRegExData> GetList(RegExAliasCriteria criteria)
        {
            try
            {
                // theCriteria starts out as the caller's criteria. If the ref call swaps in
                // another object, the next lines still copy TotalRecords back, so the caller's own
                // criteria receives the count. criteria.PagingInfo and the returned PagingInfo
                // must both be non-null, because the copy reads through both.
                var theCriteria = criteria;
                var list = ServiceInstance.GetListRef(ref theCriteria);
                criteria.PagingInfo.TotalRecords = theCriteria.PagingInfo.TotalRecords;
                return list;
            }
            finally
            {
                CloseService();
            }
        }


        /// <summary>
        /// Fulfils the interface's ref form by delegating to GetList, which calls ServiceInstance
        /// rather than this method, so there is no recursion. The caller's variable is never
        /// reassigned, but its TotalRecords is updated.
        /// </summary>
        List<UrlAliasRegExData> IRegExAliasManager.GetListRef(ref RegExAliasCriteria criteria)
        {
            return GetList(criteria);
        }

        public string GetTarget(string urlAlias, string host)
        {
            try
            {
                return ServiceInstance.GetTarget(urlAlias, host);
            }
            finally
            {
                CloseService();
            }
        }

        public void ClearCache()
        {
            try
            {
                ServiceInstance.ClearCache();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The explicit implementation makes the ICmsObject property read and write the
        /// RequestInformation inherited from ServiceClient.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get => base.RequestInformation;
            set => base.RequestInformation = value;
        }

        #endregion

        #endregion
    }
}
