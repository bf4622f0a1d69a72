/*
 * Implements IRequestValidator on the client side. Its validate method passes a request Uri to
 * RequestValidatorService.svc through the base ServiceInstance and returns the service's list of
 * RequestValidatorCode values unchanged.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings.UrlAliasing.Validation;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings.UrlAliasing
{
    public class RequestValidatorServiceClient : ServiceClient<IRequestValidator>, IRequestValidator, ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// Unity uses this constructor, with no authentication token.
        /// </summary>
        [InjectionConstructor]
        public RequestValidatorServiceClient() : base("RequestValidatorService.svc")
        {
        }

        public RequestValidatorServiceClient(string authenticationToken)
            : base("RequestValidatorService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// One direct service call; the Uri is not inspected here.
        /// </summary>
        public List<RequestValidatorCode> validate(Uri uri)
        {
            return ServiceInstance.validate(uri);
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
    }
}
