/*
 * Site search service whose search methods return void, so the caller reads the results from the
 * SearchModel it passes in. InternalSearchController passes true to the bool overloads when it
 * runs taxonomy searches.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI
{
    public interface ISearchService
    {
        void BasicSearch(SearchModel model);

        void AdvancedSearch(SearchModel model);

        void BasicSearch(SearchModel model, bool searchTaxonomy);

        void AdvancedSearch(SearchModel model, bool searchTaxonomy);

        void XmlSearch(SearchModel model);
        
        List<XmlField> GetXmlSearchFieldList(long xmlConfigId);
    }
}
