/*
 * Implements IUrlRequestManager on the client side. Its single lookup sends a request Uri and a
 * language id to URLRequestService.svc through the base ServiceInstance and returns the AliasData
 * the service resolves.
 */
using System;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings.UrlAliasing
{
    public class URLRequestServiceClient : ServiceClient<IUrlRequestManager>, IUrlRequestManager
        , ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// Unity picks this constructor; no token is sent.
        /// </summary>
        [InjectionConstructor]
        public URLRequestServiceClient() : base("URLRequestService.svc")
        {
        }

        public URLRequestServiceClient(string authenticationToken) : base("URLRequestService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// The Uri and LanguageId are forwarded unchanged in one direct service call.
        /// </summary>
        public AliasData GetTarget(Uri url, long LanguageId)
        {
            return ServiceInstance.GetTarget(url, LanguageId);
        }

        /// <summary>
        /// Exposes the base class's RequestInformation through ICmsObject.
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
