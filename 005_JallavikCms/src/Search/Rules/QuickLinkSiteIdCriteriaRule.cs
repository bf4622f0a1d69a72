using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.Rules
{
    /// <summary>
    /// The quick link (SiteId) critera rule
    /// </summary>
    public class QuickLinkSiteIdCriteriaRule : ISearchCriteriaRule
    {
        /// <summary>
        /// Processes a <see cref="Jallavik.Cms.Search.SearchCriteria"/> and modifies the criteria if necessary
        /// </summary>
        /// <param name="criteria"></param>
        public void Process(SearchCriteria criteria)
        {
            // Asking for quick links also asks for site id, which the multi-site quick link and
            // image rules read.
            if (criteria.ReturnProperties.Contains(SearchContentProperty.QuickLink))
            {
                criteria.ReturnProperties.Add(SearchContentProperty.SiteId);
            }
        }
    }
}
