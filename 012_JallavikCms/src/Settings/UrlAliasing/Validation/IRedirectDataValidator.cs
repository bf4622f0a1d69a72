using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.ServiceModel;

namespace Jallavik.Cms.Settings.UrlAliasing.Validation
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// Returns whether a redirect is acceptable for a create or an update.
    /// </summary>
    [ServiceContract]
    public interface IRedirectDataValidator :  ContractRoot
    {
        /// <summary>Validate a redirect configuration.</summary>
        /// <param name="data">The target redirect configuration</param>
        /// <param name="mode">The operation mode: CREATE, UPDATE</param>
        [OperationContract(Action = "validate")]
        bool validate(RedirectData data, Jallavik.Cms.Common.EkEnumeration.CRUDMode mode);
    }
}
