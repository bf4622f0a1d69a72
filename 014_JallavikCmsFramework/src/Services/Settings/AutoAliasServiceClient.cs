/*
 * Forwards each IAutoAliasManager call for automatic URL aliases to the AutoAliasService.svc
 * endpoint through the inherited ServiceInstance. Every public method makes one service call
 * inside try and calls CloseService in finally, so the close step runs whether the call returns or
 * throws. No method depends on another having been called first. GetList copies the service's
 * total record count back onto the caller's criteria, and the ref-based interface member reuses
 * GetList.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.Framework.Services.Settings
{
    /// <summary>
    /// Implements the manager interface itself, so code written against IAutoAliasManager can use
    /// this remote client in place of a local manager.
    /// </summary>
    public class AutoAliasServiceClient : ServiceClient<IAutoAliasManager>, IAutoAliasManager
    {
        /// <summary>
        /// Empty constructor.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public AutoAliasServiceClient()
            : base("AutoAliasService.svc")
        {
        }
        /// <summary>
        /// Targets the same endpoint as the parameterless constructor and also hands the
        /// authentication token to the base client.
        /// </summary>
        public AutoAliasServiceClient(string authenticationToken)
            : base("AutoAliasService.svc", authenticationToken)
        {
        }


        /// <summary>
        /// Returns the object the service sends back and does not copy an id onto the data passed
        /// in, so read any new id from the result.
        /// </summary>
        public UrlAliasAutoData Add(UrlAliasAutoData data)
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

        public UrlAliasAutoData Update(UrlAliasAutoData data)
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

        public UrlAliasAutoData GetItem(long id)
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
        /// The service takes criteria by ref, so a local variable is passed. If the service hands
        /// back a different criteria object, only its TotalRecords reaches the caller's PagingInfo,
        /// and other changes stay on the local. Both criteria objects need a non-null PagingInfo
        /// here.
        /// </summary>
        public List<UrlAliasAutoData> GetList(AutoAliasCriteria criteria)
        {
            try
            {
                AutoAliasCriteria criterion = criteria;
                List<UrlAliasAutoData> getlist = ServiceInstance.GetListRef(ref criterion);
                criteria.PagingInfo.TotalRecords = criterion.PagingInfo.TotalRecords;
                return getlist;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit interface member that routes through GetList instead of passing the ref on, so
        /// the caller's variable is never reassigned; only TotalRecords changes on the object it
        /// already holds.
        /// </summary>
        List<UrlAliasAutoData> IAutoAliasManager.GetListRef(ref AutoAliasCriteria criteria)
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

        /// <summary>
        /// Same lookup as the two-argument overload, with the alias type passed through unchanged.
        /// </summary>
        public string GetTarget(string urlAlias, string host, EkEnumeration.AutoAliasType autoAliasType)
        {
            try
            {
                return ServiceInstance.GetTarget(urlAlias, host, autoAliasType);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Runs the cache clear on the service side through the same try/finally pattern; nothing
        /// is cached in this client.
        /// </summary>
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
        /// Explicit ICmsObject member that reads and writes the inherited RequestInformation, so
        /// the class and the interface share one value.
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
