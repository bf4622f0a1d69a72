using System;
using Jallavik.Cms.Common;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.Framework.Services.Settings
{
    /// <summary>
    /// Client proxy for the common alias service.
    /// </summary>
    public class CommonAliasServiceClient : ServiceClient<ICommonAliasManager>, ICommonAliasManager
    {
        /// <summary>
        /// Empty constructor.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public CommonAliasServiceClient()
            : base("CommonAliasService.svc")
        {
        }
        public CommonAliasServiceClient(string authenticationToken)
            : base("CommonAliasService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Unlike the other clients, these two calls have no finally block, so CloseService is not
        /// called here.
        /// </summary>
        public string GetContentAlias(long contentId)
        {
            return ServiceInstance.GetContentAlias(contentId);
        }

        public string GetTarget(Uri url)
        {
            return ServiceInstance.GetTarget(url);
        }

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
