using Jallavik.Cms.Common;
using System;
using System.ServiceModel;

namespace Jallavik.Cms.UrlAliasing
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// Alias lookups shared across alias types.
    /// </summary>
    [ServiceContract]
    public interface ICommonAliasManager : ContractRoot
    {
        /// <summary>Get content alias/path</summary>
        /// <param name="contentId">Content to get the path for.</param>
        /// <returns>Alias path: /slug/</returns>
        [OperationContract(Action = "GetContentAlias")]
        String GetContentAlias(Int64 contentId);

        /// <summary>Get entity that describes a given URL and the content it points to.</summary>
        [OperationContract(Action = "GetTarget", Name = "GetTarget")]
        String GetTarget(Uri url);
    }
}
