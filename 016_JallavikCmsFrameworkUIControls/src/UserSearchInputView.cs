/*
 * User search input control that loads its template from the CMS server-control template path and
 * works with a UserSearchController. When no controller is assigned, Initialize creates one around
 * a new internal user search controller and model. It then registers this view and initializes the
 * controller on the first request only. Update stores the model as DataItem and rebinds the
 * template.
 */
using System.Web.UI;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls
{
    public class UserSearchInputView : BaseView<IUserSearchView, UserSearchController>, IUserSearchView
    {
        public UserSearchInputView()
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
            get
            {
                // The constructor always sets the field, so this fallback list is never stored,
                // and changes made to it are lost.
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
            ICmsContextService cmsContextService = ServiceFactory.CreateCmsContextService();
            ITemplateService templateService = ViewFactory.CreateTemplateService();
            return templateService.Load(this, cmsContextService.ServerControlTemplatePath + "/Search/UserSearchInputView.ascx"); 
		}
		
		protected override void Initialize()
		{
			if (this.Controller == null)
			{
                this.Controller = new UserSearchController(new InternalUserSearchController(ServiceFactory.CreateUserSearchService(), new UserSearchModel()));
			}
			
			this.Controller.AddView(this);
			
			if (!this.Page.IsPostBack)
			{
				Controller.Initialize();
			}
		}

        public void Update(UserSearchModel model)
        {
            this.DataItem = model;
            this.DataBind();
        }
    }
}
