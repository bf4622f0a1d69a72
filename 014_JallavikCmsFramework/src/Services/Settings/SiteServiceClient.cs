using System.Collections;
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings
{
    /// <summary>
    /// Proxy that forwards site setting calls to SiteService.svc. Every call closes the service in
    /// a finally block.
    /// </summary>
    public class SiteServiceClient : ServiceClient<ISite>, ISite
    {
        #region

        #region Construction

        [InjectionConstructor]
        public SiteServiceClient() : base("SiteService.svc")
        {
        }

        public SiteServiceClient(string authenticationToken)
            : base("SiteService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns a non-generic IDictionary exactly as the service returns it.
        /// </summary>
        public IDictionary GetSiteVariableDictionary()
        {
            try
            {
                return ServiceInstance.GetSiteVariableDictionary();
            }
            finally
            {
                CloseService();
            }
        }

        public void UpdateSiteCurrency(int defaultCurrency)
        {
            try
            {
                ServiceInstance.UpdateSiteCurrency(defaultCurrency);
            }
            finally
            {
                CloseService();
            }
        }

        public bool IsMultiSite()
        {
            try
            {
                return ServiceInstance.IsMultiSite();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Maps a host name to a site id by calling the remote service.
        /// </summary>
        public long GetSiteId(string host)
        {
            try
            {
                return ServiceInstance.GetSiteId(host);
            }
            finally
            {
                CloseService();
            }
        }

        public Dictionary<long, string> GetSiteList()
        {
            try
            {
                return ServiceInstance.GetSiteList();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Unlike the other proxies here, this one exposes RequestInformation through ISite rather
        /// than ICmsObject.
        /// </summary>
        EkRequestInformation ISite.RequestInformation
        {
            get => base.RequestInformation;
            set => base.RequestInformation = value;
        }

        #endregion

        #endregion
    }
}
