using System.Web;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.Interfaces.PageBuilder;
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// The page builder state of the current request: a page builder page is a handler that is an
    /// IPageBuilder (the PageBuilder page base). Wireframes come from the ObjectFactory's model.
    /// </summary>
    public class PageBuilderContextService : IPageBuilderContextService
    {
        private static IPageBuilder Page
        {
            get { return HttpContext.Current == null ? null : HttpContext.Current.Handler as IPageBuilder; }
        }

        public bool IsPageBuilderPage
        {
            get { return Page != null; }
        }

        public long PageId
        {
            get { return Page == null ? 0 : Page.PageId; }
        }

        public WireframeData FindByTemplateID(long templateid)
        {
            return ObjectFactory.GetWireframeModel().FindByTemplateID(templateid);
        }
    }
}
