/*
 * Implements IAliasRuleManager on the client side. It sends alias rule operations to the
 * AliasRuleManagerService.svc endpoint through the base ServiceInstance. The operations include
 * fetching rules, adding, updating and deleting them, deleting, enabling or disabling the aliases
 * tied to one rule, and disabling all rules. Each operation makes one service call and runs
 * CloseService in a finally block afterwards. Unlike the ref-based list clients, the
 * criteria-based GetList hands the criteria to the service by value and then copies its paging
 * total.
 */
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
        /// Unity uses this constructor; note the endpoint name, AliasRuleManagerService.svc,
        /// differs from the class name.
        /// </summary>
        [InjectionConstructor]
        public AliasRuleServiceClient() : base("AliasRuleManagerService.svc")
        {
        }

        /// <summary>
        /// Passes the caller's authentication token to the base along with the endpoint name.
        /// </summary>
        public AliasRuleServiceClient(string authenticationToken)
            : base("AliasRuleManagerService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Functions

        public List<AliasRuleData> GetList(AliasRuleCriteria criteria)
        {
            try
            {
                // The service's GetList takes the criteria without ref. The following line reads
                // TotalRecords from theCriteria, so criteria.PagingInfo must be non-null.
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

        /// <summary>
        /// Maps ICmsObject's RequestInformation onto the base property.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get => base.RequestInformation;
            set => base.RequestInformation = value;
        }

        #endregion

        #endregion
        public AliasRuleData Add(AliasRuleData data)
        {
            try
            {
                // The rule object is sent as given, and the service's returned rule is passed
                // back.
                return ServiceInstance.Add(data);
            }
            finally
            {
                CloseService();
            }
        }

        public AliasRuleData Update(AliasRuleData data)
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

        /// <summary>
        /// Removes the rule identified by ConfigId; DeleteAliases below is a separate call that
        /// acts on that rule's aliases.
        /// </summary>
        public void Delete(long ConfigId)
        {
            try
            {
                ServiceInstance.Delete(ConfigId);
            }
            finally
            {
                CloseService();
            }
        }

        public void DeleteAliases(long ConfigId)
        {
            try
            {
                ServiceInstance.DeleteAliases(ConfigId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// DisableAliases and EnableAliases each take the same ConfigId and make one call, followed
        /// by CloseService.
        /// </summary>
        public void DisableAliases(long ConfigId)
        {
            try
            {
                ServiceInstance.DisableAliases(ConfigId);
            }
            finally
            {
                CloseService();
            }
        }

        public void EnableAliases(long ConfigId)
        {
            try
            {
                ServiceInstance.EnableAliases(ConfigId);
            }
            finally
            {
                CloseService();
            }
        }

        public AliasRuleData GetItem(long ConfigId)
        {
            try
            {
                return ServiceInstance.GetItem(ConfigId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// This overload filters by source id, rule type, site and language instead of using a
        /// criteria object.
        /// </summary>
        public List<AliasRuleData> GetList(long SourceId, Common.EkEnumeration.AliasRuleType type, long siteId, int languageId)
        {
            try
            {
                return ServiceInstance.GetList(SourceId, type, siteId, languageId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Takes no arguments; the service decides the scope of what is disabled.
        /// </summary>
        public void DisableAll()
        {
            try
            {
                ServiceInstance.DisableAll();
            }
            finally
            {
                CloseService();
            }
        }
    }
}
