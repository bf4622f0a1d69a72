using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.ServiceModel;
using System.Collections.Generic;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// Runs on the resolved target before the response is produced. It returns every code that
    /// applies.
    /// </summary>
    [ServiceContract]
    public interface IResponseValidator : ContractRoot
    {
        /// <summary>Validate an aliaas connection and target before handling the request.</summary>
        /// <param name="target">AliasData</param>   
        [OperationContract(Action = "validate")]
        List<ResponseValidatorCode> validate(AliasData target);
    }
}
