/*
 * Drives user search by writing query state into one shared UserSearchModel, calling the search
 * service, and pushing the model to pagers, views and facet views. Public search methods reset the
 * page to 0, store the refiners, then call a private overload that takes a PageInfo.
 * pager_PageChanged replays that overload with a new page, picked by model.SearchType, so each
 * search must record its type and parameters on the model. Facet selection re-runs the current
 * search the same way. Search service failures yield an empty result list and NoResults instead of
 * an exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Cms.Framework.UI
{
    public class InternalUserSearchController : Controller<IUserSearchView>, IUserSearchController, IPageable, IFacetsController
    {
        private IUserSearchService service;
        /// <summary>
        /// The one model instance that every method mutates and hands to every view.
        /// </summary>
        private UserSearchModel model;
        /// <summary>
        /// Pagers registered through AddPager; each is given the model's PageInfo after every
        /// search.
        /// </summary>
        private List<IPager> pagers;
        protected List<IFacetsView> facetsViews;

        public InternalUserSearchController(IUserSearchService service, UserSearchModel model)
        {
            this.service = service;
            this.model = model;
            this.pagers = new List<IPager>();
            this.facetsViews = new List<IFacetsView>();
        }

        #region IUserSearchController Members

        public void DirectorySearch(DirectorySearchType type, string advancedQueryText, SortableProperty orderBy, IEnumerable<Refinement> refiners)
        {
            // A new directory search always starts at the first page. ToList throws
            // ArgumentNullException on a null refiners, after the page index has already been
            // reset.
            this.model.PageInfo.CurrentPageIndex = 0;
            this.model.Refiners = refiners.ToList();
            // A new query discards facets picked for the previous one.
            this.model.SelectedFacets = new List<Facet>();
            this.DirectorySearch(type, advancedQueryText, this.model.PageInfo, orderBy);
        }

        public void DirectorySearch(DirectorySearchType type, char firstLetter, string advancedQueryText, SortableProperty orderBy, IEnumerable<Refinement> refiners)
        {
            this.model.PageInfo.CurrentPageIndex = 0;
            this.model.Refiners = refiners.ToList();
            this.model.SelectedFacets = new List<Facet>();
            this.DirectorySearch(type, firstLetter, advancedQueryText, this.model.PageInfo, orderBy);
        }

        /// <summary>
        /// Shared by the public all-directory search and by paging. It sets SearchType AllDirectory
        /// so pager_PageChanged routes back here, and sets the letter to Char.MinValue because no
        /// letter filter applies.
        /// </summary>
        private void DirectorySearch(DirectorySearchType type, string advancedQueryText, PageInfo pageInfo, SortableProperty orderBy)
        {
            this.model.PageInfo = pageInfo;
            this.model.DirectorySearchType = type;
            this.model.SearchType = UserSearchType.AllDirectory;
            this.model.DirectorySearchLetter = Char.MinValue;
            this.model.AdvancedQueryText = advancedQueryText;
            this.model.OrderBy = orderBy;

            try
            {
                this.model.Results = service.DirectorySearch(this.model);
            }
            catch
            {
                // Any service exception is swallowed: results become an empty list and PageInfo a
                // fresh instance, so SetSearchState below reports NoResults and pagers receive the
                // default page info.
                ResetResults(this.model);
            }

            this.SetSearchState();

            // Notification order is pagers, then views, then facet views, all given the same model
            // after results and state are final.
            this.pagers.ForEach(p => p.SetPageInfo(this.model.PageInfo));
            this.views.ForEach(v => v.Update(this.model));
            this.facetsViews.ForEach(v => v.Update(this.model));
        }

        /// <summary>
        /// Letter variant with the same flow, but with SearchType DirectoryByLetter and the letter
        /// stored, so paging repeats the letter filter.
        /// </summary>
        private void DirectorySearch(DirectorySearchType type, char firstLetter, string advancedQueryText, PageInfo pageInfo, SortableProperty orderBy)
        {
            this.model.PageInfo = pageInfo;
            this.model.DirectorySearchType = type;
            this.model.SearchType = UserSearchType.DirectoryByLetter;
            this.model.DirectorySearchLetter = firstLetter;
            this.model.AdvancedQueryText = advancedQueryText;
            this.model.OrderBy = orderBy;

            try
            {
                this.model.Results = service.DirectorySearch(this.model);
            }
            catch
            {
                ResetResults(this.model);
            }

            this.SetSearchState();

            this.pagers.ForEach(p => p.SetPageInfo(this.model.PageInfo));
            this.views.ForEach(v => v.Update(this.model));
            this.facetsViews.ForEach(v => v.Update(this.model));
        }

        public void BasicSearch(string queryText, string advancedQueryText, SortableProperty orderBy, IEnumerable<Refinement> refiners)
        {
            this.model.PageInfo.CurrentPageIndex = 0;
            this.model.Refiners = refiners.ToList();
            this.model.SelectedFacets = new List<Facet>();
            this.BasicSearch(queryText, advancedQueryText, this.model.PageInfo, orderBy);
        }

        /// <summary>
        /// Stores the query text and SearchType Basic; unlike the directory paths, it leaves
        /// DirectorySearchType and the letter untouched.
        /// </summary>
        private void BasicSearch(string queryText, string advancedQueryText, PageInfo pageInfo, SortableProperty orderBy)
        {
            this.model.PageInfo = pageInfo;
            this.model.QueryText = queryText;
            this.model.SearchType = UserSearchType.Basic;
            this.model.AdvancedQueryText = advancedQueryText;
            this.model.OrderBy = orderBy;

            try
            {
                this.model.Results = service.BasicSearch(this.model);
            }
            catch
            {
                ResetResults(this.model);
            }

            this.SetSearchState();

            this.pagers.ForEach(p => p.SetPageInfo(this.model.PageInfo));
            this.views.ForEach(v => v.Update(this.model));
            this.facetsViews.ForEach(v => v.Update(this.model));
        }

        public void AdvancedSearch(List<UserPropertyFilter> filters, SortableProperty orderBy, IEnumerable<Refinement> refiners)
        {
            // Unlike the other public searches, this keeps SelectedFacets, so facets chosen
            // earlier still apply to the advanced search.
            this.model.PageInfo.CurrentPageIndex = 0;
            this.model.Refiners = refiners.ToList();
            this.AdvancedSearch(filters, this.model.PageInfo, orderBy);
        }

        private void AdvancedSearch(List<UserPropertyFilter> filters, PageInfo pageInfo, SortableProperty orderBy)
        {
            this.model.PageInfo = pageInfo;
            // Copies the list so later changes to the caller's list don't alter the model's
            // selected filters.
            this.model.SelectedFilters = new List<UserPropertyFilter>(filters);
            // This call sits outside the try block, so an exception here reaches the caller
            // instead of producing an empty result.
            this.model.AvailableFilters = service.GetAvailableFilters();
            this.model.SearchType = UserSearchType.Advanced;
            this.model.OrderBy = orderBy;

            try
            {
                this.model.Results = service.AdvancedSearch(this.model);
            }
            catch
            {
                ResetResults(this.model);
            }

            this.SetSearchState();

            this.pagers.ForEach(p => p.SetPageInfo(this.model.PageInfo));
            this.views.ForEach(v => v.Update(this.model));
            this.facetsViews.ForEach(v => v.Update(this.model));
        }

        public void UpdateFilters(List<UserPropertyFilter> filters, SortableProperty orderBy, IEnumerable<Refinement> refiners)
        {
            this.model.PageInfo.CurrentPageIndex = 0;
            this.model.Refiners = refiners.ToList();
            this.UpdateFilters(filters, this.model.PageInfo, orderBy);
        }

        /// <summary>
        /// Only refreshes filter state for display. SearchType None means no search runs, and a
        /// later page change matches no case in pager_PageChanged.
        /// </summary>
        private void UpdateFilters(List<UserPropertyFilter> filters, PageInfo pageInfo, SortableProperty orderBy)
        {
            this.model.SelectedFilters = filters;
            this.model.SearchType = UserSearchType.None;
            this.model.State = SearchState.Initialized;
            this.model.OrderBy = orderBy;

            try
            {
                // On failure the model keeps whatever AvailableFilters it already had.
                this.model.AvailableFilters = service.GetAvailableFilters();
            }
            catch
            {
            }

            this.pagers.ForEach(p => p.SetPageInfo(this.model.PageInfo));
            this.views.ForEach(v => v.Update(this.model));
            this.facetsViews.ForEach(v => v.Update(this.model));
        }

        /// <summary>
        /// Prepares the model for first display. Each service lookup is caught separately, so one
        /// failing doesn't stop the other or the defaults below. Pagers are not notified and
        /// PageInfo is left as it was.
        /// </summary>
        public void Initialize()
        {
            try
            {
                this.model.AvailableFilters = service.GetAvailableFilters();
            }
            catch
            {
            }

            try
            {
                this.model.DirectorySearchFilters = service.GetDirectorySearchFilters();
            }
            catch
            {
            }

            this.model.DirectorySearchType = DirectorySearchType.FirstName;
            this.model.SearchType = UserSearchType.None;
            this.model.QueryText = "";
            this.model.Results = new List<UserSearchResultData>();
            this.model.SelectedFilters = new List<UserPropertyFilter>();
            this.model.State = SearchState.Initialized;
            this.model.SelectedFacets = new List<Facet>();
            this.model.FacetGroups = new List<FacetGroup>();

            this.views.ForEach(v => v.Update(this.model));
            this.facetsViews.ForEach(v => v.Update(this.model));
        }

        private void SetSearchState()
        {
            // Null and empty results both count as NoResults; for example, a swallowed service
            // error leaves Count 0 and lands here.
            if (this.model.Results != null && this.model.Results.Count > 0)
            {
                this.model.State = SearchState.SearchResults;
            }
            else
            {
                this.model.State = SearchState.NoResults;
            }
        }
        #endregion

        #region IPageable
        /// <summary>
        /// Pushes the current PageInfo to the new pager at once, so it shows the right page before
        /// any search, then listens for its page changes.
        /// </summary>
        public void AddPager(IPager pager)
        {
            this.pagers.Add(pager);
            pager.SetPageInfo(this.model.PageInfo);
            pager.PageChanged += new PageChangedHandler(pager_PageChanged);
        }

        /// <summary>
        /// Replays the last search on a new page, using parameters saved on the model. For example,
        /// after a Basic search, a change to page index 2 calls the private BasicSearch with the
        /// stored QueryText, AdvancedQueryText and OrderBy plus the new PageInfo. With SearchType
        /// None (after Initialize or UpdateFilters) only model.PageInfo changes and nothing is
        /// notified.
        /// </summary>
        void pager_PageChanged(PageInfo pageInfo)
        {
            this.model.PageInfo = pageInfo;
            switch (this.model.SearchType)
            {
                case UserSearchType.Basic:
                    BasicSearch(this.model.QueryText, this.model.AdvancedQueryText, pageInfo, this.model.OrderBy);
                    break;

                case UserSearchType.Advanced:
                    AdvancedSearch(this.model.SelectedFilters, pageInfo, this.model.OrderBy);
                    break;

                case UserSearchType.AllDirectory:
                    DirectorySearch(this.model.DirectorySearchType, this.model.AdvancedQueryText, pageInfo, this.model.OrderBy);
                    break;

                case UserSearchType.DirectoryByLetter:
                    DirectorySearch(this.model.DirectorySearchType, this.model.DirectorySearchLetter, this.model.AdvancedQueryText, pageInfo, this.model.OrderBy);
                    break;
            }
        }
        #endregion

        #region Private Helper functions

        /// <summary>
        /// A fresh PageInfo drops the page index and anything else the previous page info held.
        /// </summary>
        private void ResetResults(UserSearchModel model)
        {
            model.Results = new List<UserSearchResultData>();
            model.PageInfo = new PageInfo();
        }
        #endregion
        #region IFacetsController Members

        /// <summary>
        /// RefinementID is a facet's identity, so selecting a facet whose id is already selected is
        /// ignored. Otherwise the passed facet object itself is marked selected and stored, the
        /// page resets to 0 and the current search re-runs. Facet views are updated inside that
        /// re-run and once more here.
        /// </summary>
        public void Select(Facet facet)
        {
            if (!this.model.SelectedFacets.Any(f => f.RefinementID == facet.RefinementID))
            {
                facet.IsSelected = true;
                this.model.SelectedFacets.Add(facet);
                this.model.PageInfo.CurrentPageIndex = 0;
                pager_PageChanged(this.model.PageInfo);
                this.facetsViews.ForEach(v => v.Update(this.model));
            }
        }

        public void AddView(IFacetsView view)
        {
            this.facetsViews.Add(view);
        }

        public void RemoveView(IFacetsView view)
        {
            if (this.facetsViews.IndexOf(view) >= 0)
            {
                this.facetsViews.Remove(view);
            }
        }

        /// <summary>
        /// Rebuilds SelectedFacets without any entry carrying this RefinementID. Deselecting a
        /// facet that isn't selected still resets the page and re-runs the search.
        /// </summary>
        public void Deselect(Facet facet)
        {
            this.model.SelectedFacets = this.model.SelectedFacets.Where(f => f.RefinementID != facet.RefinementID).ToList();
            this.model.PageInfo.CurrentPageIndex = 0;
            pager_PageChanged(this.model.PageInfo);
            this.facetsViews.ForEach(v => v.Update(this.model));
        }

        #endregion
    }
}
