using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings.UrlAliasing
{
    public partial class AliasRuleServiceClient : ServiceClient<IAliasRuleManager>, IAliasRuleManager, ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// The endpoint is AliasRuleManagerService.svc, whose name differs from this class name.
        /// </summary>
        [InjectionConstructor]
        public AliasRuleServiceClient() : base("AliasRuleManagerService.svc")
        {
        }

        public AliasRuleServiceClient(string authenticationToken)
            : base("AliasRuleManagerService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// Unlike the other proxies, the criteria is passed by value here, so the total record
        /// count is read back from the same object the caller supplied. GetList closes the service
        /// in a finally block.
        /// </summary>
        public List<AliasRuleData> GetList(AliasRuleCriteria criteria)
        {
            try
            {
                var theCriteria = criteria;
                var list = ServiceInstance.GetList(theCriteria);
                criteria.PagingInfo.TotalRecords = theCriteria.PagingInfo.TotalRecords;
                return list;
            }
            finally
            {
                CloseService();
            }
        }

        EkRequestInformation ICmsObject.RequestInformation
        {
            get => base.RequestInformation;
            set => base.RequestInformation = value;
        }

        #endregion

        #endregion
    }
}
