/*
 * Implements IAliasManager as an internal client, visible only inside this assembly. It forwards
 * URL alias operations (target lookup, add, update, delete, default selection, validation and
 * content-expiry updates) to AliasManagerService.svc through the base ServiceInstance. Most
 * members call ServiceInstance directly and return its result. GetList wraps its call in
 * try/finally with CloseService and copies the paging total back onto the caller's criteria.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings.UrlAliasing
{
    internal class AliasManagerServiceClient : ServiceClient<IAliasManager>, IAliasManager, ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// Unity picks this constructor; the endpoint is named and no token is passed.
        /// </summary>
        [InjectionConstructor]
        public AliasManagerServiceClient() : base("AliasManagerService.svc")
        {
        }

        public AliasManagerServiceClient(string authenticationToken) : base("AliasManagerService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// The Uri and LanguageId are forwarded unchanged, and the service's AliasData is returned
        /// as is.
        /// </summary>
        public AliasData GetTarget(Uri url, long LanguageId)
        {
            return ServiceInstance.GetTarget(url, LanguageId);
        }


        public AliasData Add(AliasData data)
        {
            return ServiceInstance.Add(data);
        }

        public AliasData Update(AliasData data)
        {
            return ServiceInstance.Update(data);
        }

        public void Delete(long AliasId)
        {
            ServiceInstance.Delete(AliasId);
        }

        /// <summary>
        /// Takes no arguments and forwards a single DeleteAll call.
        /// </summary>
        public void DeleteAll()
        {
            ServiceInstance.DeleteAll();
        }

        public AliasData GetItem(long AliasId)
        {
            return ServiceInstance.GetItem(AliasId);
        }

        public List<AliasData> GetList(AliasCriteria criteria)
        {
            try
            {
                // The ref call may replace theCriteria, so TotalRecords is carried back to the
                // caller's criteria. Both PagingInfo objects must be non-null.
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
        /// Goes through GetList, which calls ServiceInstance, so this explicit member does not call
        /// itself.
        /// </summary>
        List<AliasData> IAliasManager.GetListRef(ref AliasCriteria criteria)
        {
            return GetList(criteria);
        }

        public AliasData GetAlias(long TargetId, int LanguageId, EkEnumeration.TargetType targetType)
        {
            return ServiceInstance.GetAlias(TargetId, LanguageId, targetType);
        }

        /// <summary>
        /// TargetId, LanguageId and targetType pick the target, and defaultAliasId names the alias
        /// to mark as its default.
        /// </summary>
        public void SetDefault(long TargetId, int LanguageId, EkEnumeration.TargetType targetType, long defaultAliasId)
        {
            ServiceInstance.SetDefault(TargetId, LanguageId, targetType, defaultAliasId);
        }

        public bool IsValidJallavikAlias(string AliasName)
        {
            return ServiceInstance.IsValidJallavikAlias(AliasName);
        }


        /// <summary>
        /// isRestored defaults to false, so UpdateAliasForContentExpire(id, lang) sends false.
        /// </summary>
        public void UpdateAliasForContentExpire(long theTargetId, int theLanguageId, bool isRestored = false)
        {
            ServiceInstance.UpdateAliasForContentExpire(theTargetId, theLanguageId, isRestored);
        }

        /// <summary>
        /// Forwards the ICmsObject property to the base class's RequestInformation.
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
