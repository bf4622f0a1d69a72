/*
 * Site search input control that loads its default template by name and binds to a
 * SiteSearchController. If no controller is assigned by the time Initialize runs, it builds one
 * around an internal controller with search and facet services and a new model, then registers
 * itself as a view.
 */
using System.Web.UI;
using Jallavik.Cms.Framework.Search;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls
{
    [ParseChildren(true)]
    public class SiteSearchInputView : BaseSearchView<SiteSearchController>
    {
        public SiteSearchInputView()
        {
            sortProperties = new SortableSearchPropertyCollection();
        }

        private SortableSearchPropertyCollection sortProperties;

        #region Properties
        /// <summary>
        /// Gets or sets a list of sortable properties to perform a search on including a direction (ascending, descending).
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public SortableSearchPropertyCollection SortProperties
        {
            // The constructor sets the field, so the null branch is a fallback, and the list it
            // returns is not kept.
            get
            {
                if (sortProperties == null)
                {
                    return new SortableSearchPropertyCollection();
                }
                return sortProperties;
            }
        }
        #endregion

        protected override IBindableTemplate LoadTemplate()
        {
			 ITemplateService templateService = ViewFactory.CreateTemplateService();
			 return templateService.LoadDefaultTemplate(this,"SiteSearchInputView");
        }

        protected override void Initialize()
        {
            if (this.Controller == null)
            {
                this.Controller = new SiteSearchController(new InternalSearchController(ServiceFactory.CreateSearchService(), ServiceFactory.CreateFacetsService(), new SearchModel()));
            }

            this.Controller.AddView(this);

            // Initializes on the first request, and also on a postback when nothing has been bound
            // to this view yet.
            if (!Page.IsPostBack || DataItem == null)
            {
                Controller.Initialize();
            }
        }
    }
}
