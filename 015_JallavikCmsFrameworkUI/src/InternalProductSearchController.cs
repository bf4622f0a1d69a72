using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI
{
    public class InternalProductSearchController : Controller<IProductSearchView>, IProductSearchController
    {
        private ProductSearchModel _model;
        private IProductSearchService _service;
        private const string CacheKey = "ProductSearchController"; // Used for caching

        // Creates a new search controller or returns if one exists already
        public static IProductSearchController Current
        {
            get
            {
                ICacheService cacheService = ServiceFactory.CreateCacheService (); // Create a cache service
                // Every caller that reaches this cache entry shares one controller, including its
                // model, views, pagers and facet views.
                var controller = cacheService.Get<InternalProductSearchController>(CacheKey); // Check to see if the key exists and if so, there is already a constructed object
                if (controller == null) // If its not there, construct it and give it to the cache service
                {
                    controller = new InternalProductSearchController(ServiceFactory.CreateProductSearchService(), new ProductSearchModel());
                    cacheService.Set<InternalProductSearchController>(CacheKey, controller);
                }
                return controller;
            }
        }


        public InternalProductSearchController (IProductSearchService service, ProductSearchModel model)
        {
            _model = model;
            _service = service;

            // Setup the standard pagers
            pagers = new List<IPager> ();
            facetsViews = new List<IFacetsView> ();


            // Setup Pagers
            pagers = new List<IPager> ();
        }

        public void Search (string queryText, string advancedQueryText, SortableProperty orderBy, IEnumerable<Refinement> refiners)
        {
            // A new search always starts at the first page and replaces the applied refiners. A
            // null refiners argument throws ArgumentNullException from ToList.
            _model.PageInfo.CurrentPageIndex = 0;
            _model.Refiners = refiners.ToList ();       // When we search from the search box, we will reset the refiners that are applied.. 
            _model.SelectedFacets = new List<Facet> (); //         and the selected facets

            // Passes the model's own PageInfo, so the private overload keeps the same object.
            Search (queryText, advancedQueryText, _model.PageInfo, orderBy);
        }

        private void Search (string queryText, string advancedQueryText, PageInfo pageInfo, SortableProperty orderBy)
        {
            _model.PageInfo = pageInfo;      // Keep the existing page info for paging, otherwise we won't know if we have more
            _model.QueryText = queryText;   // Save the query in the model so the view can decide what it wants to see
            _model.AdvancedQueryText = advancedQueryText;   // Save the advanced query text as well
            // Recording the search type lets pager and facet changes rerun the same kind of
            // search.
            _model.SearchType = SearchType.Basic;
            _model.OrderBy = orderBy;

            // Call search
            try
            {
                _service.BasicSearch (_model, _model.PageInfo);
            }
            catch (Exception)
            {
                // A failed search leaves empty results and a fresh default PageInfo, which the
                // pagers then receive. The state becomes NoResults.
                ResetResults (_model);
            }

            // The state must be set before the views update, so they see it.
            SetSearchState ();

            pagers.ForEach (p => p.SetPageInfo (_model.PageInfo));

            // Tell all of the views to update their results
            views.ForEach (view => view.Update (_model));
            facetsViews.ForEach (v => v.Update (_model));
        }

        public void Search (string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, string advancedQueryText, SortableProperty orderBy, IEnumerable<Refinement> refiners)
        {
            _model.PageInfo.CurrentPageIndex = 0;
            _model.Refiners = refiners.ToList ();       // When we search from the search box, we will reset the refiners that are applied.. 
            _model.SelectedFacets = new List<Facet> (); //         and the selected facets

            Search (withAllWords, withoutWords, withAnyWord, exactPhrase, advancedQueryText, _model.PageInfo, orderBy);
        }

        private void Search (string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, string advancedQueryText, PageInfo pageInfo, SortableProperty orderBy)
        {
            _model.WithAllWords = withAllWords;
            _model.WithoutWords = withoutWords;
            _model.WithAnyWord = withAnyWord;
            _model.ExactPhrase = exactPhrase;
            _model.AdvancedQueryText = advancedQueryText;   // Save the advanced query text as well
            _model.OrderBy = orderBy;
            // Later page or facet changes rerun the advanced query because of this.
            _model.SearchType = SearchType.Advanced;

            // Call search
            try
            {
                _service.AdvancedSearch (_model, _model.PageInfo);
            }
            catch (Exception)
            {
                ResetResults (_model);
            }

            SetSearchState ();

            pagers.ForEach (p => p.SetPageInfo (_model.PageInfo));

            // Tell all of the views to update their results
            views.ForEach (view => view.Update (_model));
            facetsViews.ForEach (v => v.Update (_model));
        }

        /// <summary>
        /// Clears queries, results and facets and sets SearchType None, so pager and facet changes
        /// run no search until a new one starts. PageInfo, refiners and AdvancedQueryText keep
        /// their values.
        /// </summary>
        public void Initialize ()
        {
            _model.WithAllWords = "";
            _model.WithoutWords = "";
            _model.WithAnyWord = "";
            _model.ExactPhrase = "";
            _model.QueryText = "";
            _model.Results = new List<ProductSearchResultData> ();
            _model.SearchType = SearchType.None;
            _model.State = SearchState.Initialized;
            _model.FacetGroups = new List<FacetGroup> ();
            _model.SelectedFacets = new List<Facet> ();

            // Tell all of the views to update their results
            views.ForEach (view => view.Update (_model));
            facetsViews.ForEach (view => view.Update (_model));
        }


        List<IPager> pagers;

        public void AddPager (IPager pager)
        {
            pagers.Add (pager);
            // The pager is synced to the current page right away. Adding the same pager twice
            // subscribes it twice, so each change reruns the search twice.
            pager.SetPageInfo (_model.PageInfo);
            pager.PageChanged += new PageChangedHandler (pager_PageChanged);
        }

        private void pager_PageChanged (PageInfo pageInfo)
        {
            // Keeps the pager's PageInfo object itself. With SearchType None, nothing runs.
            _model.PageInfo = pageInfo;  // Save the new pageInfo

            switch (_model.SearchType)
            {
                case SearchType.Basic:
                    Search (_model.QueryText, _model.AdvancedQueryText, _model.PageInfo, _model.OrderBy);
                    break;
                case SearchType.Advanced:
                    Search (_model.WithAllWords, _model.WithoutWords, _model.WithAnyWord, _model.ExactPhrase, _model.AdvancedQueryText, _model.PageInfo, _model.OrderBy);
                    break;
                default:
                    break;
            }
        }

        private void SetSearchState ()
        {
            // Set our model to true/false
            if (_model.Results != null && _model.Results.Count > 0)
            {
                _model.State = SearchState.SearchResults;
            }
            else
            {
                _model.State = SearchState.NoResults;
            }
        }

        private void ResetResults (ProductSearchModel model)
        {
            model.Results = new List<ProductSearchResultData> ();
            model.PageInfo = new PageInfo ();
        }

        // Faceted Search Controller Code


        protected List<IFacetsView> facetsViews;

        public void Select (Facet facet)
        {
            // Facets are compared by RefinementID, so a duplicate is ignored without rerunning the
            // search.
            if (_model.SelectedFacets.Any (f => f.RefinementID == facet.RefinementID)) { return; } // if it's already there, do nothing

            facet.IsSelected = true;
            _model.SelectedFacets.Add (facet);

            // A facet change always restarts at the first page.
            _model.PageInfo.CurrentPageIndex = 0; // Reset back to 0

            pager_PageChanged (_model.PageInfo); // re-run the search with updated refiners

            facetsViews.ForEach (v => v.Update (_model));
        }

        public void AddView (IFacetsView view)
        {
            facetsViews.Add (view);
        }

        public void RemoveView (IFacetsView view)
        {
            if (facetsViews.IndexOf (view) >= 0) { facetsViews.Remove (view); }
        }

        public void Deselect (Facet facet)
        {
            // Removes by RefinementID, not by reference. A facet that was never selected still
            // triggers a new search.
            _model.SelectedFacets = _model.SelectedFacets.Where (f => f.RefinementID != facet.RefinementID).ToList ();
            _model.PageInfo.CurrentPageIndex = 0; // Reset back to 0

            pager_PageChanged (_model.PageInfo); // re-run the search with updated refiners
            facetsViews.ForEach (v => v.Update (_model));
        }
    }
}
