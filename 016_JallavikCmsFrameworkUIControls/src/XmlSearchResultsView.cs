/*
 * XML search results control that loads its default template by name. It only registers with an
 * XmlSearchController that is already assigned, and never creates or initializes one.
 */
using System.Web.UI;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls
{
    public class XmlSearchResultsView : BaseSearchView<XmlSearchController>
    {
        protected override IBindableTemplate LoadTemplate()
        {
			ITemplateService templateService = ViewFactory.CreateTemplateService();
				return templateService.LoadDefaultTemplate(this,"XmlSearchResultsView");

        }

        protected override void Initialize()
        {
            Controller.AddView(this);
        }

    }
}
