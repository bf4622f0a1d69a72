using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using System;
using System.ServiceModel;

namespace Jallavik.Cms.Settings.UrlAliasing
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// A contract limited to resolving a requested URL to its alias target.
    /// </summary>
    [ServiceContract]
    public interface IUrlRequestManager : ContractRoot
    {
        ///<summary>Get an entity that describes a given url and the content that it points to.</summary>
        [OperationContract(Action = "GetTarget")]
        AliasData GetTarget(Uri url, Int64 LanguageId);
    }
}
