/*
 * Declares the WCF contract that checks a URI before alias processing. It returns a list of
 * RequestValidatorCode values rather than a single pass or fail flag.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.ServiceModel;
using System.Collections.Generic;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using ContractRoot = ICmsObject;
    [ServiceContract]
    public interface IRequestValidator : ContractRoot
    {
        /// <summary>Validate a uri before processing.</summary>
        /// <param name="uri">Uri</param>   
        [OperationContract(Action = "validate")]
        List<RequestValidatorCode> validate(Uri uri);
    }
}
