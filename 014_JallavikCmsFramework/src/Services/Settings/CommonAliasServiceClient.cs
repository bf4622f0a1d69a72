/*
 * Forwards the two ICommonAliasManager lookups, content alias by content id and target by URL, to
 * the CommonAliasService.svc endpoint through the inherited ServiceInstance. Each call is followed
 * by CloseService in finally, and the request information is shared with the ICmsObject interface
 * through one inherited property.
 */
using System;
using Jallavik.Cms.Common;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.Framework.Services.Settings
{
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
        /// <summary>
        /// Targets the same endpoint as the parameterless constructor and also gives the
        /// authentication token to the base client.
        /// </summary>
        public CommonAliasServiceClient(string authenticationToken)
            : base("CommonAliasService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Like the other clients, these two calls have a finally block, so CloseService is
        /// called here.
        /// </summary>
        public string GetContentAlias(long contentId)
        {
            try
            {
                return ServiceInstance.GetContentAlias(contentId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The Uri is passed through as is; any parsing or matching of it happens in the service,
        /// not in this client.
        /// </summary>
        public string GetTarget(Uri url)
        {
            try
            {
                return ServiceInstance.GetTarget(url);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit ICmsObject member that reads and writes the inherited RequestInformation.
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
