/*
 * Forwards ICommunityAliasManager calls for community URL aliases to the CommunityAliasService.svc
 * endpoint through the inherited ServiceInstance. Every method wraps one service call in try and
 * runs CloseService in finally, on return or exception. GetList passes a local copy of the
 * criteria by ref and copies only TotalRecords back, and the ref-based interface member reuses
 * GetList. Group and user alias lookups return strings straight from the service.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class CommunityAliasServiceClient : ServiceClient<ICommunityAliasManager>, ICommunityAliasManager
    {
        /// <summary>
        /// Empty constructor.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public CommunityAliasServiceClient()
            : base("CommunityAliasService.svc")
        {
        }
        /// <summary>
        /// Targets the same endpoint as the parameterless constructor and adds the authentication
        /// token.
        /// </summary>
        public CommunityAliasServiceClient(string authenticationToken)
            : base("CommunityAliasService.svc", authenticationToken)
        {
        }


        /// <summary>
        /// Returns the service's object as is; no id is copied onto the data passed in, so take any
        /// new id from the result.
        /// </summary>
        public UrlAliasCommunityData Add(UrlAliasCommunityData data)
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

        public UrlAliasCommunityData Update(UrlAliasCommunityData data)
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

        public UrlAliasCommunityData GetItem(long id)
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
        public List<UrlAliasCommunityData> GetList(CommunityAliasCriteria criteria)
        {
            try
            {
                CommunityAliasCriteria criterion = criteria;
                // A local is passed by ref, so the caller's criteria variable cannot be replaced.
                // Only TotalRecords is copied from the returned criteria, so both need a non-null
                // PagingInfo.
                List<UrlAliasCommunityData> getlist = ServiceInstance.GetListRef(ref criterion);
                criteria.PagingInfo.TotalRecords = criterion.PagingInfo.TotalRecords;
                return getlist;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit interface member that calls GetList rather than forwarding the ref, so only
        /// TotalRecords on the caller's object changes.
        /// </summary>
        List<UrlAliasCommunityData> ICommunityAliasManager.GetListRef(ref CommunityAliasCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Group and user lookups take different id kinds and are separate service calls, each
        /// closed on its own.
        /// </summary>
        public string GetCommunityGroupAlias(long groupId)
        {
            try
            {
                return ServiceInstance.GetCommunityGroupAlias(groupId);
            }
            finally
            {
                CloseService();
            }
        }

        public string GetUserAlias(long userId)
        {
            try
            {
                return ServiceInstance.GetUserAlias(userId);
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
