/*
 * User search results control with its own template path. Like the input view, it creates a
 * controller when none is assigned and rebinds on Update.
 */
using System.Web.UI;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls
{
    public class UserSearchResultsView : BaseView<IUserSearchView, UserSearchController>, IUserSearchView
    {
        protected override IBindableTemplate LoadTemplate()
        {
			ICmsContextService cmsContextService = ServiceFactory.CreateCmsContextService();
			ITemplateService templateService = ViewFactory.CreateTemplateService();
			return templateService.Load(this, cmsContextService.ServerControlTemplatePath + "/Search/UserSearchResultsView.ascx");
        }
		
		protected override void Initialize()
		{
			if (this.Controller == null)
			{
                this.Controller = new UserSearchController(new InternalUserSearchController(ServiceFactory.CreateUserSearchService(), new UserSearchModel()));
			}

			// Registers only: unlike the input view, it never calls Controller.Initialize, even on
			// the first request.
			this.Controller.AddView(this);
		}

        public void Update(UserSearchModel model)
        {
            this.DataItem = model;
            this.DataBind();
        }
    }
}
