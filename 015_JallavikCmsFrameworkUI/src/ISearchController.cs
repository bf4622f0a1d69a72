using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI
{
    /// <summary>
    /// Each search form is a separate overload. The implementation resets paging to the first page
    /// for each new search, and page changes repeat the last search kind.
    /// </summary>
    public interface ISearchController : IController<ISearchView>, IController<IFacetsView>, IPageable
    {

        /// <summary>
        /// Loads the searchable fields for the given structured config into the model and refreshes
        /// the views.
        /// </summary>
        void GetXmlFields(long xmlConfigId);

        void Search(long xmlConfigId, List<XmlField> fields, string advancedQuery, IEnumerable<Refinement> refiners,
            SortableProperty orderBy);

        /// <summary>
        /// Basic search
        /// </summary>
        /// <param name="queryText">Content of the search</param>
        /// <param name="advancedQuery">Advanced query using the search DSL</param>
        /// <param name="orderBy">(OrderByField) sorting criteria</param>
        void Search(string queryText, string advancedQuery, IEnumerable<Refinement> refiners, SortableProperty orderBy);
        /// <summary>
        /// Runs a "more like this" search built from a result's similarity vector.
        /// </summary>
        void Search(SimilarityVector vector);

        /// <summary>
        /// Advanced search
        /// </summary>
        /// <param name="withAllWords">With all words</param>
        /// <param name="withoutWords">Without the words</param>
        /// <param name="withAnyWord">With any words</param>
        /// <param name="exactPhrase">With the exact phrase</param>
        /// <param name="advancedQuery">Advanced query using search DSL.</param>
        /// <param name="refiners">list of refiners to narrow the search results</param>
        /// <param name="orderBy">sort criteria</param>
        void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase,
            string advancedQuery, IEnumerable<Refinement> refiners, SortableProperty orderBy);

        /// <summary>
        /// Basic search with a category
        /// </summary>
        /// <param name="queryText">Query text search</param>
        /// <param name="advancedQuery">Advanced query using search DSL.</param>
        /// <param name="categories">Taxonomy id filter</param>
        /// <param name="orderBy">sort criteria</param>
        void Search(string queryText, string advancedQuery, List<string> categories, SortableProperty orderBy);

        /// <summary>
        /// Basic search with a category
        /// </summary>
        /// <param name="queryText">Query text search</param>
        /// <param name="advancedQuery">Advanced query using search DSL.</param>
        /// <param name="categories">Taxonomy id filter</param>
        /// <param name="taxonomyOperator">Type of taxonomy search</param>
        /// <param name="orderBy">sort criteria</param>
        void Search(string queryText, string advancedQuery, List<string> categories, TaxonomySearchType taxonomyOperator,
            SortableProperty orderBy);

        /// <summary>
        /// Advanced search with a category
        /// </summary>
        /// <param name="withAllWords">With all words</param>
        /// <param name="withoutWords">Without the words</param>
        /// <param name="withAnyWord">With any words</param>
        /// <param name="exactPhrase">With the exact phrase</param>
        /// <param name="advancedQuery">Advanced query using search DSL.</param>
        /// <param name="categories">list of taxonomy ids to match</param>
        void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase,
            string advancedQuery, List<string> categories, SortableProperty orderBy);

        /// <summary>
        /// Advanced search with a category
        /// </summary>
        /// <param name="withAllWords">With all words</param>
        /// <param name="withoutWords">Without the words</param>
        /// <param name="withAnyWord">With any words</param>
        /// <param name="exactPhrase">With the exact phrase</param>
        /// <param name="advancedQuery">Advanced query using search DSL.</param>
        /// <param name="categories">list of taxonomy ids to match</param>
        /// <param name="taxonomyOperator">Type of taxonomy search</param>
        /// <param name="orderBy">sort criteria</param>
        void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase,
            string advancedQuery, List<string> categories, TaxonomySearchType taxonomyOperator, SortableProperty orderBy);

        /// <summary>
        /// Puts views back in their initial, empty-results state.
        /// </summary>
        void Initialize();
    }
}
