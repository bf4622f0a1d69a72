namespace Jallavik.Cms.Framework.UI.Controls
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Framework.UI;
    using Jallavik.Cms.Framework.UI.MVC;
    using Jallavik.Cms.Framework.Search;
    using Jallavik.Cms.Framework.Search.Base;
    using System.Web.UI;
    using System.Linq.Expressions;

    /// <summary>
    /// Handles delegate methods for the Search control.
    /// </summary>
    [ParseChildren(ChildrenAsProperties = true)]
    public abstract class SearchController : BaseController, IPageable, IFacetsView, IFacetsController
	{
        /// <summary>
        /// The model cache key.
        /// </summary>
        protected const string ModelCacheKey = "SearchModel";

        private RefinerCollection refiners;

        /// <summary>
        /// The underlying search controller.
        /// </summary>
        protected ISearchController controller;

        /// <summary>
		/// Initializes a new instance of the SearchController class.
		/// </summary>
		public SearchController()
        {
            OrderBy = new SortableSearchPropertyCollection();
            // Default suggestion count; AutoCompleteMaxCount has no default and starts at zero.
            AutoSuggestMaxCount = 10;
        }

        /// <summary>
        /// Gets are refiners which are available to Search control properties.
        /// </summary>
        /// <value>The collection of RefinerCollection objects.</value>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public RefinerCollection Refiners
        {
            // Created on first access so inner-property markup always has a collection to fill.
            get
            {
                if (refiners == null)
                {
                    refiners = new RefinerCollection();
                }

                return refiners;
            }
        }

        /// <summary>
        /// Gets or sets OrderBy setting.
        /// </summary>
        /// <value>Not applicable.</value>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public SortableSearchPropertyCollection OrderBy { get; set; }

        /// <summary>
        /// Gets a the current Controller for the SearchController.
        /// </summary>
        protected ISearchController Controller
        {
            get
            {
                // Created once per request with no facets service; the control registers itself so
                // it receives the controller's updates.
                if (controller == null)
                {
                    controller = ServiceFactory.CreateSearchController(ServiceFactory.CreateSearchService(), null, Model);
                    controller.AddView(this);
                }
                return controller;
            }
        }

        /// <summary>
        /// Gets the controller for the this Facets view.
        /// </summary>
        protected IFacetsController FacetsController
        {
            get
            {
                // Null if the created controller does not implement IFacetsController; facet
                // members below then throw.
                return Controller as IFacetsController;
            }
        }

        /// <summary>
        /// Gets or sets the advanced query text, which is meta information provided to the Jallavik processing system.
        /// </summary>
        /// <value>The advanced query text.</value>
        [Description("Gets or sets the query text used by Search to query the index and to refine and narrow search parameters.")]
        public string AdvancedQueryText { get; set; }
        
        [Description("Enables or disables the feature which displays query suggestions (based on the currently configured Search provider) in the Search control.")]
        public bool EnableAutoSuggest { get; set; }

        [Description("Gets or sets the maximum count of query suggestions displayed in the search control. Note: This is the suggested maximum count of suggestions returned by the search engine. The actual number of suggestions received may vary based on the index and the Search provider.")]
        public int AutoSuggestMaxCount { get; set; }

        [Description("Enables or disables the feature which displays query completions (based on the currently configured Search provider) in the Search control.")]
        public bool EnableAutoComplete { get; set; }

        [Description("Gets or sets the maximum count of query completions displayed in the search control. Note: This is the suggested maximum count of completions returned by the search engine. The actual number of suggestions received may vary based on the index and the Search provider.")]
        public int AutoCompleteMaxCount { get; set; }
        
        [Description("Enables or disables the feature which logs query statistics (based on the Search provider).")]
        public bool EnableQueryStatistics { get; set; }

        /// <summary>
        /// Gets or sets the instance of SearchModel being utilized by the Search control.
        /// </summary>
        /// <value>The SearchModel instance.</value>
        protected SearchModel Model
        {
            get
            {
                // A missing model is created with a PageInfo and stored at once, so callers never
                // get null.
                var model = (SearchModel)ViewState[ModelCacheKey];
                if (model == null)
                {
                    model = new SearchModel { PageInfo = new PageInfo() };
                    ViewState[ModelCacheKey] = model;
                }

                return model;
            }

            set
            {
                ViewState[ModelCacheKey] = value;
            }
        }

        /// <summary>
        /// Exposes SearchModel as an IFacetModel, Jallavik.Cms.Framework.UI.Search.Models.IFacetModel, to be used by any Facets employed by the Search control.
        /// </summary>
        /// <returns>The associated SearchModel disguised as an IFacetModel</returns>
        protected virtual Jallavik.Cms.Framework.UI.Search.Models.IFacetModel FacetModel
        {
            get
            {
                return this.Model;
            }
        }

        /// <summary>Gets a metadata fields for a given XML configuration from Jallavik Search.</summary>
        /// <param name="xmlConfigId">The ID of the XML configuration to be used to build the model.</param>
        public void GetXmlFields(long xmlConfigId)
        {
            Controller.GetXmlFields(xmlConfigId);
            // Re-stores the model so results written by the controller persist in ViewState.
            Model = Model;
        }

       /// <summary>Executes a metadata search through Jallavik Search</summary>
        /// <param name="xmlConfigId">The ID of the XML configuration to be used to build the model.</param>
        /// <param name="fields">The collection of XmlField objects to be used to build the model.</param>
        public void Search(long xmlConfigId, List<XmlField> fields)
        {
            // The feature settings are copied into the model before each search so the controller
            // and views see the current control properties.
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;
            Controller.Search(xmlConfigId,
                              fields,
                              AdvancedQueryText,
                              Refiners.Select(r => new Refinement { Name = r.Name, Type = this.GetRefinementType(r.Type) }),
                              GetSortableProperty(OrderBy));

            Model = Model;
        }

        /// <summary>
        /// Executes a search given a query.
        /// </summary>
        /// <param name="queryText">The query search terms provided by user.</param>
        public void Search(string queryText)
        {
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;
            Controller.Search(queryText,
                              AdvancedQueryText,
                              Refiners.Select(r => new Refinement { Name = r.Name, Type = this.GetRefinementType(r.Type) }),
                              GetSortableProperty(OrderBy));

            Model = Model;
        }

        /// <summary>
        /// Executes a search given a query.
        /// </summary>
        /// <param name="queryText">The query search terms provided by user.</param>
        /// <param name="searchTaxonomy">Search all taxonomy categories.</param>
        public void Search(string queryText, bool searchTaxonomy)
        {
            // These copies are repeated by the overload called below; the result is the same
            // either way.
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;
            if (searchTaxonomy)
            {
                // An empty category list selects the taxonomy search path with no category
                // constraint.
                Search(queryText, new List<string>());
            }
            else
            {
                Search(queryText);
            }
        }

        /// <summary>
        /// Executes a search in the given taxonomy category ids.
        /// </summary>
        /// <param name="queryText">The query search terms provided by user.</param>
        /// <param name="categories">The category ids to constrain the search to.</param>
        public void Search(string queryText, List<string> categories)
        {
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;
            Controller.Search(queryText,
                              AdvancedQueryText,
                              categories,
                              TaxonomySearchType.And,
                              GetSortableProperty(OrderBy));

            Model = Model;
        }

        /// <summary>
        /// Executes a search in the given taxonomy category ids.
        /// </summary>
        /// <param name="queryText">The query search terms provided by user.</param>
        /// <param name="categories">The category ids to constrain the search to.</param>
        /// <param name="taxonomyOperator">Determine which condition to filter taxonomy search results.</param>
        public void Search(string queryText, List<string> categories, TaxonomySearchType taxonomyOperator)
        {
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;
            Controller.Search(queryText,
                              AdvancedQueryText,
                              categories,
                              taxonomyOperator,
                              GetSortableProperty(OrderBy));

            Model = Model;
        }

        /// <summary>
        /// Executes a search given a query taken from the given content item.
        /// </summary>
        /// <param name="vector">The SimilarityVector to provide the search terms from.</param>
        public void Search(SimilarityVector vector)
        {
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;
            // Similarity search takes no refiners, ordering or advanced query text.
            Controller.Search(vector);
            
            Model = Model;
        }

        /// <summary>
        /// Executes an advanced search using the given word constraints.
        /// </summary>
        /// <param name="withAllWords">Include only matches with all words.</param>
        /// <param name="withoutWords">Do not include any matches with these terms.</param>
        /// <param name="withAnyWord">Include only matches with any of the words.</param>
        /// <param name="exactPhrase">Include only matches with the exact phrase.</param>
        public void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase)
        {
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;

            Controller.Search(withAllWords, 
                             withoutWords, 
                             withAnyWord, 
                             exactPhrase,
                             AdvancedQueryText,
                             Refiners.Select(r => new Refinement { Name = r.Name, Type = this.GetRefinementType(r.Type) }),
                             GetSortableProperty(OrderBy));

            Model = Model;
        }

        /// <summary>
        /// Executes an advanced search using the given word constraints, optionally across all taxonomy categories.
        /// </summary>
        /// <param name="withAllWords">Include only matches with all words.</param>
        /// <param name="withoutWords">Do not include any matches with these terms.</param>
        /// <param name="withAnyWord">Include only matches with any of the words.</param>
        /// <param name="exactPhrase">Include only matches with the exact phrase.</param>
        /// <param name="searchTaxonomy">Search all taxonomy categories.</param>
        public void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, bool searchTaxonomy)
        {
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;
            if (searchTaxonomy)
            {
                // An empty category list selects the taxonomy search path with no category
                // constraint.
                Search(withAllWords, withoutWords, withAnyWord, exactPhrase, new List<string>());
            }
            else
            {
                Search(withAllWords, withoutWords, withAnyWord, exactPhrase);
            }
        }

        /// <summary>
        /// Executes an advanced search using the given word constraints and taxonomy category ids constraints.
        /// </summary>
        /// <param name="withAllWords">Include only matches with all words.</param>
        /// <param name="withoutWords">Do not include any matches with these terms.</param>
        /// <param name="withAnyWord">Include only matches with any of the words.</param>
        /// <param name="exactPhrase">Include only matches with the exact phrase.</param>
        /// <param name="categories">The category ids to constrain the search to.</param>
        public void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, List<string> categories)
        {
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;
            Controller.Search(withAllWords,
                              withoutWords,
                              withAnyWord,
                              exactPhrase,
                              AdvancedQueryText,
                              categories,
                              TaxonomySearchType.And,
                              GetSortableProperty(OrderBy));

            Model = Model;
        }

        /// <summary>
        /// Executes an advanced search using the given word constraints and taxonomy category ids constraints.
        /// </summary>
        /// <param name="withAllWords">Include only matches with all words.</param>
        /// <param name="withoutWords">Do not include any matches with these terms.</param>
        /// <param name="withAnyWord">Include only matches with any of the words.</param>
        /// <param name="exactPhrase">Include only matches with the exact phrase.</param>
        /// <param name="categories">The category ids to constrain the search to.</param>
        /// <param name="taxonomyOperator">Determine which condition to filter taxonomy search results.</param>
        public void Search(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, List<string> categories, TaxonomySearchType taxonomyOperator)
        {
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;
            Controller.Search(withAllWords,
                              withoutWords,
                              withAnyWord,
                              exactPhrase,
                              AdvancedQueryText,
                              categories,
                              taxonomyOperator,
                              GetSortableProperty(OrderBy));

            Model = Model;
        }

        /// <summary>
        /// Selects the given Facet from the set of available filters.
        /// </summary>
        /// <param name="facet">The facet to select from the available filters.</param>
        public void Select(Facet facet)
        {
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;
            this.FacetsController.Select(facet);
            Model = Model;
        }

        /// <summary>
        /// Deselects the given Facet from the set of available filters.
        /// </summary>
        /// <param name="facet">The facet to deselect from the available filters.</param>
        public void Deselect(Facet facet)
        {
            Model.EnableQueryStatistics = EnableQueryStatistics;
            Model.EnableAutoSuggest = EnableAutoSuggest;
            Model.AutoSuggestMaxCount = AutoSuggestMaxCount;
            Model.EnableAutoComplete = EnableAutoComplete;
            Model.AutoCompleteMaxCount = AutoCompleteMaxCount;
            this.FacetsController.Deselect(facet);
            Model = Model;
        }

        /// <summary>
        /// Adds the given view to the set of search result views.
        /// </summary>
        /// <param name="view">The view to add to the search results views.</param>
        public void AddView(ISearchView view)
        {
            Controller.AddView(view);
            Model = Model;
        }

        /// <summary>
        /// Adds the given view to the set of Facets state views.
        /// </summary>
        /// <param name="view">The view to add to the Facets views.</param>
        public void AddView(IFacetsView view)
        {
            this.FacetsController.AddView(view);
            Model = Model;
        }

        /// <summary>
        /// Adds the given view to the current controller.
        /// </summary>
        /// <param name="view">The view to add to the controller.</param>
        public void AddView(IView view)
        {
            ((UI.IController<ISearchView>)Controller).AddView(view);
            Model = Model;
        }
        
        /// <summary>
        /// Adds the given pager to the controller.
        /// </summary>
        /// <param name="pager">The pager to add to the controller.</param>
        public void AddPager(IPager pager)
        {
            Controller.AddPager(pager);
        }

        /// <summary>Initializes the Controller and its Model.</summary>
        public void Initialize()
        {
            Controller.Initialize();
        }

        /// <summary>Updates the data model for the search controller with updated search model data.</summary>
        /// <param name="model">The model to add to the data model of the search controller.</param>
        public void Update(Jallavik.Cms.Framework.UI.Search.Models.IFacetModel model)
        {
            // For each refinement in the result, every matching configured refiner transforms
            // every facet group with the same property name; refiners match on both name and type.
            foreach (var selectedRefinement in model.Refiners)
            {
                var facetGroups = from fg in model.FacetGroups where fg.PropertyName == selectedRefinement.Name select fg;
                // A refiner of unknown type throws here while the match is being tested.
                var refiners = from r in this.Refiners where selectedRefinement.Name == r.Name && selectedRefinement.Type == this.GetRefinementType(r.Type) select r;

                foreach (var refiner in refiners)
                {
                    foreach (var facetGroup in facetGroups)
                    {
                        refiner.DoTransform(facetGroup);
                    }
                }
            }
        }

        /// <summary>
        /// Converts a list of sortable search properties into a sortable property.
        /// </summary>
        /// <param name="properties">The list of sortable properties to convert.</param>
        /// <returns>A sortable property built from the first entry, or null if there is none.</returns>
        private SortableProperty GetSortableProperty(SortableSearchPropertyCollection properties)
        {
            SortableProperty result = null;
            // Only the first OrderBy entry is used; later entries are ignored. Null or empty means
            // no ordering is passed.
            if (properties != null && properties.Count > 0)
            {
                result = this.GetSortableProperty(properties.First());
            }

            return result;
        }

        /// <summary>
        /// Converts the given sortable search property into a sortable property.
        /// </summary>
        /// <param name="property">The property to convert to sortable.</param>
        /// <returns>A new SortableProperty from the given SortableSearchProperty</returns>
        private SortableProperty GetSortableProperty(SortableSearchProperty property)
        {
            SortableProperty result;
            
            // Rank properties keep their rank ID; the direction set below is always descending
            // because RankSearchProperty overrides it.
            if (property is RankSearchProperty)
            {
                var sortRankProperty = property as RankSearchProperty;
                result = new RankSortableProperty { RankId = sortRankProperty.RankId };
            }
            else
            {
                result = new SortableProperty();
            }
            
            result.Name = property.Name;
            // Any direction other than Ascending maps to Descending.
            result.Direction = property.Direction == SortablePropertyDirection.Ascending ? SortDirection.Ascending : SortDirection.Descending;

            return result;
        }

        /// <summary>
        /// Converts a refiner type into a refinement type.
        /// </summary>
        /// <param name="type">The type to convert into a refinement type.</param>
        /// <returns>A refinement type resulting from the specified refiner type.</returns>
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
                // Reaching here means a refiner type with no mapping; it is rejected instead of
                // guessed.
                default:
                    throw new InvalidOperationException("Unknown refiner type.");
            }
        }

        /// <summary>Removes a view from the controller.</summary>
        /// <param name="view">The view to remove from the controller.</param>
        public void RemoveView(IFacetsView view)
        {
            // Unlike the add methods, the model is not re-stored in ViewState after removing a
            // view.
            this.FacetsController.RemoveView(view);
        }
    }
}
