using Jallavik.Cms.Search;

namespace Jallavik.Cms.Framework.UI.Controls
{
    public class SiteSearchController : SearchController
    {
        #region Variables

        /// <summary>
        /// ViewState key for this controller's model. It hides any key of the same name in the base
        /// class.
        /// </summary>
        protected const string ModelCacheKey = "SiteSearchModel";
        
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the SiteSearchController class.
        /// </summary>
        public SiteSearchController()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the SiteSearchController class.
        /// </summary>
        /// <param name="controller">Search controller.</param>
        public SiteSearchController(ISearchController controller)
        {
            // The supplied controller replaces the one the base would otherwise create.
            this.controller = controller;
        }
        #endregion

        #region ISearchController

        public void RemoveView(ISearchView view)
        {
            // This runs before the model is reassigned, so the removed view is not refreshed.
            this.Controller.RemoveView(view);

            // Reset to cause views to remove previous stored model data.
            Model = Model;
        }
        #endregion
    }
}
