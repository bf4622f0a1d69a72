/*
 * Page control that shows the product search input template and registers itself with a
 * ProductSearchController. During page Init it looks up a controller by a fixed ID in its naming
 * container, and creates and adds one if none exists, so views in the same container share one
 * controller. Initialize registers the view and asks the controller to initialize on the first
 * request only. Update rebinds the template to a new model.
 */
using System;
using Jallavik.Cms.Interfaces.Context;
using System.Web.UI;
using Jallavik.Cms.Framework.Search;

namespace Jallavik.Cms.Framework.UI.Controls
{
    public class ProductSearchInputView : BaseView<IProductSearchView, ProductSearchController>, IProductSearchView
    {
        public ProductSearchInputView()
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
            // The constructor sets the field and there is no setter, so the null branch is only a
            // fallback, and the list it returns is not kept.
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
            ICmsContextService cmsContextService = ServiceFactory.CreateCmsContextService();
            ITemplateService templateService = ViewFactory.CreateTemplateService();
            return templateService.Load(this, cmsContextService.ServerControlTemplatePath + "/Search/ProductSearchInputView.ascx");
		}
		
		protected override void Initialize()
		{
			if (this.Controller == null)
			{
                this.Controller = new ProductSearchController(new InternalProductSearchController(ServiceFactory.CreateProductSearchService(), new ProductSearchModel()));;
			}
			
			this.Controller.AddView(this);
			
			if (!this.Page.IsPostBack)
			{
				Controller.Initialize();
			}
		}

        public void Update(ProductSearchModel model)
        {
            this.DataItem = model;
            this.DataBind();
        }
        
		protected override void OnInit(EventArgs e)
		{
			// Page.Init is raised after the Init of all child controls, so by then a controller
			// declared anywhere in the container has been created and can be found.
			this.Page.Init += (pageSender, pageArgs) =>
			{
				// The hard cast throws InvalidCastException if a control of another type has this
				// ID.
				this.Controller = Controller ?? (ProductSearchController)this.NamingContainer.FindControl("jallavikProductSearchController");
				
				if (Controller == null)
				{
					var defaultController = new ProductSearchController();
					// Giving the new controller the fixed ID lets later views in this container
					// find the same instance.
					this.ControllerID = defaultController.ID = "jallavikProductSearchController";
					this.NamingContainer.Controls.Add(defaultController);
					this.Controller = defaultController;
				}
			};
			
			base.OnInit(e);
		}
    }
}
