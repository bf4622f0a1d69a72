/*
 * After a folder is updated or deleted, runs the base handler and then clears the "folder:{id}"
 * cache entry. The key uses the deleted id or the updated folder's Id, so both events clear the
 * same entry.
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

    public class CmsFolderStrategy : FolderStrategy
    {
        public override void OnAfterDeleteFolder(long Id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteFolder(Id, eventArgs);
            Context.Cache.Invalidate("folder:" + Id);
        }

        public override void OnAfterUpdateFolder(FolderData folderData, CmsEventArgs eventArgs)
        {
            base.OnAfterUpdateFolder(folderData, eventArgs);
            Context.Cache.Invalidate("folder:" + folderData.Id);
        }
    }
}
