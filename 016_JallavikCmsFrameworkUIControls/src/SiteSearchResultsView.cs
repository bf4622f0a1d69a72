/*
 * Site search results control that uses its default template. It never creates or initializes a
 * controller, so Controller must already be set when Initialize registers the view.
 */
using System.Web.UI;
using Jallavik.Cms.Framework.Search;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls
{
    public class SiteSearchResultsView : BaseSearchView<SiteSearchController>
    {
        protected override IBindableTemplate LoadTemplate()
        {
			ITemplateService templateService = ViewFactory.CreateTemplateService();
			return templateService.LoadDefaultTemplate(this,"SiteSearchResultsView");
        }

        protected override void Initialize()
        {
            Controller.AddView(this);
        }
    }
}
