using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework;

namespace Jallavik.Cms.Settings.UrlAliasing
{
    using ContractRoot = ICmsObject;
    /// <summary>
    /// Manages the alternate domain names of a site. This contract is not a WCF ServiceContract.
    /// </summary>
    public interface ISiteAliasManager : ContractRoot
    {
        /// <summary>
        /// Gets a list of site aliases for a specific site ID.
        /// </summary>
        /// <returns>List of all site aliases for the given site.</returns>
        List<SiteAliasData> GetList(PagingInfo paging, long siteId);

        /// <summary>
        /// Gets a list of site aliases for a given site name.
        /// </summary>
        /// <returns>List of all site aliases for the given site.</returns>
        List<SiteAliasData> GetList(PagingInfo paging, string siteDomainName);

        /// <summary>
        /// Saves the list of site alias to the database.
        /// </summary>
        /// <param name="siteId">The site ID of the site we want to save.</param>
        /// <param name="siteAliasList">The string list of site aliases to save to the database.</param>
        void Save(long siteId, List<string> siteAliasList);
    }
}
