namespace Jallavik.Cms.Framework.UI.Controls
{
    using System.Linq;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Framework.UI;
    using Jallavik.Cms.Framework.Search;
    using Jallavik.Cms.Framework.Search.Base;

    /// <summary>
    /// Handles delegate methods for the FacetsMenu control.
    /// </summary>
    public abstract class FacetsController : BaseController
    {
        /// <summary>
        /// Stored under its own key, separate from the search control's model key.
        /// </summary>
        private const string ModelCacheKey = "FacetsModel";

        private IFacetsController controller;

        private IFacetsController Controller
        {
            // Created lazily on first use so the model is read from ViewState only after it has
            // been restored.
            get
            {
                if (controller == null)
                {
                    // The cast yields null if the created controller does not implement
                    // IFacetsController; every member below then throws.
                    controller = ServiceFactory.CreateSearchController(ServiceFactory.CreateSearchService(), ServiceFactory.CreateFacetsService(), Model) as IFacetsController;
                }

                return controller;
            }
        }

        private SearchModel Model
        {
            get
            {
                var model = (SearchModel)ViewState[ModelCacheKey];
                if (model == null)
                {
                    model = new SearchModel();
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
        /// Initializes a new instance of the FacetsController class.
        /// </summary>
        public FacetsController()
        {
        }

        /// <summary>
        /// Initializes a new instance of the FacetsController class with the FacetsController to inherit from.
        /// </summary>
        /// <param name="controller">The IFacetsController to base this controller from.</param>
        public FacetsController(IFacetsController controller)
        {
            // An injected controller bypasses lazy creation and the ViewState-backed model.
            this.controller = controller;
        }

        /// <summary>
        /// Selects the specified facet for the Facets control.
        /// </summary>
        /// <param name="facet">The facet to add to the selected facets collection.</param>
        public void Select(Facet facet)
        {
            Controller.Select(facet);
        }

        /// <summary>
        /// Deselects the specified facet for the Facets control.
        /// </summary>
        /// <param name="facet">The facet to remove from the selected facets collection.</param>
        public void Deselect(Facet facet)
        {
            Controller.Deselect(facet);
        }

        /// <summary>
        /// Adds the view to the controller.
        /// </summary>
        /// <param name="view">The IView to add to the controller views.</param>
        public void AddView(IView view)
        {
            Controller.AddView(view);
            // Re-stores the model in ViewState after the controller may have changed it.
            Model = Model;
        }
        
        /// <summary>Removes a view from the controller.</summary>
        /// <param name="view">The view to remove from the controller.</param>
        public void RemoveView(IFacetsView view)
        {
            Controller.RemoveView(view);
            Model = Model;
        }

        /// <summary>Initializes the Controller and its Model.</summary>
        public void Initialize()
        {
            Controller.Initialize();
        }
    }
}
