/*
 * Drives site search for registered search views, facet views and pagers, all sharing one
 * SearchModel. Each public Search overload resets the page index, and most also reset the selected
 * facets, before handing off to a worker. The worker copies its arguments into the model, calls
 * ISearchService and turns any exception into an empty result list. It then sets State and pushes
 * the model to pagers and views. SearchType records which kind of search ran, so
 * pager_PageChanged, facet selection and similarity searches can replay it with new paging.
 * Current returns the instance kept in the cache service under a fixed key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Search.Models;
using Jallavik.Cms.Search;
using XmlField = Jallavik.Cms.Framework.UI.XmlField;

namespace Jallavik.Cms.Framework.UI
{
    public class InternalSearchController : Controller<ISearchView>, ISearchController, IPageable, IFacetsController
    {
        #region Locking for Caching
        /// <summary>
        /// Key under which Current keeps the controller in the cache service.
        /// </summary>
        const string CacheKey = "SearchController";
        #endregion

        /// <summary>
        /// The one SearchModel that every search mutates and every view receives; the workers read
        /// earlier values back from it when they replay a search.
        /// </summary>
        SearchModel _model;
        ISearchService _service;
        IFacetsService _facetsService;
        /// <summary>
        /// Pagers added through AddPager; every search worker sends them the model's PageInfo once
        /// it finishes.
        /// </summary>
        List<IPager> pagers;
        /// <summary>
        /// Facet views kept apart from the base class's views list; the two taxonomy workers never
        /// update them.
        /// </summary>
        protected List<IFacetsView> facetsViews;
        #region Singleton

        /// <summary>
        /// Looks the controller up in the cache service under CacheKey. On a miss it builds one
        /// with ServiceFactory services and a fresh SearchModel, stores it with the Set overload
        /// that takes no lifetime, and returns it. Later calls then get that same instance for as
        /// long as the cache holds it.
        /// </summary>
        public static ISearchController Current
        {
            get
            {
                var cacheService = ServiceFactory.CreateCacheService();
                InternalSearchController instance = cacheService.Get<InternalSearchController>(CacheKey);

                {
                    if (instance == null)
                    {
                        instance = new InternalSearchController(ServiceFactory.CreateSearchService(), ServiceFactory.CreateFacetsService(), new SearchModel());
                        cacheService.Set(CacheKey, instance);
                    }
                }
                
                return instance;
            }
        }
        #endregion

        public InternalSearchController(ISearchService service, IFacetsService facetsService, SearchModel model)
        {
            _model = model;
            _service = service;
            _facetsService = facetsService;
            pagers = new List<IPager>();
            facetsViews = new List<IFacetsView>();
        }

        #region ISearchController

        /// <summary>
        /// Loads the field list for an XML configuration into the model and updates the search
        /// views. If the service throws, Fields keeps its previous value and the views are updated
        /// anyway. Pagers and facet views are not touched.
        /// </summary>
        public void GetXmlFields(long xmlConfigId)
        {
            try
            {
                _model.Fields = _service.GetXmlSearchFieldList(xmlConfigId);
            }
            catch (Exception)
            {
            }
            views.ForEach(view => {
                view.Update(_model);
            });
        }

        /// <summary>
        /// Public XML search that starts at page 0 with no selected facets and runs the paged
        /// worker on the model's own PageInfo. Unlike the basic and advanced entry points, it
        /// leaves SimilarityVector as it was.
        /// </summary>
        public void Search(long xmlConfigId, List<XmlField> fields, string advancedQuery, 
            IEnumerable<Refinement> refiners, SortableProperty orderBy)            
        {
            _model.PageInfo.CurrentPageIndex = 0;
            _model.SelectedFacets = new List<Facet>();

            Search(xmlConfigId, fields, advancedQuery, _model.PageInfo, refiners, orderBy);
        }
        /// <summary>
        /// Paged XML worker, also reached from pager_PageChanged for SearchType.XmlSearch. It
        /// stores every argument in the model before calling XmlSearch. refiners must be non-null
        /// because ToList is called on it.
        /// </summary>
        public void Search(long xmlConfigId, List<XmlField> fields, string advancedQuery, PageInfo pageInfo, 
            IEnumerable<Refinement> refiners, SortableProperty orderBy)
        {
            _model.PageInfo = pageInfo;
            _model.OrderBy = orderBy;
            _model.Fields = fields;
            _model.SearchType = SearchType.XmlSearch;
            _model.XmlConfigId = xmlConfigId;
            // ToList makes a new list, so later changes to the caller's sequence do not reach a
            // replay; pager_PageChanged passes this copy back in.
            _model.Refiners = refiners.ToList();
            _model.AdvancedQueryText = advancedQuery;

            try
            {
                // As in the basic and advanced paths, a failure here clears Results.
                _service.XmlSearch(_model);
            }
            catch (Exception)
            {
                _model.Results = new List<SiteSearchResultData>();
            }

            // Runs after the catch, so a failed search still gets a State. Only Results is emptied
            // on failure, so leftover SuggestedResults from an earlier search still make the state
            // SearchResults.
            SetSearchState();

            // Pagers get the final PageInfo first, then search views and facet views get the whole
            // model.
            pagers.ForEach(p => p.SetPageInfo(_model.PageInfo));
            views.ForEach(view => view.Update(_model));
            facetsViews.ForEach(view => view.Update(_model));
        }
        /// <summary>
        /// Public basic search. It moves to page 0, clears selected facets, copies the refiners and
        /// clears any similarity vector before running the worker. The worker takes no refiners, so
        /// they reach the service only through the model.
        /// </summary>
        public void Search(string queryText, string advancedQuery, IEnumerable<Refinement> refiners, 
            SortableProperty orderBy)
        {
            _model.PageInfo.CurrentPageIndex = 0;

            // reset selected facets
            _model.SelectedFacets = new List<Facet>();
            _model.Refiners = refiners.ToList();
            _model.SimilarityVector = SimilarityVector.Empty;

            Search(queryText, advancedQuery, _model.PageInfo, orderBy);
        }

        /// <summary>
        /// Basic worker used by the public overload and by pager_PageChanged for SearchType.Basic.
        /// SearchType is set only after the service call and SetSearchState, so during BasicSearch
        /// the model still carries the previous search's type.
        /// </summary>
        private void Search(string queryText, string advancedQuery, PageInfo pageInfo, SortableProperty orderBy)
        {
            _model.PageInfo = pageInfo;
            _model.QueryText = queryText;
            _model.AdvancedQueryText = advancedQuery;
            _model.OrderBy = orderBy;

            try
            {
                _service.BasicSearch(_model);
            }
            catch (Exception)
            {
                _model.Results = new List<SiteSearchResultData>();
            }

            SetSearchState();

            _model.SearchType = SearchType.Basic;

            pagers.ForEach(p => p.SetPageInfo(_model.PageInfo));
            views.ForEach(view => view.Update(_model));
            facetsViews.ForEach(view => view.Update(_model));
        }

        /// <summary>
        /// Taxonomy basic search that uses AND matching. It resets only the page index, so selected
        /// facets, refiners and the similarity vector stay from earlier searches.
        /// </summary>
        public void Search(string queryText, string advancedQuery, List<string> categories, SortableProperty orderBy)
        {
            _model.PageInfo.CurrentPageIndex = 0;

            Search(queryText, advancedQuery, _model.PageInfo, categories, TaxonomySearchType.And, orderBy);
        }

        /// <summary>
        /// Same as the AND variant, but with the caller's taxonomy operator.
        /// </summary>
        public void Search(string queryText, string advancedQuery, List<string> categories, TaxonomySearchType taxonomyOperator, SortableProperty orderBy)
        {
            _model.PageInfo.CurrentPageIndex = 0;

            Search(queryText, advancedQuery, _model.PageInfo, categories, taxonomyOperator, orderBy);
        }

        /// <summary>
        /// Basic taxonomy worker that stores the categories and operator, calls BasicSearch with
        /// true and records SearchType.Basic. pager_PageChanged maps Basic to the non-taxonomy
        /// worker. A later page change therefore calls BasicSearch without the flag, while
        /// TaxonomyCategories stay set on the model.
        /// </summary>
        private void Search(string queryText, string advancedQuery, PageInfo pageInfo, List<string> categories, TaxonomySearchType taxonomyOperator, SortableProperty orderBy)
        {
            _model.PageInfo = pageInfo;
            _model.QueryText = queryText;
            _model.AdvancedQueryText = advancedQuery;
            _model.OrderBy = orderBy;

            _model.TaxonomyCategories = categories;
            _model.TaxonomySearchType = taxonomyOperator;

            try
            {
                _service.BasicSearch(_model, true);
            }
            catch (Exception)
            {
                _model.Results = new List<SiteSearchResultData>();
            }

            SetSearchState();

            _model.SearchType = SearchType.Basic;

            pagers.ForEach(p => p.SetPageInfo(_model.PageInfo));
            views.ForEach(view => view.Update(_model));
        }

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
        public void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, string advancedQuery,
            IEnumerable<Refinement> refiners, SortableProperty orderBy)
        {
            // The refiners are enumerated here and again by the worker, so the sequence must be
            // non-null and give the same items on a second pass.
            _model.PageInfo.CurrentPageIndex = 0;

            // reset selected facets
            _model.SelectedFacets = new List<Facet>();
            _model.SimilarityVector = SimilarityVector.Empty;

            _model.Refiners = refiners.ToList();

            Search(withAllWords, withoutWords, withAnyWord, exactPhrase, advancedQuery, _model.PageInfo, refiners, orderBy);
        }

        /// <summary>
        /// Advanced search
        /// </summary>
        /// <param name="withAllWords">With all words</param>
        /// <param name="withoutWords">Without the words</param>
        /// <param name="withAnyWord">With any words</param>
        /// <param name="exactPhrase">With the exact phrase</param>
        /// <param name="advancedQuery">Advanced query using search DSL.</param>
        /// <param name="pageInfo">information about paging results</param>
        /// <param name="refiners">list of refiners to narrow the search results</param>
        /// <param name="orderBy">sort criteria</param>
        private void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, string advancedQuery,
            PageInfo pageInfo, IEnumerable<Refinement> refiners, SortableProperty orderBy)
        {
            _model.PageInfo = pageInfo;
            _model.OrderBy = orderBy;

            _model.WithAllWords = withAllWords;
            _model.WithoutWords = withoutWords;
            _model.WithAnyWord = withAnyWord;
            _model.ExactPhrase = exactPhrase;
            _model.AdvancedQueryText = advancedQuery;
            // Set before the service call, unlike in the basic worker, so AdvancedSearch already
            // sees SearchType.Advanced.
            _model.SearchType = SearchType.Advanced;
            _model.Refiners = refiners.ToList();

            try
            {
                _service.AdvancedSearch(_model);
            }
            catch (Exception)
            {
                _model.Results = new List<SiteSearchResultData>();
            }

            SetSearchState();

            pagers.ForEach(p => p.SetPageInfo(_model.PageInfo));
            views.ForEach(view => view.Update(_model));
            facetsViews.ForEach(view => view.Update(_model));
        }


        /// <summary>
        /// Advanced search
        /// </summary>
        /// <param name="withAllWords">With all words</param>
        /// <param name="withoutWords">Without the words</param>
        /// <param name="withAnyWord">With any words</param>
        /// <param name="exactPhrase">With the exact phrase</param>
        /// <param name="advancedQuery">Advanced query using search DSL.</param>
        /// <param name="categories">list of taxonomy ids to match</param>
        /// <param name="orderBy">sort criteria</param>
        public void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, string advancedQuery,
            List<string> categories, SortableProperty orderBy)
        {
            // AND-matched taxonomy variant. Like the basic taxonomy path, it keeps the existing
            // selected facets, refiners and similarity vector.
            _model.PageInfo.CurrentPageIndex = 0;

            Search(withAllWords, withoutWords, withAnyWord, exactPhrase, advancedQuery, _model.PageInfo, categories, TaxonomySearchType.And, orderBy);
        }

        /// <summary>
        /// Advanced search
        /// </summary>
        /// <param name="withAllWords">With all words</param>
        /// <param name="withoutWords">Without the words</param>
        /// <param name="withAnyWord">With any words</param>
        /// <param name="exactPhrase">With the exact phrase</param>
        /// <param name="advancedQuery">Advanced query using search DSL.</param>
        /// <param name="categories">list of taxonomy ids to match</param>
        /// <param name="taxonomyOperator">Type of taxonomy search</param>
        /// <param name="orderBy">sort criteria</param>
        public void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, string advancedQuery,
            List<string> categories, TaxonomySearchType taxonomyOperator, SortableProperty orderBy)
        {
            _model.PageInfo.CurrentPageIndex = 0;

            Search(withAllWords, withoutWords, withAnyWord, exactPhrase, advancedQuery, _model.PageInfo, categories, taxonomyOperator, orderBy);
        }

        /// <summary>
        /// Advanced search
        /// </summary>
        /// <param name="withAllWords">With all words</param>
        /// <param name="withoutWords">Without the words</param>
        /// <param name="withAnyWord">With any words</param>
        /// <param name="exactPhrase">With the exact phrase</param>
        /// <param name="advancedQuery">Advanced query using search DSL.</param>
        /// <param name="pageInfo">information about paging results</param>
        /// <param name="categories">list of taxonomy ids to match</param>
        /// <param name="taxonomyOperator">Type of taxonomy search</param>
        /// <param name="orderBy">sort criteria</param>
        private void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, string advancedQuery,
            PageInfo pageInfo, List<string> categories, TaxonomySearchType taxonomyOperator, SortableProperty orderBy)
        {
            // Advanced taxonomy worker. It makes the same model updates as the advanced worker
            // except for refiners, and also stores the categories and operator. It calls
            // AdvancedSearch with true and updates no facet views. Paging later re-enters the
            // plain advanced worker, which calls AdvancedSearch without the flag.
            _model.PageInfo = pageInfo;
            _model.OrderBy = orderBy;

            _model.WithAllWords = withAllWords;
            _model.WithoutWords = withoutWords;
            _model.WithAnyWord = withAnyWord;
            _model.ExactPhrase = exactPhrase;
            _model.AdvancedQueryText = advancedQuery;
            _model.SearchType = SearchType.Advanced;

            _model.TaxonomyCategories = categories;
            _model.TaxonomySearchType = taxonomyOperator;

            try
            {
                _service.AdvancedSearch(_model, true);
            }
            catch (Exception)
            {
                _model.Results = new List<SiteSearchResultData>();
            }

            SetSearchState();

            pagers.ForEach(p => p.SetPageInfo(_model.PageInfo));
            views.ForEach(view => view.Update(_model));
        }
        #endregion

        #region IPageable
        /// <summary>
        /// Adds the pager to the list, gives it the current PageInfo at once and subscribes to
        /// PageChanged. Adding the same pager twice creates two entries and two subscriptions, so
        /// each page change replays the search twice.
        /// </summary>
        public void AddPager(IPager pager)
        {
            pagers.Add(pager);
            pager.SetPageInfo(_model.PageInfo);
            pager.PageChanged += new PageChangedHandler(pager_PageChanged);
        }

        /// <summary>
        /// Replays the last search with new paging by switching on SearchType and reading every
        /// other argument back from the model. Select, Deselect and Search(SimilarityVector) use
        /// this path as well. For example, after a basic search for "red", a pager raising
        /// CurrentPageIndex 2 reruns the basic worker with QueryText "red" and that PageInfo,
        /// keeping OrderBy and whatever refiners and facets the model holds.
        /// </summary>
        private void pager_PageChanged(PageInfo pageInfo)
        {
            // Stored here as well as in the workers, so the new paging is kept even when
            // SearchType is None and no case runs.
            _model.PageInfo = pageInfo;
            switch (_model.SearchType)
            {
                case SearchType.Basic:
                    Search(_model.QueryText, _model.AdvancedQueryText, pageInfo, _model.OrderBy);
                    break;
                case SearchType.Advanced:
                    Search(_model.WithAllWords, _model.WithoutWords, _model.WithAnyWord, _model.ExactPhrase,
                        _model.AdvancedQueryText, pageInfo, _model.Refiners, _model.OrderBy);
                    break;
                case SearchType.XmlSearch:
                    Search(_model.XmlConfigId, _model.Fields, _model.AdvancedQueryText, pageInfo, _model.Refiners, _model.OrderBy);
                    break;
            }
        }
        #endregion IPageable

        /// <summary>
        /// Sets SearchResults when either Results or SuggestedResults has at least one item, and
        /// NoResults otherwise; a null list counts as empty. For example, 0 results with 3
        /// suggestions gives SearchResults.
        /// </summary>
        private void SetSearchState()
        {
            if ((_model.Results != null && _model.Results.Count > 0)
                || (_model.SuggestedResults != null && _model.SuggestedResults.Count > 0))
            {
                _model.State = SearchState.SearchResults;
            }
            else
            {
                _model.State = SearchState.NoResults;
            }
        }

        /// <summary>
        /// Clears the view.
        /// </summary>
        public void Initialize()
        {
            // None makes pager events, facet changes and similarity searches run no search until a
            // new one is started. The result, suggestion and facet-group lists are replaced, while
            // query text, paging, selected facets and refiners are left as they were.
            _model.SearchType = SearchType.None;
            _model.State = SearchState.Initialized;
            _model.Results = new List<SiteSearchResultData>();
            _model.SuggestedResults = new List<SuggestedResultData>();
            _model.FacetGroups = new List<FacetGroup>();

            views.ForEach(view => view.Update(_model));

            // update facets view
            facetsViews.ForEach(view => view.Update(_model));
        }

        #region IFacetsController
        /// <summary>
        /// Facet views go into their own list with no duplicate check, so a view added twice gets
        /// every update twice.
        /// </summary>
        public void AddView(IFacetsView view)
        {
            facetsViews.Add(view);
        }

        /// <summary>
        /// List.Remove drops only the first match, so a view added twice stays registered once.
        /// </summary>
        public void RemoveView(IFacetsView view)
        {
            if (facetsViews.IndexOf(view) >= 0)
            {
                facetsViews.Remove(view);
            }
        }

        /// <summary>
        /// Adds the facet only if no selected facet has the same RefinementID, so a repeat call
        /// does nothing. For a new facet it sets IsSelected on the passed object and rewinds to
        /// page 0. It then replays the last search and updates the facet views. SelectedFacets must
        /// be non-null.
        /// </summary>
        public void Select(Facet facet)
        {
            if (!_model.SelectedFacets.Any(f => f.RefinementID == facet.RefinementID))
            {
                facet.IsSelected = true;
                _model.SelectedFacets.Add(facet);

                // reset the page index - but make sure to keep the existing page size
                _model.PageInfo.CurrentPageIndex = 0;

                pager_PageChanged(_model.PageInfo);

                facetsViews.ForEach(v => v.Update(_model));
            }
        }

        /// <summary>
        /// Rebuilds SelectedFacets without every entry that shares the facet's RefinementID, and
        /// leaves the passed facet's IsSelected flag unchanged. It then replays from page 0 even
        /// when nothing was removed.
        /// </summary>
        public void Deselect(Facet facet)
        {
            _model.SelectedFacets = _model.SelectedFacets.Where(f => f.RefinementID != facet.RefinementID).ToList();

            // reset the page index - but make sure to keep the existing page size
            _model.PageInfo.CurrentPageIndex = 0;

            pager_PageChanged(_model.PageInfo);

            facetsViews.ForEach(v => v.Update(_model));
        }
        #endregion

        /// <summary>
        /// Stores the vector and replays the last search from page 0. SearchType is not changed, so
        /// after Initialize, or before any search, nothing is searched and no view is updated.
        /// </summary>
        public void Search(SimilarityVector vector)
        {
            _model.SimilarityVector = vector;
            _model.PageInfo.CurrentPageIndex = 0;

            pager_PageChanged(_model.PageInfo);
        }
    }
}
