/*
 * After a library item is updated or deleted, runs the base handler and then clears
 * "library:{id}". The update handler keys by the Id of the library data it receives, so both
 * events clear one entry.
 */
namespace Jallavik.Cms.Extensibility
{
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Web.UI.HtmlControls;

    using Jallavik.Cms;
    using Jallavik.Cms.Extensibility;

    public class CmsLibraryStrategy : LibraryStrategy
    {
        public override void OnAfterDelete(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDelete(id, eventArgs);
            Context.Cache.Invalidate("library:" + id);
        }

        public override void OnAfterUpdate(LibraryData taxonomyData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdate(taxonomyData, eventArgs);
            Context.Cache.Invalidate("library:" + taxonomyData.Id);
        }
    }
}
