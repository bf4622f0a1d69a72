/*
 * Creates catalog folders, either from a name and parent id or from a FolderRequest.
 */
using System.ServiceModel;
using Jallavik.Cms.Content;
using Jallavik.Cms.Common;
using Jallavik.Cms;

namespace Jallavik.Cms.Commerce
{
    public interface ICatalogFolder: ICmsObject
    {
        long Add(string catalogName, long parentId);
        FolderRequest Add(FolderRequest catalogRequest);
    }
}
