/*
 * Results counterpart of the product input view: it inherits controller lookup, registration,
 * Initialize on first load and Update, and only swaps in the results template path.
 */
using System.Web.UI;
using Jallavik.Cms.Framework.Search;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls
{
    public class ProductSearchResultsView : ProductSearchInputView
    {
        protected override IBindableTemplate LoadTemplate()
        {
            ICmsContextService cmsContextService = ServiceFactory.CreateCmsContextService();
            ITemplateService templateService = ViewFactory.CreateTemplateService();
            return templateService.Load(this, cmsContextService.ServerControlTemplatePath + "/Search/ProductSearchResultsView.ascx");
        }
    }
}
