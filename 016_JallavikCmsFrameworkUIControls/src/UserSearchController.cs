/*
 * Page control that fronts an inner user search controller and adds the sort order and refiners
 * declared in markup to each search. Directory, basic, advanced and filter-update calls all turn
 * the first OrderBy entry into a SortableProperty and project each Refiner into a Refinement
 * before delegating. Unless a controller is passed in, the inner controller is created on first
 * use from the service factory around the UserSearchModel kept in view state. View, pager and
 * facet calls are passed to the same inner controller through interface casts and add nothing of
 * their own.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.UI;
using Jallavik.Cms.Framework.Search.Base;
using Action = System.Action;

namespace Jallavik.Cms.Framework.UI.Controls
{
    /// <summary>
    /// Nested markup elements are parsed as properties, which fills OrderBy and Refiners.
    /// </summary>
    [ParseChildren(ChildrenAsProperties = true)]
    public class UserSearchController : BaseController, IPageable, IFacetsController
    {
        /// <summary>
        /// View-state key for the UserSearchModel kept between postbacks.
        /// </summary>
        private const string ModelCacheKey = "UserSearchModel";
        private RefinerCollection refiners;
        /// <summary>
        /// Inner controller; null until it is injected or built by Controller on first access.
        /// </summary>
        private IUserSearchController controller;

        #region IUserSearchController

        /// <summary>
        /// Extra query text sent with directory and basic searches; advanced searches and filter
        /// updates do not pass it.
        /// </summary>
        public string AdvancedQueryText
        {
            get;
            set;
        }

        #endregion

        #region Constructors

        public UserSearchController()
        {
            OrderBy = new SortableSearchPropertyCollection();
        }

        /// <summary>
        /// Chains to the parameterless constructor, so OrderBy is created there and then replaced
        /// here by another empty collection.
        /// </summary>
        public UserSearchController(IUserSearchController controller)
            : this()
        {
            // An injected controller keeps its own model; the view-state Model is only handed over
            // when the controller is built here.
            this.controller = controller;
            OrderBy = new SortableSearchPropertyCollection();
        }
        #endregion

        #region Properties

        /// <summary>
        /// List of properties to sort search results on (and sort direction).
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public SortableSearchPropertyCollection OrderBy { get; set; }

        /// <summary>
        /// List of refiners to enumerate and transform the facets.
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RefinerCollection Refiners
        {
            // Created on first read and never null, so markup and code share one list.
            get { return refiners ?? (refiners = new RefinerCollection()); }
        }

        protected IFacetsController FacetsController
        {
            // Null when the inner controller does not implement IFacetsController, which the facet
            // methods below depend on.
            get { return Controller as IFacetsController; }
        }

        private IUserSearchController Controller
        {
            get
            {
                // Created once: the inner controller receives the model that is in view state at
                // first access, and later Model assignments do not reach it.
                controller = controller ?? ServiceFactory.CreateUserSearchController(ServiceFactory.CreateUserSearchService(), Model);

                return controller;
            }
        }

        private UserSearchModel Model
        {
            get
            {
                // A missing entry casts to null and leads to a fresh model with an empty PageInfo,
                // stored at once so later reads return the same object.
                UserSearchModel model = (UserSearchModel)ViewState[ModelCacheKey];
                if (model == null)
                {
                    model = new UserSearchModel { PageInfo = new PageInfo() };
                    ViewState[ModelCacheKey] = model;
                }

                return model;
            }

            set { ViewState[ModelCacheKey] = value; }
        }
        #endregion

        #region IUserSearchController

        public void Initialize()
        {
            Controller.Initialize();
        }

        public void DirectorySearch(DirectorySearchType type)
        {
            // The refinement sequence is a deferred LINQ projection, so an unsupported RefinerType
            // throws when the inner controller enumerates it, not here.
            Controller.DirectorySearch(type, AdvancedQueryText, GetSortableProperty(OrderBy),
                                       Refiners.Select(r => new Framework.UI.Refinement
                                                          {
                                                              Name = r.Name,
                                                              Type = GetRefinementType(r.Type)
                                                          }));
        }

        public void DirectorySearch(DirectorySearchType type, char firstLetter)
        {
            // Same as the directory search above, narrowed by the given first letter.
            Controller.DirectorySearch(type, firstLetter, AdvancedQueryText, GetSortableProperty(OrderBy),
                                       Refiners.Select(r => new Framework.UI.Refinement
                                                          {
                                                              Name = r.Name,
                                                              Type = GetRefinementType(r.Type)
                                                          }));
        }

        public void BasicSearch(string queryText)
        {
            // Free-text query plus AdvancedQueryText, with the same sort and refiner mapping.
            Controller.BasicSearch(queryText, AdvancedQueryText, GetSortableProperty(OrderBy),
                                   Refiners.Select(r => new Framework.UI.Refinement
                                                      {
                                                          Name = r.Name,
                                                          Type = GetRefinementType(r.Type)
                                                      }));
        }

        public void AdvancedSearch(List<Framework.UI.UserPropertyFilter> filters)
        {
            // Property filters take the place of query text here, and AdvancedQueryText is not
            // passed.
            Controller.AdvancedSearch(filters, GetSortableProperty(OrderBy),
                                      Refiners.Select(r => new Framework.UI.Refinement
                                                         {
                                                             Name = r.Name,
                                                             Type = GetRefinementType(r.Type)
                                                         }));
        }

        /// <summary>
        /// All three view calls cast the inner controller to IController&lt;IUserSearchView&gt; and
        /// throw InvalidCastException if it does not implement it.
        /// </summary>
        public void AddView(IUserSearchView view)
        {
            ((IController<IUserSearchView>)Controller).AddView(view);
        }

        public void AddView(IView view)
        {
            ((IController<IUserSearchView>)Controller).AddView(view);
        }

        public void RemoveView(IUserSearchView view)
        {
            ((IController<IUserSearchView>)Controller).RemoveView(view);
        }
        #endregion

        #region Helpers

        public void UpdateFilters(List<Jallavik.Cms.Framework.UI.UserPropertyFilter> filters)
        {
            // Sends the filters to the inner controller's UpdateFilters with the current sort and
            // refiners.
            Controller.UpdateFilters(filters, GetSortableProperty(OrderBy),
                                     Refiners.Select(r => new Framework.UI.Refinement
                                                        {
                                                            Name = r.Name,
                                                            Type = GetRefinementType(r.Type)
                                                        }));
        }

        /// <summary>
        /// Requires the inner controller to implement IPageable; otherwise the cast throws.
        /// </summary>
        public void AddPager(IPager pager)
        {
            ((IPageable)Controller).AddPager(pager);
        }

        /// <summary>
        /// Maps a search property collection object to a single sortable property object to sort by.
        /// </summary>
        private SortableProperty GetSortableProperty(SortableSearchPropertyCollection properties)
        {
            // Stays null when OrderBy is null or empty, so no sort is sent.
            SortableProperty sortProperty = null;

            if (properties != null && properties.Count > 0)
            {
                // Only the first entry counts: LastName ascending followed by FirstName descending
                // yields LastName with Ascending.
                sortProperty = GetSortableProperty(properties.First());
            }

            return sortProperty;
        }

        /// <summary>
        /// Maps a search sortable property object to a sortable property object.
        /// </summary>
        private SortableProperty GetSortableProperty(SortableSearchProperty property)
        {
            SortableProperty sortProperty;

            // RankSearchProperty maps to RankSortableProperty carrying its RankId; all other types
            // map to the base SortableProperty.
            if (property is RankSearchProperty)
            {
                var p = property as RankSearchProperty;

                sortProperty = new RankSortableProperty
                {
                    RankId = p.RankId
                };
            }
            else
            {
                sortProperty = new SortableProperty();
            }

            sortProperty.Name = property.Name;
            // Any direction value other than Ascending becomes Descending.
            sortProperty.Direction = property.Direction == SortablePropertyDirection.Ascending ? SortDirection.Ascending : SortDirection.Descending;
            return sortProperty;
        }

        /// <summary>
        /// One-to-one mapping of the four refiner types; any other value throws
        /// InvalidOperationException.
        /// </summary>
        private Framework.UI.RefinementType GetRefinementType(RefinerType type)
        {
            switch (type)
            {
                case RefinerType.Date:
                    return Framework.UI.RefinementType.Date;

                case RefinerType.Decimal:
                    return Framework.UI.RefinementType.Decimal;

                case RefinerType.Integer:
                    return Framework.UI.RefinementType.Integer;

                case RefinerType.String:
                    return Framework.UI.RefinementType.String;

                default:
                    throw new InvalidOperationException("Unknown refiner type.");
            }
        }
        #endregion

        #region IFacetsController

        /// <summary>
        /// Facet selection is passed unchanged to the inner controller through FacetsController.
        /// </summary>
        public void Select(Facet facet)
        {
            FacetsController.Select(facet);
        }

        public void Deselect(Facet facet)
        {
            FacetsController.Deselect(facet);
        }

        /// <summary>
        /// Facet views are registered with the inner controller, which must implement
        /// IController&lt;IFacetsView&gt;.
        /// </summary>
        public void AddView(IFacetsView view)
        {
            ((IController<IFacetsView>)FacetsController).AddView(view);
        }

        public void RemoveView(IFacetsView view)
        {
            ((IController<IFacetsView>)FacetsController).RemoveView(view);
        }

        #endregion
    }
}
