using Jallavik.Cms.Common;
using System.Collections.ObjectModel;

namespace Jallavik.Cms.UrlAliasing
{
    /// <summary>
    /// Read-only views of the shared alias caches, so callers cannot change cache contents through
    /// this class.
    /// </summary>
    public class UrlAliasCacheBI
    {
        /// <summary>
        /// Gets the manual cache list.
        /// </summary>
        /// <returns></returns>
        public ReadOnlyCollection<UrlAliasManualData> GetManualCacheList()
        {
            // The returned collection wraps the cache's current contents rather than being a
            // separate copy.
            return UrlAliasCache.GetManualAlaisCache.getReadOnlyCollection();
        }

        /// <summary>
        /// Gets the taxonomy cache list.
        /// </summary>
        /// <returns></returns>
        public ReadOnlyCollection<UrlAliasAutoData> GetTaxonomyCacheList()
        {
            return UrlAliasCache.GetTaxonomyAlaisCache.getReadOnlyCollection();
        }

        /// <summary>
        /// Gets the folder cache list.
        /// </summary>
        /// <returns></returns>
        public ReadOnlyCollection<UrlAliasAutoData> GetFolderCacheList()
        {
            return UrlAliasCache.GetFolderAlaisCache.getReadOnlyCollection();
        }
    }
}
