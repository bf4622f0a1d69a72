/*
 * Wraps an inner product search controller as a page control, so the sort order and refiners
 * written in markup travel with every search call. Each search turns the first OrderBy entry into
 * a single SortableProperty and each Refiner into a Refinement, then hands both to the inner
 * controller. Unless a controller is passed to the constructor, the inner controller is built
 * lazily from the service factory around the ProductSearchModel kept in view state. After searches
 * and view changes the model is written back under the same view-state key. Facet and pager calls
 * go to the same inner controller through interface casts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.UI;
using Jallavik.Cms.Framework.Search;
using Action = System.Action;
using ISearchController = Jallavik.Cms.Framework.UI.ISearchController;

namespace Jallavik.Cms.Framework.UI.Controls
{
    /// <summary>
    /// Child elements in markup are parsed as properties, which is how the OrderBy and Refiners
    /// inner collections get filled.
    /// </summary>
    [ParseChildren(ChildrenAsProperties = true)]
    public class ProductSearchController : SearchController, IPageable, IFacetsController
    {
        /// <summary>
        /// View-state key under which the ProductSearchModel is kept between postbacks.
        /// </summary>
        private const string ModelCacheKey = "ProductSearchModel";
        /// <summary>
        /// Backing field for Refiners; created on first read.
        /// </summary>
        private RefinerCollection refiners;
        /// <summary>
        /// Inner controller that does the actual work; null until it is injected or first built by
        /// Controller.
        /// </summary>
        private IProductSearchController controller;
        
        #region Constructors

        /// <summary>
        /// Parameterless form used when the control is declared in markup or created by a view; the
        /// inner controller is built later, on demand.
        /// </summary>
        public ProductSearchController()
        {
            OrderBy = new SortableSearchPropertyCollection();
        }

        public ProductSearchController(IProductSearchController controller)
        {
            // An injected controller keeps whatever model it was built with; the view-state Model
            // is a separate object created on demand.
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
            // Get-only, so markup and code add to the same lazily created list, and callers never
            // see null.
            get { return refiners ?? (refiners = new RefinerCollection()); }
        }

        private IProductSearchController Controller
        {
            get
            {
                // Built only once: the first access captures the model that is in view state at
                // that moment, and later assignments to Model do not reach this controller.
                controller = controller ?? ServiceFactory.CreateProductSearchController(ServiceFactory.CreateProductSearchService(), Model);

                return controller;
            }
        }

        private ProductSearchModel Model
        {
            get
            {
                // A missing entry casts to null, so the first request falls through to creating a
                // fresh model.
                ProductSearchModel model = (ProductSearchModel)ViewState[ModelCacheKey];
                if (model == null)
                {
                    // A new model gets an empty PageInfo and is stored at once, so later reads
                    // return the same object.
                    model = new ProductSearchModel { PageInfo = new PageInfo() };
                    ViewState[ModelCacheKey] = model;
                }

                return model;
            }

            set { ViewState[ModelCacheKey] = value; }
        }

        protected IFacetsController FacetsController
        {
            // The facet methods below need the inner controller to implement IFacetsController;
            // otherwise this property is null.
            get { return Controller as IFacetsController; }
        }

        #endregion

        #region IProductSearchController

        public string AdvancedQueryText
        {
            get;
            set;
        }

        public void Search(string queryText)
        {
            // Only the first OrderBy entry is used. The refinement sequence is a lazy LINQ
            // projection, so an unknown refiner type throws only when the inner controller
            // enumerates it, not here.
            Controller.Search(queryText, AdvancedQueryText, GetSortableProperty(OrderBy),
                              Refiners.Select(r => new Framework.UI.Refinement
                              {
                                  Name = r.Name,
                                  Type = GetRefinementType(r.Type)
                              }));

            // Writing the same object back under its key marks the view-state entry dirty, so the
            // model as it stands after the search is saved for the next postback.
            Model = Model;
        }

        public void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase)
        {
            // Same sort and refiner mapping as the simple search; the four advanced-query fields
            // are passed through unchanged.
            Controller.Search(withAllWords, withoutWords, withAnyWord, exactPhrase, AdvancedQueryText,
                              GetSortableProperty(OrderBy),
                              Refiners.Select(r => new Framework.UI.Refinement
                              {
                                  Name = r.Name,
                                  Type = GetRefinementType(r.Type)
                              }));

            Model = Model;
        }

        public void AddView(IProductSearchView view)
        {
            ((IController<IProductSearchView>)Controller).AddView(view);
            // Each view change is followed by the same write-back, so the stored model is
            // persisted.
            Model = Model;
        }

        public void AddView(IView view)
        {
            ((IController<IProductSearchView>)Controller).AddView(view);
            Model = Model;
        }

        public void RemoveView(IProductSearchView view)
        {
            ((IController<IProductSearchView>)Controller).RemoveView(view);
            Model = Model;
        }

        public void Initialize()
        {
            Controller.Initialize();
        }
        
        #endregion

        /// <summary>
        /// Hard cast: the inner controller must implement IPageable, or this throws
        /// InvalidCastException.
        /// </summary>
        public void AddPager(IPager pager)
        {
            ((IPageable)Controller).AddPager(pager);
        }

        #region Helpers

        /// <summary>
        /// Maps the markup-level RefinerType one-to-one onto RefinementType; any value outside the
        /// four cases, such as a cast integer, throws InvalidOperationException.
        /// </summary>
        private RefinementType GetRefinementType(RefinerType type)
        {
            switch (type)
            {
                case RefinerType.Date:
                    return RefinementType.Date;

                case RefinerType.Decimal:
                    return RefinementType.Decimal;

                case RefinerType.Integer:
                    return RefinementType.Integer;

                case RefinerType.String:
                    return RefinementType.String;

                default:
                    throw new InvalidOperationException("Unknown refiner type.");
            }
        }

        /// <summary>
        /// Maps a search property collection object to a single sortable property object to sort by.
        /// </summary>
        private SortableProperty GetSortableProperty(SortableSearchPropertyCollection properties)
        {
            // Null means no sort order is passed to the inner controller.
            SortableProperty sortProperty = null;

            if (properties != null && properties.Count > 0)
            {
                // Example: OrderBy holding Price ascending, then Name descending, yields a
                // property named Price with Ascending; Name is ignored.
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

            // Rank properties carry a RankId, so they map to the RankSortableProperty subtype;
            // every other property type becomes a plain SortableProperty.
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
            // Any direction other than Ascending maps to Descending.
            sortProperty.Direction = property.Direction == SortablePropertyDirection.Ascending ? SortDirection.Ascending : SortDirection.Descending;
            return sortProperty;
        }
        #endregion

        #region IFacetsController

        /// <summary>
        /// Select and Deselect pass the facet unchanged to the inner controller.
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
        /// Registers a facet view directly with the inner controller, which must implement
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
