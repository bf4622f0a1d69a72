/*
 * Implements IResponseValidator on the client side. Its validate method sends an AliasData target
 * to the ResponseValidatorService.svc endpoint through the base ServiceInstance and returns the
 * service's list of ResponseValidatorCode values as is.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Validation;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings.UrlAliasing
{
    public class URLResponseValidatorServiceClient : ServiceClient<IResponseValidator>, IResponseValidator, ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// Unity uses this constructor; the endpoint name, ResponseValidatorService.svc, differs
        /// from the class name.
        /// </summary>
        [InjectionConstructor]
        public URLResponseValidatorServiceClient() : base("ResponseValidatorService.svc")
        {
        }

        public URLResponseValidatorServiceClient(string authenticationToken)
            : base("ResponseValidatorService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// One direct service call; the target is not checked for null here.
        /// </summary>
        public List<ResponseValidatorCode> validate(AliasData target)
        {
            return ServiceInstance.validate(target);
        }

        /// <summary>
        /// Ties ICmsObject's RequestInformation to the base property.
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
